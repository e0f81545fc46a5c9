''' <summary>
''' Declares frmZalrovioMicsEditor with an empty body that adds no members.
''' </summary>
Public Class frmZalrovioMicsEditor

End Class
