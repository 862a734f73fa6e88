' A user control that hosts a WebView2 browser taken from the add-in instance, with an address
' toolbar and a status bar, and uses it to show a map page or an ordinary web page. Map page URLs
' are built from the file name plus query parameters from settings, the language, the region bias
' and a registry key value. Messages posted by the page's script come back as ClickedOnMap and
' ZoomChanged events. Scripts sent through RunScript switch to the geocoder page first and are
' queued until NavigationCompleted marks the page loaded. Option Compare Text makes the string
' comparisons with = and <> in this class case-insensitive.
Option Compare Text

Imports System.Web
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core

Imports Utilities
Imports Utilities.CustomLog
Imports System.Text
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<ComVisible(False)>
Public Class GoogleMap
    Inherits System.Windows.Forms.UserControl

    Dim _Language As String = ""
    Dim _Regionbias As String = ""

    Public Event ClickedOnMap(coordinates As String)
    Public Event ZoomChanged(zoom As Integer)
    Public Event SourceChanged(url As String)
    Public Event Vertices(count As Integer)
    Public Event Navigated()
    Public Event Navigating()

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ' Writes a value named 1400 as 0 under zone 0 and its lockdown counterpart in the
            ' current user's settings; if a key cannot be opened or written, the exception is
            ' logged and construction carries on.
            Dim regedit = Utilities.Registry.HKEYCurrentUser()
            Dim key1 = regedit.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\Zones\0", True)
            key1.SetValue("1400", 0)
            key1.Dispose()
            Dim key2 = regedit.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\Lockdown_Zones\0", True)
            key2.SetValue("1400", 0)
            key2.Dispose()
            regedit.Dispose()
        Catch ex As Exception
            Logger.[Error]("Couldn't set registry key for javascript")
        End Try
        ' Hides both the address toolbar and the status bar, since the AddressBar setter drives
        ' both.
        AddressBar = False
    End Sub

    ''' <summary>
    ''' Does nothing in the designer; at run time it adopts the add-in's existing browser, enables
    ''' web messages so the page can post to Browser_WebMessageReceived, and docks the browser into
    ''' this control.
    ''' </summary>
    Private Sub GoogleMap_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsDesignerHosted_.IsDesignerHosted(Me) Then
            Dim thisXL = CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, GeodesiXEXL)
            Me.Browser = thisXL.Browser
            Me.Browser.CoreWebView2.Settings.IsWebMessageEnabled = True

            AddHandler Me.Browser.NavigationStarting, AddressOf Browser_NavigationStarting
            AddHandler Me.Browser.NavigationCompleted, AddressOf Browser_NavigationCompleted
            AddHandler Me.Browser.SourceChanged, AddressOf Browser_SourceChanged
            AddHandler Me.Browser.KeyDown, AddressOf Browser_KeyDown
            AddHandler Me.Browser.KeyUp, AddressOf Browser_KeyUp

            AddHandler Me.Browser.CoreWebView2.HistoryChanged, AddressOf Browser_HistoryChanged
            AddHandler Me.Browser.CoreWebView2.DocumentTitleChanged, AddressOf Browser_DocumentTitleChanged
            AddHandler Me.Browser.CoreWebView2.NewWindowRequested, AddressOf Browser_NewWindowRequested

            AddHandler Me.Browser.CoreWebView2.WebMessageReceived, AddressOf Browser_WebMessageReceived
            Me.Browser.CoreWebView2.AddWebResourceRequestedFilter("*", CoreWebView2WebResourceContext.Image)

            Me.Controls.Add(Me.Browser)
            ' Docked last (front), it fills what the address and status bars leave.
            Me.Browser.BringToFront()
            Me.Browser.Dock = DockStyle.Fill
            Me.Browser.Visible = True
        End If
    End Sub

    Public Browser As WebView2

    Private Sub Browser_ProgressChanged(sender As Object, e As WebBrowserProgressChangedEventArgs)
        ' This is not called !
        If e.MaximumProgress > 0 Then
            Progress.Maximum = CInt(e.MaximumProgress)
        End If

        If e.CurrentProgress < 0 Then
            StatusBar.Text = "Complete"
        Else
            StatusBar.Text = $"{e.CurrentProgress}\1000K/{Progress.Maximum}\1000K"
            ' A ProgressBar throws if Value is above Maximum, so larger progress is clamped.
            If e.CurrentProgress > Progress.Maximum Then
                Progress.Value = Progress.Maximum
            Else
                Progress.Value = CInt(e.CurrentProgress)
            End If
        End If
    End Sub

    Private Sub Browser_HistoryChanged(sender As Object, e As Object)
        btnBack.Enabled = Browser.CoreWebView2.CanGoBack
        btnForward.Enabled = Browser.CoreWebView2.CanGoForward
    End Sub

    Private Sub Browser_NewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        ' Completes the deferral at once without setting a new window or Handled, so the request
        ' keeps its default handling.
        e.GetDeferral().Complete()
    End Sub

    Private Sub Browser_KeyUp(sender As Object, e As KeyEventArgs)

    End Sub

    Private Sub Browser_KeyDown(sender As Object, e As KeyEventArgs)

    End Sub

    Private Sub Browser_DocumentTitleChanged(sender As Object, e As Object)
        Me.Text = Browser.CoreWebView2.DocumentTitle
    End Sub

    ''' <summary>
    ''' Going through the URL setter updates the address box and raises SourceChanged. Progress is
    ''' reset to a 0 to 100 range, and both this control and its parent get a wait cursor, so Parent
    ''' must be set.
    ''' </summary>
    Private Sub Browser_NavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        Me.URL = e.Uri
        StatusBar.Visible = True
        Progress.Visible = True
        Progress.Minimum = 0
        Progress.Maximum = 100
        Progress.Value = 0
        StatusBar.Text = ""
        btnHome.Image = My.Resources.Earth16gif
        Me.Cursor = Cursors.WaitCursor
        Me.Parent.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub Browser_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        Progress.Visible = False
        If e.IsSuccess Then
            StatusBar.Visible = False
        Else
            ' On failure the status bar stays visible and shows the name of the WebView2 error
            ' status.
            StatusText.Text = [Enum].GetName(GetType(CoreWebView2WebErrorStatus), e.WebErrorStatus)
            StatusText.Visible = True
        End If
        Me.Cursor = Cursors.Default
        Me.Parent.Cursor = Cursors.Default
        btnHome.Image = My.Resources.Earth16jpg
        btnBack.Enabled = Browser.CanGoBack
        btnForward.Enabled = Browser.CanGoForward
        btnRefresh.Enabled = URL <> ""
        Progress.Visible = False
        ' Navigated is raised before _Loaded is set, so a RunScript call from its handlers is
        ' queued and then run by the loop below.
        RaiseEvent Navigated()
        _Loaded = True
        ' Queued scripts start in the order they were queued; ExecuteScriptAsync is not awaited,
        ' so each one is started without waiting for the previous one.
        For Each waiting As String In _Pending
            Browser.ExecuteScriptAsync(waiting)
        Next
        _Pending.Clear()
        If Debugger.IsAttached Then
            Browser.CoreWebView2.OpenDevToolsWindow()
        End If
    End Sub

    Private Sub Browser_WebMessageReceived(sender As Object, e As CoreWebView2WebMessageReceivedEventArgs)
        ' The page posts a JSON object with "command" and "data"; if either is missing, indexing
        ' gives Nothing and ToString throws. Commands other than the two below are ignored.
        Dim json = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Newtonsoft.Json.Linq.JObject)(e.WebMessageAsJson)
        Dim cmd = json("command").ToString() ' returns called function: latlong and zoomchanged
        Dim data = json("data").ToString()
        Select Case cmd
            Case "latlong"
                RaiseEvent ClickedOnMap(data)
            Case "zoomchanged"
                ' The data is the new zoom level as text, e.g. "12" becomes 12, which is kept and
                ' reported.
                _CurrentZoom = CInt(data)
                RaiseEvent ZoomChanged(_CurrentZoom)
        End Select
    End Sub

    Private Sub Browser_SourceChanged(sender As Object, e As CoreWebView2SourceChangedEventArgs)
        Me.URL = Browser.Source.ToString()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Browser.Reload()
    End Sub

    Private Sub btnHome_Click(sender As Object, e As EventArgs) Handles btnHome.Click
        NavigateURL("www.google.com")
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Browser.GoBack()
    End Sub

    Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles btnForward.Click
        Browser.GoForward()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        CType(Parent, Map).AddressBarVisible = False
    End Sub

    Private Sub btnQuadrants_Click(sender As Object, e As EventArgs) Handles btnQuadrants.Click
        CType(Parent, Map).btnQuadrants_Click(sender, e)
    End Sub

    Private Sub txtAddress_KeyDown(sender As Object, e As KeyEventArgs) Handles txtAddress.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' The box shows the full address, scheme included, once a page has loaded.
            If txtAddress.Text.Contains("://") Then
                Navigate(txtAddress.Text)
            Else
                NavigateURL(txtAddress.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The status bar's visibility follows the toolbar's, although navigation also shows and hides
    ''' it.
    ''' </summary>
    Public Property AddressBar As Boolean
        Get
            Return AddressToolStrip.Visible
        End Get
        Set
            AddressToolStrip.Visible = Value
            StatusBar.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Skips the parameter if its name or value is empty, and appends the value as it stands. The
    ''' first parameter gets "?" and later ones "&amp;": api, then version, give
    ''' ?api=...&amp;version=....
    ''' </summary>
    Private Sub AddURLParm(ByRef url As String, parm As String, value As String)
        If parm <> "" AndAlso value <> "" Then
            If url.Contains("?") Then
                url += "&" & parm & "=" & value
            Else
                url += "?" & parm & "=" & value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Last zoom level reported by the page.
    ''' </summary>
    Private _CurrentZoom As Integer
    Public Sub ChangeZoom(delta As Integer)
        ' Goes straight to the browser, not through RunScript, so it neither switches to the
        ' geocoder page nor waits for loading.
        Browser.ExecuteScriptAsync("ChangeZoom(" & delta.ToString() & ")")
    End Sub

    Public Property Language As String
        Get
            Return _Language
        End Get
        Set(value As String)
            ' Nothing is ignored, and since comparison is case-insensitive, "EN" after "en" does
            ' not reload the map.
            If value IsNot Nothing AndAlso _Language <> value Then
                ' User changed language
                _Language = value
                RefreshMap()
            End If
        End Set
    End Property

    Public ReadOnly Property Language2 As String
        Get
            ' Keeps the first two characters, e.g. "en-GB" gives "en"; shorter values, including
            ' "", come back unchanged.
            Dim lng = _Language
            If lng.Length > 2 Then
                lng = lng.Substring(0, 2)
            End If
            Return lng
        End Get
    End Property

    Dim _LatLong As String
    Public ReadOnly Property LatLong As String
        Get
            Return _LatLong
        End Get
    End Property


    ''' <summary>
    ''' Calls the page's SetMapStyle, then saves the style so that later map URLs carry it as the
    ''' mapstyle parameter.
    ''' </summary>
    Public Function MapStyle(style As String) As String
        Logger.Debug("MapStyle {0}", style)
        Browser.ExecuteScriptAsync("SetMapStyle('" & style & "')")
        My.Settings.MapStyle = style
        My.Settings.Save()
        Return My.Settings.MapStyle
    End Function

    Public Sub Navigate(url As String)
        Navigate2(url, "url")
    End Sub

    Dim _MapFile As String = ""
    ''' <summary>
    ''' The file is remembered so RefreshMap can reload it with the current language and region.
    ''' </summary>
    Public Sub NavigateMap(filename As String, pagename As String)
        _MapFile = filename
        Dim _url = "file://" & filename
        AddURLParm(_url, "api", My.Settings.GoogleMapsURI)     ' "https://maps.googleapis.com/maps/api/js")
        AddURLParm(_url, "version", My.Settings.GoogleMapsVersion)
        AddURLParm(_url, "language", Me.Language2)
        AddURLParm(_url, "region", _Regionbias)
        AddURLParm(_url, "mapstyle", My.Settings.MapStyle)
        AddURLParm(_url, "key", MyRegistry.RegistryValue("Key"))
        Navigate2(_url, pagename)
    End Sub


    Public Sub NavigateURL(url As String)
        Dim _url = "https://" & url
        Navigate2(_url, "url")
    End Sub

    Private Sub Navigate2(url As String, pagename As String)
        StatusText.Visible = False

        Dim safeURL As String = url
        Try
            ' Only checks that the string parses as a Uri; on failure the message is shown and
            ' _Showing and _Loaded keep their earlier values.
            Dim u = New Uri(url)
        Catch ex As Exception
            StatusText.Text = ex.Message
            StatusText.Visible = True
            StatusBar.Visible = True
            Return
        End Try

        Try
            ' These are set before navigation is attempted, and RunScript relies on them to decide
            ' whether to load the geocoder page and whether its script waits for the page.
            _Showing = pagename
            _Loaded = False
            If My.Settings.LogLevel = "Debug" OrElse My.Settings.LogLevel = "Trace" Then
                safeURL = url
                ' The log drops everything from the character before "key=", e.g.
                ' "...&mapstyle=x&key=abc" is logged as "...&mapstyle=x"; a URL without a key is
                ' logged whole.
                Dim i = safeURL.IndexOf("key=")
                If i > 0 Then
                    safeURL = safeURL.Substring(0, i - 1)
                End If
                Logger.Debug("Navigate {0}", safeURL)
            End If
            Browser.CoreWebView2.Navigate(url)
        Catch ex As Exception
            Msgs_.ShowBox("Error navigating to " & safeURL &
                Utilities.Constants.vbCRLF & ex.Message, "Browser error",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

    Public Sub RefreshMap()
        ' The map page is loaded again, so that it takes the current language and region.
        If Showing <> "url" AndAlso _MapFile <> "" Then NavigateMap(_MapFile, Showing)
    End Sub

    ''' <summary>
    ''' Kept as at most two characters, e.g. "GBR" becomes "GB"; Nothing is ignored and the map
    ''' reloads only when the value changes.
    ''' </summary>
    Public Property RegionBias As String
        Get
            Return _Regionbias
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                If value.Length > 2 Then
                    value = value.Substring(0, 2)
                End If
                If _Regionbias <> value Then
                    _Regionbias = value
                    RefreshMap()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' False from the start of each navigation until it completes; scripts arriving meanwhile wait
    ''' in _Pending.
    ''' </summary>
    Dim _Loaded As Boolean = False
    Private ReadOnly _Pending As New List(Of String)
    Public Sub RunScript(func As String, ParamArray args() As Object)
        ' Converts parameters to a JavaScript argument list
        Dim _args As New StringBuilder
        ' Booleans become true or false. A string starting with "[" is passed raw as an array
        ' literal. Other strings are quoted, with backslash, apostrophe and line breaks escaped.
        ' Everything else goes in through ToString with the invariant culture, so 0.5 stays 0.5.
        ' Example: RunScript("f", "a'b", True, 3, "[1,2]") gives f('a\'b',true,3,[1,2]).
        For i As Integer = 0 To args.Count - 1
            Select Case True
                Case TypeOf args(i) Is Boolean
                    If CBool(args(i)) Then
                        _args.Append("true")
                    Else
                        _args.Append("false")
                    End If
                Case TypeOf args(i) Is String AndAlso Not args(i).ToString().StartsWith("[")
                    _args.Append("'")
                    _args.Append(args(i).ToString().Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n"))
                    _args.Append("'")
                Case Else
                    _args.Append(Convert.ToString(args(i), Globalization.CultureInfo.InvariantCulture))
            End Select
            If i < args.Count - 1 Then
                _args.Append(",")
            End If
        Next

        Dim script = $"{func}({_args.ToString()})"
        Logger.Debug($"RunScript {script}")
        ' The named function is expected on the geocoder page, so any other page is replaced by it
        ' first. Until a page has loaded, its scripts wait for NavigationCompleted.
        If Showing <> "geocoder" Then
            ShowDefaultGeocoder()
        End If
        ' When ShowDefaultGeocoder has just started a navigation, _Loaded is False, so the script
        ' is queued and runs after the geocoder page completes. If the geocoder file was missing,
        ' _Showing is unchanged and the script is queued or run as _Loaded stands.
        If _Loaded Then
            Browser.ExecuteScriptAsync(script)
        Else
            _Pending.Add(script)
        End If
    End Sub

    ''' <summary>
    ''' The geocoder page must sit in the application path; if it is absent, or navigation setup
    ''' throws, the error is logged and shown and nothing is navigated.
    ''' </summary>
    Public Sub ShowDefaultGeocoder()
        Dim url As String = ""
        Try
            url = ApplicationPath_.ApplicationPath() & "Geocoder.htm"
            If Not My.Computer.FileSystem.FileExists(url) Then
                Throw New InvalidOperationException(url & " not found. Please re-install GeodesiX")
            End If
            Logger.Debug("ShowDefaultGeocoder {0}", url)
            NavigateMap(url, "geocoder")
        Catch ex As Exception
            Dim msg = $"ShowDefaultGeocoder {url} failed {ex.Message}"
            Logger.Error(msg)
            Msgs_.ShowBox(msg, "Unexpected error",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' "url" for plain web pages, otherwise the page name given to NavigateMap, such as "geocoder";
    ''' it is Nothing before the first navigation, which compares unequal to "geocoder".
    ''' </summary>
    Dim _Showing As String
    Public ReadOnly Property Showing As String
        Get
            Return _Showing
        End Get
    End Property

    ''' <summary>
    ''' The setter only updates the address box and raises SourceChanged; it never navigates. The
    ''' getter reads the browser's current source.
    ''' </summary>
    Public Property URL As String
        Get
            Return Browser.Source.ToString()
        End Get
        Set(value As String)
            txtAddress.Text = value
            RaiseEvent SourceChanged(value)
        End Set
    End Property

End Class
