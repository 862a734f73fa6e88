Imports System.Drawing
Imports System.IO
Imports GeodesiX
Imports Newtonsoft.Json.Linq
Imports Utilities.HeatToColour_

''' <summary>
''' The add-in's map pane, browser bar and XML import, clicked as a user would, on the UI thread;
''' the WebView2 stand-in records what the page was told.
''' </summary>
<Collection("ServiceURL")>
Public Class MapTests
    Implements IDisposable

    ''' <summary>
    ''' Runs before each test: reading Host.Excel starts the host if needed, and the pane is made
    ''' visible again, since a test such as CloseHidesThePaneAndSavesTheState leaves it hidden.
    ''' </summary>
    Public Sub New()
        Dim xl = Host.Excel
        Host.OnUI(Sub() Host.AddIn.TaskPaneVisible = True)
    End Sub

    ''' <summary>No formula is left to run again at the next calculation.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every worksheet of the workbook is cleared, not only the active one, so sheets made by
        ' the XML import lose their contents too.
        Host.OnUI(Sub()
            For Each sheet In Host.Excel.ActiveWorkbook.Worksheets
                sheet.Cells.Clear()
            Next
        End Sub)
    End Sub

    ''' <summary>
    ''' The add-in's own settings object. Tests change and put back Language, Region and
    ''' MapPaneState here, and the collection fixture restores every setting after the last test.
    ''' </summary>
    Private Shared ReadOnly Settings As Global.GeodesiX.My.MySettings = Global.GeodesiX.My.MySettings.Default

    ''' <summary>
    ''' The CType throws if the task pane instance is not a Map.
    ''' </summary>
    Private Shared Function Pane() As Map
        Return CType(Host.AddIn.MapTaskPane.TaskPaneInstance, Map)
    End Function

    Private Shared Function Browser() As Microsoft.Web.WebView2.WinForms.WebView2
        Return Host.AddIn.Browser
    End Function

    ''' <summary>The browser control with its URL and status bars.</summary>
    Private Shared Function Bar() As GoogleMap
        ' Single throws unless the pane has exactly one GoogleMap among its direct children;
        ' Toolbar below works the same way for the ToolStrip.
        Return Pane.Controls.OfType(Of GoogleMap)().Single
    End Function

    Private Shared Function Toolbar() As ToolStrip
        Return Pane.Controls.OfType(Of ToolStrip)().Single
    End Function

    ''' <summary>A map toolbar item, or a map style in its drop-down.</summary>
    Private Shared Function Item(name As String) As ToolStripItem
        ' Searches the toolbar's items together with the drop-down of its first item, where the
        ' map styles are. The first item must be a ToolStripDropDownItem, and Single throws if the
        ' name is missing or appears twice.
        Dim items = Toolbar.Items.Cast(Of ToolStripItem)()
        Return items.Concat(CType(items.First, ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)).Single(Function(i) i.Name = name)
    End Function

    Private Shared Function LastScript() As String
        ' Last throws if no script has been recorded yet.
        Return Browser.Scripts.Last
    End Function

    Private Shared Function Source() As String
        Return Browser.Source.AbsoluteUri
    End Function

    ''' <summary>The key as the text box's own control raises it.</summary>
    Private Shared Sub Press(box As ToolStripTextBox, key As Keys, up As Boolean)
        ' OnKeyDown and OnKeyUp are protected members of Control. Invoking them through reflection
        ' on the text box's hosted control raises its KeyDown or KeyUp handlers as a real key
        ' would, without needing focus or the message queue.
        GetType(Control).GetMethod(If(up, "OnKeyUp", "OnKeyDown"), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(box.Control, {New KeyEventArgs(key)})
    End Sub

    Private Shared Function OpenForm(Of T As Form)() As T
        ' SingleOrDefault returns Nothing when no form of that type is open and throws when more
        ' than one is.
        Return Application.OpenForms.OfType(Of T)().SingleOrDefault
    End Function

    <Fact>
    Public Sub ToolbarDrivesTheMap()
        Host.OnUI(Sub()
            ' Each style button sends its name in lower case, so btnSatellite gives
            ' SetMapStyle('satellite').
            For Each style In {"Hybrid", "Minimal", "Roadmap", "Satellite", "Terrain"}
                Item("btn" & style).PerformClick()
                Assert.Equal($"SetMapStyle('{style.ToLower}')", LastScript())
            Next
            Item("btnZoomIn").PerformClick()
            Assert.Equal("ChangeZoom(1)", LastScript())
            Item("btnZoomOut").PerformClick()
            Assert.Equal("ChangeZoom(-1)", LastScript())

            ' The find box keeps its width (Mono would lay it out at none).
            Assert.Equal(120, Item("txtFind").Bounds.Width)
            ' The find button and a Return key-up in the box both submit the box's current text.
            Item("txtFind").Text = "Paris, France"
            Item("btnFind").PerformClick()
            Assert.Equal("submitQuery('Paris, France')", LastScript())
            Item("txtFind").Text = "Rome, Italy"
            Press(CType(Item("txtFind"), ToolStripTextBox), Keys.Return, True)
            Assert.Equal("submitQuery('Rome, Italy')", LastScript())

            ' With no sheet chosen, refresh brings back the geocoder page.
            Pane.NavigateURL("www.example.com")
            Item("btnRefresh").PerformClick()
            ' Refresh must load the geocoder page and set Showing to "geocoder".
            Assert.Contains("/Geocoder.htm?", Source())
            Assert.Equal("geocoder", Pane.Showing)

            ' The clipboard is cleared first, so ContainsImage can only be true because of the
            ' copy button.
            Clipboard.Clear()
            Item("btnCopy").PerformClick()
            Assert.True(Clipboard.ContainsImage())
        End Sub)
    End Sub

    <Fact>
    Public Sub UrlBarNavigatesAndReportsFailures()
        Host.OnUI(Sub()
            ' The URL button swaps the map toolbar for the address bar.
            Item("btnURL").PerformClick()
            Assert.True(Bar.AddressToolStrip.Visible AndAlso Not Toolbar.Visible)
            ' The page sits below the bar.
            Assert.Equal(Bar.AddressToolStrip.Bottom, Browser.Top)
            Bar.txtAddress.Text = "www.example.com"
            Press(Bar.txtAddress, Keys.Enter, False)
            Assert.Equal("https://www.example.com/", Source())
            ' The box now shows the full address, which Enter takes as it is.
            Assert.Equal(Source(), Bar.txtAddress.Text)
            ' With the full address now in the box, a second Enter must leave the page unchanged.
            Press(Bar.txtAddress, Keys.Enter, False)
            Assert.Equal("https://www.example.com/", Source())
            ' Nothing answers here, so the status bar tells why.
            Assert.True(Bar.StatusBar.Visible AndAlso Bar.StatusText.Visible)
            Assert.Equal("HostNameNotResolved", Bar.StatusText.Text)

            ' Each pair is a button and the site expected after it: Home goes to google, Back
            ' returns to example, and Forward goes to google again.
            For Each stepTo In {({"btnHome", "google"}), ({"btnBack", "example"}), ({"btnForward", "google"})}
                Bar.AddressToolStrip.Items(stepTo(0)).PerformClick()
                Assert.Equal($"https://www.{stepTo(1)}.com/", Source())
            Next
            ' After Forward has reached the end of history, only Back remains possible.
            Assert.True(Browser.CanGoBack AndAlso Not Browser.CanGoForward)

            Bar.AddressToolStrip.Items("btnClose").PerformClick()
            Assert.True(Toolbar.Visible AndAlso Not Bar.AddressToolStrip.Visible)
        End Sub)
    End Sub

    <Fact>
    Public Sub HelpThenOptions()
        Host.OnUI(Sub()
            ' The first Help click opens UIMapHelp; the second must leave the options form open,
            ' which the next line picks up.
            Item("btnHelp").PerformClick()
            Assert.NotNull(OpenForm(Of UIMapHelp)())
            Item("btnHelp").PerformClick()
            Dim options = OpenForm(Of UIOptions)()
            ' The first two text boxes in control order take the language and the region.
            Dim boxes = options.Controls.OfType(Of TextBox)().ToList
            boxes(0).Text = "de"
            boxes(1).Text = "CHE"
            ' The accept button must close the dialog and apply and save both values.
            CType(options.AcceptButton, Button).PerformClick()
            Assert.Null(OpenForm(Of UIOptions)())
            Assert.Equal({"de", "CH", "de", "CH"}, {Pane.Language, Pane.RegionBias, Settings.Language, Settings.Region})
            ' The map page is loaded again with them.
            Assert.Contains("&language=de&region=CH&", Source())

            ' HelpState("false") closes the help window.
            Pane.HelpState("false")
            Assert.Null(OpenForm(Of UIMapHelp)())
            ' Language and region are cleared on the pane and in the saved settings, so later
            ' tests do not load the map with "de" and "CH".
            Pane.Language = ""
            Pane.RegionBias = ""
            Settings.Language = ""
            Settings.Region = ""
            Settings.Save()
        End Sub)
    End Sub

    <Fact>
    Public Sub PageMessagesFillFindBoxAndZoom()
        ' Built from the current culture's number formatting and Utilities.Constants.LISTSEP, so
        ' the expectation matches whatever culture the tests run under.
        Dim clicked = 48.5.ToString() & Utilities.Constants.LISTSEP & 2.25.ToString()
        Host.OnUI(Sub()
            ' A page message with the "latlong" command must fill the find box, and
            ' Geodesix("clicked") must return the same text. That Host.Cell call is made from
            ' inside OnUI, and Control.Invoke on the owning thread runs its delegate directly, so
            ' the nesting does not block.
            Browser.PostWebMessageFromPage("{""command"":""latlong"",""data"":""48.5,2.25""}")
            Assert.Equal(clicked, Item("txtFind").Text)
            Assert.Equal(clicked, Host.Cell("=Geodesix(""clicked"")"))
            ' "zoomchanged" carries a number, and the zoom box shows it as text.
            Browser.PostWebMessageFromPage("{""command"":""zoomchanged"",""data"":7}")
            Assert.Equal("7", Item("txtZoom").Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub QuadrantsMoveThePane()
        Host.OnUI(Sub()
            ' The toolbar's button, then the URL bar's; the pane's side can't be chosen.
            For Each choice In {({Item("btnQuadrants"), "Right", "Left"}), ({Bar.AddressToolStrip.Items("btnQuadrants"), "Left", "Right"})}
                CType(choice(0), ToolStripItem).PerformClick()
                Dim buttons = OpenForm(Of UIQuadrantSelector)().Controls.OfType(Of Button)()
                Assert.False(buttons.Single(Function(b) b.Text = choice(1)).Enabled)
                buttons.Single(Function(b) b.Text = choice(2)).PerformClick()
                Assert.Equal(choice(2), Host.AddIn.MapTaskPane.Position.ToString)
                Assert.Null(OpenForm(Of UIQuadrantSelector)())
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub CloseHidesThePaneAndSavesTheState()
        Host.OnUI(Sub()
            ' Close hides the pane and saves "hidden"; the ribbon's map button shows it again and
            ' saves "visible".
            Item("btnClose").PerformClick()
            Assert.Equal({"False", "hidden"}, {Pane.Visible.ToString, Settings.MapPaneState})
            Host.AddIn.btnMap.PerformClick()
            Assert.Equal({"True", "visible"}, {Pane.Visible.ToString, Settings.MapPaneState})
        End Sub)
    End Sub

    <Fact>
    Public Sub ShowSheetAndShowLocationRequests()
        Host.OnUI(Sub()
            Dim sheet = Host.Excel.ActiveWorkbook.ActiveSheet
            ' The table fills columns A to C. The formula goes in J1, beyond the first empty
            ' header, so it is not taken as a data column.
            MapRulesTests.Fill(sheet, "name,latitude,longitude|Paris,48.85,2.35|Rome,41.9,12.5")
            Host.Cell($"=Geodesix(""showsheet"",""{sheet.Name}"")", 1, 10)
            Assert.Same(sheet, Pane.Sheet)
            ' Source is a file URI here, and its local path is the generated page. Its GeoJSON
            ' lists coordinates longitude first, so Paris at 48.85, 2.35 appears as [2.35,48.85].
            Dim page = File.ReadAllText(New Uri(Source()).LocalPath)
            Assert.Contains("[2.35,48.85]},""properties"":{""name"":""Paris""}", page)
            Assert.Contains("[12.5,41.9]},""properties"":{""name"":""Rome""}", page)
            Assert.Contains("function ShowFeatures()", page)

            ' A plus code goes to the page as the latitude and longitude of its centre.
            Host.Cell("=Geodesix(""showlocation"",""8FW4V75V+8Q"")", 2, 10)
            ' The find box keeps the plus code as entered, while the page URL gets the decimal
            ' pair.
            Assert.Contains("/Geocoder.htm?q=48.8583125,2.2944375&", Source())
            Assert.Equal("8FW4V75V+8Q", Item("txtFind").Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub ShowRouteAndShowFlightOpenTheirPages()
        Host.OnUI(Sub()
            ' Each method loads its page with its arguments as query parameters and updates
            ' Showing to match.
            Pane.ShowRoute("Paris", "London", "driving")
            Assert.Contains("/Directions.htm?origin=Paris&destination=London&mode=driving&", Source())
            Assert.Equal("route", Pane.Showing)
            Pane.ShowFlight(48.85, 2.35, 51.5, -0.12)
            Assert.Contains("/FlightPath.htm?lat1=48.85&lon1=2.35&lat2=51.5&lon2=-0.12&", Source())
            Assert.Equal("flight", Pane.Showing)
        End Sub)
    End Sub

    <Fact>
    Public Sub DrawKmlAndLegend()
        ' Fixed names in the temp folder. The KML has two Placemarks, the second with a third
        ' coordinate on each point.
        Dim kml = Path.Combine(Path.GetTempPath(), "maptests.kml")
        File.WriteAllText(kml, "<kml><Placemark><coordinates>1,2 3,4 5,6</coordinates></Placemark><Placemark><Polygon><coordinates>7,8,0 9,10,0</coordinates></Polygon></Placemark></kml>")
        Dim legend = Path.Combine(Path.GetTempPath(), "maptests-legend.html")
        File.WriteAllText(legend, "<b>Heat</b>" & vbLf & "0 - 100")
        Host.OnUI(Sub()
            ' With "sample" as the source, the id and numeric arguments appear quoted in the
            ' script, unlike the UDF's DrawPolygon.
            Pane.DrawKML(1, "sample", "Sample", "FF0000", 0.8, 2, "00FF00", 0.3)
            Assert.Equal("DrawPolygon('1',[51.51,-0.13,51.51,-0.12,51.5,-0.12,51.5,-0.13,51.51,-0.13],'Sample','FF0000','0.8','2','00FF00','0.3')", LastScript())
            ' One call for each coordinates element.
            Dim count = Browser.Scripts.Count
            ' KML points are "longitude,latitude[,altitude]", and each becomes latitude then
            ' longitude with any altitude dropped: "1,2 3,4 5,6" gives [2,1,4,3,6,5], and "7,8,0
            ' 9,10,0" gives [8,7,10,9].
            Pane.DrawKML(2, New Uri(kml).AbsoluteUri, "", "00F", 1, 1, "00F", 0.5)
            Assert.Equal({"DrawPolygon('2',[2,1,4,3,6,5],'','00F','1','1','00F','0.5')", "DrawPolygon('2',[8,7,10,9],'','00F','1','1','00F','0.5')"},
                         Browser.Scripts.Skip(count).ToArray)

            ' The file's line break reaches the script as the escape \n.
            Pane.DrawLegend(3, legend, "bottom_left")
            Assert.Equal("DrawLegend(3,'<b>Heat</b>\n0 - 100','bottom_left')", LastScript())
            ' What MapsService on 127.0.0.1 answers.
            Pane.DrawLegend(4, MyRegistry.RegistryValue("ServiceURL") & "geocode/json?key=k&address=Rome%2C+Italy", "top_right")
            Assert.Matches("^DrawLegend\(4,'{.*Metropolitan City of Rome Capital.*}','top_right'\)$", LastScript())
        End Sub)
    End Sub

    ''' <summary>Opens the import dialog from the add-in's command, for that file.</summary>
    Private Shared Function OpenImport(file As String) As UIImportXML
        ' The file is set and XMLTag cleared before the click, so the dialog opens on this file
        ' with no tag carried over from an earlier test.
        Settings.ImportXMLFile = file
        Settings.XMLTag = ""
        Host.AddIn.btnImportXML.PerformClick()
        Return OpenForm(Of UIImportXML)()
    End Function

    <Fact>
    Public Sub ImportXmlFromTheCommand()
        ' Coordinates are written "longitude,latitude", and each item has a population under pop.
        Dim xml = Path.Combine(Path.GetTempPath(), "geoimport.xml")
        File.WriteAllText(xml, "<p><i><n>Paris</n><coordinates>2.35,48.85</coordinates><pop>2100000</pop></i>" &
                               "<i><n>Rome</n><coordinates>12.5,41.9</coordinates><pop>2800000</pop></i></p>")
        Dim text = Path.Combine(Path.GetTempPath(), "geoimport.csv")
        File.WriteAllText(text, "name,latitude" & vbLf & "Paris,48.85")
        Dim sheets = 0
        Dim ui As UIImportXML = Nothing
        Host.OnUI(Sub()
            ui = OpenImport(xml)
            ' Cells left untouched are empty.
            ui.dgvFormulas.Rows.Add("pop", "?/1000")
            ui.dgvFormulas.Rows.Add("n", Nothing, "city")
            ui.btnOK.PerformClick()
            Assert.Null(OpenForm(Of UIImportXML)())
            ' The sheet is named after the file without its extension. The coordinates column
            ' stays empty beside its latitude and longitude, and "?" in the formula is replaced by
            ' each row's value, as in =2100000/1000.
            Assert.Equal("city,coordinates,latitude,longitude,pop|Paris,,48.85,2.35,=2100000/1000|Rome,,41.9,12.5,=2800000/1000",
                         MapRulesTests.Table(Host.Excel.ActiveWorkbook.Worksheets("geoimport")))
            ' The formulas are saved, and come back with the dialog.
            ui = OpenImport(xml)
            ' The rename row must come back with the reopened dialog.
            Assert.Contains(ui.dgvFormulas.Rows.Cast(Of DataGridViewRow), Function(r) "city".Equals(r.Cells(2).Value))
            ' The sheet count is recorded so the failed import can be shown to add no sheet.
            sheets = Host.Excel.ActiveWorkbook.Worksheets.Count
            ui.btnCancel.PerformClick()
            Assert.Null(OpenForm(Of UIImportXML)())
            ui = OpenImport(text)
        End Sub)

        ' A file that is not XML is reported in a message box, and no sheet is made.
        ui.BeginInvoke(New MethodInvoker(Sub() ui.btnOK.PerformClick()))
        Dim box As Func(Of Form) = Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Unexpected error")
        Assert.True(Host.WaitFor(Function() box() IsNot Nothing))
        ' Closing the box lets the click finish, and the dialog must then close with the sheet
        ' count unchanged.
        Host.OnUI(Sub() box().Close())
        Assert.True(Host.WaitFor(Function() OpenForm(Of UIImportXML)() Is Nothing))
        Assert.Equal(sheets, Host.OnUI(Function() Host.Excel.ActiveWorkbook.Worksheets.Count))
    End Sub
