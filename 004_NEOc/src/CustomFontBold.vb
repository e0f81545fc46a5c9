Imports System.Runtime.InteropServices
Imports System.Drawing.Text

Module CustomFontBold
    Friend fontResource As Byte() = My.Resources.Century_Gothic_Bold
    Friend _pfc As System.Drawing.Text.PrivateFontCollection = Nothing

    Public ReadOnly Property GetInstance(Optional Size As Single = 9, Optional Style As FontStyle = FontStyle.Bold) As Drawing.Font
        Get
            ' The bold face has its own collection, separate from CustomFont, and is loaded on the
            ' first request.
            If _pfc Is Nothing Then LoadFont()
            Return New Drawing.Font(_pfc.Families(0), Size, Style)
        End Get
    End Property

    Private Sub LoadFont()
        Try
            _pfc = New PrivateFontCollection
            ' AddMemoryFont needs an unmanaged pointer, so the resource bytes are copied out of
            ' the managed array.
            Dim fontDataPointer As IntPtr = Marshal.AllocCoTaskMem(fontResource.Length)
            Marshal.Copy(fontResource, 0, fontDataPointer, fontResource.Length)
            _pfc.AddMemoryFont(fontDataPointer, fontResource.Length)
            Marshal.FreeCoTaskMem(fontDataPointer)
        Catch ex As Exception
        End Try
    End Sub
End Module
