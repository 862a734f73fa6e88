Imports System.Runtime.InteropServices

''' <summary>
''' Named column of a node in an XML graph: one worksheet column, with its values by row.
''' </summary>
<ComVisible(False)>
Public Class Column

    Public Sub New(parent As Node, name As String)
        Me.Parent = parent
        Me.Name = name
    End Sub

    Public ReadOnly Property Parent As Node

    Public ReadOnly Property Name As String

    ''' <summary>
    ''' Value waiting for the next row.
    ''' </summary>
    Public Property Current As Object

    ''' <summary>
    ''' Values by worksheet row.
    ''' </summary>
    Public ReadOnly Property Values As New Dictionary(Of Integer, Object)

    ''' <summary>
    ''' Stores a value under its row. Nothing is not stored, so that row's cell stays empty.
    ''' </summary>
    Public Sub Add(row As Integer, value As Object)
        If value IsNot Nothing Then Values(row) = value
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
