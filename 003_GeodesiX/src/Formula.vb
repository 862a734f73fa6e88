Imports System.Runtime.InteropServices

''' <summary>
''' Immutable record stored in the writer's formula table, keyed by Name.
''' </summary>
<Serializable(), ComVisible(False)>
Public Class Formula
    Public ReadOnly Property Name As String
    Public ReadOnly Property Formula As String
    Public ReadOnly Property Rename As String
    Public Sub New(n As String, f As String, r As String)
        Me.Name = n
        Me.Formula = f
        Me.Rename = r
    End Sub
End Class
