Imports Newtonsoft.Json.Linq

''' <summary>
''' One request to the maps web service. Its fields are filled from the answer when it completes;
''' Status is then the service's own ("OK", "ZERO_RESULTS", "REQUEST_DENIED"...) or the error met
''' on the way ("Timeout", "ConnectFailure"...).
''' </summary>
Public MustInherit Class Query
    Friend StatusText As String = ""
    Friend IsCompleted As Boolean
    Friend ReadOnly TimeoutSeconds As Integer

    Public ReadOnly Property Fields As New Dictionary(Of String, String)

    Protected Sub New(timeoutSeconds As Integer)
        Me.TimeoutSeconds = timeoutSeconds
    End Sub

    Public ReadOnly Property Status As String
        Get
            Return StatusText
        End Get
    End Property

    Public ReadOnly Property Completed As Boolean
        Get
            Return IsCompleted
        End Get
    End Property

    ''' <summary>The field's value, or "" when the query has no such field.</summary>
    Public Function Field(name As String) As String
        Dim value As String = Nothing
        If Fields.TryGetValue(name, value) AndAlso value IsNot Nothing Then Return value
        Return ""
    End Function

    ''' <summary>The request's path and parameters after the service's base address.</summary>
    Friend MustOverride Function Request() As String

    ''' <summary>Takes the fields from the service's answer once its status is "OK".</summary>
    Friend MustOverride Sub Parse(answer As JObject)

End Class

''' <summary>
''' Geocodes a location: its coordinates, formatted address, place id, location type, and one
''' field per address component of the service's first result, named by the component's first
''' type (e.g. "country", "locality", "postal_code").
''' </summary>
Public Class GeoQuery
    Inherits Query

    Public Sub New(location As String, timeoutSeconds As Integer)
        MyBase.New(timeoutSeconds)
        Fields("location") = location
    End Sub

    Friend Overrides Function Request() As String
        Return "geocode/json?address=" & Uri.EscapeDataString(Field("location"))
    End Function

    Friend Overrides Sub Parse(answer As JObject)
        Dim result = answer("results")(0)
        Fields("latitude") = CStr(result("geometry")("location")("lat"))
        Fields("longitude") = CStr(result("geometry")("location")("lng"))
        Fields("formatted_address") = CStr(result("formatted_address"))
        Fields("place_id") = CStr(result("place_id"))
        Fields("location_type") = CStr(result("geometry")("location_type"))
        If result("address_components") IsNot Nothing Then
            For Each component In result("address_components")
                Dim kind = CStr(component("types")(0))
                If kind IsNot Nothing AndAlso Not Fields.ContainsKey(kind) Then Fields(kind) = CStr(component("long_name"))
            Next
        End If
    End Sub

End Class

''' <summary>
''' The route between two places by a mode of travel ("driving", "walking", "bicycling"): its
''' distance in metres, its duration in seconds, the service's texts for both, and the start
''' and end addresses.
''' </summary>
Public Class TravelQuery
    Inherits Query

    Public Sub New(origin As String, destination As String, mode As String, timeoutSeconds As Integer)
        MyBase.New(timeoutSeconds)
        Fields("origin") = origin
        Fields("destination") = destination
        Fields("mode") = mode
    End Sub

    Friend Overrides Function Request() As String
        Return "directions/json?origin=" & Uri.EscapeDataString(Field("origin")) &
               "&destination=" & Uri.EscapeDataString(Field("destination")) &
               "&mode=" & Uri.EscapeDataString(Field("mode"))
    End Function

    Friend Overrides Sub Parse(answer As JObject)
        Dim leg = answer("routes")(0)("legs")(0)
        Fields("distance") = CStr(leg("distance")("value"))
        Fields("distance_text") = CStr(leg("distance")("text"))
        Fields("duration") = CStr(leg("duration")("value"))
        Fields("duration_text") = CStr(leg("duration")("text"))
        Fields("start_address") = CStr(leg("start_address"))
        Fields("end_address") = CStr(leg("end_address"))
    End Sub

End Class
