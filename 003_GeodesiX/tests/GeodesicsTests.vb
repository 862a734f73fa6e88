Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Geodesics
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Geodesics against the MapsService stand-in, a listener that never answers and a closed port,
''' each reached through the ServiceURL registry value (restored afterwards); and the solver and
''' great-circle distance.
''' </summary>
<Collection("ServiceURL")>
Public Class GeodesicsTests
    Implements IDisposable

    Private Const SettingsKey As String = "HKEY_CURRENT_USER\Software\GeodesiX"
    ''' <summary>
    ''' xUnit creates one instance per test, so every test captures the value before RunAt
    ''' overwrites it. Nothing means the value was absent.
    ''' </summary>
    Private ReadOnly savedURL As Object = Registry.GetValue(SettingsKey, "ServiceURL", Nothing)

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key = Registry.CurrentUser.CreateSubKey("Software\GeodesiX")
            ' An absent value is deleted again; passing False stops DeleteValue from throwing when
            ' it is already gone.
            If savedURL Is Nothing Then key.DeleteValue("ServiceURL", False) Else key.SetValue("ServiceURL", savedURL)
        End Using
    End Sub

    ''' <summary>
    ''' Port 0 lets the system choose a free port. The listener stops at once, leaving the port free
    ''' for the service, or unanswered for ConnectFailure.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Runs the query against 127.0.0.1:port and waits for Completed.</summary>
    Private Shared Function RunAt(port As Integer, query As Query, Optional key As String = "test-key") As Query
        ' The service URL is rewritten before every query, so each call targets its own port.
        Registry.SetValue(SettingsKey, "ServiceURL", "http://127.0.0.1:" & port & "/")
        Dim done As New ManualResetEventSlim
        Dim geodesic As New Geodesic(Nothing, key)
        ' The handler only signals. The 20-second wait fails the test if Completed never fires.
        AddHandler geodesic.Completed, Sub(q) done.Set()
        geodesic.Run(query)
        Assert.True(done.Wait(20000), "no Completed")
        Assert.True(query.Completed)
        Return query
    End Function

    <Fact>
    Public Sub GeocodeAndDirectionsAgainstMapsService()
        Dim port = FreePort()
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(GeodesicsTests).Assembly.Location), "MapsService.exe")
        ' The service runs under mono with the port as its argument. Its output is redirected so
        ' the next line can wait for "listening" before the first query.
        Dim service = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & port) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            Assert.Contains("listening", service.StandardOutput.ReadLine())

            Dim geo = RunAt(port, New GeoQuery("eiffel tower", 10))
            Assert.Equal("OK", geo.Status)
            Assert.Equal("eiffel tower", geo.Field("location"))
            ' Field returns text, so coordinates are parsed in the invariant culture to match
            ' whatever the current culture is.
            Assert.Equal(48.8583701, Double.Parse(geo.Field("latitude"), Globalization.CultureInfo.InvariantCulture))
            Assert.Equal(2.2944813, Double.Parse(geo.Field("longitude"), Globalization.CultureInfo.InvariantCulture))
            Assert.EndsWith("Paris, France", geo.Field("formatted_address"))
            Assert.Equal("France", geo.Field("country"))
            Assert.Equal("", geo.Field("postal_code"))
            Assert.Equal("ZERO_RESULTS", RunAt(port, New GeoQuery("Atlantis", 10)).Status)
            ' The same query with an empty key must be refused.
            Assert.Equal("REQUEST_DENIED", RunAt(port, New GeoQuery("Paris", 10), "").Status)

            Dim travel = RunAt(port, New TravelQuery("Paris", "London", "walking", 10))
            Assert.Equal("OK", travel.Status)
            ' GreatCircleDistance is scaled by 1000 here, so the expected distance is in metres,
            ' with a tolerance of one metre each way.
            Dim metres = GreatCircleDistance(48.856614, 2.3522219, 51.5072178, -0.1275862) * 1000
            Assert.InRange(CDbl(travel.Field("distance")), metres - 1, metres + 1)
            ' Walking is expected at 5 km/h, which is 1.389 m/s. For 343.5 km that gives about
            ' 247,320 s, the 68 hours 42 mins checked below.
            Assert.InRange(CDbl(travel.Field("duration")), metres / (5 / 3.6) - 1, metres / (5 / 3.6) + 1)
            Assert.Equal("343.5 km", travel.Field("distance_text"))
            Assert.Equal("68 hours 42 mins", travel.Field("duration_text"))
            Assert.Equal("Paris, France", travel.Field("start_address"))
            Assert.Equal("London, UK", travel.Field("end_address"))
            Assert.Equal("INVALID_REQUEST", RunAt(port, New TravelQuery("Paris", "London", "flying", 10)).Status)
        Finally
            ' Killing the service in Finally means it never outlives the test, even when an
            ' assertion fails.
            service.Kill()
            service.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub TimeOutAndNoConnectionBecomeTheStatus()
        Dim mute As New TcpListener(IPAddress.Loopback, 0)
        mute.Start() ' accepts connections into its backlog and never answers
        Try
            Dim sw = Stopwatch.StartNew()
            Assert.Equal("Timeout", RunAt(CType(mute.LocalEndpoint, IPEndPoint).Port, New GeoQuery("Paris", 1)).Status)
            ' A GeoQuery built with 1 must report Timeout after 0.9 to 5 seconds.
            Assert.InRange(sw.ElapsedMilliseconds, 900, 5000)
        Finally
            mute.Stop()
        End Try
        ' Nothing listens on a port that FreePort has just released, so the connection is refused.
        Assert.Equal("ConnectFailure", RunAt(FreePort(), New GeoQuery("Paris", 5)).Status)
    End Sub

    <Fact>
    Public Sub SolverFollowsTheShortestRoundTripAndAMove()
        ' Corners of a 1 degree square, added out of their order round it.
        Dim tss As New TravellingSalesmanSolver
        Dim a = tss.AddCity("A", 1, 1, 0, 0)
        ' With only one city there is no round trip, so the distance stays at Double.MaxValue.
        Assert.Equal(Double.MaxValue, tss.ShortestDistance)
        Dim c = tss.AddCity("C", 2, 1, 1, 1)
        Dim b = tss.AddCity("B", 3, 1, 0, 1)
        Dim d = tss.AddCity("D", 4, 1, 1, 0)
        ' The last two arguments place A (0,0), C (1,1), B (0,1) and D (1,0), so the orders follow
        ' the square from A whatever order the cities were added in.
        Assert.Equal({1, 2, 3, 4}, {a.order, b.order, c.order, d.order})
        ' The sum runs over the square's four sides and is compared to 6 decimal places.
        Assert.Equal(GreatCircleDistance(0, 0, 0, 1) + GreatCircleDistance(0, 1, 1, 1) +
                     GreatCircleDistance(1, 1, 1, 0) + GreatCircleDistance(1, 0, 0, 0), tss.ShortestDistance, 6)
        ' "c" finds the city added as "C".
        Assert.Same(c, tss.Cities("c"))

        ' C moves west of A and D: the round trip becomes A, C, D, B (from A towards C, which was
        ' added before B).
        c.lat = 0.5
        c.lon = -1
        ' Only the coordinates were assigned, so the test expects the orders to be recomputed on
        ' assignment alone.
        Assert.Equal({1, 2, 3, 4}, {a.order, c.order, d.order, b.order})
    End Sub

End Class
