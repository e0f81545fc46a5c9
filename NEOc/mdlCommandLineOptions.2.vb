' Applies startup switches: fakefirstrun sets the FirstRun app setting to "1" in the executable's
' configuration file.
Imports System.Configuration

Module mdlCommandLineOptions

    Friend Enum CMD_LINE_ARG
        fakefirstrun
    End Enum

    Friend Sub pProcessCommandLineArguments(args As ObjectModel.ReadOnlyCollection(Of String))

        For Each tParam In args
            Select Case tParam.ToLower()
                ' Matches any casing, because the argument is lowercased and the enum name is
                ' already lowercase.
                Case CMD_LINE_ARG.fakefirstrun.ToString  'Fake firsts run osd
                    Dim config As Configuration
                    config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
                    config.AppSettings.Settings("FirstRun").Value = "1"
                    config.Save(ConfigurationSaveMode.Modified)
                    ' Reloading the section makes this process read the saved value rather than
                    ' the cached one.
                    ConfigurationManager.RefreshSection("appSettings")
            End Select
        Next

    End Sub


End Module
