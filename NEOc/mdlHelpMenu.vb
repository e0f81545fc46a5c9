''' <summary>
''' Module holding the help menu handler for the console application.
''' </summary>
Module mdlHelpMenu
    ''' <summary>Ayuda del sistema</summary>
    Friend Sub hGui_ShowHelp()
    End Sub
End Module
