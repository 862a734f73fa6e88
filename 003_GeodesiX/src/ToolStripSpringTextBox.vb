Imports System.Runtime.InteropServices

''' <summary>
''' A text box that fills the width its tool strip leaves over (the address bar).
''' </summary>
<ComVisible(False)>
Public Class ToolStripSpringTextBox
    Inherits ToolStripTextBox

    Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
        ' On the overflow menu or a vertical strip it keeps its default size.
        If Owner Is Nothing OrElse IsOnOverflow OrElse Owner.Orientation = Orientation.Vertical Then
            Return DefaultSize
        End If

        ' Items on the overflow menu count too: otherwise the box would take their room and keep
        ' them there once the strip has been narrow.
        Dim width = Owner.DisplayRectangle.Width
        If Owner.OverflowButton.Visible Then
            width -= Owner.OverflowButton.Width + Owner.OverflowButton.Margin.Horizontal
        End If
        For Each item As ToolStripItem In Owner.Items
            If item IsNot Me AndAlso item.Available Then
                width -= item.GetPreferredSize(Drawing.Size.Empty).Width + item.Margin.Horizontal
            End If
        Next
        width -= Margin.Horizontal

        Dim size = MyBase.GetPreferredSize(constrainingSize)
        size.Width = Math.Max(width, DefaultSize.Width)
        Return size
    End Function

    ''' <summary>
    ''' Mono keeps the hosted box at its own width, centred in the item, so it is given the item's.
    ''' </summary>
    Protected Overrides Sub OnBoundsChanged()
        Control.Width = Width
        MyBase.OnBoundsChanged()
    End Sub

End Class
