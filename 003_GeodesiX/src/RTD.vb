Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Real-time data server behind the RTD formulas of Geocode and Travel. A topic reads
''' "Fetching..." until its cached query completes; each completed query asks Excel to refresh.
''' Topics: ("geocode", request, location) and ("directions", request, origin, destination, mode).
''' </summary>
<Guid("b6b6b89c-6e72-41d6-ac54-04e38e9183d2")>
<ProgId("GeodesiX.RTD")>
<ComVisible(True)>
Public Class RTD
    Implements IRtdServer

    ''' <summary>
    ''' Excel's callback, kept from ServerStart until ServerTerminate; QueryCompleted calls
    ''' UpdateNotify on it, and Excel then calls RefreshData.
    ''' </summary>
    Private _Callback As IRTDUpdateEvent
    ''' <summary>
    ''' Topic strings by Excel's topic id. ConnectData adds or overwrites an entry, DisconnectData
    ''' removes one, and RefreshData reports every entry.
    ''' </summary>
    Private ReadOnly _Topics As New Dictionary(Of Integer, String())

    Public Function ServerStart(CallbackObject As IRTDUpdateEvent) As Integer Implements IRtdServer.ServerStart
        _Callback = CallbackObject
        ' Any completed query in the cache triggers one notification, and the next RefreshData
        ' recomputes every topic, not only the topics that query serves.
        AddHandler Geodesics.Cache.QueryCompleted, AddressOf QueryCompleted
        Return 1
    End Function

    Public Function ConnectData(TopicID As Integer, ByRef Strings As Array, ByRef GetNewValues As Boolean) As Object Implements IRtdServer.ConnectData
        ' A Nothing element becomes "", so TopicValue can compare and index the strings without
        ' null checks.
        Dim topic = Strings.Cast(Of Object).Select(Function(s) If(s, "").ToString).ToArray
        _Topics(TopicID) = topic
        GetNewValues = True
        Return TopicValue(topic)
    End Function

    ''' <summary>
    ''' Every connected topic with its current value: row 0 the topic ids, row 1 the values.
    ''' </summary>
    Public Function RefreshData(ByRef TopicCount As Integer) As Array Implements IRtdServer.RefreshData
        ' One column per topic. With no topics the second bound is -1, which gives an empty array
        ' and a TopicCount of 0.
        Dim data(1, _Topics.Count - 1) As Object
        Dim i = 0
        ' Ids and values are written into the same column, so each value stays paired with its
        ' topic id.
        For Each topic In _Topics
            data(0, i) = topic.Key
            data(1, i) = TopicValue(topic.Value)
            i += 1
        Next
        TopicCount = _Topics.Count
        Return data
    End Function

    Public Sub DisconnectData(TopicID As Integer) Implements IRtdServer.DisconnectData
        _Topics.Remove(TopicID)
    End Sub

    Public Function Heartbeat() As Integer Implements IRtdServer.Heartbeat
        Return 1
    End Function

    Public Sub ServerTerminate() Implements IRtdServer.ServerTerminate
        RemoveHandler Geodesics.Cache.QueryCompleted, AddressOf QueryCompleted
        _Topics.Clear()
        _Callback = Nothing
    End Sub

    ''' <summary>
    ''' The completed query is not inspected, because a refresh is cheap: a topic that is still
    ''' pending just reads "Fetching..." again.
    ''' </summary>
    Private Sub QueryCompleted(query As Geodesics.Query)
        _Callback?.UpdateNotify()
    End Sub

    Private Function TopicValue(topic As String()) As Object
        Try
            ' Each value is read from the cache that belongs to the active workbook at the time of
            ' the call.
            Dim excel = AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication
            Dim cache = Geodesics.Cache.WorkbookCache(excel, excel.ActiveWorkbook)
            ' Under Option Compare Text, "GEOCODE" matches "geocode" as well.
            Select Case topic(0)
                Case "geocode"
                    Dim query As Geodesics.GeoQuery = Nothing
                    ' For the topic ("geocode", "latitude", "Paris"), the query is looked up by
                    ' "Paris" and asked for its "latitude" field. A query that is missing or not
                    ' yet completed falls through to "Fetching...".
                    If cache.TryGetQuery(topic(2), query) AndAlso query.Completed Then
                        Return Geocoded_.Geocoded(query, topic(1), topic(2))
                    End If
                Case "directions"
                    Dim query As Geodesics.TravelQuery = Nothing
                    If cache.TryGetQuery(topic(2), topic(3), topic(4), query) AndAlso query.Completed Then
                        Return Traveled_.Traveled(query, topic(1), topic(2), topic(3), topic(4))
                    End If
            End Select
            ' An unknown first string reads "Fetching..." as well.
            Return "Fetching..."
        Catch ex As Exception
            ' Any exception becomes the cell's text, including the one raised when a topic has
            ' fewer strings than its case indexes.
            Return ex.Message
        End Try
    End Function

End Class
