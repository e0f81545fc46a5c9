Imports System.Runtime.InteropServices
Imports System.Drawing.Text

Module CustomFontBold
    Friend fontResource As Byte() = My.Resources.Century_Gothic_Bold
    Friend _pfc As System.Drawing.Text.PrivateFontCollection = Nothing
    Private _family As FontFamily = Nothing
    Private ReadOnly _fonts As New Dictionary(Of String, Drawing.Font)

    Public ReadOnly Property GetInstance(Optional Size As Single = 9, Optional Style As FontStyle = FontStyle.Bold) As Drawing.Font
        Get
            ' The bold face has its own collection, separate from CustomFont, and is loaded on the
            ' first request.
            If _family Is Nothing Then LoadFont()
            ' One Font per size and style: Mono's Control.Font compares fonts by reference, so an
            ' equal new Font set in a Paint handler would repaint the control endlessly.
            Dim key As String = Size & "|" & Style
            If Not _fonts.ContainsKey(key) Then _fonts(key) = New Drawing.Font(_family, Size, Style)
            Return _fonts(key)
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
            _family = _pfc.Families(0)
            ' libgdiplus (Mono) can't measure a private font; the system sans-serif is used there.
            Dim height As Integer = New Drawing.Font(_family, 9).Height
        Catch ex As Exception
            _family = FontFamily.GenericSansSerif
        End Try
    End Sub
End Module
