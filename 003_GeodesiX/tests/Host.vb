Imports System.IO
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' The stand-in Excel with GeodesiX loaded as Excel loads it, on a thread of its own that runs a
''' message loop as Excel's window does; tests take their steps there through OnUI. MapsService
''' runs on a free port for the whole run, reached through the ServiceURL registry value, with a
''' key set. GeodesiX keeps Shared state, so every test that uses the host is in the "ServiceURL"
''' collection and none runs beside another.
''' </summary>
Public Module Host
    Private ReadOnly UI As New Lazy(Of Form)(AddressOf StartUI)
    Private ReadOnly Loaded As New Lazy(Of Excel.Application)(AddressOf LoadExcel)
    Private Service As Process

    Private Function StartUI() As Form
        Dim ready As New ManualResetEventSlim
        Dim window As Form = Nothing
        Dim thread As New Thread(Sub()
                                     window = New Form
                                     Dim handle = window.Handle
                                     SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
                                     ready.Set()
                                     Application.Run()
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
        ready.Wait()
        Return window
    End Function

    Public Function OnUI(Of T)(f As Func(Of T)) As T
        Return CType(UI.Value.Invoke(f), T)
    End Function

    Public Sub OnUI(a As Action)
        UI.Value.Invoke(a)
    End Sub

    ''' <summary>
    ''' Waits, pumping the UI thread's messages, until the condition holds or ten seconds pass.
    ''' </summary>
    Public Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do Until OnUI(Function() condition())
            If sw.ElapsedMilliseconds > 10000 Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    Public ReadOnly Property Excel As Excel.Application
        Get
            Return Loaded.Value
        End Get
    End Property

    Public ReadOnly Property AddIn As GeodesiX.GeodesiXEXL
        Get
            Return CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, GeodesiX.GeodesiXEXL)
        End Get
    End Property

    Private Function LoadExcel() As Excel.Application
        StartMapsService()
        Return OnUI(Function()
                        Dim xl As New Excel.Application
                        xl.Workbooks.Add()
                        xl.LoadAddin(GetType(GeodesiX.GeodesiXEXL).Assembly)
                        ' The host shows the map pane, which loads the map.
                        AddIn.MapTaskPane.TaskPaneInstance.Show()
                        Return xl
                    End Function)
    End Function

    Public Sub StartMapsService()
        If Service IsNot Nothing Then Return
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(Host).Assembly.Location), "MapsService.exe")
        Service = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & port) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        Service.StandardOutput.ReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                             Service.Kill()
                                                             If Loaded.IsValueCreated Then OnUI(Sub() AddIn.MapTaskPane.TaskPaneInstance.Dispose())
                                                         End Sub
        Using key = Registry.CurrentUser.CreateSubKey("Software\GeodesiX")
            key.SetValue("ServiceURL", "http://127.0.0.1:" & port & "/")
            key.SetValue("Key", "test-key")
        End Using
    End Sub

    ''' <summary>
    ''' Sets a cell of the active sheet, calculates and gives the cell's value.
    ''' </summary>
    Public Function Cell(formula As String, Optional row As Integer = 1, Optional column As Integer = 1) As Object
        Return OnUI(Function()
                        Dim range = Excel.ActiveWorkbook.ActiveSheet.Cells(row, column)
                        range.Formula = formula
                        Excel.Calculate()
                        Return range.Value
                    End Function)
    End Function
End Module

''' <summary>
''' The "ServiceURL" collection. The user's values under HKCU\Software\GeodesiX and GeodesiX's saved
''' settings are read before its first test and put back after its last.
''' </summary>
<CollectionDefinition("ServiceURL")>
Public Class ServiceURLCollection
    Implements ICollectionFixture(Of UserSettings)
End Class

Public Class UserSettings
    Implements IDisposable
    Private Shared ReadOnly Names As String() = {"Key", "ServiceURL", "Language", "Region"}
    Private ReadOnly Values As Object() = Names.Select(Function(n) Registry.GetValue("HKEY_CURRENT_USER\Software\GeodesiX", n, Nothing)).ToArray
    Private ReadOnly Saved As Dictionary(Of String, Object) = GeodesiX.My.MySettings.Default.Properties.Cast(Of Configuration.SettingsProperty).ToDictionary(
        Function(p) p.Name, Function(p) GeodesiX.My.MySettings.Default(p.Name))

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key = Registry.CurrentUser.CreateSubKey("Software\GeodesiX")
            For i = 0 To Names.Length - 1
                If Values(i) Is Nothing Then key.DeleteValue(Names(i), False) Else key.SetValue(Names(i), Values(i))
            Next
        End Using
        For Each setting In Saved
            GeodesiX.My.MySettings.Default(setting.Key) = setting.Value
        Next
        GeodesiX.My.MySettings.Default.Save()
    End Sub
End Class
