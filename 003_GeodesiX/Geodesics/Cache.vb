''' <summary>
''' The queries and travelling-salesman solvers of one workbook. Queries run through one
''' Geodesic with the API key and context that the add-in hands over at its startup.
''' </summary>
Public Class Cache
    Private Shared ReadOnly Caches As New Dictionary(Of String, Cache)
    Private Shared WithEvents Runner As Geodesic

    ''' <summary>Raised, through the add-in's context, when a query started by a cache completes.</summary>
    Public Shared Event QueryCompleted(query As Query)

    Private ReadOnly GeoQueries As New Dictionary(Of String, GeoQuery)
    Private ReadOnly TravelQueries As New Dictionary(Of String, TravelQuery)
    Private ReadOnly Solvers As New Dictionary(Of String, TravellingSalesmanSolver)

    Public Shared Sub Start(key As String, context As SynchronizationContext)
        Runner = New Geodesic(context, key)
    End Sub

    Private Shared Sub RunnerCompleted(query As Query) Handles Runner.Completed
        RaiseEvent QueryCompleted(query)
    End Sub

    ''' <summary>The cache of the workbook, by its name; made on first use.</summary>
    Public Shared Function WorkbookCache(excel As Object, workbook As Object) As Cache
        Dim name As String = workbook.Name
        SyncLock Caches
            If Not Caches.ContainsKey(name) Then Caches(name) = New Cache
            Return Caches(name)
        End SyncLock
    End Function

    ''' <summary>The field names a geocode offers, numbered from 1.</summary>
    Public ReadOnly Property GeoFields As New Collection From {
        "location", "latitude", "longitude", "formatted_address", "place_id", "location_type",
        "street_number", "route", "postal_code", "locality", "postal_town",
        "administrative_area_level_2", "administrative_area_level_1", "country"}

    Public Function TryGetQuery(location As String, ByRef query As GeoQuery) As Boolean
        SyncLock GeoQueries
            Return GeoQueries.TryGetValue(location, query)
        End SyncLock
    End Function

    ''' <summary>The cached query for the location, or a new one started now.</summary>
    Public Function GeoQuery(location As String, timeout As Integer) As GeoQuery
        SyncLock GeoQueries
            Dim query As GeoQuery = Nothing
            If Not GeoQueries.TryGetValue(location, query) Then
                query = New GeoQuery(location, timeout)
                GeoQueries(location) = query
                Run(query)
            End If
            Return query
        End SyncLock
    End Function

    Public Function TryGetQuery(origin As String, destination As String, mode As String, ByRef query As TravelQuery) As Boolean
        SyncLock TravelQueries
            Return TravelQueries.TryGetValue(TravelKey(origin, destination, mode), query)
        End SyncLock
    End Function

    ''' <summary>The cached route query, or a new one started now.</summary>
    Public Function TravelQuery(origin As String, destination As String, mode As String, timeout As Integer) As TravelQuery
        SyncLock TravelQueries
            Dim query As TravelQuery = Nothing
            Dim key = TravelKey(origin, destination, mode)
            If Not TravelQueries.TryGetValue(key, query) Then
                query = New TravelQuery(origin, destination, mode, timeout)
                TravelQueries(key) = query
                Run(query)
            End If
            Return query
        End SyncLock
    End Function

    ''' <summary>The solver of the worksheet, by its name; made on first use.</summary>
    Public Function TSS(sheetName As String) As TravellingSalesmanSolver
        SyncLock Solvers
            If Not Solvers.ContainsKey(sheetName) Then Solvers(sheetName) = New TravellingSalesmanSolver
            Return Solvers(sheetName)
        End SyncLock
    End Function

    Private Shared Function TravelKey(origin As String, destination As String, mode As String) As String
        Return origin & vbTab & destination & vbTab & mode
    End Function

    ''' <summary>Runs the query; before Start it runs with no key and no context.</summary>
    Private Shared Sub Run(query As Query)
        If Runner Is Nothing Then Start("", Nothing)
        Runner.Run(query)
    End Sub

End Class
