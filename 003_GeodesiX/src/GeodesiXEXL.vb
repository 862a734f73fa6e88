Imports System.Threading
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports Microsoft.Web.WebView2.WinForms
Imports Utilities

''' <summary>
''' The add-in module that Excel loads, and so the add-in's start. It owns the browser that the map
''' pane shows, the map task pane and the ribbon commands. The constructor needs neither a host nor
''' a synchronization context, so the TroubleShooter can create one on its own.
''' </summary>
Public Class GeodesiXEXL
    Inherits AddinExpress.MSO.ADXAddinModule

    Public TaskPanesManager As New ADXExcelTaskPanesManager
    Public btnMap As New ADXRibbonButton With {.Caption = "Map"}
    Public btnImportXML As New ADXRibbonButton With {.Caption = "Import XML"}

    Private _WebView2Helper As WebView2Helper

    Public Sub New()
        MyBase.New()
        Dim pane = TaskPanesManager.Items.Add()
        pane.TaskPaneClassName = "GeodesiX.Map"
        pane.Position = ADXExcelTaskPanePosition.Right
        AddHandler btnMap.OnClick, AddressOf btnMap_Click
        AddHandler btnImportXML.OnClick, AddressOf btnImportXML_Click
    End Sub

    ''' <summary>
    ''' Nothing until startup has created it. The map pane takes it over when it loads.
    ''' </summary>
    Public ReadOnly Property Browser As WebView2
        Get
            Return _WebView2Helper?.Browser
        End Get
    End Property

    ''' <summary>
    ''' The host application, late-bound.
    ''' </summary>
    Public ReadOnly Property Excel As Object
        Get
            Return Me.HostApplication
        End Get
    End Property

    Public ReadOnly Property MapTaskPane As ADXExcelTaskPanesCollectionItem
        Get
            Return TaskPanesManager.Items(0)
        End Get
    End Property

    ''' <summary>
    ''' Reads the saved pane state. Setting it shows or hides the pane (when the host has made it)
    ''' and saves the state as "visible" or "hidden".
    ''' </summary>
    Public Property TaskPaneVisible As Boolean
        Get
            Return My.Settings.MapPaneState = "visible"
        End Get
        Set(value As Boolean)
            Dim pane = MapTaskPane.TaskPaneInstance
            If pane IsNot Nothing Then pane.Visible = value
            My.Settings.MapPaneState = If(value, "visible", "hidden")
            My.Settings.Save()
        End Set
    End Property

    Private Sub GeodesiXEXL_AddinStartupComplete(sender As Object, e As EventArgs) Handles MyBase.AddinStartupComplete
        Try
            CustomLog.StartLogger(My.Settings.LogLevel)
            Geodesics.Cache.Start(MyRegistry.RegistryValue("Key"), SynchronizationContext.Current)

            ' The helper makes the browser in a continuation posted to this thread, and the map
            ' pane uses its CoreWebView2 as soon as it loads, so messages are pumped until both
            ' exist, for at most five seconds.
            _WebView2Helper = New WebView2Helper()
            Dim sw = Stopwatch.StartNew()
            Do While (Browser Is Nothing OrElse Browser.CoreWebView2 Is Nothing) AndAlso sw.ElapsedMilliseconds < 5000
                Application.DoEvents()
                Thread.Sleep(10)
            Loop
            If Browser Is Nothing Then CustomLog.Logger.Error("The browser was not ready after 5 seconds")

            ' The host makes the pane after this event, so the saved settings are applied once it
            ' has loaded.
            AddHandler Application.Idle, AddressOf ApplySettings
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once, when the map pane has loaded: the saved language, region and pane state.
    ''' </summary>
    Private Sub ApplySettings(sender As Object, e As EventArgs)
        Dim mp = CType(MapTaskPane.TaskPaneInstance, Map)
        If mp Is Nothing OrElse Not mp.Created Then Return
        RemoveHandler Application.Idle, AddressOf ApplySettings
        Try
            mp.Language = My.Settings.Language
            mp.RegionBias = My.Settings.Region
            If Not TaskPaneVisible Then mp.Visible = False
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

    Private Sub btnMap_Click(sender As Object, e As EventArgs)
        Try
            TaskPaneVisible = Not TaskPaneVisible
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

    Private Sub btnImportXML_Click(sender As Object, e As EventArgs)
        Try
            Dim ui = New UIImportXML(Excel)
            ui.Show()
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

End Class
