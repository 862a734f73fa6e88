Imports System.Globalization
Imports Utilities
Imports Utilities.Constants


Module Coordinates_

    Function InvariantCoordinates(coords As String) As String
        Dim lat As Double
        Dim lon As Double
        Dim Inv_Coords As String = coords
        ' Unparseable input is returned unchanged; parsed pairs always use "." decimals joined by
        ' ",".
        If TryParseCoordinates(coords, lat, lon) Then
            Inv_Coords = lat.ToString(CultureInfo.InvariantCulture) + "," + lon.ToString(CultureInfo.InvariantCulture)
        End If
        Return Inv_Coords
    End Function

    Function TryParseCoordinates(coordinates As String, ByRef latitude As Double, ByRef longitude As Double) As Boolean
        Dim sep As Char = LISTSEP
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        ' The list separator is tried first, because in decimal-comma locales commas sit inside
        ' the numbers. A pair joined by "," where that is not the list separator is the invariant
        ' form that InvariantCoordinates gives, with "." decimals.
        If coordinates.Contains(LISTSEP) Then
            sep = LISTSEP
        ElseIf coordinates.Contains(",") Then
            sep = ","c
            culture = CultureInfo.InvariantCulture
        Else
            Return False
        End If

        Dim coord() As String = coordinates.Split(sep)

        Dim lat As Double
        Dim lon As Double
        ' Exactly two parts are required, each parsed with that culture.
        If coord.Length = 2 AndAlso Double.TryParse(coord(0), NumberStyles.Float Or NumberStyles.AllowThousands, culture, lat) AndAlso Double.TryParse(coord(1), NumberStyles.Float Or NumberStyles.AllowThousands, culture, lon) Then
            latitude = lat
            longitude = lon
            Return True
        Else
            Return False
        End If

    End Function


End Module
