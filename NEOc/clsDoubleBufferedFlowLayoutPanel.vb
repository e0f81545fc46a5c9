' A flow layout panel that asks for double-buffered painting in two ways: managed control styles
' in the constructor and, on Windows, a native extended style sent once the handle exists.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Public Class clsDoubleBufferedFlowLayoutPanel
    Inherits FlowLayoutPanel

    Public Sub New()
        MyBase.New()

        ' AllPaintingInWmPaint folds background erasing into the paint pass.
        Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        Me.UpdateStyles()

    End Sub

    ' P/Invoke constants
    Private Const TVM_SETEXTENDEDSTYLE As Integer = &H1100 + 44
    Private Const TVM_GETEXTENDEDSTYLE As Integer = &H1100 + 45
    ''' <summary>
    ''' This bit goes in both the mask and the value, so only it is set.
    ''' </summary>
    Private Const TVS_EX_DOUBLEBUFFER As Integer = &H4

    ' P/Invoke declarations
    <DllImport("user32.dll")>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
    End Function

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        ' user32 exists only on Windows; elsewhere the managed double buffering set in New is kept.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(Me.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(TVS_EX_DOUBLEBUFFER), New IntPtr(TVS_EX_DOUBLEBUFFER))

        ' The base call comes after the style is set, so HandleCreated handlers see it.
        MyBase.OnHandleCreated(e)

    End Sub

End Class
