' Turns the fakefirstrun command-line switch into FirstRun = "1" in the executable's appSettings,
' which is saved to disk and reloaded so later reads see it.
Imports System.Configuration

Module mdlCommandLineOptions

    Friend Enum CMD_LINE_ARG

        fakefirstrun

    End Enum

    Friend Sub pProcessCommandLineArguments(args As ObjectModel.ReadOnlyCollection(Of String))

        For Each sArg As String In args
            ' The match is case-insensitive because the argument is lowered and the enum name is
            ' already lowercase.
            If sArg.ToLower = CMD_LINE_ARG.fakefirstrun.ToString() Then
                'Set the value in appSettings.
                Dim config As Configuration =
                    ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
                ' The FirstRun key must already exist in appSettings for this assignment to have a
                ' setting to write to.
                config.AppSettings.Settings("FirstRun").Value = "1"
                config.Save(ConfigurationSaveMode.Modified)

                ' Force a reload of a changed section.
                ConfigurationManager.RefreshSection("appSettings")

            End If

        Next

    End Sub

End Module
