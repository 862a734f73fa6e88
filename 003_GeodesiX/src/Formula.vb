Imports System.Runtime.InteropServices

''' <summary>
''' Immutable record stored in the writer's formula table, keyed by Name.
''' </summary>
<Serializable(), ComVisible(False)>
Public Class Formula
    Public ReadOnly Property Name As String
    Public ReadOnly Property Formula As String
    Public ReadOnly Property Rename As String
    ' Json.NET fills the parameters from the saved properties of the same names.
    Public Sub New(name As String, formula As String, rename As String)
        Me.Name = name
        Me.Formula = formula
        Me.Rename = rename
    End Sub
End Class
