Imports System.Drawing
Imports System.IO
Imports GeodesiX
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json.Linq

''' <summary>
''' The map pane, its browser bar and the XML import as a user drives them from the stand-in Excel:
''' the pane the add-in made, clicked item by item, with the WebView2 stand-in recording what the
''' page was told.
''' </summary>
<Collection("ServiceURL")>
Public Class MapTests
    Implements IDisposable

    Public Sub New()
        Dim xl = Host.Excel
        Host.OnUI(Sub() Host.AddIn.TaskPaneVisible = True)
    End Sub

    ''' <summary>
    ''' No formula is left behind to run again at the next calculation.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Host.OnUI(Sub()
                      For Each sheet In Host.Excel.ActiveWorkbook.Worksheets
                          sheet.Cells.Clear()
                      Next
                  End Sub)
    End Sub

    Private Shared ReadOnly Property Pane As Map
        Get
            Return CType(Host.AddIn.MapTaskPane.TaskPaneInstance, Map)
        End Get
    End Property

    Private Shared ReadOnly Property Browser As WebView2
        Get
            Return Host.AddIn.Browser
        End Get
    End Property

    Private Shared ReadOnly Property Bar As GoogleMap
        Get
            Return Pane.Controls.OfType(Of GoogleMap)().Single
        End Get
    End Property

    Private Shared ReadOnly Property Toolbar As ToolStrip
        Get
            Return Pane.Controls.OfType(Of ToolStrip)().Single
        End Get
    End Property

    ''' <summary>
    ''' A map toolbar item, or a map style in the toolbar's drop-down.
    ''' </summary>
    Private Shared Function Item(name As String) As ToolStripItem
        Return Toolbar.Items.Find(name, True).Single
    End Function

    Private Shared Sub Click(name As String)
        Host.OnUI(Sub() Item(name).PerformClick())
    End Sub

    Private Shared Sub ClickBar(name As String)
        Host.OnUI(Sub() Bar.AddressToolStrip.Items(name).PerformClick())
    End Sub

    Private Shared Function LastScript() As String
        Return Host.OnUI(Function() Browser.Scripts.Last)
    End Function

    Private Shared Function Source() As String
        Return Host.OnUI(Function() Browser.Source.AbsoluteUri)
    End Function

    ''' <summary>
    ''' The key as the text box's own control would raise it.
    ''' </summary>
    Private Shared Sub Press(box As ToolStripTextBox, key As Keys, up As Boolean)
        GetType(Control).GetMethod(If(up, "OnKeyUp", "OnKeyDown"), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(box.Control, {New KeyEventArgs(key)})
    End Sub

    Private Shared Function OpenForm(Of T As Form)() As T
        Return Host.OnUI(Function() Application.OpenForms.OfType(Of T)().SingleOrDefault)
    End Function

    <Fact>
    Public Sub ToolbarDrivesTheMap()
        For Each style In {"Hybrid", "Minimal", "Roadmap", "Satellite", "Terrain"}
            Click("btn" & style)
            Assert.Equal($"SetMapStyle('{style.ToLower}')", LastScript())
        Next
        Click("btnZoomIn")
        Assert.Equal("ChangeZoom(1)", LastScript())
        Click("btnZoomOut")
        Assert.Equal("ChangeZoom(-1)", LastScript())

        Host.OnUI(Sub() Item("txtFind").Text = "Paris, France")
        Click("btnFind")
        Assert.Equal("submitQuery('Paris, France')", LastScript())
        Host.OnUI(Sub()
                      Item("txtFind").Text = "Rome, Italy"
                      Press(CType(Item("txtFind"), ToolStripTextBox), Keys.Return, True)
                  End Sub)
        Assert.Equal("submitQuery('Rome, Italy')", LastScript())

        ' With no sheet chosen, refresh brings back the geocoder page.
        Host.OnUI(Sub() Pane.NavigateURL("www.example.com"))
        Click("btnRefresh")
        Assert.Contains("/Geocoder.htm?", Source())
        Assert.Equal("geocoder", Pane.Showing)

        Host.OnUI(Sub() Clipboard.Clear())
        Click("btnCopy")
        Assert.Equal(Host.OnUI(Function() Bar.Size), Host.OnUI(Function() Clipboard.GetImage().Size))
    End Sub

    <Fact>
    Public Sub UrlBarNavigatesAndReportsFailures()
        Click("btnURL")
        Assert.True(Host.OnUI(Function() Bar.AddressToolStrip.Visible AndAlso Not Toolbar.Visible))

        Host.OnUI(Sub()
                      Bar.txtAddress.Text = "www.example.com"
                      Press(Bar.txtAddress, Keys.Enter, False)
                  End Sub)
        Assert.Equal("https://www.example.com/", Source())
        ' Nothing answers here, so the status bar tells why.
        Assert.True(Host.OnUI(Function() Bar.StatusBar.Visible AndAlso Bar.StatusText.Visible))
        Assert.Equal("HostNameNotResolved", Host.OnUI(Function() Bar.StatusText.Text))

        ClickBar("btnHome")
        Assert.Equal("https://www.google.com/", Source())
        ClickBar("btnBack")
        Assert.Equal("https://www.example.com/", Source())
        ClickBar("btnForward")
        Assert.Equal("https://www.google.com/", Source())
        ClickBar("btnRefresh")
        Assert.Equal("https://www.google.com/", Source())
        Assert.True(Host.OnUI(Function() Browser.CanGoBack AndAlso Not Browser.CanGoForward))

        ClickBar("btnClose")
        Assert.True(Host.OnUI(Function() Toolbar.Visible AndAlso Not Bar.AddressToolStrip.Visible))
    End Sub

    <Fact>
    Public Sub HelpThenOptions()
        Click("btnHelp")
        Assert.NotNull(OpenForm(Of UIMapHelp)())
        Click("btnHelp")
        Host.OnUI(Sub()
                      Dim options = Application.OpenForms.OfType(Of UIOptions)().Single
                      Dim boxes = options.Controls.OfType(Of TextBox)().ToList
                      boxes(0).Text = "de"
                      boxes(1).Text = "CHE"
                      CType(options.AcceptButton, Button).PerformClick()
                  End Sub)
        Assert.Null(OpenForm(Of UIOptions)())
        Assert.Equal({"de", "CH"}, {Pane.Language, Pane.RegionBias})
        Assert.Equal({"de", "CH"}, {Global.GeodesiX.My.MySettings.Default.Language, Global.GeodesiX.My.MySettings.Default.Region})

        Host.OnUI(Sub()
                      Pane.HelpState("false")
                      Pane.Language = ""
                      Pane.RegionBias = ""
                      Global.GeodesiX.My.MySettings.Default.Language = ""
                      Global.GeodesiX.My.MySettings.Default.Region = ""
                      Global.GeodesiX.My.MySettings.Default.Save()
                  End Sub)
        Assert.Null(OpenForm(Of UIMapHelp)())
    End Sub

    <Fact>
    Public Sub PageMessagesFillFindBoxAndZoom()
        Host.OnUI(Sub() Browser.PostWebMessageFromPage("{""command"":""latlong"",""data"":""48.5,2.25""}"))
        Dim clicked = 48.5.ToString() & Utilities.Constants.LISTSEP & 2.25.ToString()
        Assert.Equal(clicked, Host.OnUI(Function() Item("txtFind").Text))
        Assert.Equal(clicked, Host.Cell("=Geodesix(""clicked"")"))

        Host.OnUI(Sub() Browser.PostWebMessageFromPage("{""command"":""zoomchanged"",""data"":7}"))
        Assert.Equal("7", Host.OnUI(Function() Item("txtZoom").Text))
    End Sub

    ''' <summary>
    ''' Chooses a side in the selector that the toolbar's (or the URL bar's) button opened.
    ''' </summary>
    Private Shared Sub ChooseQuadrant(open As Action, current As String, chosen As String)
        Host.OnUI(open)
        Host.OnUI(Sub()
                      Dim buttons = Application.OpenForms.OfType(Of UIQuadrantSelector)().Single.Controls.OfType(Of Button)()
                      Assert.False(buttons.Single(Function(b) b.Text = current).Enabled)
                      buttons.Single(Function(b) b.Text = chosen).PerformClick()
                  End Sub)
        Assert.Equal(chosen, Host.AddIn.MapTaskPane.Position.ToString)
        Assert.Null(OpenForm(Of UIQuadrantSelector)())
    End Sub

    <Fact>
    Public Sub QuadrantsMoveThePane()
        ChooseQuadrant(Sub() Item("btnQuadrants").PerformClick(), "Right", "Left")
        ChooseQuadrant(Sub() Bar.AddressToolStrip.Items("btnQuadrants").PerformClick(), "Left", "Right")
    End Sub

    <Fact>
    Public Sub CloseHidesThePaneAndSavesTheState()
        Click("btnClose")
        Assert.False(Host.OnUI(Function() Pane.Visible))
        Assert.Equal("hidden", Global.GeodesiX.My.MySettings.Default.MapPaneState)
        Host.OnUI(Sub() Host.AddIn.btnMap.PerformClick())
        Assert.True(Host.OnUI(Function() Pane.Visible))
        Assert.Equal("visible", Global.GeodesiX.My.MySettings.Default.MapPaneState)
    End Sub

    <Fact>
    Public Sub ShowSheetAndShowLocationRequests()
        Dim name = Host.OnUI(Function()
                                 Dim sheet = Host.Excel.ActiveWorkbook.ActiveSheet
                                 Dim rows = {({"name", "latitude", "longitude"}), ({"Paris", "48.85", "2.35"}), ({"Rome", "41.9", "12.5"})}
                                 For r = 0 To 2
                                     For c = 0 To 2
                                         sheet.Cells(r + 1, c + 1).Value = rows(r)(c)
                                     Next
                                 Next
                                 Return sheet.Name
                             End Function)
        Host.Cell($"=Geodesix(""showsheet"",""{name}"")", 1, 10)
        Assert.Equal(name, Host.OnUI(Function() Pane.Sheet.Name))
        Dim page = File.ReadAllText(New Uri(Source()).LocalPath)
        Assert.Contains("""coordinates"":[2.35,48.85]},""properties"":{""name"":""Paris""}", page)
        Assert.Contains("""coordinates"":[12.5,41.9]},""properties"":{""name"":""Rome""}", page)
        Assert.Contains("<script>function ShowFeatures()", page)

        ' A plus code goes to the page as the latitude and longitude of its centre.
        Host.Cell("=Geodesix(""showlocation"",""8FW4V75V+8Q"")", 2, 10)
        Assert.Contains("/Geocoder.htm?q=48.8583125,2.2944375&", Source())
        Assert.Equal("8FW4V75V+8Q", Host.OnUI(Function() Item("txtFind").Text))
    End Sub

    <Fact>
    Public Sub DrawKmlAndLegend()
        Host.OnUI(Sub() Pane.DrawKML(1, "sample", "Sample", "FF0000", 0.8, 2, "00FF00", 0.3))
        Assert.Equal("DrawPolygon('1',[51.51,-0.13,51.51,-0.12,51.5,-0.12,51.5,-0.13,51.51,-0.13],'Sample','FF0000','0.8','2','00FF00','0.3')", LastScript())

        Dim kml = Path.Combine(Path.GetTempPath(), "maptests.kml")
        File.WriteAllText(kml, "<kml><Placemark><coordinates>1,2 3,4 5,6</coordinates></Placemark><Placemark><Polygon><coordinates>7,8,0 9,10,0</coordinates></Polygon></Placemark></kml>")
        Dim count = Host.OnUI(Function() Browser.Scripts.Count)
        Host.OnUI(Sub() Pane.DrawKML(2, New Uri(kml).AbsoluteUri, "", "0000FF", 1, 1, "0000FF", 0.5))
        Assert.Equal({"DrawPolygon('2',[2,1,4,3,6,5],'','0000FF','1','1','0000FF','0.5')", "DrawPolygon('2',[8,7,10,9],'','0000FF','1','1','0000FF','0.5')"},
                     Host.OnUI(Function() Browser.Scripts.Skip(count).ToArray))

        Dim legend = Path.Combine(Path.GetTempPath(), "maptests-legend.html")
        File.WriteAllText(legend, "<b>Heat</b>" & vbLf & "0 - 100")
        Host.OnUI(Sub() Pane.DrawLegend(3, legend, "bottom_left"))
        Assert.Equal("DrawLegend(3,'<b>Heat</b>\n0 - 100','bottom_left')", LastScript())

        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim url = $"http://127.0.0.1:{CType(free.LocalEndpoint, Net.IPEndPoint).Port}/"
        free.Stop()
        Using server As New Net.HttpListener
            server.Prefixes.Add(url)
            server.Start()
            server.BeginGetContext(Sub(r)
                                       Dim response = server.EndGetContext(r).Response
                                       Dim bytes = System.Text.Encoding.UTF8.GetBytes("<i>Served</i>")
                                       response.OutputStream.Write(bytes, 0, bytes.Length)
                                       response.Close()
                                   End Sub, Nothing)
            Host.OnUI(Sub() Pane.DrawLegend(4, url & "legend.html", "top_right"))
        End Using
        Assert.Equal("DrawLegend(4,'<i>Served</i>','top_right')", LastScript())
    End Sub

    ''' <summary>
    ''' Opens the import dialog from the add-in's command, for that file.
    ''' </summary>
    Private Shared Function OpenImport(file As String) As UIImportXML
        Return Host.OnUI(Function()
                             Global.GeodesiX.My.MySettings.Default.ImportXMLFile = file
                             Global.GeodesiX.My.MySettings.Default.XMLTag = ""
                             Host.AddIn.btnImportXML.PerformClick()
                             Return Application.OpenForms.OfType(Of UIImportXML)().Single
                         End Function)
    End Function

    Private Shared Function SheetCount() As Integer
        Return Host.OnUI(Function() Host.Excel.ActiveWorkbook.Worksheets.Count)
    End Function

    <Fact>
    Public Sub ImportXmlFromTheCommand()
        Dim xml = Path.Combine(Path.GetTempPath(), "geoimport.xml")
        File.WriteAllText(xml, "<places><place><name>Paris</name><coordinates>2.35,48.85</coordinates><pop>2100000</pop></place>" &
                               "<place><name>Rome</name><coordinates>12.5,41.9</coordinates><pop>2800000</pop></place></places>")
        Dim ui = OpenImport(xml)
        Host.OnUI(Sub()
                      ui.dgvFormulas.Rows.Add("pop", "?/1000", "popk")
                      ui.btnOK.PerformClick()
                  End Sub)
        Assert.Null(OpenForm(Of UIImportXML)())
        Assert.Equal("name,coordinates,latitude,longitude,popk|Paris,,48.85,2.35,=2100000/1000|Rome,,41.9,12.5,=2800000/1000",
                     Host.OnUI(Function() MapRulesTests.Table(Host.Excel.ActiveWorkbook.Worksheets("geoimport"))))
        Assert.Contains("{""Name"":""pop"",""Formula"":""?/1000"",""Rename"":""popk""}", Global.GeodesiX.My.MySettings.Default.Formulas)
        ' The saved formulas come back with the dialog.
        ui = OpenImport(xml)
        Host.OnUI(Sub() Assert.Contains(ui.dgvFormulas.Rows.Cast(Of DataGridViewRow), Function(r) "popk".Equals(r.Cells(2).Value)))

        Dim sheets = SheetCount()
        Host.OnUI(Sub() ui.btnCancel.PerformClick())
        Assert.Null(OpenForm(Of UIImportXML)())

        ' A file that is not XML is reported, and no sheet is made.
        Dim text = Path.Combine(Path.GetTempPath(), "geoimport.csv")
        File.WriteAllText(text, "name,latitude" & vbLf & "Paris,48.85")
        ui = OpenImport(text)
        ui.BeginInvoke(New MethodInvoker(Sub() ui.btnOK.PerformClick()))
        Dim box As Func(Of Form) = Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Unexpected error")
        Assert.True(Host.WaitFor(Function() box() IsNot Nothing))
        Host.OnUI(Sub() box().Close())
        Assert.True(Host.WaitFor(Function() Not Application.OpenForms.OfType(Of UIImportXML)().Any))
        Assert.Equal(sheets, SheetCount())
    End Sub
End Class

Public Class MapRulesTests

    ''' <summary>
    ''' The sheet's used cells, each as its formula or value: cells joined by ",", rows by "|".
    ''' </summary>
    Friend Shared Function Table(sheet As Object) As String
        Dim used = sheet.UsedRange
        Return String.Join("|", Enumerable.Range(1, used.Rows.Count).Select(
            Function(r) String.Join(",", Enumerable.Range(1, used.Columns.Count).Select(Function(c) sheet.Cells(r, c).Formula))))
    End Function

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

    Private Const Places = "<places><place id=""1""><name>Paris</name><pop>2</pop><sub><x>5</x></sub></place><place id=""2""><name>Rome</name></place></places>"

    <Fact>
    Public Sub ExportGeoJsonRowsBecomeFeatures()
        Dim xl As New Excel.Application
        xl.Workbooks.Add()
        Dim rows = {({"name", "latitude", "longitude", "pop"}), ({"Paris", "48.85", "2.35", "2"}), ({"Nowhere", "x", "1", ""}),
                    ({"Rome", "41.9", "12.5", ""}), ({"", "", "", ""}), ({"After", "1", "1", ""})}
        For r = 0 To rows.Length - 1
            For c = 0 To 3
                xl.ActiveWorkbook.ActiveSheet.Cells(r + 1, c + 1).Value = rows(r)(c)
            Next
        Next
        Dim export As New ExportGeoJson(xl, "Sheet1", "<!--include:geodesix.css-->", "var geojson = /*geojson*/;")
        export.Include("geodesix.css")
        export.Transform()
        Assert.StartsWith("<style>html, body, #map", export.Results)
        Dim json = JObject.Parse(export.Results.Substring(export.Results.IndexOf("var geojson = ") + 14).TrimEnd(";"c))
        Assert.Equal("FeatureCollection", json("type"))
        ' The row without numbers and the rows after the first empty one are left out.
        Assert.Equal({"{""type"":""Feature"",""geometry"":{""type"":""Point"",""coordinates"":[2.35,48.85]},""properties"":{""name"":""Paris"",""pop"":2.0}}",
                      "{""type"":""Feature"",""geometry"":{""type"":""Point"",""coordinates"":[12.5,41.9]},""properties"":{""name"":""Rome"",""pop"":null}}"},
                     json("features").Select(Function(f) f.ToString(Newtonsoft.Json.Formatting.None)).ToArray)
    End Sub

    <Theory>
    <InlineData(Places, "", Integer.MaxValue, "@id,name,pop,x|1,Paris,2,5|2,Rome,,")>
    <InlineData(Places, "", 2, "@id,name,pop|1,Paris,2|2,Rome,")>
    <InlineData("<r><i><a>1</a></i><i><b>2</b></i></r>", "", Integer.MaxValue, "a,b|1,2")>
    <InlineData("<r><i><a>1</a></i><i><b>2</b></i></r>", "i", Integer.MaxValue, "a,b|1,|,2")>
    <InlineData("<p><coordinates>1.5,2.5</coordinates></p>", "", Integer.MaxValue, "coordinates,latitude,longitude|,2.5,1.5")>
    <InlineData("<p><coordinates>1,2,3 4,5</coordinates></p>", "", Integer.MaxValue, "coordinates,latitude_1,longitude_1,altitude_1,latitude_2,longitude_2|,2,1,3,5,4")>
    <InlineData("<p><coordinates>1;2</coordinates></p>", "", Integer.MaxValue, "coordinates|!Invalid coordinates '1;2', coordinates must consist of 2|3 comma-separated numbers: 1;2")>
    Public Sub ImporterColumnsAndRows(xml As String, tag As String, depth As Integer, expected As String)
        Assert.Equal(expected, Import(xml, tag, depth))
    End Sub

    <Fact>
    Public Sub FormulasAndRenames()
        Assert.Equal("@id,city,popk,x|1,Paris,=2/1000,5|2,Rome,,",
                     Import(Places, "", Integer.MaxValue, New Formula("POP", "?/1000", "popk"), New Formula("name", "", "city")))
    End Sub

    <Fact>
    Public Sub LegendSizeAndLabels()
        Dim plain As Bitmap = New Legend With {.MaxHeat = 100}.BitMap
        Dim titled As Bitmap = New Legend With {.MaxHeat = 100, .Title = "Temperature through the year"}.BitMap
        Dim wide As Bitmap = New Legend With {.MaxHeat = 1000000}.BitMap
        Dim g = Graphics.FromImage(New Bitmap(1, 1))
        Dim titleHeight = CInt(g.MeasureString("X", New Font("Arial", 10, FontStyle.Bold)).Height)
        Dim labelHeight = CInt(g.MeasureString("X", New Font("Arial", 8)).Height)

        ' Margins of 7 round five ticks, two label heights each; a title adds its line and a margin.
        Assert.Equal(14 + 5 * labelHeight * 2, plain.Height)
        Assert.Equal(plain.Height + titleHeight + 7, titled.Height)
        Assert.True(titled.Width > plain.Width)
        Assert.True(wide.Width > plain.Width)
        Assert.Equal(plain.Height, wide.Height)

        ' The scale runs from the top heat down to the bottom one.
        Assert.Equal(Utilities.HeatToColour_.HeatToColour(100, 0, 100).ToArgb, plain.GetPixel(17, 7).ToArgb)
        Assert.Equal(Utilities.HeatToColour_.HeatToColour(0, 0, 100).ToArgb, plain.GetPixel(17, 6 + 10 * labelHeight).ToArgb)
        ' Each tick's label is drawn right of the scale, one tick step below the last.
        For tick = 0 To 4
            Dim top = CInt(7 + tick * (labelHeight * 2 + labelHeight / 4))
            Assert.True(Enumerable.Range(37, plain.Width - 40).Any(Function(x) Enumerable.Range(top, labelHeight).Any(Function(y) plain.GetPixel(x, y).GetBrightness < 0.5)), $"label {tick}")
        Next
    End Sub
End Class
