''' <summary>
''' Writes the appSettings of the program's .exe.config.
''' </summary>
Module ManutençãoDoAPPConfig
    Public Sub CriaOuAlteraAPPConfig(ByVal Chave As String, ByVal Valor As String)
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        If config.AppSettings.Settings(Chave) Is Nothing Then
            config.AppSettings.Settings.Add(Chave, Valor)
        Else
            config.AppSettings.Settings(Chave).Value = Valor
        End If
        config.Save(ConfigurationSaveMode.Modified)
        LimpaConfig()
    End Sub

    Public Sub LimpaConfig()
        ConfigurationManager.RefreshSection("appSettings")
        ' Mono's RefreshSection does nothing, so there the cached configuration itself is dropped.
        Dim sistema = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)?.GetValue(Nothing)
        sistema?.GetType().GetField("cfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.SetValue(sistema, Nothing)
    End Sub
End Module
