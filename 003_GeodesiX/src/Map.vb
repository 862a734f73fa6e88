' Hosts the map task pane inside Excel and relays requests to the GoogleMap control, which either
' runs named scripts in the loaded page or navigates to local HTML pages. The Draw methods forward
' their arguments as script calls, with coordinate arrays serialized as JSON or invariant-culture
' text so decimal points survive any locale. ShowSheet exports a worksheet to a temporary HTML
' page, while ShowLocation, ShowRoute and ShowFlight add query strings to installed pages. The
' toolbar and the URL bar are kept mutually exclusive through MenuVisible and AddressBarVisible,
' and the HelpForm and QuadrantsForm fields record whether those pop-up forms are open.
Option Compare Text
Option Explicit On

Imports Utilities

<System.Runtime.InteropServices.ComVisible(False)>
Partial Friend Class Map
	Inherits AddinExpress.XL.ADXExcelTaskPane

    ''' <summary>
    ''' Worksheet found by ShowSheet, exposed read-only through Sheet.
    ''' </summary>
    Private _Sheet As Object
    Private _GeodesiXEXL As GeodesiXEXL
    ''' <summary>
    ''' Set by GoogleMapClickedOnMap to the last clicked point, written in current-culture numbers
    ''' joined by LISTSEP.
    ''' </summary>
    Public ClickLocation As String
    ''' <summary>
    ''' Nothing means no help form is open; ShowMapHelp sets it and HelpState clears it.
    ''' </summary>
    Private HelpForm As UIMapHelp = Nothing
    ''' <summary>
    ''' Nothing means the quadrant selector is closed; btnQuadrants_Click opens it, and a second
    ''' click or QuadrantChosen closes it and resets this field.
    ''' </summary>
    Private QuadrantsForm As UIQuadrantSelector = Nothing

    Public Sub New()
        InitializeComponent()
        ' Mono lays a tool strip text box out at its box's preferred width, which is 0 there.
        txtFind.Control.MinimumSize = txtFind.Size
        ' The running add-in module is cached here for its TaskPanesManager and its Excel object.
        _GeodesiXEXL = CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, GeodesiXEXL)
    End Sub

    Public ReadOnly Property GeodesiXEXL As GeodesiXEXL
        Get
            Return _GeodesiXEXL
        End Get
    End Property

	Friend Sub ShowSheet(ByVal excel As Object, ByVal sheetname As String)

		Try
			' Late-bound lookup by name; an unknown name raises, and the exception is swallowed so
			' the Nothing check below reports the problem instead.
			_Sheet = excel.Worksheets(sheetname)
		Catch ex As Exception
		End Try

		If _Sheet Is Nothing Then
			Utilities.Msgs_.ShowBox($"There is no worksheet '{sheetname}'", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Exit Sub
		End If

		' The .html extension lets the browser render the file as a page. The empty file that
		' GetTempFileName makes is only needed for its name.
		Dim sTempFile = IO.Path.GetTempFileName()
		Dim sTemp = IO.Path.ChangeExtension(sTempFile, "html")
		IO.File.Delete(sTempFile)
		' The template is read from the templates folder beside the executing assembly and handed
		' to ExportGeoJson together with Excel and the sheet name.
		Dim exportGeoJson = New ExportGeoJson(excel, sheetname, "", ReadFile_.ReadFile(IO.Path.Combine(GetExecutingPath_.GetExecutingPath(), "templates", "web.template.html")))

		' The script and style includes are added before Transform, and features.js only after
		' Transform has run.
		exportGeoJson.Include("initialise.js")
		exportGeoJson.Include("geodesix.js")
		exportGeoJson.Include("geodesix.css")
		exportGeoJson.Transform()
		exportGeoJson.Include("features.js")

		WriteFile_.WriteFile(sTemp, exportGeoJson.Results)

		' The written page is loaded into the map under the name "geocoder".
		GoogleMap.NavigateMap(sTemp, "geocoder")

	End Sub

	Friend ReadOnly Property Sheet As Object
		Get
			Return _Sheet
		End Get
	End Property

	Public Sub DrawCircle(ByVal id As Integer, ByVal lat As Double, ByVal lng As Double, ByVal radius As Double, ByVal text As String, ByVal strokecolour As String, ByVal strokeopacity As Double, ByVal strokeweight As Integer, ByVal fillcolour As String, ByVal fillopacity As String)
		GoogleMap.RunScript("DrawCircle", id, lat, lng, radius, text, strokecolour, strokeopacity, strokeweight, fillcolour, fillopacity)
	End Sub

	Public Sub DrawDirections(ByVal id As Integer, ByVal points As Double(), ByVal mode As String, ByVal strokecolour As String, ByVal strokeopacity As Double, ByVal strokeweight As Integer, ByVal suppressInfoWindows As Boolean, ByVal suppressMarkers As Boolean)
		' Points are joined with the invariant culture into a JavaScript array literal, so {51.5,
		' -0.12} becomes "[51.5,-0.12]" even where the comma is the decimal separator.
		GoogleMap.RunScript("DrawDirections", id, "[" & String.Join(",", points.Select(Function(p) p.ToString(System.Globalization.CultureInfo.InvariantCulture))) & "]", mode, strokecolour, strokeopacity, strokeweight, suppressInfoWindows, suppressMarkers)
	End Sub

	Public Sub DrawLegend(ByVal id As Integer, ByVal htmlurl As String, ByVal quadrant As String)

		Dim sHTML = ""
		' The page's DrawLegend script receives the legend markup itself, fetched here from
		' htmlurl, rather than the URL.
		GetHTTP_.GetHTTP(htmlurl, sHTML, 5000)
		GoogleMap.RunScript("DrawLegend", id, sHTML, quadrant)

	End Sub

	Public Sub DrawInfoWindow(ByVal id As Integer, ByVal lat As Double, ByVal lng As Double, ByVal content As String)
		GoogleMap.RunScript("DrawInfoWindow", id, lat, lng, content)
	End Sub

	Public Sub DrawKML(ByVal id As Integer, ByVal kmlurl As String, ByVal text As String, ByVal strokecolour As String, ByVal strokeopacity As Double, ByVal strokeweight As Integer, ByVal fillcolour As String, ByVal fillopacity As Double)

		Dim jss = New System.Web.Script.Serialization.JavaScriptSerializer()
		Dim scoords As String
		Dim args As String()

		' Assume the URL is an HTTP or HTTPs protocol, and if not, files are in the KML directory
		If Not kmlurl.Contains("://") Then
			kmlurl = $"file://{GetExecutingPath_.GetExecutingPath()}\kml\{kmlurl}"
			If Not kmlurl.ToLower.EndsWith(".kml", StringComparison.InvariantCultureIgnoreCase) Then
				kmlurl = $"{kmlurl}.kml"
			End If
		End If

		' Load failures, such as a missing file or bad XML, propagate to the caller.
		Dim xml As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(kmlurl)
		Dim coords As String = Nothing
		Dim coordarray As String()
		Dim points As Double() = Nothing
		Dim parts As String()

		' For KML
		For Each placemark As System.Xml.Linq.XElement In xml.Descendants(System.Xml.Linq.XName.[Get]("Placemark", ""))
			Dim name As String = placemark.<name>.Value
			For Each coordinate As System.Xml.Linq.XElement In placemark.Descendants(System.Xml.Linq.XName.[Get]("coordinates", ""))
				coords = coordinate.Value
				If coords Is Nothing OrElse String.IsNullOrWhiteSpace(coords) Then Continue For
				' An empty separator array splits on whitespace, so each "lng,lat[,alt]" tuple
				' becomes one entry.
				coordarray = coords.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
				If coordarray.Length > 0 Then
					' Two slots per tuple, holding latitude and then longitude.
					ReDim points(coordarray.Length * 2 - 1)
					For i = 0 To coordarray.Length - 1
						parts = coordarray(i).Split(New Char() {","c})
						' KML writes longitude first, so the pair is swapped: "151.2,-33.8,0
						' 151.3,-33.9,0" yields [-33.8,151.2,-33.9,151.3], and altitude is
						' ignored.
						points(i * 2) = Double.Parse(parts(1), System.Globalization.CultureInfo.InvariantCulture)
						points(i * 2 + 1) = Double.Parse(parts(0), System.Globalization.CultureInfo.InvariantCulture)
					Next
					scoords = jss.Serialize(points)
					' Every coordinates element produces its own DrawPolygon call with the same id
					' and styling, with numbers preformatted as invariant-culture strings.
					args = New String() {CStr(id), scoords, text, strokecolour, strokeopacity.ToString(System.Globalization.CultureInfo.InvariantCulture), CStr(strokeweight), fillcolour, fillopacity.ToString(System.Globalization.CultureInfo.InvariantCulture)}
					Me.GoogleMap.RunScript("DrawPolygon", args)
				End If
			Next
		Next

	End Sub

	Public Sub DrawMarker(ByVal id As Integer, ByVal lat As Double, ByVal lng As Double, ByVal icon As String, ByVal title As String)
		GoogleMap.RunScript("DrawMarker", id, lat, lng, icon, title)
	End Sub

	Public Sub DrawPolygon(ByVal id As Integer, ByVal points As Double(), ByVal text As String, ByVal strokecolour As String, ByVal strokeopacity As Double, ByVal strokeweight As Integer, ByVal fillcolour As String, ByVal fillopacity As Double)
		Dim jss = New System.Web.Script.Serialization.JavaScriptSerializer()
		' The serializer writes JSON numbers with a '.' decimal point, for example [51.5,-0.12].
		Dim scoords As String = jss.Serialize(points)
		Me.GoogleMap.RunScript("DrawPolygon", id, scoords, text, strokecolour, strokeopacity, strokeweight, fillcolour, fillopacity)
	End Sub

	Public Sub DrawPolyLine(ByVal id As Integer, ByVal points As Double(), ByVal text As String, ByVal colour As String, ByVal opacity As Double, ByVal weight As Integer)
		Dim jss = New System.Web.Script.Serialization.JavaScriptSerializer()
		Dim scoords As String = jss.Serialize(points)
		Me.GoogleMap.RunScript("DrawPolygon", id, scoords, text, colour, opacity, weight)
	End Sub

	Public Function Overlay(ByVal id As Integer, ByVal visible As String) As Object
		GoogleMap.RunScript("Overlay", id, visible)
		' The result is always True whatever the script does, while exceptions from RunScript
		' propagate.
		Return True
	End Function

    Public Sub ShowFlight(ByVal latitude1 As Double, ByVal longitude1 As Double, ByVal latitude2 As Double, ByVal longitude2 As Double)

        ' The file name is appended without a separator, so this relies on ApplicationPath ending
        ' with one.
        Dim dest As String = ApplicationPath_.ApplicationPath() & "FlightPath.htm"
        If Not My.Computer.FileSystem.FileExists(dest) Then
            Throw New InvalidOperationException($"{dest} not found. Please re-install GeodesiX")
        End If

        ' For (51.5, -0.12, 40.7, -74), the result is
        ' FlightPath.htm?lat1=51.5&lon1=-0.12&lat2=40.7&lon2=-74.
        dest = $"{dest}?lat1={latitude1.ToString(System.Globalization.CultureInfo.InvariantCulture)}"
        dest = $"{dest}&lon1={longitude1.ToString(System.Globalization.CultureInfo.InvariantCulture)}"
        dest = $"{dest}&lat2={latitude2.ToString(System.Globalization.CultureInfo.InvariantCulture)}"
        dest = $"{dest}&lon2={longitude2.ToString(System.Globalization.CultureInfo.InvariantCulture)}"

        Utilities.CustomLog.Logger.Debug("ShowFlight {0}", dest)
        GoogleMap.NavigateMap(dest, "flight")

    End Sub

    Public Sub ShowLocation(ByVal location As String)

        ' Showing the toolbar also hides the URL bar, through the MenuVisible setter.
        MenuVisible = True
		' The search box shows the text as given, before any plus-code conversion.
		txtFind.Text = location
		' A valid Open Location Code is replaced by the centre of its decoded area, with latitude
		' and longitude joined by LISTSEP; any other text passes through unchanged.
		If Google.OpenLocationCode.OpenLocationCode.IsValid(location) Then
			Dim o = Google.OpenLocationCode.OpenLocationCode.Decode(location)
			location = $"{o.CenterLatitude}{Utilities.Constants.LISTSEP}{o.CenterLongitude}"
		End If
		Dim dest As String = Utilities.ApplicationPath_.ApplicationPath() & "Geocoder.htm"
		If Not My.Computer.FileSystem.FileExists(dest) Then
            Throw New InvalidOperationException($"{dest} not found. Please re-install GeodesiX")
        End If

		' An empty location opens the page with no query; otherwise the text goes through
		' InvariantCoordinates first.
		If location <> "" Then dest = $"{dest}?q={Coordinates_.InvariantCoordinates(location)}"

        Utilities.CustomLog.Logger.Debug("ShowLocation {0}", dest)
        GoogleMap.NavigateMap(dest, "geocoder")

    End Sub

    Public Sub ShowRoute(ByVal origin As String, ByVal destination As String, ByVal mode As String)

        MenuVisible = True
        Dim dest As String = ApplicationPath_.ApplicationPath() & "Directions.htm"
        If Not My.Computer.FileSystem.FileExists(dest) Then
            Throw New InvalidOperationException($"{dest} not found. Please re-install GeodesiX")
        End If

        dest = $"{dest}?origin={origin.ToString(System.Globalization.CultureInfo.InvariantCulture)}"
        dest = $"{dest}&destination={destination.ToString(System.Globalization.CultureInfo.InvariantCulture)}"
        ' Origin, destination and mode become query parameters of Directions.htm, and the page is
        ' loaded under the name "route".
        dest = $"{dest}&mode={mode}"

        Utilities.CustomLog.Logger.Debug("DrawRoute {0}", dest)
        GoogleMap.NavigateMap(dest, "route")

    End Sub

    Private Sub Map_ADXAfterTaskPaneShow(ByVal sender As System.Object, ByVal e As AddinExpress.XL.ADXAfterTaskPaneShowEventArgs) Handles Me.ADXAfterTaskPaneShow

    End Sub

    Private Sub Map_ADXAfterTaskPaneHide(ByVal sender As Object, ByVal e As AddinExpress.XL.ADXAfterTaskPaneHideEventArgs) Handles Me.ADXAfterTaskPaneHide

    End Sub

    ''' <summary>
    ''' The pane's own close button and btnClose share CloseMe, so both record the hidden state.
    ''' </summary>
    Private Sub Map_ADXCloseButtonClick(ByVal sender As Object, ByVal e As AddinExpress.XL.ADXCloseButtonClickEventArgs) Handles Me.ADXCloseButtonClick

        CloseMe()

	End Sub

	Friend Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click

		CloseMe()

	End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click

        Try
            ' From https://stackoverflow.com/questions/1688501/c-sharp-screen-capture-of-a-control
            Dim bmp As New Bitmap(GoogleMap.Bounds.Width, GoogleMap.Bounds.Height)
            Dim gfx As Graphics = Graphics.FromImage(bmp)
            Dim pnt As Point = GoogleMap.PointToScreen(New Point(GoogleMap.Left, GoogleMap.Top))
            gfx.CopyFromScreen(pnt.X, pnt.Y - 25, 0, 0, GoogleMap.Bounds.Size, CopyPixelOperation.SourceCopy)
            ' The Graphics object is released before the bitmap is handed to the clipboard.
            gfx.Dispose()
            Clipboard.SetImage(bmp)
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try

	End Sub

	Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click

		Try
			SubmitQuery(txtFind.Text)
		Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click

		Try
			' The first click opens the help form; once HelpForm is set, later clicks open
			' UIOptions instead.
			If HelpForm Is Nothing Then
				ShowMapHelp()
			Else
            Dim o = New UIOptions(Me)
            o.Show()
			End If
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnHybrid_Click(sender As Object, e As EventArgs) Handles btnHybrid.Click

		Try
			' Map styles are passed to MapStyle by name; the five style buttons differ only in
			' this string.
			GoogleMap.MapStyle("hybrid")
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnMinimal_Click(sender As Object, e As EventArgs) Handles btnMinimal.Click

		Try
			GoogleMap.MapStyle("minimal")
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Friend Sub btnQuadrants_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuadrants.Click

		Try
            If QuadrantsForm Is Nothing Then

                Dim GeodesiXEXL = CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, GeodesiXEXL)
                ' Item 0 of TaskPanesManager is treated as this pane's entry, both here and in
                ' QuadrantChosen.
                Dim excelTaskPane = GeodesiXEXL.TaskPanesManager.Items(0).TaskPaneInstance
                Dim position As String = GeodesiXEXL.TaskPanesManager.Items(0).Position.ToString()
                ' Keeps the text after the last dot; an enum name such as "Right" has none, so
                ' LastIndexOf gives -1 and Substring(0) keeps the whole word.
                position = position.Substring(position.LastIndexOf(".") + 1)

                QuadrantsForm = New UIQuadrantSelector(position)
                Dim p As Point = excelTaskPane.Location
                Dim p2 As Rectangle = Me.Bounds
                ' With the pane at (100,200), Me 400 wide, the selector 150 wide and the button 24
                ' by 25, this gives X = 100+400-(150+24)-4 = 322 and Y = 200+25-2 = 223.
                p.Y = p.Y + btnQuadrants.Height - 2
                p.X = p.X + p2.Width - (QuadrantsForm.Width + btnQuadrants.Width) - 4
                QuadrantsForm.Left = p.X
                QuadrantsForm.Top = p.Y
                ' Manual start position makes Show honour the Left and Top set above.
                QuadrantsForm.StartPosition = FormStartPosition.Manual
                ' The selector's Chosen event goes to QuadrantChosen, which moves the pane and
                ' closes the selector.
                AddHandler QuadrantsForm.Chosen, AddressOf QuadrantChosen
                QuadrantsForm.Show()
            Else
                ' A click while the selector is open closes it and forgets it.
                QuadrantsForm.Close()
                QuadrantsForm = Nothing
			End If
		Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
		Try
			' Refresh re-renders whatever the sheet combo currently has selected.
			SheetChanged()
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnRoadmap_Click(sender As Object, e As EventArgs) Handles btnRoadmap.Click

		Try
			GoogleMap.MapStyle("roadmap")
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnSatellite_Click(sender As Object, e As EventArgs) Handles btnSatellite.Click

		Try
			GoogleMap.MapStyle("satellite")
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnTerrain_Click(sender As Object, e As EventArgs) Handles btnTerrain.Click

		Try
			GoogleMap.MapStyle("terrain")
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnURL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnURL.Click

		' Toggles the address strip directly rather than through AddressBarVisible, then sets the
		' toolbar to the opposite, so one of the two is shown.
		GoogleMap.AddressToolStrip.Visible = Not GoogleMap.AddressToolStrip.Visible
		MapToolstrip.Visible = Not GoogleMap.AddressToolStrip.Visible

	End Sub

	Private Sub btnZoomIn_Click(sender As Object, e As EventArgs) Handles btnZoomIn.Click

		Try
			GoogleMap.ChangeZoom(1)
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

	Private Sub btnZoomOut_Click(sender As Object, e As EventArgs) Handles btnZoomOut.Click

		Try
			GoogleMap.ChangeZoom(-1)
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

    Private Sub CloseMe()

        Try
			' The hidden state is saved to settings before the pane is hidden; the pane is not
			' disposed.
			My.Settings.MapPaneState = "hidden"
			My.Settings.Save()
			Me.Visible = False
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try

    End Sub

	Private Sub cmbSheets_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSheets.DropDown

		' From https://stackoverflow.com/questions/32885164/add-and-expand-tooltips-for-combobox-items-when-dropped-down

		Dim objWorkbook As Object = Nothing
		Dim sheetNames As New List(Of String)
		Dim maxWidth As Integer = 0
		Dim thisWidth As Integer

		Try
			Dim objExcel = Me.GeodesiXEXL.Excel
			sheetNames.Clear()

			' The blank entry sorts first under OrderBy, and choosing it makes SheetChanged show
			' the default geocoder.
			sheetNames.Add("") ' A blank entry to clear the selected item from the combobox

			' With no active workbook, the list is left as it was and the combo keeps its old
			' items.
			If objExcel.ActiveWorkbook Is Nothing Then Exit Sub

			objWorkbook = objExcel.ActiveWorkbook
			Dim objWorksheet As Object
			For i As Integer = 1 To objWorkbook.Worksheets.Count
				objWorksheet = objWorkbook.Worksheets(i)
				' -1 is Excel's xlSheetVisible, so hidden sheets are left out; each worksheet's
				' COM reference is released as soon as it has been read.
				If objWorksheet.Visible = -1 Then sheetNames.Add(objWorksheet.Name.ToString)
				Runtime.InteropServices.Marshal.ReleaseComObject(objWorksheet)
			Next

			cmbSheets.Items.Clear()
			Using g As Graphics = Me.CreateGraphics()
				For Each s In sheetNames.OrderBy(Function(q) q)
					thisWidth = CInt(g.MeasureString(s, cmbSheets.Font).Width)
					If (thisWidth > maxWidth) Then
						maxWidth = thisWidth
					End If

					cmbSheets.Items.Add(s)
				Next

			End Using

			' The combo is widened to fit the widest name plus 20 pixels, so a widest name of 130
			' gives 150.
			cmbSheets.Width = maxWidth + 20

		Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		Finally
			If objWorkbook IsNot Nothing Then
				Runtime.InteropServices.Marshal.ReleaseComObject(objWorkbook)
			End If
		End Try

	End Sub

	Private Sub cmbSheets_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSheets.DropDownClosed

		' Closing the dropdown re-renders even when the selection did not change.
		SheetChanged()

	End Sub

	Private Sub GoogleMapClickedOnMap(ByVal coordinates As String) Handles GoogleMap.ClickedOnMap

		Try
			' Value will be in LISTSEP delimited WGS84 string like "38.0,21.0"
			Dim sx = coordinates.Split(","c)
			' Parsed with the invariant culture but printed with the current one, so "38.5,21.25"
			' becomes "38,5" and "21,25" joined by LISTSEP in a comma-decimal locale.
			Dim slat = Double.Parse(sx(0), Globalization.CultureInfo.InvariantCulture).ToString()
			Dim slon = Double.Parse(sx(1), Globalization.CultureInfo.InvariantCulture).ToString()

			Dim sLocation = $"{slat}{Utilities.Constants.LISTSEP}{slon}"

			ClickLocation = sLocation
			txtFind.Text = sLocation
		Catch ex As Exception
			HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
		End Try

	End Sub

    Private Sub GoogleMap_Navigated() Handles GoogleMap.Navigated

        Try

            ' Every navigation clears the sheet box text, and the toolbar is forced visible only
            ' when the page is geocoder.htm.
            cmbSheets.Text = ""
            If ContainsInvariant(GoogleMap.URL, "geocoder.htm") Then MenuVisible = True

        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try

    End Sub

    Private Sub GoogleMapVertices(ByVal count As Integer) Handles GoogleMap.Vertices

    End Sub

    Private Sub Map_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter anywhere on the pane runs the search as if Find were clicked.
        If e.KeyCode = Keys.Return Then btnFind_Click(Me, Nothing)
    End Sub

    Private Sub Map_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The runtime check keeps the designer from loading the map.
        If System.ComponentModel.LicenseManager.UsageMode = System.ComponentModel.LicenseUsageMode.Runtime Then
            ShowDefaultGeocoder()
        End If
    End Sub

    Private Sub txtFind_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFind.KeyUp

        Try
            If e.KeyCode = Keys.Return Then SubmitQuery(txtFind.Text)
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try

    End Sub

    Private Sub ZoomChanged(ByVal zoom As Integer) Handles GoogleMap.ZoomChanged
        ' The zoom box mirrors the zoom level reported by the map.
        txtZoom.Text = zoom.ToString()
    End Sub

	Public Property AddressBarVisible() As Boolean
		Get
			Return Me.GoogleMap.AddressBar
		End Get

		' Flick between the URL bar and the menu bar

		Set(ByVal value As Boolean)
			' The guard ends the recursion between the two setters: MenuVisible True sets
			' AddressBarVisible False, which sets MenuVisible True again, and that call is now a
			' no-op.
			If Me.GoogleMap.AddressBar <> value Then
				Me.GoogleMap.AddressBar = value
				Me.MenuVisible = Not value
			End If
		End Set

	End Property

    Public Function HelpState(ByVal show As String) As String

        Dim response As String = ""

        ' Option Compare Text makes these cases match regardless of case, so "TRUE" opens the
        ' form; any other value returns "True" or "False", and the two commands return "".
        Select Case show
            Case "true"
                If HelpForm Is Nothing Then ShowMapHelp()
            Case "false"
                If HelpForm IsNot Nothing Then HelpForm.Close()
                ' Cleared even when no form was open.
                HelpForm = Nothing
            Case Else
                response = CStr(HelpForm IsNot Nothing)
        End Select

        Return response

    End Function

    Public Property Language() As String
		Get
			Return Me.GoogleMap.Language
		End Get

		Set(ByVal value As String)
			Me.GoogleMap.Language = value
		End Set
	End Property

	Public Property MenuVisible() As Boolean
		Get
			Return Me.MapToolstrip.Visible
		End Get

        ' Flick between the URL bar and the menu bar

        Set(ByVal value As Boolean)
			' Hiding the toolbar leaves the address bar as it is; showing the toolbar hides the
			' address bar.
			If Me.MapToolstrip.Visible <> value Then
				If value Then
					' Make sure that the URL bar is not visible
					Me.MapToolstrip.Visible = True
					AddressBarVisible = False
				Else
					Me.MapToolstrip.Visible = False
				End If
			End If
		End Set
	End Property

    Public Sub Navigate(ByVal address As String)

        ' The toolbar is hidden before navigating to an arbitrary address; NavigateURL does the
        ' same.
        MenuVisible = False
		GoogleMap.Navigate(address)

	End Sub

    Public Sub NavigateURL(ByVal address As String)

        MenuVisible = False
		GoogleMap.NavigateURL(address)

    End Sub

    Private Sub QuadrantChosen(chosen As String)

        ' An unrecognised value leaves the position unchanged, but the selector is still closed.
        Select Case chosen
            Case "Top"
                GeodesiXEXL.TaskPanesManager.Items(0).Position = AddinExpress.XL.ADXExcelTaskPanePosition.Top
            Case "Right"
                GeodesiXEXL.TaskPanesManager.Items(0).Position = AddinExpress.XL.ADXExcelTaskPanePosition.Right
            Case "Bottom"
                GeodesiXEXL.TaskPanesManager.Items(0).Position = AddinExpress.XL.ADXExcelTaskPanePosition.Bottom
            Case "Left"
                GeodesiXEXL.TaskPanesManager.Items(0).Position = AddinExpress.XL.ADXExcelTaskPanePosition.Left
        End Select

        ' The handler is removed before Close, so the closed form holds no reference back to this
        ' pane.
        RemoveHandler QuadrantsForm.Chosen, AddressOf QuadrantChosen
        QuadrantsForm.Close()
        QuadrantsForm = Nothing

    End Sub

    Public Property RegionBias() As String
		Get
			Return Me.GoogleMap.RegionBias
		End Get

        Set(ByVal value As String)
			Me.GoogleMap.RegionBias = value
		End Set
	End Property

	Private Sub SheetChanged()


		Dim oExcelSheet As Object = Nothing

		Try
			' Get the worksheet chosen 
			Dim sName As String = ""
			' When nothing is selected, sName is Nothing, which VB's = treats as equal to "", so
			' the default geocoder is shown.
			sName = CType(Me.cmbSheets?.SelectedItem, String)
			If sName = "" Then
				Me.ShowDefaultGeocoder()
			Else
				Dim ox = Me.GeodesiXEXL.Excel
				' The sheet is looked up here first, so a bad name fails into the generic handler;
				' this reference is released in Finally, and ShowSheet does its own lookup.
				oExcelSheet = ox.Worksheets(sName)

				ShowSheet(ox, sName)

			End If

		Catch ex As Utilities.GeodesixException_.GeodesixException
			' A GeodesixException is shown as an information box, and every other exception goes
			' to HandleError.
			Utilities.Msgs_.ShowBox(ex.Message, "Something needs fixing", MessageBoxButtons.OK, MessageBoxIcon.Information)
		Catch ex As Exception
			Utilities.ErrorHandling_.HandleError("Loading Geodesix", ex)
		Finally
			If oExcelSheet IsNot Nothing Then
				Runtime.InteropServices.Marshal.ReleaseComObject(oExcelSheet)
			End If
		End Try

	End Sub

	Public Sub ShowDefaultGeocoder()

		' Ensure the map menu bar is visible
		MenuVisible = True
		GoogleMap.ShowDefaultGeocoder()

	End Sub

    Public ReadOnly Property Showing As String
        Get
            Return Me.GoogleMap.Showing
        End Get
    End Property

    Public Sub ShowMapHelp()

		' The help form is placed 10 pixels right of and 10 pixels above the map's top-left corner
		' in screen coordinates.
		Dim mappoint = Me.GoogleMap.PointToScreen(New Point(Me.GoogleMap.Left, Me.GoogleMap.Top))
		HelpForm = New UIMapHelp()
		HelpForm.Show()
		HelpForm.Left = mappoint.X + 10
		HelpForm.Top = mappoint.Y - 10

	End Sub

	Public Sub SubmitQuery(query As String)

        Utilities.CustomLog.Logger.Debug("SubmitQuery {0}", query)
		' This comparison ignores case under Option Compare Text, and the geocoder page is loaded
		' first when another page is showing, so submitQuery runs in that page.
		If Me.Showing <> "geocoder" Then
			ShowDefaultGeocoder()
		End If

        Me.GoogleMap.RunScript("submitQuery", query)

    End Sub

    Public ReadOnly Property URL As String
		Get
			Return Me.GoogleMap.URL
		End Get
    End Property

    Public Sub ZoomToContent()

        ' The ZoomToContent script runs in whatever page is currently loaded.
        Me.GoogleMap.RunScript("ZoomToContent")

    End Sub

End Class
