' SplitContainer with managed double buffering turned on in the constructor. When a handle is
' created on Windows, SendMessage also passes TVS_EX_DOUBLEBUFFER as mask and value; other
' platforms rely on the managed styles alone.
Imports System.Runtime.InteropServices
Public Class clsDoubleBufferedSplitContainer : Inherits SplitContainer
    Private Const TVM_SETEXTENDEDSTYLE As Integer = 4396
    Private Const TVM_GETEXTENDEDSTYLE As Integer = 4397
    Private Const TVS_EX_DOUBLEBUFFER As Integer = 4

    Public Sub New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or
            ControlStyles.DoubleBuffer, True)
        Me.UpdateStyles()
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        ' user32 exists only on Windows; elsewhere the managed double buffering set in New is kept.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(Me.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(TVS_EX_DOUBLEBUFFER), _
                    New IntPtr(TVS_EX_DOUBLEBUFFER))
        ' The base handler runs after the message, so HandleCreated subscribers see the style
        ' already sent.
        MyBase.OnHandleCreated(e)
    End Sub

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
End Class
