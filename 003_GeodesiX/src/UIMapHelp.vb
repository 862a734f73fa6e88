Imports System.Runtime.InteropServices

''' <summary>
''' The map's help: what each toolbar button does.
''' </summary>
<ComVisible(False)>
Public Class UIMapHelp
    Inherits Form

    ''' <summary>
    ''' The help has no buttons: the user closes it from the tool-window caption.
    ''' </summary>
    Public Sub New()
        Text = "Map help"
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        ' GrowAndShrink sizes the form to the label, so adding a line to the text needs no change
        ' of size.
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        ' The lines are joined with Environment.NewLine, and the label's 8-pixel padding keeps the
        ' text away from the form's edges.
        Controls.Add(New Label With {.AutoSize = True, .Padding = New Padding(8), .Text = String.Join(Environment.NewLine, {
            "Globe: change the map style (hybrid, minimal, roadmap, satellite, terrain)",
            "Copy: copy the map image to the clipboard",
            "Zoom in, Zoom out: change the zoom",
            "Earth: show the URL bar instead of this toolbar",
            "Help: show this help; pressed again, the map options (language, region)",
            "Find: type a place or coordinates and press Enter or the find button",
            "Map sheet: show a worksheet's latitude and longitude rows on the map",
            "Close: hide the map pane",
            "Refresh: show the chosen sheet again",
            "Quadrants: move the map pane to the top, right, bottom or left",
            "Zoom: the current zoom"})})
    End Sub

End Class
