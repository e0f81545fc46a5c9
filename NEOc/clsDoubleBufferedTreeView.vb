Imports System.Runtime.InteropServices
Public Class clsDoubleBufferedTreeView : Inherits TreeView
    Private Const TVM_SETEXTENDEDSTYLE As Integer = 4396
    Private Const TVM_GETEXTENDEDSTYLE As Integer = 4397
    Private Const TVS_EX_DOUBLEBUFFER As Integer = 4

    ''' <summary>
    ''' Managed double buffering with no separate background erase. UpdateStyles applies the flags
    ''' to an existing handle.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or
            ControlStyles.DoubleBuffer, True)
        Me.UpdateStyles()
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        ' wParam is the mask and lParam the value, so only the native double-buffer bit is turned
        ' on. It is reapplied whenever the handle is recreated.
        ' user32 exists only on Windows; elsewhere the managed double buffering set in New is kept.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then SendMessage(Me.Handle, TVM_SETEXTENDEDSTYLE, New IntPtr(TVS_EX_DOUBLEBUFFER), _
                    New IntPtr(TVS_EX_DOUBLEBUFFER))
        MyBase.OnHandleCreated(e)
    End Sub

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
End Class
