Option Compare Text

''' <summary>
''' The answer to a completed geocode query.
''' </summary>
Public Module Geocoded_

    ''' <summary>
    ''' "status" gives the query's status. Otherwise ZERO_RESULTS gives "Nothing found", another
    ''' status that is not OK gives the status itself, and OK gives the field that request names
    ''' ("" when there is none).
    ''' </summary>
    Public Function Geocoded(query As Geodesics.GeoQuery, request As String, location As String) As Object
        If request = "status" Then Return query.Status
        Select Case query.Status
            Case "OK"
                Return query.Field(request)
            Case "ZERO_RESULTS"
                Return "Nothing found"
            Case Else
                Return query.Status
        End Select
    End Function

End Module
