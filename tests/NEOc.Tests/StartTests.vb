Imports NEOc

''' <summary>
''' Checks that the built-in administrator password is accepted and another refused, and that
''' TestApp.Start left the main window shown.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub SignsInWithTheBuiltInAccountAndRefusesAWrongPassword()
        TestApp.Start()
        Dim ok As New clsIPrincipal("admin", "neoc1234")
        Dim wrong As New clsIPrincipal("admin", "wrong")
        Assert.True(ok.Identity.IsAuthenticated)
        Assert.False(wrong.Identity.IsAuthenticated)
        Assert.True(clsNEOcGUI.frmMain.Visible)
    End Sub
End Class
