''' <summary>
''' The add-in's own settings in the registry, under HKCU\Software\GeodesiX.
''' </summary>
Public Module MyRegistry

    ''' <summary>
    ''' The named value as text, "" when the key or the value is absent.
    ''' </summary>
    Public Function RegistryValue(name As String) As String
        Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\GeodesiX")
            Return If(key?.GetValue(name), "").ToString
        End Using
    End Function

End Module
