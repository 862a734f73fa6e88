Option Compare Text

Imports System.Runtime.InteropServices

''' <summary>
''' Small form with one button per side of Excel's window. Choosing one raises Chosen with "Top",
''' "Right", "Bottom" or "Left"; the pane's current side is disabled.
''' </summary>
<ComVisible(False)>
Public Class UIQuadrantSelector
    Inherits Form

    Public Event Chosen(choice As String)

    Public Sub New(position As String)
        Text = "Map position"
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        TopMost = True
        ClientSize = New Size(180, 75)
        ' The buttons lie in a cross, each on its own side.
        Dim places = New Dictionary(Of String, Point) From {
            {"Top", New Point(60, 0)}, {"Right", New Point(120, 25)},
            {"Bottom", New Point(60, 50)}, {"Left", New Point(0, 25)}}
        For Each place In places
            Dim choice = place.Key
            Dim button As New Button With {.Text = choice, .Location = place.Value, .Size = New Size(60, 25), .Enabled = choice <> position}
            AddHandler button.Click, Sub() RaiseEvent Chosen(choice)
            Controls.Add(button)
        Next
    End Sub

End Class
