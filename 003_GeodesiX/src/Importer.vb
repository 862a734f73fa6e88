' Flattens a hierarchical document into worksheet columns: Transform has the subclass Load the
' source into nested dictionaries and lists, Traverse walks them to build a tree of Nodes whose
' Columns each hold a pending Current value, and FlushRow commits every pending value to the
' current row. Output then writes each node's header and each column's header and values through
' the ExcelWriter, which the Finally block closes. Without a tag, a row is flushed when a column
' is refilled or the walk climbs back up; with a tag, after each element of the tagged list.
' Option Compare Text makes name tests such as the tag and "coordinates" case-insensitive.
Option Compare Text

Imports System.Dynamic
Imports System.Runtime.InteropServices
Imports Utilities.GeodesixException_
Imports Utilities.IsEmpty_
Imports Utilities.IsList_
Imports Utilities.IsSimple_

<ComVisible(False)>
Public MustInherit Class Importer
    ''' <summary>
    ''' Transform sets this to 1 and FlushRow increments before flushing, so the first committed
    ''' values land in row 2.
    ''' </summary>
    Private Row As Integer
    Private Root As Node
    ''' <summary>
    ''' Depth bookkeeping for untagged mode: a value assigned above this depth starts a new row.
    ''' </summary>
    Private LastFlush As Integer
    ''' <summary>
    ''' Depth where the tag name was first met; -1 until then, so only the first occurrence counts.
    ''' </summary>
    Private TagDepth As Integer

    ''' <summary>
    ''' Must return the source as nested dictionaries and lists that Traverse can walk.
    ''' </summary>
    Protected MustOverride Function Load(source As String) As ExpandoObject
    Public Sub New(excel As Object, sheetname As String, tag As String, maxdepth As Integer)
        Me._Excel = excel
        Me._Sheetname = sheetname
        Me._MaxDepth = maxdepth
        Me._Tag = tag

        Me._Writer = New ExcelWriter(excel, sheetname)
    End Sub

    ''' <summary>
    ''' Without a tag, a column that already holds a value means a new record has begun: with two
    ''' records each having "name", the second name flushes the first record's row before it is
    ''' stored.
    ''' </summary>
    Private Sub Assign(col As Column, value As Object, depth As Integer)
        If Me.Tag = "" Then
            If depth < Me.LastFlush OrElse col.Current IsNot Nothing Then
                ' Records the parent depth so later, shallower values also start a row.
                Me.LastFlush = depth - 1
                Me.FlushRow()
            End If
        End If

        col.Current = value
    End Sub

    ''' <summary>
    ''' The index is ByRef so nested lists continue the numbering; [[102,0],[103,1]] gives indexes 0
    ''' to 3, named longitude, latitude, longitude_1, latitude_1 (index \ 2 supplies the suffix).
    ''' </summary>
    Private Sub EmitCoordinatesList(ol As List(Of Object), depth As Integer, node As Node, ByRef index As Integer)
        'Emits a node with its corresponding coordinates.
        'Multiple sets of coordinates are named distinctly by underscores.
        'Possible cases:
        '1) the points come from the same source defining a path:
        '   (a)
        '   {
        '     "type": "LineString",
        '     "coordinates": [
        '         [102.0, 0.0], [103.0, 1.0], [104.0, 0.0]
        '       ]
        '   }
        '   (b)
        '   {
        '    "type": "Polygon",
        '    "coordinates": [
        '        [
        '          [100.0, 0.0], [101.0, 0.0], [101.0, 1.0], [100.0, 1.0], [100.0, 0.0]
        '        ]
        '     ]
        '   }
        '2) The three points coordinates come from different sources
        '   [  [100.0, 0.0],
        '      [100.0, 1.0],
        '      [101.0, 1.0]
        '   ]
        For Each value In ol
            'Coordinates names are longitude, latitude, longitude_1, latitude_1, etc ...
            'Source names are ignored. User defined names for coordinates are likewise not accounted for.
            Dim name As String
            If index Mod 2 = 0 Then
                name = "longitude"
            Else
                name = "latitude"
            End If
            If index > 1 Then
                'further coordinates are being named longitude_N or latitude_N
                name = String.Format("{0}_{1}", name, index \ 2)
            End If



            If IsSimple(value) Then
                node.Column(name).Current = value
                'pass by index itering longitude, latitude, longitude_1, latitude_1, etc ...
                index += 1
            ElseIf IsList(value) Then
                Me.EmitCoordinatesList(value, depth + 1, node, index)
            Else
                ' Objects inside a coordinates list are traversed normally, named by the current
                ' index.
                Me.Traverse(value, depth + 1, node, index.ToString)
            End If

        Next


    End Sub

    Private Sub EmitCoordinatesString(val As Object, node As Node, depth As Integer)
        'takes the coordinates characteristic as a string having the form of a list displayed on a single row
        '12345.1,67890.2
        '1.2345,67.802
        '1.2345,67.802,765.4
        '
        'Result will be written as
        '12345.1 | 67890.2
        '1.2345  | 67.802
        '1.2345  | 67.802 | 765.4
        '
        'Note that border text is NOT accounted for.
        Try
            'possible multiple coordinates in a single string
            Dim values = val.ToString.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' A single point keeps unsuffixed names; several points start numbering at 1, so "1,2
            ' 3,4" gives longitude_1=1, latitude_1=2, longitude_2=3, latitude_2=4.
            Dim index As Integer = If(values.Count > 1, 1, 0)
            For Each value In values
                Dim coordinates = value.ToString.Split(","c)
                Select Case coordinates.Count

                    Case 2, 3
                        Dim lattitude_ = "latitude"
                        Dim longitude_ = "longitude"
                        Dim altitude_ = "altitude"
                        If index > 0 Then
                            lattitude_ = String.Format("{0}_{1}", lattitude_, index)
                            longitude_ = String.Format("{0}_{1}", longitude_, index)
                            altitude_ = String.Format("{0}_{1}", altitude_, index)
                            index += 1
                        End If
                        ' The first number is the longitude and the second the latitude.
                        node.Column(lattitude_).Current = coordinates(1)
                        node.Column(longitude_).Current = coordinates(0)
                        If coordinates.Count = 3 Then
                            node.Column(altitude_).Current = coordinates(2)
                        End If
                    Case Else
                        Throw New GeodesixException($"coordinates must consist of 2|3 comma-separated numbers: {val}")
                End Select

            Next
        Catch ex As Exception
            ' Any failure, including a wrong count, stores an error text in the "coordinates"
            ' column; columns already set for earlier points keep their values.
            node.Column("coordinates").Current = $"!Invalid coordinates '{val}', {ex.Message}"
        End Try

    End Sub

    Protected Friend ReadOnly Property Excel As Object

    ''' <summary>
    ''' Advancing the row before flushing keeps each record on a fresh row.
    ''' </summary>
    Private Sub FlushRow()
        Me.Row += 1
        Me.Flush(Me.Root)
    End Sub

    ''' <summary>
    ''' Commits each column's pending value at the current row and clears it, then recurses into all
    ''' children, so the whole tree shares one row number.
    ''' </summary>
    Private Sub Flush(node As Node)
        For Each col In node.Columns
            col.Add(Me.Row, col.Current)
            col.Current = Nothing
        Next
        For Each n In node.Children
            Me.Flush(n)
        Next
    End Sub

    Protected Friend ReadOnly Property Formulas As Dictionary(Of String, Formula)
        Get
            Return Me.Writer.Formulas
        End Get
    End Property

    Protected ReadOnly Property MaxDepth As Integer
        Get
            Return Me._MaxDepth
        End Get
    End Property

    ''' <summary>
    ''' Runs only after the tree is complete, since columns gain their values as rows are flushed.
    ''' </summary>
    Protected Sub Output(node As Node, writer As ExcelWriter)
        writer.WriteHeader(node)

        For Each col In node.Columns
            writer.WriteHeader(col)
            For Each row In col.Values.Keys
                writer.WriteValue(row, col, col.Values(row).ToString)
            Next
        Next

        'Then, recurse into all of the children
        For Each child In node.Children
            Me.Output(child, writer)
        Next
    End Sub

    ' Add a formula to the associated worksheet.
    Friend Sub SetFormula(formula As Formula)
        ' A formula with an existing name replaces the earlier one.
        Me.Writer.Formulas(formula.Name) = formula
    End Sub

    Protected Friend ReadOnly Property Sheetname As String

    Private ReadOnly Property Tag As String

    Public Sub Transform(source As String)
        Try
            Node.Reset()
            Dim root = Me.Load(source)

            ' A fresh tree and fresh row counters make each Transform independent of the previous
            ' one.
            Me.Root = New Node(Nothing, "root")

            Me.Row = 1
            Me.LastFlush = 0
            Me.TagDepth = -1

            Me.Traverse(root, 0, Me.Root, "root")
            ' Commits the values still pending after the last record, which no later assignment
            ' would flush.
            Me.FlushRow()

            Me.Writer.Open()
            Me.Output(Me.Root, Me.Writer)
        Catch ex As Exception
            ' Rethrows unchanged; the Finally block still closes the writer.
            Throw

        Finally
            If Me.Writer IsNot Nothing Then
                Me.Writer.Close()
            End If
        End Try


    End Sub

    Private Sub Traverse(o As Object, depth As Integer, node As Node, name As String)
        ' Anything deeper than MaxDepth is skipped, with its whole subtree.
        If depth <= Me.MaxDepth Then
            If name = Me.Tag AndAlso Me.TagDepth = -1 Then
                Me.TagDepth = depth
            End If

            If IsSimple(o) Then
                Dim col As Column = node.Column(name)
                Me.Assign(col, o, depth)

            ElseIf IsList(o) Then
                Dim l As List(Of Object) = CType(o, List(Of Object))
                For i = 0 To l.Count - 1

                    ' A coordinates list goes to EmitCoordinatesList with the numbering restarted
                    ' at 0.
                    If name = "coordinates" Then
                        Dim j = 0
                        EmitCoordinatesList(l, depth, node, j)

                    Else
                        'write on the same line, in a new column
                        Dim v = o(i)
                        ' List elements are named by their index ("0", "1", ...) in the same node,
                        ' so they share a row as separate columns.
                        Traverse(v, depth, node, i.ToString)
                        ' Each element of the tagged list at its first depth ends a row, giving
                        ' one row per element.
                        If name = Me.Tag AndAlso depth = Me.TagDepth Then
                            Me.FlushRow()
                        End If
                    End If
                Next
            Else
                Dim dic As IDictionary(Of String, Object) = CType(o, IDictionary(Of String, Object))
                For Each kvp In dic
                    Dim key As String = kvp.Key

                    ' Entries with empty keys are dropped.
                    If Not IsEmpty(key) Then
                        Dim value As Object = kvp.Value
                        'null are considered blank
                        If IsEmpty(value) Then
                            ' A blank value still creates and fills its column.
                            value = ""
                        End If

                        If IsSimple(value) Then
                            Dim col As Column = node.Column(key)

                            If key = "coordinates" Then
                                'simple case 12345.1,54321.2
                                Me.EmitCoordinatesString(value, node, depth)
                            Else
                                Me.Assign(col, value, depth)
                            End If
                        Else
                            Dim dictionary As IDictionary(Of String, Object) = TryCast(value, IDictionary(Of String, Object))
                            ' KeyValuePair.ToString renders a CDATA-only element as
                            ' "[#cdata-section, text]"; cutting the 17-character prefix and the
                            ' closing bracket leaves just the text, stored as a plain value.
                            If dictionary?.Count = 1 Then
                                Dim s As String = dictionary.First.ToString

                                If s.StartsWith("[#cdata-section, ", StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim col As Column = node.Column(key)

                                    s = s.Substring(17)
                                    s = s.Substring(0, s.Length - 1)

                                    Me.Assign(col, s, depth)
                                    Continue For
                                End If

                            End If

                            ' Other nested objects get a child node one level deeper, named by the
                            ' key.
                            Dim subnode As Node = node.Child(key)
                            Me.Traverse(value, depth + 1, subnode, key)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    Protected ReadOnly Property Writer As ExcelWriter

    Private _MaxDepth As Integer
End Class
