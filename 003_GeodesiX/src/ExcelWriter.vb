Imports System.Runtime.InteropServices

''' <summary>
''' Writes columns to a worksheet of the active workbook: one worksheet column per Column, its
''' header in row 1 and its values in their rows. A formula named after a column renames its
''' header and turns each value into that formula, with "?" standing for the value.
''' </summary>
<ComVisible(False)>
Public Class ExcelWriter

    Private ReadOnly _Excel As Object
    Private ReadOnly _SheetName As String
    Private _Sheet As Object
    Private ReadOnly _Columns As New Dictionary(Of Column, Integer)

    Public Sub New(excel As Object, sheetName As String)
        _Excel = excel
        _SheetName = sheetName
    End Sub

    ''' <summary>
    ''' Formulas by column name, in any case.
    ''' </summary>
    Public ReadOnly Property Formulas As New Dictionary(Of String, Formula)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Empties the worksheet of that name, or adds one when there is none.
    ''' </summary>
    Public Sub Open()
        Dim workbook = _Excel.ActiveWorkbook
        _Sheet = Nothing
        Try
            _Sheet = workbook.Worksheets(_SheetName)
        Catch ex As Exception
        End Try
        If _Sheet Is Nothing Then
            _Sheet = workbook.Worksheets.Add()
            _Sheet.Name = _SheetName
        Else
            _Sheet.Cells.Clear()
        End If
        _Columns.Clear()
    End Sub

    ''' <summary>
    ''' A node has no cell of its own.
    ''' </summary>
    Public Sub WriteHeader(node As Node)
    End Sub

    ''' <summary>
    ''' Gives the column the next worksheet column and writes its header in row 1.
    ''' </summary>
    Public Sub WriteHeader(column As Column)
        If _Columns.ContainsKey(column) Then Return
        _Columns(column) = _Columns.Count + 1
        Dim header = column.Name
        Dim formula As Formula = Nothing
        If Formulas.TryGetValue(column.Name, formula) AndAlso Not String.IsNullOrEmpty(formula.Rename) Then
            header = formula.Rename
        End If
        _Sheet.Cells(1, _Columns(column)).Value = header
    End Sub

    Public Sub WriteValue(row As Integer, column As Column, value As Object)
        WriteHeader(column)
        Dim cell = _Sheet.Cells(row, _Columns(column))
        Dim formula As Formula = Nothing
        If Formulas.TryGetValue(column.Name, formula) AndAlso Not String.IsNullOrEmpty(formula.Formula) Then
            cell.Formula = "=" & formula.Formula.Replace("?", value.ToString)
        Else
            cell.Value = value
        End If
    End Sub

    Public Sub Close()
        _Sheet = Nothing
        _Columns.Clear()
    End Sub

End Class
