''' <summary>
''' Code half of the designer form; the split layout is built in InitializeComponent.
''' </summary>
Public Class frmZalrovioMicsEditor

End Class
