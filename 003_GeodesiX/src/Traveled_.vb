Option Compare Text

''' <summary>
''' The answer to a completed directions query.
''' </summary>
Public Module Traveled_

    ''' <summary>
    ''' "status" gives the query's status. Otherwise a status that is not OK gives the status
    ''' itself, and OK gives the field that request names ("" when there is none).
    ''' </summary>
    Public Function Traveled(query As Geodesics.TravelQuery, request As String, origin As String, destination As String, mode As String) As Object
        If request = "status" OrElse query.Status <> "OK" Then Return query.Status
        Return query.Field(request)
    End Function

End Module