End Class

''' <summary>
''' Table and Fill are also used by MapTests. The tests here create their own Excel.Application and
''' do not use Host.
''' </summary>
Public Class MapRulesTests

    ''' <summary>The sheet's cells under its header row, up to the first empty row, as formula or
    ''' value, cells joined by ",", rows by "|"; Fill enters such a table.</summary>
    Friend Shared Function Table(sheet As Object) As String
        ' The sheet is typed as Object, so every cell access is late-bound. Columns are counted
        ' along the header row up to the first empty header, at most 100.
        Dim columns = Enumerable.Range(1, 100).TakeWhile(Function(c) sheet.Cells(1, c).Formula <> "").Count
        ' Rows are read from row 1, header included, for at most 1000 rows, and stop at the first
        ' row whose counted cells are all empty. Formula is used so entered formulas come back as
        ' written; a row filled only in its second cell reads ",2".
        Return String.Join("|", Enumerable.Range(1, 1000).Select(
            Function(r) Enumerable.Range(1, columns).Select(Function(c) CStr(sheet.Cells(r, c).Formula)).ToList).TakeWhile(
            Function(row) row.Any(Function(cell) cell <> "")).Select(Function(row) String.Join(",", row)))
    End Function

    ''' <summary>
    ''' Splits rows on "|" and cells on ","; an empty row string writes one empty cell, leaving a
    ''' blank row. A cell value cannot itself contain "," or "|".
    ''' </summary>
    Friend Shared Sub Fill(sheet As Object, table As String)
        Dim rows = table.Split("|"c)
        For r = 0 To rows.Length - 1
            Dim cells = rows(r).Split(","c)
            For c = 0 To cells.Length - 1
                sheet.Cells(r + 1, c + 1).Value = cells(c)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each call uses a fresh Excel and a sheet named "imported". Formulas are set before Transform
    ''' so they apply to the imported columns.
    ''' </summary>
    Private Shared Function Import(xml As String, tag As String, depth As Integer, ParamArray formulas As Formula()) As String
        Dim xl As New Excel.Application
        xl.Workbooks.Add()
        Dim importer As New ImportXML(xl, "imported", tag, depth)
        For Each f In formulas
            importer.SetFormula(f)
        Next
        importer.Transform(xml)
        Return Table(xl.Worksheets("imported"))
    End Function

    ''' <summary>
    ''' The first place has an id attribute, a pop and a nested x; the second has only an id and a
    ''' name.
    ''' </summary>
    Private Const Places = "<places><place id=""1""><name>Paris</name><pop>2</pop><sub><x>5</x></sub></place><place id=""2""><name>Rome</name></place></places>"

    <Fact>
    Public Sub ExportGeoJsonRowsBecomeFeatures()
        Dim xl As New Excel.Application
        xl.Workbooks.Add()
        ' "Nowhere" has a non-numeric latitude, and the empty row between "Rome" and "After" ends
        ' the data.
        Fill(xl.ActiveWorkbook.ActiveSheet, "name,latitude,longitude,pop|Paris,48.85,2.35,2|Nowhere,x,1|Rome,41.9,12.5||After,1,1")
        ' The template holds an include comment, which Include replaces with the stylesheet, and a
        ' geojson placeholder, which Transform fills.
        Dim export As New ExportGeoJson(xl, "Sheet1", "<!--include:geodesix.css-->", "var geojson = /*geojson*/;")
        export.Include("geodesix.css")
        export.Transform()
        Assert.StartsWith("<style>html, body, #map", export.Results)
        ' 14 is the length of "var geojson = ", so the parse starts at the JSON; the trailing ";"
        ' is trimmed.
        Dim json = JObject.Parse(export.Results.Substring(export.Results.IndexOf("var geojson = ") + 14).TrimEnd(";"c))
        Assert.Equal("FeatureCollection", json("type").ToString)
        ' The row without numbers and the rows after the first empty one are left out.
        Assert.Equal("Point[2.35,48.85]{""name"":""Paris"",""pop"":2.0} Point[12.5,41.9]{""name"":""Rome"",""pop"":null}",
                     String.Join(" ", json("features").Select(Function(f) f("geometry")("type").ToString & f("geometry")("coordinates").ToString(0) & f("properties").ToString(0))))
    End Sub

    ''' <summary>
    ''' Depth 9 reaches the nested x while depth 2 stops before it. Attributes become "@" columns,
    ''' and tag "i" makes each i element its own row. A single point is split into latitude and
    ''' longitude, several points are numbered with altitude, and a bad separator leaves an error
    ''' message in the row.
    ''' </summary>
    <Theory>
    <InlineData(Places, "", 9, "@id,name,pop,x|1,Paris,2,5|2,Rome,,")>
    <InlineData(Places, "", 2, "@id,name,pop|1,Paris,2|2,Rome,")>
    <InlineData("<r><i><a>1</a></i><i><b>2</b></i></r>", "", 9, "a,b|1,2")>
    <InlineData("<r><i><a>1</a></i><i><b>2</b></i></r>", "i", 9, "a,b|1,|,2")>
    <InlineData("<p><coordinates>1.5,2.5</coordinates></p>", "", 9, "coordinates,latitude,longitude|,2.5,1.5")>
    <InlineData("<p><coordinates>1,2,3 4,5</coordinates></p>", "", 9, "coordinates,latitude_1,longitude_1,altitude_1,latitude_2,longitude_2|,2,1,3,5,4")>
    <InlineData("<p><coordinates>1;2</coordinates></p>", "", 9, "coordinates|!Invalid coordinates '1;2', coordinates must consist of 2|3 comma-separated numbers: 1;2")>
    Public Sub ImporterColumnsAndRows(xml As String, tag As String, depth As Integer, expected As String)
        Assert.Equal(expected, Import(xml, tag, depth))
    End Sub

    <Fact>
    Public Sub FormulasAndRenames()
        ' "POP" still matches the pop element, and Rome, which has no pop, gets an empty cell
        ' rather than a formula.
        Assert.Equal("@id,city,popk,x|1,Paris,=2/1000,5|2,Rome,,",
                     Import(Places, "", 9, New Formula("POP", "?/1000", "popk"), New Formula("name", "", "city")))
    End Sub

    <Fact>
    Public Sub LegendSizeAndLabels()
        Dim plain As Bitmap = New Legend With {.MaxHeat = 100}.BitMap
        Dim titled As Bitmap = New Legend With {.MaxHeat = 100, .Title = "Temperature through the year"}.BitMap
        Dim wide As Bitmap = New Legend With {.MaxHeat = 1000000}.BitMap
        ' The heights are measured with the same fonts the expectations assume.
        Dim g = Graphics.FromImage(New Bitmap(1, 1))
        Dim titleHeight = CInt(g.MeasureString("X", New Font("Arial", 10, FontStyle.Bold)).Height)
        Dim labelHeight = CInt(g.MeasureString("X", New Font("Arial", 8)).Height)

        ' Margins of 7 round five ticks of two label heights; a title adds its line and a margin.
        Assert.Equal(14 + 10 * labelHeight, plain.Height)
        ' A title adds its own line height and one margin of 7; a larger maximum heat widens the
        ' legend without making it taller.
        Assert.Equal(plain.Height + titleHeight + 7, titled.Height)
        Assert.Equal(plain.Height, wide.Height)
        Assert.True(titled.Width > plain.Width AndAlso wide.Width > plain.Width)
        ' Labels 0.20 to 0.00 need two decimals, 0.4 to 0.0 one.
        Assert.True(New Legend With {.MaxHeat = 0.2}.BitMap.Width > New Legend With {.MaxHeat = 0.4}.BitMap.Width)

        ' The scale runs from the top heat down to the bottom one, with a label right of it at each
        ' tick.
        Assert.Equal(HeatToColour(100, 0, 100).ToArgb, plain.GetPixel(17, 7).ToArgb)
        ' The scale runs from y = 7 to 6 + 10 label heights at x = 17. With a label height of 12
        ' the image is 134 high and the scale's last row is 126.
        Assert.Equal(HeatToColour(0, 0, 100).ToArgb, plain.GetPixel(17, 6 + 10 * labelHeight).ToArgb)
        For tick = 0 To 4
            ' Ticks are 2.25 label heights apart from y = 7; with a label height of 12 they start
            ' at 7, 34, 61, 88 and 115.
            Dim top = CInt(7 + tick * labelHeight * 2.25)
            ' A label counts as drawn when any pixel right of x = 37 within the tick's band has
            ' brightness under 0.5.
            Assert.True(Enumerable.Range(37, plain.Width - 40).Any(Function(x) Enumerable.Range(top, labelHeight).Any(Function(y) plain.GetPixel(x, y).GetBrightness < 0.5)), $"label {tick}")
        Next
    End Sub
End Class
