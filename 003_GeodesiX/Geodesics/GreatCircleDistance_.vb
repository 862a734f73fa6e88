Public Module GreatCircleDistance_

    ''' <summary>
    ''' The great-circle distance in kilometres between two points given in degrees, by the
    ''' haversine formula on the Earth's mean radius of 6371.0088 km.
    ''' </summary>
    Public Function GreatCircleDistance(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
        Const EarthRadiusKm As Double = 6371.0088
        Dim rad = Math.PI / 180
        Dim h = Math.Sin((lat2 - lat1) * rad / 2) ^ 2 +
                Math.Cos(lat1 * rad) * Math.Cos(lat2 * rad) * Math.Sin((lon2 - lon1) * rad / 2) ^ 2
        Return 2 * EarthRadiusKm * Math.Asin(Math.Min(1, Math.Sqrt(h)))
    End Function

End Module
