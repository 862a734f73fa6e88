Option Compare Text

Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports Utilities

''' <summary>
''' Builds a map page from a worksheet: the template with its included files inlined and the
''' sheet's rows as a GeoJSON FeatureCollection. The template marks each included file with
''' &lt;!--include:FILE--&gt; and the features with /*geojson*/.
''' </summary>
<ComVisible(False)>
Public Class ExportGeoJson

    Private ReadOnly _Excel As Object
    Private ReadOnly _SheetName As String
    Private _Results As String

    ''' <summary>
    ''' text goes before the template in the results; the map passes "".
    ''' </summary>
    Public Sub New(excel As Object, sheetName As String, text As String, template As String)
        _Excel = excel
        _SheetName = sheetName
        _Results = text & template
    End Sub

    ''' <summary>
    ''' Replaces the file's marker with the file from the templates folder, in a style element for
    ''' .css and a script element otherwise.
    ''' </summary>
    Public Sub Include(file As String)
        Dim content = ReadFile_.ReadFile(IO.Path.Combine(GetExecutingPath_.GetExecutingPath(), "templates", file))
        Dim element = If(file.EndsWith(".css", StringComparison.OrdinalIgnoreCase), "style", "script")
        _Results = _Results.Replace($"<!--include:{file}-->", $"<{element}>{content}</{element}>")
    End Sub

    ''' <summary>
    ''' Row 1 holds the headers. Each further row, up to the first empty one, becomes a Point at its
    ''' longitude and latitude columns, with the other columns as properties. Rows without numeric
    ''' coordinates are left out.
    ''' </summary>
    Public Sub Transform()
        Dim sheet = _Excel.Worksheets(_SheetName)
        Dim headers As New List(Of String)
        Do
            Dim header = If(sheet.Cells(1, headers.Count + 1).Value, "").ToString
            If header = "" Then Exit Do
            headers.Add(header)
        Loop

        Dim features As New List(Of Object)
        Dim row = 2
        Do
            Dim values(headers.Count - 1) As Object
            Dim empty = True
            For c = 0 To headers.Count - 1
                values(c) = sheet.Cells(row, c + 1).Value
                If If(values(c), "").ToString <> "" Then empty = False
            Next
            If empty Then Exit Do

            Dim lat As Double, lon As Double
            Dim hasLat = False, hasLon = False
            Dim properties As New Dictionary(Of String, Object)
            For c = 0 To headers.Count - 1
                Select Case headers(c)
                    Case "latitude"
                        hasLat = TryNumber(values(c), lat)
                    Case "longitude"
                        hasLon = TryNumber(values(c), lon)
                    Case Else
                        properties(headers(c)) = values(c)
                End Select
            Next
            If hasLat AndAlso hasLon Then
                features.Add(New Dictionary(Of String, Object) From {
                    {"type", "Feature"},
                    {"geometry", New Dictionary(Of String, Object) From {{"type", "Point"}, {"coordinates", {lon, lat}}}},
                    {"properties", properties}})
            End If
            row += 1
        Loop

        Dim collection = New Dictionary(Of String, Object) From {{"type", "FeatureCollection"}, {"features", features}}
        _Results = _Results.Replace("/*geojson*/", JsonConvert.SerializeObject(collection))
    End Sub

    ''' <summary>
    ''' A number, or text that reads as one in the current or the invariant culture.
    ''' </summary>
    Private Shared Function TryNumber(value As Object, ByRef number As Double) As Boolean
        If TypeOf value Is Double Then
            number = CDbl(value)
            Return True
        End If
        Dim text = If(value, "").ToString
        Return Double.TryParse(text, number) OrElse
            Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number)
    End Function

    ''' <summary>
    ''' The page as assembled so far.
    ''' </summary>
    Public ReadOnly Property Results As String
        Get
            Return _Results
        End Get
    End Property

End Class
