Option Compare Text

Imports System.Runtime.InteropServices

''' <summary>
''' Excel node in an XML graph.
''' </summary>
<ComVisible(False)>
Public Class Node

    ''' <summary>
    ''' Next available unique number.
    ''' </summary>
    Private Shared _Unique As Integer = 0

    ''' <summary>
    ''' List of child nodes.
    ''' </summary>
    Private _Children As New List(Of Node)

    ''' <summary>
    ''' List of column nodes.
    ''' </summary>
    Private _Columns As New List(Of Column)

    ''' <summary>
    ''' Node name.
    ''' </summary>
    Private _Name As String

    ''' <summary>
    ''' Parent node.
    ''' </summary>
    Private _Parent As Node

    ''' <summary>
    ''' Unique number.
    ''' </summary>
    Private _Offset As Integer

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="name"></param>
    Public Sub New(parent As Node, name As String)
        ' Offset is drawn from a counter shared by every Node, so it numbers nodes in creation
        ' order from 1 after the last Reset; a parent always gets a lower number than any child
        ' made through Child.
        _Parent = parent
        _Name = name
        _Offset = Unique()
    End Sub

    ''' <summary>
    ''' Obtain a named child (creating it if it doesn't exist).
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Function Child(name As String) As Node
        ' Option Compare Text makes this match ignore case, so Child("a") and Child("A") return
        ' the same node.
        Dim found = Children.Where(Function(q) q.Name = name).FirstOrDefault
        If found Is Nothing Then
            found = New Node(Me, name)
            Children.Add(found)
        End If
        Return found
    End Function

    ''' <summary>
    ''' List of child nodes.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Children As List(Of Node)
        Get
            Return _Children
        End Get
    End Property

    ''' <summary>
    ''' Obtain a named column (creating it if it doesn't exist).
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Public Function Column(name As String) As Column
        ' Column names are matched without regard to case as well, and each name is created at
        ' most once per node.
        Dim child = Columns.Where(Function(q) q.Name = name).FirstOrDefault
        If child Is Nothing Then
            child = New Column(Me, name)
            Columns.Add(child)
        End If
        Return child
    End Function

    ''' <summary>
    ''' List of child columns.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Columns As List(Of Column)
        Get
            Return _Columns
        End Get
    End Property

    ''' <summary>
    ''' Node name.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' Parent node;
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Parent As Node
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Reset the numbering (before poulating a linked XML graph).
    ''' </summary>
    Friend Shared Sub Reset()
        ' Nodes made before a reset keep their old numbers, so offsets are unique only among nodes
        ' made since the last reset.
        _Unique = 0
    End Sub

    ''' <summary>
    ''' String dump of node.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        ' A node with no columns prints as its name, a space, its offset and "=", e.g. "row 3=".
        Return Name + " " + CStr(Offset) + "=" + String.Join(" ", Columns)
    End Function

    ''' <summary>
    ''' Unique index.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Offset As Integer
        Get
            Return _Offset
        End Get
    End Property

    ''' <summary>
    ''' Obtain next unique number.
    ''' </summary>
    ''' <returns></returns>
    Friend Function Unique() As Integer
        _Unique += 1
        Return _Unique
    End Function


End Class
