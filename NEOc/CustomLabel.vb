Imports System.ComponentModel

''' <summary>
''' Label clipped to a rounded rectangle through a GDI region.
''' </summary>
Public Class CustomLabel
    Inherits Label

#Region " Atributos "

    Private _borderSize As Int32 = 0
    Private _borderRadius As Int32 = 5
    ''' <summary>
    ''' Radius actually handed to GDI as both the ellipse width and height; only the BorderRadius
    ''' setter derives it from _borderRadius.
    ''' </summary>
    Private _borderRadiusFinal As Int32 = 5
    Private _borderColor As Color = Color.Black
    ''' <summary>
    ''' Kept in step with Text only through the CustomText setter, so text assigned straight to Text
    ''' leaves this value behind.
    ''' </summary>
    Private _customText As String = String.Empty
    Private _borderStyle As BorderStyle = BorderStyle.None

    ''' <summary>
    ''' Returns a GDI region handle that the caller owns; pSetRoundRegion releases it with
    ''' DeleteObject once the managed Region has been built from it.
    ''' </summary>
    Private Declare Function CreateRoundRectRgn Lib "Gdi32.dll" (ByVal nLeftRect As Int32, ByVal nTopRect As Int32, ByVal nRightRect As Int32, ByVal nBottomRect As Int32, ByVal nWidthEllipse As Int32, ByVal nHeightEllipse As Int32) As IntPtr
    Private Declare Function DeleteObject Lib "Gdi32.dll" (ByVal hObject As IntPtr) As Boolean

#End Region

#Region " Propiedades "

    <Category("MELDAREL Custom Label")>
    Public Property BorderSize() As Int32
        Get
            Return Me._borderSize
        End Get
        Set(ByVal value As Int32)
            ' Repaints only on a real change, so assigning the same value costs nothing.
            If value <> Me._borderSize Then
                Me._borderSize = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("MELDAREL Custom Label")>
    Public Property BorderRadius() As Int32
        Get
            Return Me._borderRadius
        End Get
        Set(ByVal value As Int32)

            ' The requested radius is kept; the applied radius is capped at half the height and
            ' half the width. Example: 150x40 with 30 requested gives 20.
            Me._borderRadius = value
            ' Height / 2 is a Double that converts back to Int32 by rounding to even. Example:
            ' height 41 gives 20.5, stored as 20.
            If value > Me.Height / 2 Then value = Me.Height / 2
            ' Checked after the height cap, so the smaller of the two halves wins.
            If value > Me.Width / 2 Then value = Me.Width / 2
            Me._borderRadiusFinal = value
            ' Unlike the other setters, this runs even when the value is unchanged, because the
            ' resize handler relies on it to rebuild the region.
            Me.pSetRoundRegion()

            Me.Invalidate()
        End Set
    End Property

    <Category("MELDAREL Custom Label")>
    Public Property BorderColor() As Color
        Get
            Return Me._borderColor
        End Get
        Set(ByVal value As Color)
            If value <> Me._borderColor Then
                Me._borderColor = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("MELDAREL Custom Label")>
    Public Property BorderStyleSet() As BorderStyle
        Get
            Return Me._borderStyle
        End Get
        Set(ByVal value As BorderStyle)
            If value <> Me._borderStyle Then
                Me._borderStyle = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("MELDAREL Custom Label")>
    Public Property BackgroundColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            ' Writes through to BackColor, so BackColor and this property always report the same
            ' color.
            If value <> MyBase.BackColor Then
                MyBase.BackColor = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("MELDAREL Custom Label")>
    Public Property TextColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            If value <> MyBase.ForeColor Then
                MyBase.ForeColor = value
                Me.Invalidate()
            End If
        End Set
    End Property

    <Category("MELDAREL Custom Label")>
    Public Property CustomText() As String
        Get
            Return Me._customText
        End Get
        Set(ByVal value As String)
            ' Text changes only when the value differs from the stored one.
            If value <> Me._customText Then
                Me._customText = value
                Me.Text = value
            End If
        End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        Me.DoubleBuffered = True
        ' Together with DoubleBuffered above, painting goes to an off-screen buffer first.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' The label never takes focus, so tabbing skips it.
        Me.SetStyle(ControlStyles.Selectable, False)
        FlatStyle = FlatStyle.Flat
        BorderStyle = BorderStyle.None

        ' Set before the Resize handler is attached, so no region is built here; the corners are
        ' first rounded on a later resize or BorderRadius assignment.
        Me.Size = New Size(150, 40)
        Me.BackColor = Color.LightGray
        Me.ForeColor = Color.Black

        AddHandler Me.Resize, AddressOf Label_Resize

        ' Goes through the CustomText setter so Text follows.
        CustomText = Me.Name
    End Sub

#End Region

#Region " Eventos "

    Private Sub Label_Resize()
        ' Re-running the setter recomputes the capped radius for the new size.
        BorderRadius = _borderRadius
        Me.pSetRoundRegion()
    End Sub

#End Region

#Region " Métodos "

    Private Sub pSetRoundRegion()
        ' Kept so it can be disposed once the new region has replaced it.
        Dim oldRegion As Region = Me.Region
        Dim hRgn As IntPtr = IntPtr.Zero
        Try
            ' Right and bottom get +1 because the region GDI builds leaves out its right and
            ' bottom edges.
            hRgn = CreateRoundRectRgn(0, 0, Me.ClientRectangle.Width + 1, Me.ClientRectangle.Height + 1, Me._borderRadiusFinal, Me._borderRadiusFinal)
            ' Region.FromHrgn creates its own region from the handle, which is why the handle can
            ' be deleted in Finally.
            Me.Region = Region.FromHrgn(hRgn)
        Catch ex As Exception
            ' If the rounded region cannot be built, the label falls back to its plain client
            ' rectangle.
            Me.Region = New Region(Me.ClientRectangle)
        Finally
            ' Runs on success and on failure, so each created handle is released exactly once.
            If hRgn <> IntPtr.Zero Then DeleteObject(hRgn)
            ' The identity check avoids disposing the region that is still assigned to the label.
            If oldRegion IsNot Nothing AndAlso oldRegion IsNot Me.Region Then oldRegion.Dispose()
        End Try
    End Sub

#End Region

End Class
