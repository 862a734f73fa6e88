' Provides Excel worksheet functions for an add-in module: colour text, geocoding and travel
' lookups, map task-pane control, great-circle distances, plus codes, regex extraction and a
' travelling-salesman visit order. Geocode and Travel first look in the per-workbook cache from
' Geodesics.Cache.WorkbookCache. They fall back to an RTD subscription, after requesting the
' query, only when no completed query is cached. Geodesix sorts requests into three Select Case
' passes and keeps the previous call's arguments in shared fields, so an identical call within a
' second returns the remembered result. Most functions catch exceptions and return the message as
' cell text. Option Compare Text makes string comparisons with = and Select Case in this file
' case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Runtime
Imports System.Drawing
Imports AddinExpress.XL
Imports Utilities
Imports Utilities.CustomLog
Imports System.Globalization.CultureInfo
Imports System.Globalization.NumberStyles

Imports System.Text.RegularExpressions

Imports AddinExpress.MSO

''' <summary>
''' GUID and ProgId identify the class for COM registration, and AutoDual exposes a dual class
''' interface, which lets Excel call the public functions as worksheet functions.
''' </summary>
<Guid("6dddddc4-b6e2-448b-8028-d158b1006783")>
<ProgId("GeodesiX.UDF")>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class GeodesixUDF
    Inherits AddinExpress.MSO.ADXExcelAddinModule

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Hands both arguments to FormatColour_, so the result and any exception come entirely from
    ''' that helper.
    ''' </summary>
    Public Function Colour(hex As String, format As String) As String
        Return FormatColour_.FormatColour(hex, format)
    End Function

    ''' <summary>
    ''' Returns either a cached geocoding answer, a field name or count, or a value from the
    ''' GeodesiX.RTD server. Errors come back as the exception message rather than an Excel error.
    ''' </summary>
    Public Function Geocode(request As String, Optional location As String = "") As Object
        Dim result As Object = ""

        ' Checked before the workbook cache is touched, so "version" works even when that lookup
        ' would fail. Option Compare Text also makes this match "Version" before the ToLower
        ' below.
        If request = "version" Then
            Dim assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Return assembly.FullName + " at " + assembly.CodeBase

        End If

        Try
            ' The cache is fetched for the currently active workbook on every call. An exception
            ' here is caught below and its message is returned.
            Dim workbook = Geodesics.Cache.WorkbookCache(Excel, Excel.ActiveWorkBook)
            request = request.ToLower

            Select Case request
                Case "field"
                    Dim geofields = workbook.GeoFields
                    Dim fieldcount As Integer = geofields.Count
                    Dim index As Integer
                    ' With 5 fields, "3" returns geofields(3), while "7" matches no branch and
                    ' leaves result "". "0" or "-2" give the greater-than-zero message, "abc"
                    ' gives the numeric message, and a blank location leaves "".
                    If Int32.TryParse(location, index) Then
                        If index < 1 Then
                            result = "#Field number must be greater than zero#"
                        ElseIf index <= fieldcount Then
                            result = geofields(index)
                        End If
                    ElseIf location <> "" Then
                        result = "#Field number must be numeric#"
                    End If
                Case "fields"
                    result = workbook.GeoFields.Count
                Case Else
                    ' Geocoding needs both a request and a location. If either is blank the cache
                    ' is not queried.
                    If request = "" OrElse location = "" Then
                        result = ""
                    Else
                        Dim query As Geodesics.GeoQuery = Nothing
                        ' AndAlso ensures Completed is read only when TryGetQuery has supplied a
                        ' query.
                        If workbook.TryGetQuery(location, query) AndAlso query.Completed Then
                            result = Geocoded_.Geocoded(query, request, location)
                        Else
                            'work-around for stuck RTD results
                            query = workbook.GeoQuery(location, My.Settings.Timeout)
                            ' The query is requested from the cache with the configured timeout
                            ' before the RTD call. The RTD call links the cell to the GeodesiX.RTD
                            ' server under the topic "geocode", and its value is converted to
                            ' text.
                            result = Excel.WorksheetFunction.RTD("GeodesiX.RTD", , "geocode", request, location).ToString
                        End If
                    End If
            End Select

            ' geofields(index) can yield Nothing. Normalising it to "" keeps result.ToString in
            ' the trace call from failing and leaves the cell blank.
            If result Is Nothing Then
                result = ""
            End If

            CustomLog.Logger.Trace("Geocode({0},{1})={2}", request, location, Utilities.TextSample_.TextSample(result.ToString))

        Catch ex As Exception
            CustomLog.Logger.Error("Geocode({0},{1}) failed {2}", request, location, ex.Message)
            ' The exception message becomes the cell's value, so the worksheet shows text instead
            ' of an error code.
            result = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' These shared fields hold the request and arguments of the last Geodesix call that got past
    ''' the first two dispatch passes. Because they are Shared, every instance of the class compares
    ''' against the same values.
    ''' </summary>
    Private Shared prequest As Object = ""
    Private Shared parg1 As Object = ""
    Private Shared parg2 As Object = ""
    Private Shared parg3 As Object = ""
    Private Shared parg4 As Object = ""
    Private Shared parg5 As Object = ""
    Private Shared parg6 As Object = ""
    Private Shared parg7 As Object = ""
    Private Shared parg8 As Object = ""
    Private Shared parg9 As Object = ""
    Private Shared parg10 As Object = ""
    ''' <summary>
    ''' The value Geodesix returned last time; duplicate calls return it without running the request
    ''' again.
    ''' </summary>
    Private Shared lastresult As Object = ""
    ''' <summary>
    ''' Time of the previous call in DateTime ticks (100 ns units). It is refreshed on each
    ''' duplicate hit, so a run of identical calls each under a second apart keeps returning
    ''' lastresult.
    ''' </summary>
    Private Shared LastCallTicks As Long = 0

    ''' <summary>
    ''' Accepts one request word and up to ten arguments. Every argument is resolved through
    ''' ExcelFunctions.GetValue and the request is lowercased before three Select Case passes run.
    ''' The first pass handles requests that need no map. The second handles map queries that must
    ''' never be deduplicated. The third pass runs only after the duplicate check.
    ''' </summary>
    Public Function Geodesix(request As Object,
                             Optional arg1 As Object = "",
                             Optional arg2 As Object = "",
                             Optional arg3 As Object = "",
                             Optional arg4 As Object = "",
                             Optional arg5 As Object = "",
                             Optional arg6 As Object = "",
                             Optional arg7 As Object = "",
                             Optional arg8 As Object = "",
                             Optional arg9 As Object = "",
                             Optional arg10 As Object = ""
                             ) As Object
        Dim result As Object = ""
        Dim r As String = ""
        Dim a1 As Object = ""
        Dim a2 As Object = ""
        Dim a3 As Object = ""
        Dim a4 As Object = ""
        Dim a5 As Object = ""

        Try
            r = ExcelFunctions.GetValue(request).ToString.ToLower
            a1 = ExcelFunctions.GetValue(arg1)
            a2 = ExcelFunctions.GetValue(arg2)
            a3 = ExcelFunctions.GetValue(arg3)
            a4 = ExcelFunctions.GetValue(arg4)
            a5 = ExcelFunctions.GetValue(arg5)
            Dim a6 = ExcelFunctions.GetValue(arg6)
            Dim a7 = ExcelFunctions.GetValue(arg7)
            Dim a8 = ExcelFunctions.GetValue(arg8)
            Dim a9 = ExcelFunctions.GetValue(arg9)
            Dim a10 = ExcelFunctions.GetValue(arg10)


            ' The running add-in module is cast to GeodesiXEXL to reach the task-pane settings. A
            ' failed cast lands in the Catch block like any other error.
            Dim handler = CType(ADXAddinModule.CurrentInstance, GeodesiXEXL)
            Dim mp As Map

            ' "regextimeout" and "taskpane" return here without needing the map. Every other
            ' request needs the map task pane and returns "" while no Map instance exists.
            Select Case r

                Case "regextimeout"
                    ' For example, a1 = 50 gives 50 × 10,000 = 500,000 ticks, that is 50 ms. The
                    ' tick count, not the milliseconds, is returned. The value goes into the
                    ' instance field that Regex reads.
                    Dim timeoutTicks& = CLng(a1) * TimeSpan.TicksPerMillisecond
                    _RegexTimeout = New TimeSpan(timeoutTicks)
                    Return timeoutTicks

                Case "taskpane"
                    ' Validate_ checks a1 against the listed values, and a blank is allowed so the
                    ' call can just read the state.
                    Validate_.Validate("visible", a1, "", "true", "false")
                    Select Case a1.ToString.ToLower
                        Case "false"
                            handler.TaskPaneVisible = False
                            result = "false"
                        Case "true"
                            handler.TaskPaneVisible = True
                            result = "true"
                    End Select
                    ' The returned text compares the saved MapPaneState setting with "visible";
                    ' the local result set above is not what is returned.
                    Return (My.Settings.MapPaneState = "visible").ToString.ToLower

                Case Else
                    ' TaskPaneInstance is cast to Map. Until the pane has been created this yields
                    ' Nothing and the function returns "".
                    mp = CType(handler.MapTaskPane.TaskPaneInstance, Map)
                    If mp Is Nothing Then
                        Return ""
                    End If

            End Select


            ' These requests return before the duplicate check, so repeated identical calls always
            ' reach the map and its current state.
            Select Case r


                Case "addressbar"
                    ' A Boolean straight from a cell is assigned as is. Text is validated, and a
                    ' blank leaves the setting unchanged, so the call only reports the current
                    ' value.
                    If TypeOf a1 Is Boolean Then
                        mp.AddressBarVisible = a1
                    Else
                        a1 = a1.ToString
                        Validate_.Validate("argument", a1, "", "true", "false")
                        If a1 <> "" Then
                            mp.AddressBarVisible = a1
                        End If
                    End If
                    result = mp.AddressBarVisible
                    Return result

                Case "clicked"
                    result = mp.ClickLocation
                    Return result

                Case "showing"
                    result = mp.Showing.ToLower
                    Return result

                Case "url"
                    result = mp.URL
                    Return result

                ' r was lowercased, but Option Compare Text makes this label match "zoomtocontent"
                ' anyway. result is still "", so the cell shows blank.
                Case "ZoomToContent"
                    mp.ZoomToContent()
                    Return result

            End Select

            'exclude duplicates (can occur because of format quirks in Excel)
            Dim ticks = Date.Now.Ticks
            ' An identical request and all ten arguments within one second are treated as a
            ' repeat. For example, a tick gap of 5,000,000 is 0.5 s and returns lastresult, while
            ' 12,000,000 is 1.2 s and runs again. The `/` operator gives a Double, so fractions of
            ' a second count.
            If AreEqual_.AreEqual(r, prequest) AndAlso
                    AreEqual_.AreEqual(a1, parg1) AndAlso
                    AreEqual_.AreEqual(a2, parg2) AndAlso
                    AreEqual_.AreEqual(a3, parg3) AndAlso
                    AreEqual_.AreEqual(a4, parg4) AndAlso
                    AreEqual_.AreEqual(a5, parg5) AndAlso
                    AreEqual_.AreEqual(a6, parg6) AndAlso
                    AreEqual_.AreEqual(a7, parg7) AndAlso
                    AreEqual_.AreEqual(a8, parg8) AndAlso
                    AreEqual_.AreEqual(a9, parg9) AndAlso
                    AreEqual_.AreEqual(a10, parg10) AndAlso
                    (ticks - LastCallTicks) / TimeSpan.TicksPerSecond < 1 Then
                ' Refreshing the timestamp on a hit makes the one-second window slide with each
                ' repeat.
                LastCallTicks = ticks
                Return lastresult
            End If

            ' The arguments are recorded before the request runs, so this call becomes the
            ' reference for the next duplicate check even if it then fails. The Catch block clears
            ' prequest for that case.
            LastCallTicks = ticks
            prequest = r
            parg1 = a1
            parg2 = a2
            parg3 = a3
            parg4 = a4
            parg5 = a5
            parg6 = a6
            parg7 = a7
            parg8 = a8
            parg9 = a9
            parg10 = a10

            ' Drawing and setting commands. A case that does not assign result returns "", and so
            ' does a request matching no case.
            Select Case r

                Case "default"
                    mp.ShowDefaultGeocoder()

                Case "drawcircle"
                    ' The numeric arguments are range-checked before DrawCircle. a5 is passed on
                    ' as text without a check, and the colours and the fill opacity are passed as
                    ' text.
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.Validate("latitude", a2, -180.0, 180.0)
                    Validate_.Validate("longitude", a3, -180.0, 180.0)
                    Validate_.Validate("radius", a4, 1.0, Double.MaxValue)
                    Validate_.ValidateColour("strokecolour", a6)
                    Validate_.Validate("strokeopacity", a7, 0.0, 1.0)
                    Validate_.Validate("lineweight", a8, 0, 100)
                    Validate_.ValidateColour("fillcolour", a9)
                    Validate_.Validate("fillopacity", a10, 0.0, 1.0)
                    mp.DrawCircle(a1, a2, a3, a4, a5.ToString, a6.ToString, a7, a8, a9.ToString, a10.ToString)

                Case "drawdirections"
                    ' SplitNumbers turns a2 into a flat array alternating latitude and longitude.
                    ' The loop checks each pair and labels it by position; for example, i = 4
                    ' gives "latitude(3)". An odd count makes points(i + 1) go out of range, and
                    ' that exception is returned as text by the Catch block.
                    Dim points = SplitNumbers_.SplitNumbers(a2.ToString)
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    For i = 0 To points.Length - 1 Step 2
                        Validate_.Validate("latitude(" + (((i / 2) + 1).ToString + ")"), points(i), -180.0, 180.0)
                        Validate_.Validate("longitude(" + (((i / 2) + 1).ToString + ")"), points(i + 1), -180.0, 180.0)
                    Next
                    Validate_.Validate("mode", a3, "walking", "driving", "bicycling")
                    Validate_.ValidateColour("strokecolour", a4)
                    Validate_.Validate("strokeopacity", a5, 0.0, 1.0)
                    Validate_.Validate("lineweight", a6, 0, 100)
                    Validate_.Validate("suppressInfowindows", a7, True, False) 'was marker title
                    Validate_.Validate("suppressMarkers", a8, True, False) 'was infowindow
                    mp.DrawDirections(a1, points, a3.ToString, a4.ToString, a5, a6, a7, a8)

                Case "drawinfowindow"
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.Validate("latitude", a2, -180.0, 180.0)
                    Validate_.Validate("longitude", a3, -180.0, 180.0)
                    mp.DrawInfoWindow(a1, a2, a3, a4.ToString)

                Case "drawkml"
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.ValidateColour("strokecolour", a4)
                    Validate_.Validate("strokeopacity", a5, 0.0, 1.0)
                    Validate_.Validate("lineweight", a6, 0, 100)
                    Validate_.ValidateColour("fillcolour", a7)
                    Validate_.Validate("fillopacity", a8, 0.0, 1.0)
                    mp.DrawKML(a1, a2.ToString, a3.ToString, a4.ToString, a5, a6, a7.ToString, a8)

                Case "drawlegend"
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.Validate("legend position", a3, "bottom_center", "bottom_left", "bottom_right", "left_bottom", "left_center", "left_top", "right_bottom", "right_center", "right_top", "top_center", "top_left", "top_right")
                    mp.DrawLegend(a1, a2.ToString, a3.ToString)

                Case "drawline"
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.Validate("latitude1", a2, -180.0, 180.0)
                    Validate_.Validate("longitude1", a3, -180.0, 180.0)
                    Validate_.Validate("latitude2", a4, -180.0, 180.0)
                    Validate_.Validate("longitude2", a5, -180.0, 180.0)
                    Validate_.ValidateColour("strokecolour", a7)
                    Validate_.Validate("strokeopacity", a8, 0.0, 1.0)
                    Validate_.Validate("lineweight", a9, 0, 100)
                    ' The two end points are packed in the same latitude, longitude, latitude,
                    ' longitude layout that SplitNumbers produces, so one DrawPolyLine call serves
                    ' both "drawline" and "drawpolyline".
                    Dim points() As Double = {CDbl(a2), CDbl(a3), CDbl(a4), CDbl(a5)}
                    mp.DrawPolyLine(a1, points, a6.ToString, a7.ToString, a8, a9)

                Case "drawmarker"
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.Validate("latitude1", a2, -180.0, 180.0)
                    Validate_.Validate("longitude1", a3, -180.0, 180.0)
                    mp.DrawMarker(a1, a2, a3, a4.ToString, a5.ToString)

                Case "drawpolygon"
                    Dim points = SplitNumbers_.SplitNumbers(a2.ToString)
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    For i = 0 To points.Length - 1 Step 2
                        Validate_.Validate("latitude(" + (((i / 2) + 1).ToString + ")"), points(i), -180.0, 180.0)
                        Validate_.Validate("longitude(" + (((i / 2) + 1).ToString + ")"), points(i + 1), -180.0, 180.0)
                    Next
                    Validate_.ValidateColour("strokecolour", a4)
                    Validate_.Validate("strokeopacity", a5, 0.0, 1.0)
                    Validate_.Validate("lineweight", a6, 0, 100)
                    Validate_.ValidateColour("fillcolour", a7)
                    Validate_.Validate("fillopacity", a8, 0.0, 1.0)
                    mp.DrawPolygon(a1, points, a3.ToString, a4.ToString, a5, a6, a7.ToString, a8)

                Case "drawpolyline"
                    Dim points = SplitNumbers_.SplitNumbers(a2.ToString)
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    For i = 0 To points.Length - 1 Step 2
                        Validate_.Validate("latitude(" + (((i / 2) + 1).ToString + ")"), points(i), -180.0, 180.0)
                        Validate_.Validate("longitude(" + (((i / 2) + 1).ToString + ")"), points(i + 1), -180.0, 180.0)
                    Next
                    Validate_.ValidateColour("strokecolour", a4)
                    Validate_.Validate("strokeopacity", a5, 0.0, 1.0)
                    Validate_.Validate("lineweight", a6, 0, 100)
                    mp.DrawPolyLine(a1, points, a3.ToString, a4.ToString, a5, a6)

                Case "help"
                    Validate_.Validate("argument", a1, "", "true", "false")
                    ' HelpState receives the validated text, with a blank meaning no change, and
                    ' its answer is lowercased.
                    result = mp.HelpState(a1.ToString).ToLower

                Case "language"
                    ' a1.Trim is a late-bound call on the Object. A blank or all-space argument
                    ' leaves the language unchanged, and the call just reads it.
                    If a1.Trim <> "" Then mp.Language = a1.ToString
                    result = mp.Language.ToLower

                Case "navigate"
                    mp.Navigate(a1.ToString)

                Case "overlay"
                    Validate_.Validate("ID", a1, 0, Int32.MaxValue)
                    Validate_.Validate("visible", a2, "", "true", "false")
                    result = mp.Overlay(a1, a2.ToString)

                Case "position"
                    Validate_.Validate("position", a1, "", "bottom", "left", "right", "top")
                    ' The first item of the task panes manager is the pane that gets moved. A
                    ' blank position leaves it where it is and only reports it.
                    Dim tpm = handler.TaskPanesManager.Items(0)
                    Select Case a1.ToString.Trim
                        Case ""
                            'do nothing
                        Case "bottom"
                            tpm.Position = ADXExcelTaskPanePosition.Bottom
                        Case "left"
                            tpm.Position = ADXExcelTaskPanePosition.Left
                        Case "right"
                            tpm.Position = ADXExcelTaskPanePosition.Right
                        Case "top"
                            tpm.Position = ADXExcelTaskPanePosition.Top
                    End Select
                    result = tpm.Position.ToString.ToLower

                Case "regionbias"
                    ' As with "language", a blank argument only reads the current region bias, and
                    ' the result is lowercased.
                    If a1.ToLower.Trim <> "" Then mp.RegionBias = a1.ToString
                    result = mp.RegionBias.ToLower

                Case "showlocation"
                    mp.ShowLocation(a1.ToString)

                Case "showsheet"
                    ' A blank sheet name leaves the map on its current sheet, and the call returns
                    ' that sheet.
                    If a1 <> "" Then mp.ShowSheet(Excel, a1.ToString)
                    result = mp.Sheet

                Case "taskpanemenu"
                    Validate_.Validate("visible", a1, "", "true", "false")
                    Select Case a1.ToString.ToLower
                        Case "false"
                            mp.MenuVisible = False
                        Case "true"
                            mp.MenuVisible = True
                    End Select
                    result = mp.MenuVisible.ToString.ToLower

            End Select

        Catch ex As Exception
            ' Clearing prequest stops the next identical call, for any nonblank request, from
            ' being mistaken for a repeat of this failed one. One mismatched field is enough, so
            ' the other stored arguments can stay.
            prequest = ""
            CustomLog.Logger.Error("Geodesix({0},{1},{2},{3},{4},{5}) failed {6}", r, a1, a2, a3, a4, a5, ex.Message)
            ' The full exception text, stack trace included, is returned after "! " so it is
            ' visible in the cell.
            result = "! " + ex.ToString()
        End Try

        ' Only results from the third pass, including error text, are remembered here. Early
        ' returns from the first two passes and from duplicate hits leave lastresult as it was.
        lastresult = result
        Return result

    End Function

    ''' <summary>
    ''' Takes two coordinate pairs as single values, such as the text returned by Geocode. The
    ''' placeholder texts "Fetching..." and "Nothing found" give "" while a lookup is pending.
    ''' Otherwise each value must parse through Coordinates_.TryParseCoordinates before the distance
    ''' is computed.
    ''' </summary>
    Public Function GreatCircleDistance2(latlon1 As Object, latlon2 As Object) As Object
        Dim c1 As String = "?"
        Dim c2 As String = "?"
        Try
            c1 = ExcelFunctions.GetValue(latlon1).ToString
            c2 = ExcelFunctions.GetValue(latlon2).ToString

            If c1 = "Fetching..." OrElse c1 = "Nothing found" Then
                Return "" 'avoid error when still fetching
            End If
            If c2 = "Fetching..." OrElse c2 = "Nothing found" Then
                Return "" 'avoid error when still fetching
            End If

            Dim lat1 As Double = 0R, lon1 As Double = 0R, lat2 As Double = 0R, lon2 As Double = 0R
            If Not Coordinates_.TryParseCoordinates(c1, lat1, lon1) Then
                Return String.Format("Invalid coordinates {0}", c1)
            ElseIf Not Coordinates_.TryParseCoordinates(c2, lat2, lon2) Then
                Return String.Format("Invalid coordinates {0}", c2)
            Else
                Return Geodesics.GreatCircleDistance_.GreatCircleDistance(lat1, lon1, lat2, lon2)
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("GreatCircleDistance({0},{1}) failed {2}", c1, c2, ex.Message)
            CustomLog.Logger.Error(msg)
            ' The raw exception message is returned as the cell value after logging.
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Accepts the four coordinates separately. A value already typed as Double is used directly,
    ''' and anything else goes through Double.TryParse with the current culture. The first argument
    ''' that fails decides the message returned.
    ''' </summary>
    Public Function GreatCircleDistance(latitude1 As Object, longitude1 As Object, latitude2 As Object, longitude2 As Object) As Object
        Try
            Dim lat1o As Object = ExcelFunctions.GetValue(latitude1)
            Dim lon1o As Object = ExcelFunctions.GetValue(longitude1)
            Dim lat2o As Object = ExcelFunctions.GetValue(latitude2)
            Dim lon2o As Object = ExcelFunctions.GetValue(longitude2)

            Dim lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double
            If TypeOf (lat1o) Is Double Then
                lat1 = lat1o
            ElseIf Not Double.TryParse(lat1o.ToString, lat1) Then
                Return String.Format("Invalid latitude1 '{0}'", lat1o)
            End If
            If TypeOf (lon1o) Is Double Then
                lon1 = lon1o
            ElseIf Not Double.TryParse(lon1o.ToString, lon1) Then
                Return String.Format("Invalid longitude1, '{0}'", lon1o)
            End If
            If TypeOf (lat2o) Is Double Then
                lat2 = lat2o
            ElseIf Not Double.TryParse(lat2o.ToString, lat2) Then
                Return String.Format("Invalid latitude2, '{0}'", lat2o)
            End If
            If TypeOf (lon2o) Is Double Then
                lon2 = lon2o
            ElseIf Not Double.TryParse(lon2o.ToString, lon2) Then
                Return String.Format("Invalid longitude2, '{0}'", lon2o)
            End If

            Return Geodesics.GreatCircleDistance_.GreatCircleDistance(lat1, lon1, lat2, lon2)

        Catch ex As Exception
            ' The log message formats the arguments as passed in, before they were resolved by
            ' GetValue.
            Dim msg As String = String.Format("GreatCircleDistance({0},{1},{2},{3}) failed {4}", latitude1, longitude1, latitude2, longitude2, ex.Message)
            CustomLog.Logger.Error(msg)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' HeatToColour_ maps val within min to max onto a colour, and each channel is written as two
    ''' uppercase hex digits. For example, R = 255, G = 128, B = 0 gives "FF8000".
    ''' </summary>
    Public Function Heat(val As Double, min As Double, max As Double, Optional reflect As Boolean = False) As String
        Dim c As Color = HeatToColour_.HeatToColour(val, min, max)
        Return String.Format("{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B)
    End Function

    ''' <summary>
    ''' A p1 of "latitude", "longitude" or "coordinates" decodes p2 as a plus code and returns the
    ''' centre of its area. Any other p1 is read as a latitude with p2 as the longitude, encoded at
    ''' the given code length, which defaults to 10.
    ''' </summary>
    Public Function PlusCode(p1 As String, Optional p2 As String = "", Optional length As Integer = 10) As String
        ' A pending "Fetching..." value in either argument returns "" instead of an error while a
        ' geocode result is still arriving.
        If String.IsNullOrWhiteSpace(p1) OrElse p1 = "Fetching..." Then Return ""
        If p2 = "Fetching..." Then Return ""

        Dim text As String = ""

        Try
            Select Case p1.ToLower

                Case "latitude"
                    Dim codearea As Google.OpenLocationCode.CodeArea = Google.OpenLocationCode.OpenLocationCode.Decode(p2)
                    text = codearea.CenterLatitude.ToString()

                Case "longitude"
                    Dim codearea As Google.OpenLocationCode.CodeArea = Google.OpenLocationCode.OpenLocationCode.Decode(p2)
                    text = codearea.CenterLongitude.ToString()

                Case "coordinates"
                    Dim codearea As Google.OpenLocationCode.CodeArea = Google.OpenLocationCode.OpenLocationCode.Decode(p2)
                    ' The centre latitude and longitude are joined with
                    ' Utilities.Constants.LISTSEP.
                    text = codearea.CenterLatitude.ToString + Utilities.Constants.LISTSEP & codearea.CenterLongitude

                ' These inputs give "" with no encoding attempt. A blank p1 has already returned
                ' at the top.
                Case "0", "", "Nothing found", "Fetching..."
                    'suppress results for Nothing found or Fetching...

                Case Else
                    Dim lat As Double, lon As Double
                    If Double.TryParse(p1, lat) AndAlso Double.TryParse(p2, lon) Then
                        ' Both values must parse with Double.TryParse, or the "Invalid
                        ' coordinates" text names p1.
                        text = New Google.OpenLocationCode.OpenLocationCode(lat, lon, length).Code.ToString
                    Else
                        text = String.Format("Invalid coordinates {0}", p1)
                    End If

            End Select

            CustomLog.Logger.Trace("PlusCode({0},{1},{2})={3}", p1, p2, length, text)

        Catch ex As Exception
            CustomLog.Logger.Error("PlusCode({0},{1},{2}) failed {3}", p1, p2, length, ex.Message)
            text = ex.Message
        End Try

        Return text

    End Function

    ''' <summary>
    ''' The default is 10 ms, since the TimeSpan arguments are days, hours, minutes, seconds and
    ''' milliseconds. A match that runs longer throws RegexMatchTimeoutException, and Regex returns
    ''' that as "!Regex error" text.
    ''' </summary>
    Private _RegexTimeout As TimeSpan = New TimeSpan(0, 0, 0, 0, 10)
    ''' <summary>
    ''' group selects which match to use and item selects the capture group within that match. For
    ''' example, text "a1 b2" with pattern "(\w)(\d)" gives two matches. Group 1, item 2 returns
    ''' "2", and group "matches" returns 2. Every outcome is returned as a value, and failures are
    ''' marked with a leading "!".
    ''' </summary>
    Public Function Regex(text As Object, pattern As Object, group As Object, item As Object) As Object
        Try
            Dim t = ExcelFunctions.GetValue(text).ToString
            If t Is Nothing Then
                Return "!Text to parse is missing"
            End If
            Dim p = ExcelFunctions.GetValue(pattern).ToString
            If p Is Nothing Then
                Return "!Regex pattern is missing"
            End If
            Dim g = ExcelFunctions.GetValue(group).ToString
            If g Is Nothing Then
                Return "!Group number is missing"
            End If
            Dim i = ExcelFunctions.GetValue(item).ToString
            If i Is Nothing Then
                Return "!Item number is missing"
            End If

            ' The pattern is compiled on every call, with the timeout set through "regextimeout".
            Dim rx As New Regex(p, RegexOptions.None, _RegexTimeout)
            Dim ms As MatchCollection = rx.Matches(t)
            If ms.Count = 0 Then
                Return "!No matches"
            ElseIf ms(0).Groups.Count < 2 Then 'always a full match with no groups
                Return "!Matched but no groups"
            Else

                Dim groupd As Double = 0
                If Double.TryParse(g, groupd) Then
                    ' CInt rounds to the nearest even integer on halves, so "1.5" selects match 2
                    ' and "2.5" also selects match 2.
                    Dim groupi As Integer = CInt(groupd)
                    If groupi < 0 Then
                        Return "!Group must be >= 0"
                    ElseIf groupi >= ms.Count Then
                        Return String.Format("!Group {0} >= matches {1}", groupi, ms.Count)
                    End If

                    Dim itemd As Double = 0
                    If Not Double.TryParse(i, itemd) Then
                        Return String.Format("Item number {0} is not numeric", i)
                    Else
                        Dim itemi As Integer = CInt(itemd)
                        ' Item 0 is the whole text of the selected match, and items 1 and up are
                        ' its capture groups.
                        If itemi >= ms(groupi).Groups.Count Then
                            Return String.Format("!Item {0} >= Group({1}).Items {2}", itemi, groupi, ms(groupi).Groups.Count)
                        Else
                            Return ms(groupi).Groups(itemi).Value
                        End If
                    End If

                ElseIf g.ToString.ToLower = "matches" Then
                    ' Gives the number of capture groups in the first match, excluding group 0.
                    Return ms(0).Groups.Count - 1
                Else
                    Return String.Format("!Invalid group {0}", g.ToString)
                End If

            End If

        Catch ex As Exception
            Return "!Regex error " + ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A blank mode defaults to "driving", and an unknown mode is returned as the mode followed by
    ''' "?" without any lookup. The cache is keyed by origin, destination and mode. A completed
    ''' query is formatted by Traveled_, and otherwise the value comes from RTD.
    ''' </summary>
    Public Function Travel(request As String, origin As String, destination As String, mode As String) As Object
        Dim workbook = ActiveWorkbook
        Dim result As Object = ""
        Dim query As Geodesics.TravelQuery = Nothing

        Try
            request = request.ToLower()
            mode = mode.ToLower
            Dim cache = Geodesics.Cache.WorkbookCache(Excel, Excel.ActiveWorkBook)
            Select Case mode
                Case "driving", "walking", "bicycling"
                    'proceed normally
                Case ""
                    mode = "driving"
                Case Else
                    result = mode + "?"
                    Return result
            End Select

            If cache.TryGetQuery(origin, destination, mode, query) AndAlso query.Completed Then
                result = Traveled_.Traveled(query, request, origin, destination, mode)
            Else
                'work-around for stuck RTD results
                query = cache.TravelQuery(origin, destination, mode, My.Settings.Timeout)
                ' The value comes from the GeodesiX.RTD server under the topic "directions" and is
                ' returned without conversion to text.
                result = Excel.WorksheetFunction.rtd("GeodesiX.RTD", , "directions", request, origin, destination, mode)
            End If

            CustomLog.Logger.Trace("Travel({0},{1},{2},{3})={4}", request, origin, destination, mode, result)

        Catch ex As Exception
            CustomLog.Logger.Error("Travel({0},{1},{2},{3}) failed {4}", request, origin, destination, mode, ex.Message)
            result = ex.Message
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Registers one named stop with the active worksheet's solver and returns the order the solver
    ''' currently assigns to that stop. The cache is fetched outside the Try, so a failure there is
    ''' not turned into text.
    ''' </summary>
    Public Function TravellingSalesman(namex As Object, latitudex As Object, longitudex As Object) As Object

        Dim name As String
        Dim row As Integer
        Dim column As Integer
        Dim latitude As Double
        Dim longitude As Double
        Dim latitudeo As Object
        Dim longitudeo As Object

        Dim order As Object = ""

        Dim workbook = ActiveWorkbook

        Dim cache = Geodesics.Cache.WorkbookCache(Excel, workbook)

        Try

            'Workaround for sorting issue
            Excel.Volatile(True)

            ' Stop names are lowercased, so names differing only in case share one entry.
            name = ExcelFunctions.GetValue(namex).ToString.ToLower

            latitudeo = ExcelFunctions.GetValue(latitudex)
            If TypeOf (latitudeo) Is Double Then
                latitude = latitudeo
            Else
                If latitudeo Is Nothing Then
                    Return "Missing latitude"
                ElseIf Not Double.TryParse(latitudeo.ToString, latitude) Then
                    Return "Invalid latitude " + latitudeo.ToString
                End If
            End If

            longitudeo = ExcelFunctions.GetValue(longitudex)
            If TypeOf (longitudeo) Is Double Then
                longitude = longitudeo
            Else
                If longitudeo Is Nothing Then
                    Return "Missing longitude"
                ElseIf Not Double.TryParse(longitudeo.ToString, longitude) Then
                    Return "Invalid longitude " + longitudeo.ToString
                End If
            End If

            ' Excel.Caller is the calling cell. Its row and column record where the stop's formula
            ' sits, and its worksheet name selects the solver.
            Dim caller = Excel.Caller
            Dim myworksheet = caller.Worksheet
            row = caller.Row
            column = caller.Column

            Dim tss = cache.TSS(myworksheet.name.ToString)
            Dim visit As Geodesics.TravellingSalesmanSolver.Visit
            ' A stop that is already known gets its coordinates and cell position overwritten
            ' instead of being added again.
            If tss.Cities.Contains(name) Then
                visit = tss.Cities(name)
                visit.lat = latitude
                visit.lon = longitude
                visit.row = row
                visit.column = column
            Else
                visit = tss.AddCity(name, row, column, latitude, longitude)
            End If
            order = visit.order

        Catch ex As Exception
            CustomLog.Logger.Error("TravellingSalesman('{0}','{1}','{2}') failed {3}", namex, latitudex, longitudex, ex.Message)
            order = ex.Message
        End Try

        Return order
    End Function

    ''' <summary>
    ''' Returns the best tour length the solver has found for the calling worksheet. Double.MaxValue
    ''' means none has been found, and that is shown as 0.
    ''' </summary>
    Public Function TravellingSalesmanDistance() As Double
        Dim workbook = ActiveWorkbook
        Dim cache = Geodesics.Cache.WorkbookCache(Excel, workbook)

        'Workaround for sorting issue
        Excel.Volatile(True)

        Dim myworksheet = Excel.Caller.Worksheet
        Dim soln = cache.TSS(myworksheet.name.ToString)

        If soln.ShortestDistance = Double.MaxValue Then
            Return 0
        Else
            Return soln.ShortestDistance
        End If
    End Function

    ''' <summary>
    ''' The COM registration hooks pass the type to Add-in Express so the module is registered with
    ''' Excel.
    ''' </summary>
    <ComRegisterFunction()>
    Public Shared Sub AddinRegister(t As Type)
        ADXExcelAddinModule.ADXExcelAddinRegister(t)
    End Sub

    <ComUnregisterFunction()>
    Public Shared Sub AddinUnregister(t As Type)
        ADXExcelAddinModule.ADXExcelAddinUnregister(t)
    End Sub

    Private Sub InitializeComponent()

    End Sub


    Public Sub New()
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Late-bound access to the host's active workbook.
    ''' </summary>
    Public ReadOnly Property ActiveWorkbook As Object
        Get
            Return Excel.ActiveWorkbook
        End Get
    End Property

    ''' <summary>
    ''' The host application as a late-bound Object. Every Excel call in this class goes through it.
    ''' </summary>
    Private ReadOnly Property Excel As Object
        Get
            Return Me.HostApplication
        End Get
    End Property

End Class
