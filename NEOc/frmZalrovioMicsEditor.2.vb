''' <summary>
''' Code half of the designer form; the split layout is built in InitializeComponent.
''' </summary>
Partial Public Class frmZalrovioMicsEditor

End Class
