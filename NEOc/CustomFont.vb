Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Module CustomFont
    Friend fontResource As Byte() = My.Resources.Century_Gothic
    Friend _pfc As System.Drawing.Text.PrivateFontCollection = Nothing
    Private _family As FontFamily = Nothing
    Private ReadOnly _fonts As New Dictionary(Of String, Drawing.Font)

    Public ReadOnly Property GetInstance(Optional Size As Single = 9, Optional Style As FontStyle = FontStyle.Regular) As Drawing.Font
        Get
            ' The collection is built on the first request, and every later call makes its Font
            ' from that same collection.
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
            ' AddMemoryFont takes an unmanaged pointer, so the embedded font bytes are copied into
            ' CoTaskMem first.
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
