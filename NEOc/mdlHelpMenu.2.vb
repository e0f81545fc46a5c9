''' <summary>
''' Holds one help-menu entry point, hGui_ShowHelp, whose body has no statements, so calling it
''' returns at once.
''' </summary>
Module mdlHelpMenu
    '----------------------------------------------------------------------------------------------------
    ' SHOW HELP
    '----------------------------------------------------------------------------------------------------
    Friend Sub hGui_ShowHelp()

    End Sub

End Module
