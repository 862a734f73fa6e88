Imports System.Collections.ObjectModel

''' <summary>
''' Finds the shortest round trip through a set of cities over great-circle distances, solving
''' again whenever a city is added or moved: exactly by trying every order for up to 8 cities,
''' else from the nearest-neighbour tour improved by 2-opt. Order 1 is the first city added, and
''' the trip goes on towards whichever of that city's two neighbours in it was added first.
''' </summary>
Public Class TravellingSalesmanSolver
    Private Const ExactLimit As Integer = 8

    ''' <summary>The cities by lower-case name.</summary>
    Public ReadOnly Property Cities As New CityCollection

    ''' <summary>The length in kilometres of the shortest round trip found; Double.MaxValue until
    ''' there are two cities.</summary>
    Public ReadOnly Property ShortestDistance As Double
        Get
            Return _shortest
        End Get
    End Property
    Private _shortest As Double = Double.MaxValue

    Public Class CityCollection
        Inherits KeyedCollection(Of String, Visit)

        Protected Overrides Function GetKeyForItem(item As Visit) As String
            Return item.name
        End Function
    End Class

    Public Class Visit
        Friend ReadOnly name As String
        Private ReadOnly solver As TravellingSalesmanSolver
        Private _lat As Double
        Private _lon As Double

        Public Property row As Integer
        Public Property column As Integer
        ''' <summary>The place of the city in the shortest round trip found, from 1.</summary>
        Public Property order As Integer

        Friend Sub New(solver As TravellingSalesmanSolver, name As String, lat As Double, lon As Double)
            Me.solver = solver
            Me.name = name
            _lat = lat
            _lon = lon
        End Sub

        Public Property lat As Double
            Get
                Return _lat
            End Get
            Set(value As Double)
                If value <> _lat Then _lat = value : solver.Solve()
            End Set
        End Property

        Public Property lon As Double
            Get
                Return _lon
            End Get
            Set(value As Double)
                If value <> _lon Then _lon = value : solver.Solve()
            End Set
        End Property
    End Class

    Public Function AddCity(name As String, row As Integer, column As Integer, latitude As Double, longitude As Double) As Visit
        Dim city As New Visit(Me, name.ToLower, latitude, longitude) With {.row = row, .column = column}
        Cities.Add(city)
        Solve()
        Return city
    End Function

    Private distance As Double(,)
    Private best As Integer()
    Private bestLength As Double

    Private Sub Solve()
        Dim n = Cities.Count
        distance = New Double(n - 1, n - 1) {}
        For i = 0 To n - 1
            For j = 0 To n - 1
                distance(i, j) = GreatCircleDistance(Cities(i).lat, Cities(i).lon, Cities(j).lat, Cities(j).lon)
            Next
        Next
        Dim tour = Enumerable.Range(0, n).ToArray
        If n <= ExactLimit Then
            bestLength = Double.MaxValue
            Search(tour, 1, 0)
        Else
            NearestNeighbour(tour)
            TwoOpt(tour)
            best = tour
            bestLength = Length(tour)
        End If
        ' Of the trip's two directions, take the one towards the earlier-added neighbour.
        If n > 2 AndAlso best(n - 1) < best(1) Then Array.Reverse(best, 1, n - 1)
        For i = 0 To n - 1
            Cities(best(i)).order = i + 1
        Next
        _shortest = If(n < 2, Double.MaxValue, bestLength)
    End Sub

    ''' <summary>Tries every order of tour(k..) after the fixed tour(0..k-1) of length so far.</summary>
    Private Sub Search(tour As Integer(), k As Integer, length As Double)
        Dim n = tour.Length
        If length >= bestLength Then Return
        If k >= n Then
            length += distance(tour(n - 1), tour(0))
            If length < bestLength Then bestLength = length : best = CType(tour.Clone, Integer())
            Return
        End If
        For i = k To n - 1
            Swap(tour, k, i)
            Search(tour, k + 1, length + distance(tour(k - 1), tour(k)))
            Swap(tour, k, i)
        Next
    End Sub

    Private Sub NearestNeighbour(tour As Integer())
        For k = 1 To tour.Length - 2
            Dim nearest = k
            For i = k + 1 To tour.Length - 1
                If distance(tour(k - 1), tour(i)) < distance(tour(k - 1), tour(nearest)) Then nearest = i
            Next
            Swap(tour, k, nearest)
        Next
    End Sub

    ''' <summary>Reverses any stretch of the tour that makes it shorter, until none does; the
    ''' first city stays first.</summary>
    Private Sub TwoOpt(tour As Integer())
        Dim n = tour.Length
        Dim improved = True
        Do While improved
            improved = False
            For i = 0 To n - 3
                For j = i + 2 To If(i = 0, n - 2, n - 1)
                    Dim a = tour(i), b = tour(i + 1), c = tour(j), d = tour((j + 1) Mod n)
                    If distance(a, c) + distance(b, d) < distance(a, b) + distance(c, d) - 0.000000001 Then
                        Array.Reverse(tour, i + 1, j - i)
                        improved = True
                    End If
                Next
            Next
        Loop
    End Sub

    Private Function Length(tour As Integer()) As Double
        Dim total = 0.0
        For i = 0 To tour.Length - 1
            total += distance(tour(i), tour((i + 1) Mod tour.Length))
        Next
        Return total
    End Function

    Private Shared Sub Swap(tour As Integer(), i As Integer, j As Integer)
        Dim t = tour(i)
        tour(i) = tour(j)
        tour(j) = t
    End Sub

End Class
