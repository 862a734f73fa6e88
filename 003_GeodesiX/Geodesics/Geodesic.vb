Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq

''' <summary>
''' Runs queries against the maps web service with an API key. The service's base address is
''' the registry value ServiceURL under HKCU\Software\GeodesiX (Google's by default), and the
''' values Language and Region there, when set, go with every request.
''' </summary>
Public Class Geodesic
    Private Const SettingsKey As String = "HKEY_CURRENT_USER\Software\GeodesiX"
    Private ReadOnly context As SynchronizationContext
    Private ReadOnly key As String

    Public Event Starting(query As Query)
    Public Event Completed(query As Query)

    ''' <summary>With a context the events are posted through it; with Nothing they are raised
    ''' on the thread that runs the query.</summary>
    Public Sub New(context As SynchronizationContext, key As String)
        Me.context = context
        Me.key = key
    End Sub

    ''' <summary>Raises Starting, starts the request and returns at once; Completed follows.</summary>
    Public Sub Run(query As Query)
        Dim address = Setting("ServiceURL", "https://maps.googleapis.com/maps/api/")
        If Not address.EndsWith("/") Then address &= "/"
        address &= query.Request()
        If Not String.IsNullOrEmpty(key) Then address &= "&key=" & Uri.EscapeDataString(key)
        For Each name In {"Language", "Region"}
            Dim value = Setting(name, "")
            If value <> "" Then address &= "&" & name.ToLower & "=" & Uri.EscapeDataString(value)
        Next
        Raise(Sub() RaiseEvent Starting(query))
        Task.Run(Sub() Execute(query, address))
    End Sub

    Private Sub Execute(query As Query, address As String)
        Try
            Dim request = CType(WebRequest.Create(address), HttpWebRequest)
            request.Timeout = query.TimeoutSeconds * 1000
            request.ReadWriteTimeout = request.Timeout
            Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Dim answer = JObject.Parse(reader.ReadToEnd())
                Dim status = CStr(answer("status"))
                If status = "OK" Then query.Parse(answer)
                query.StatusText = If(status, "")
            End Using
        Catch ex As WebException
            query.StatusText = ex.Status.ToString
        Catch ex As Exception
            query.StatusText = ex.Message
        End Try
        If query.StatusText = "" Then query.StatusText = "NO_STATUS"
        query.IsCompleted = True
        Raise(Sub() RaiseEvent Completed(query))
    End Sub

    Private Sub Raise(raiser As Action)
        If context Is Nothing Then
            raiser()
        Else
            context.Post(Sub(state) raiser(), Nothing)
        End If
    End Sub

    Private Shared Function Setting(name As String, defaultValue As String) As String
        Dim value = Registry.GetValue(SettingsKey, name, Nothing)
        If value Is Nothing OrElse value.ToString = "" Then Return defaultValue
        Return value.ToString
    End Function

End Class
