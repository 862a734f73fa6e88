Imports System.Runtime.InteropServices

''' <summary>
''' Edits the map's language and region bias, and saves them as the settings that startup
''' applies to the map.
''' </summary>
<ComVisible(False)>
Friend Class UIOptions
    Inherits Form

    ''' <summary>
    ''' This is the map that the edited values are applied to. The settings are then read back from
    ''' it.
    ''' </summary>
    Private ReadOnly _Map As Map
    Private ReadOnly txtLanguage As New TextBox With {.Location = New Point(80, 10), .Width = 100}
    Private ReadOnly txtRegion As New TextBox With {.Location = New Point(80, 40), .Width = 100}

    ''' <summary>
    ''' The layout uses fixed pixel positions inside a 190 by 105 client area, so a new control
    ''' needs its own coordinates.
    ''' </summary>
    Public Sub New(map As Map)
        _Map = map
        Text = "Map options"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(190, 105)
        ' The boxes start from the map's current values, not from the saved settings.
        txtLanguage.Text = map.Language
        txtRegion.Text = map.RegionBias
        Dim btnOK As New Button With {.Text = "OK", .Location = New Point(10, 72), .Width = 75}
        Dim btnCancel As New Button With {.Text = "Cancel", .Location = New Point(105, 72), .Width = 75}
        AddHandler btnOK.Click, AddressOf btnOK_Click
        ' Cancel closes the form without touching the map or the settings.
        AddHandler btnCancel.Click, Sub() Close()
        Controls.AddRange({New Label With {.Text = "Language", .Location = New Point(10, 13), .AutoSize = True}, txtLanguage,
                           New Label With {.Text = "Region", .Location = New Point(10, 43), .AutoSize = True}, txtRegion,
                           btnOK, btnCancel})
        ' Enter presses OK and Escape presses Cancel.
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try
            ' Values are trimmed before the map gets them, so stray spaces are never saved.
            _Map.Language = txtLanguage.Text.Trim
            _Map.RegionBias = txtRegion.Text.Trim
            ' The map keeps two letters of the region, and that is what is saved.
            My.Settings.Language = _Map.Language
            My.Settings.Region = _Map.RegionBias
            ' The Save override writes every setting, not only the two that changed.
            My.Settings.Save()
            ' The form closes only after saving succeeds. On an exception it stays open and the
            ' error goes to HandleError.
            Close()
        Catch ex As Exception
            HandleError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex)
        End Try
    End Sub

End Class
