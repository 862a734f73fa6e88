Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono saves a setting still at its default as empty text, which would wipe the defaults
        ''' at the next start, so each setting is given its own value first.
        ''' </summary>
        Public Overrides Sub Save()
            For Each setting As Global.System.Configuration.SettingsProperty In Me.Properties
                Me(setting.Name) = Me(setting.Name)
            Next
            MyBase.Save()
        End Sub

    End Class

    ''' <summary>
    ''' My.Settings: the settings in My/Settings.Designer.vb.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.GeodesiX.My.MySettings
            Get
                Return Global.GeodesiX.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
