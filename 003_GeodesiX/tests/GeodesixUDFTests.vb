Imports System.IO
Imports System.Threading
Imports GeodesiX
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' GeodesiX's worksheet functions as the stand-in Excel calls them, from cell formulas on a sheet
''' emptied before each test, with MapsService answering Geocode and Travel.
''' </summary>
<Collection("ServiceURL")>
Public Class GeodesixUDFTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. Reading
    ''' Host.Excel first makes the host start MapsService, Excel and the add-in if they are not
    ''' running yet. Only then is the active sheet cleared, so cells left by an earlier test never
    ''' take part in this test's calculations.
    ''' </summary>
    Public Sub New()
        Dim xl = Host.Excel
        Host.OnUI(Sub() xl.ActiveWorkbook.ActiveSheet.Cells.Clear())
    End Sub

    ''' <summary>Sets the cells of the active sheet from row 1, column 1 and calculates twice.</summary>
    Private Shared Sub SetCells(values As String(,))
        ' All the writes and both Calculate calls run in one delegate on the UI thread. The array
        ' is zero-based and the sheet one-based, so values(0, 2) lands in row 1, column 3.
        Host.OnUI(Sub()
                      For r = 0 To values.GetUpperBound(0)
                          For c = 0 To values.GetUpperBound(1)
                              Host.Excel.ActiveWorkbook.ActiveSheet.Cells(r + 1, c + 1).Formula = values(r, c)
                          Next
                      Next
                      Host.Excel.Calculate()
                      Host.Excel.Calculate()
                  End Sub)
    End Sub

    ''' <summary>
    ''' Reads the value the cell holds now, without setting or calculating anything. Results that
    ''' arrive later, such as RTD answers, can therefore be polled through WaitFor, where calling
    ''' Host.Cell again would re-enter the formula.
    ''' </summary>
    Private Shared Function Value(row As Integer, column As Integer) As Object
        Return Host.OnUI(Function() Host.Excel.ActiveWorkbook.ActiveSheet.Cells(row, column).Value)
    End Function

    ''' <summary>
    ''' The browser's script list keeps the scripts of every earlier test. Callers therefore compare
    ''' a count taken before a call with one taken after it, rather than an absolute count.
    ''' </summary>
    Private Shared Function Scripts(start As String) As Integer
        Return Host.OnUI(Function() Host.AddIn.Browser.Scripts.Where(Function(s) s.StartsWith(start)).Count)
    End Function

    ''' <summary>Runs job on the UI thread in German, where "," is the decimal separator and ";"
    ''' the list separator.</summary>
    Private Shared Sub InGerman(job As Action)
        ' The culture is put back in Finally even when the job's assertion throws, so later steps
        ' on the same UI thread do not run under de-DE.
        Host.OnUI(Sub()
                      Dim saved = Thread.CurrentThread.CurrentCulture
                      Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                      Try
                          job()
                      Finally
                          Thread.CurrentThread.CurrentCulture = saved
                      End Try
                  End Sub)
    End Sub

    ''' <summary>
    ''' Each case is a formula for A1 and its expected value as text; the cell's value is turned
    ''' into a string before comparing, so numeric results are checked in their string form.
    ''' </summary>
    <Theory>
    <InlineData("=Colour(""FF8000"",""rgb"")", "255,128,0")>
    <InlineData("=Heat(5,0,10)", "00FF00")>
    <InlineData("=PlusCode(47.365590,8.524997)", "8FVC9G8F+6X")>
    <InlineData("=PlusCode(""latitude"",""8FVC9G8F+6X"")", "47.3655625")>
    <InlineData("=Regex(""1a 2b"",""(\d)(\w)"",1,2)", "b")>
    Public Sub FunctionGivesItsValue(formula As String, expected As String)
        Assert.Equal(expected, Host.Cell(formula).ToString)
    End Sub

    <Fact>
    Public Sub GreatCircleDistancesAgree()
        ' The same two points are given once as four numbers and once as two "latitude,longitude"
        ' strings, and both must give the same distance rounded to two decimals; a "Fetching..."
        ' placeholder in place of a point gives empty text instead of an error.
        Assert.Equal(340.96, CDbl(Host.Cell("=GreatCircleDistance(48.85,2.29,51.5,-0.12)")), 2)
        Assert.Equal(340.96, CDbl(Host.Cell("=GreatCircleDistance2(""48.85,2.29"",""51.5,-0.12"")")), 2)
        Assert.Equal("", Host.Cell("=GreatCircleDistance2(""Fetching..."",""51.5,-0.12"")"))
        ' A pair joined by "," keeps its "." decimals where "." groups thousands.
        InGerman(Sub() Assert.Equal(340.96, CDbl(Host.Cell("=GreatCircleDistance2(""48.85,2.29"",""51.5,-0.12"")")), 2))
    End Sub

    <Fact>
    Public Sub GeocodeFieldNumbering()
        ' Geocode's meta-queries: "version" returns the assembly's full name, "fields" the count
        ' (14), and "field" with n the name of field n, numbered from 1.
        Assert.StartsWith("GeodesiX, Version=", Host.Cell("=Geocode(""version"")").ToString)
        Assert.Equal(14.0, Host.Cell("=Geocode(""fields"")"))
        Assert.Equal("location", Host.Cell("=Geocode(""field"",1)"))
        Assert.Equal("country", Host.Cell("=Geocode(""field"",14)"))
        ' A number past the last field gives empty text, while zero and non-numeric input give
        ' messages enclosed in "#".
        Assert.Equal("", Host.Cell("=Geocode(""field"",15)"))
        Assert.Equal("#Field number must be greater than zero#", Host.Cell("=Geocode(""field"",0)"))
        Assert.Equal("#Field number must be numeric#", Host.Cell("=Geocode(""field"",""x"")"))
    End Sub

    ''' <summary>
    ''' The topic reads "Fetching..." while the service's answer is held back, then its value.
    ''' </summary>
    <Fact>
    Public Sub GeocodeFetchesThroughRTD()
        Const settings = "HKEY_CURRENT_USER\Software\GeodesiX"
        ' Keeps the URL that Host.StartMapsService wrote, so the held request can be forwarded to
        ' it and the value restored afterwards.
        Dim service = Registry.GetValue(settings, "ServiceURL", "").ToString
        ' Port 0 lets the system pick a free port. The listener accepts the add-in's connection
        ' but answers nothing until further down, which keeps the Geocode request pending.
        Dim held As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        held.Start()
        Registry.SetValue(settings, "ServiceURL", "http://" & held.LocalEndpoint.ToString & "/")
        Try
            Assert.Equal("Fetching...", Host.Cell("=Geocode(""latitude"",""Madrid, Spain"")"))
        Finally
            ' Restored in Finally so that later tests reach MapsService again even when the
            ' assertion above fails.
            Registry.SetValue(settings, "ServiceURL", service)
        End Try
        ' The held request goes on to the service, and its answer back.
        Using client = held.AcceptTcpClient(), stream = client.GetStream(), reader As New StreamReader(stream)
            ' The request line has the form "METHOD /path HTTP/1.1". Taking its second word and
            ' dropping the leading "/" gives a path that can be appended to the service URL, which
            ' ends in "/"; "GET /geocode/json?a=b HTTP/1.1" gives "geocode/json?a=b".
            Dim request = reader.ReadLine().Split(" "c)(1).Substring(1)
            ' Reads the header lines up to the blank line that ends them, so the whole request is
            ' consumed before any answer is written.
            Do Until String.IsNullOrEmpty(reader.ReadLine())
            Loop
            ' The body is encoded to bytes before the header is built, so Content-Length counts
            ' bytes rather than characters.
            Dim body = Text.Encoding.UTF8.GetBytes(New Net.WebClient().DownloadString(service & request))
            ' "Connection: close" tells the add-in's client not to reuse this socket, which is
            ' closed when the Using block ends.
            Dim head = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            stream.Write(head, 0, head.Length)
            stream.Write(body, 0, body.Length)
        End Using
        held.Stop()
        ' Host.Cell with row 1, column 2 fills B1 and calculates. A1 keeps its Geocode formula,
        ' which by now should have received the forwarded answer.
        Host.Cell("=Geocode(""country"",""Atlantis"")", 1, 2)
        ' Both values are compared as strings, so the latitude must arrive in A1 as text. WaitFor
        ' gives up after ten seconds, and the test then fails.
        Assert.True(Host.WaitFor(Function() "40.4167754".Equals(Value(1, 1)) AndAlso "Nothing found".Equals(Value(1, 2))))
    End Sub

    ''' <summary>An empty mode is driving; an unknown one is left to the service's default.</summary>
    <Fact>
    Public Sub TravelModes()
        ' The shared prefix stops before the mode argument; each cell appends its own mode and the
        ' closing parenthesis.
        Const travel = "=Travel(""distance"",""Berlin"",""Rome"","
        ' A single row, so A1 uses "driving", B1 an empty mode and C1 "flying".
        SetCells({{travel & """driving"")", travel & """"")", travel & """flying"")"}})
        Assert.True(Host.WaitFor(Function() {1, 2}.All(Function(c) "1182550".Equals(Value(1, c)))))
        ' C1 is read only after the wait for A1 and B1, and must show the unknown mode followed by
        ' "?".
        Assert.Equal("flying?", Value(1, 3))
    End Sub

    <Fact>
    Public Sub TravellingSalesmanOrdersCities()
        ' Columns A to C hold name, latitude and longitude, and column D holds the formula over
        ' them; row 5 has only the total in D5.
        SetCells({{"Paris", "48.8566", "2.3522", "=TravellingSalesman(A1,B1,C1)"},
                  {"Rome", "41.9028", "12.4964", "=TravellingSalesman(A2,B2,C2)"},
                  {"London", "51.5072", "-0.1276", "=TravellingSalesman(A3,B3,C3)"},
                  {"Berlin", "52.52", "13.405", "=TravellingSalesman(A4,B4,C4)"},
                  {"", "", "", "=TravellingSalesmanDistance()"}})
        ' Column D of rows 1 to 4 (Paris, Rome, London, Berlin) must read 1, 2, 4, 3.
        Assert.Equal({1.0, 2.0, 4.0, 3.0}, Enumerable.Range(1, 4).Select(Function(r) CDbl(Value(r, 4))))
        Assert.Equal(3562.92, CDbl(Value(5, 4)), 2)
    End Sub

    <Fact>
    Public Sub PlusCodeSuppressesPlaceholders()
        ' Every placeholder an upstream formula can leave (empty, "Fetching...", "Nothing found",
        ' "0"), including one given as the second argument, makes PlusCode return empty text.
        For Each formula In {"=PlusCode("""")", "=PlusCode(""Fetching..."")", "=PlusCode(""latitude"",""Fetching..."")", "=PlusCode(""Nothing found"")", "=PlusCode(""0"")"}
            Assert.Equal("", Host.Cell(formula))
        Next
        Assert.Equal("Invalid coordinates x", Host.Cell("=PlusCode(""x"",""1"")"))
    End Sub

    <Fact>
    Public Sub RegexGroupAndItemErrors()
        ' The prefix supplies the text "1a 2b" and a two-group pattern; each assertion appends the
        ' group argument and the item argument.
        Const rx = "=Regex(""1a 2b"",""(\d)(\w)"","
        Assert.Equal("!Group must be >= 0", Host.Cell(rx & "-1,0)"))
        Assert.Equal("!Group 2 >= matches 2", Host.Cell(rx & "2,0)"))
        Assert.Equal("!Invalid group x", Host.Cell(rx & """x"",0)"))
        Assert.Equal("!Item 3 >= Group(0).Items 3", Host.Cell(rx & "0,3)"))
        ' Unlike the group errors above, a non-numeric item gives a message without the leading
        ' "!".
        Assert.Equal("Item number x is not numeric", Host.Cell(rx & "0,""x"")"))
    End Sub

    <Fact>
    Public Sub GeodesixDrawsAndRefuses()
        Dim before = Scripts("DrawCircle(1,48.85,2.29,100,")
        ' A valid drawcircle returns empty text and adds exactly one matching script; latitude 999
        ' returns the exception text after "! " instead.
        Assert.Equal("", Host.Cell("=Geodesix(""drawcircle"",1,48.85,2.29,100,""c"",""FF0000"",0.5,2,""00FF00"",0.3)"))
        Assert.Equal(before + 1, Scripts("DrawCircle(1,48.85,2.29,100,"))
        Assert.StartsWith("! System.ArgumentException: latitude must be between -180 and 180: 999",
                          Host.Cell("=Geodesix(""drawcircle"",1,999,2.29,100,""c"",""FF0000"",0.5,2,""00FF00"",0.3)").ToString)
    End Sub

    ''' <summary>Each drawing request sends its script, with its arguments, to the map.</summary>
    <Fact>
    Public Sub GeodesixDrawingRequestsSendTheirScripts()
        ' Each pair holds the Geodesix arguments and the exact script expected. Point lists
        ' written "lat,lng;lat,lng" become one flat bracketed array. drawpolygon, drawpolyline and
        ' drawline all produce DrawPolygon. Text goes in single quotes with an apostrophe escaped
        ' as \', and drawdirections' "true"/"false" are sent bare while overlay's are quoted.
        For Each request In {({"""drawpolygon"",2,""48,2;49,3;48,3"",""p"",""FF0000"",0.5,2,""00FF00"",0.3", "DrawPolygon(2,[48,2,49,3,48,3],'p','FF0000',0.5,2,'00FF00',0.3)"}),
                             ({"""drawpolyline"",3,""48,2;49,3"",""l"",""0000FF"",1,4", "DrawPolygon(3,[48,2,49,3],'l','0000FF',1,4)"}),
                             ({"""drawdirections"",4,""48.85,2.29;51.5,-0.12"",""walking"",""FF0000"",0.5,2,""true"",""false""", "DrawDirections(4,[48.85,2.29,51.5,-0.12],'walking','FF0000',0.5,2,true,false)"}),
                             ({"""drawline"",5,48,2,49,3,""ln"",""00FF00"",0.5,2", "DrawPolygon(5,[48,2,49,3],'ln','00FF00',0.5,2)"}),
                             ({"""drawmarker"",6,48.85,2.29,""pin.png"",""m""", "DrawMarker(6,48.85,2.29,'pin.png','m')"}),
                             ({"""drawinfowindow"",7,48.85,2.29,""<b>it's</b>""", "DrawInfoWindow(7,48.85,2.29,'<b>it\'s</b>')"}),
                             ({"""overlay"",2,""false""", "Overlay(2,'false')"})}
            Host.Cell("=Geodesix(" & request(0) & ")")
            Assert.Equal(request(1), Host.OnUI(Function() Host.AddIn.Browser.Scripts.Last))
        Next
        ' Where "," is the decimal separator the page still gets "." decimals.
        InGerman(Sub()
                     ' Under de-DE the points use "," decimals and ";" between values, yet the
                     ' script must show the same "." numbers as the invariant-culture call above.
                     Host.Cell("=Geodesix(""drawdirections"",8,""48,85;2,29;51,5;-0,12"",""walking"",""FF0000"",0.5,2,""true"",""false"")")
                     Assert.Equal("DrawDirections(8,[48.85,2.29,51.5,-0.12],'walking','FF0000',0.5,2,true,false)", Host.AddIn.Browser.Scripts.Last)
                 End Sub)
        ' The second point's latitude is out of range, and the message numbers it "(2)", so points
        ' are counted from 1.
        Assert.StartsWith("! System.ArgumentException: latitude(2) must be between -180 and 180",
                          Host.Cell("=Geodesix(""drawpolyline"",3,""48,2;999,3"",""l"",""0000FF"",1,4)").ToString)
        Assert.StartsWith("! System.ArgumentException: mode must be one of 'walking', 'driving', 'bicycling': 'flying'",
                          Host.Cell("=Geodesix(""drawdirections"",4,""48,2;49,3"",""flying"",""FF0000"",0.5,2,""true"",""false"")").ToString)
    End Sub

    ''' <summary>A call repeated within a second is not run again, unless the first one failed.</summary>
    <Fact>
    Public Sub GeodesixDuplicateCallsAndFailedCallReset()
        ' A marker id unique to this test, so the count of scripts starting "DrawMarker(7,"
        ' reflects only its own calls.
        Const marker = "=Geodesix(""drawmarker"",7,48.85,2.29,"""",""udf"")"
        Dim before = Scripts("DrawMarker(7,")
        Host.Cell(marker)
        Host.Cell(marker)
        ' The second identical call, made within the same second, adds no script.
        Assert.Equal(before + 1, Scripts("DrawMarker(7,"))
        Thread.Sleep(1100)
        Host.Cell(marker)
        ' After the pause of more than a second the same call runs again.
        Assert.Equal(before + 2, Scripts("DrawMarker(7,"))

        ' The Guid in "N" format (32 hex digits, no hyphens) gives a path that no file occupies
        ' yet, so the first drawkml must fail.
        Dim kml = Path.Combine(Path.GetTempPath(), "udf" & Guid.NewGuid.ToString("N") & ".kml")
        Dim drawkml = "=Geodesix(""drawkml"",4,""file://" & kml & """,""k"",""FF0000"",0.5,2,""00FF00"",0.3)"
        Assert.StartsWith("! ", Host.Cell(drawkml).ToString)
        ' The file now exists and the same formula is entered again, well within a second of the
        ' failed call; it must run and return empty text because the failure did not count as a
        ' recent call.
        File.WriteAllText(kml, "<kml><Placemark><coordinates>2,48 3,49 2,49</coordinates></Placemark></kml>")
        Try
            Assert.Equal("", Host.Cell(drawkml))
        Finally
            File.Delete(kml)
        End Try
    End Sub

    <Fact>
    Public Sub AddinRegisterAddsAndRemovesTheOpenValue()
        ' Counts the values under Excel 16.0's Options key whose names start with "OPEN" and whose
        ' data is exactly /A "GeodesiX.UDF"; a missing key counts as 0.
        Dim opens = Function()
                        Using key = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\16.0\Excel\Options")
                            Return If(key Is Nothing, 0, key.GetValueNames.Count(Function(n) n.StartsWith("OPEN") AndAlso key.GetValue(n).ToString = "/A ""GeodesiX.UDF"""))
                        End Using
                    End Function
        ' Registering must leave exactly one such value, and unregistering none.
        GeodesixUDF.AddinRegister(GetType(GeodesixUDF))
        Assert.Equal(1, opens())
        GeodesixUDF.AddinUnregister(GetType(GeodesixUDF))
        Assert.Equal(0, opens())
    End Sub

End Class
