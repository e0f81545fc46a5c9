''' <summary>
''' Supplies fixed colours to the WinForms professional tool-strip renderer, which asks a
''' ProfessionalColorTable for the colour of each part it paints, and this subclass overrides a set
''' of those parts with constants. Nothing is computed or stored, so each getter returns the same
''' value on every call. Any part not overridden keeps the base table's colour. Every gradient group
''' except the pressed menu item returns one colour for all its stops, so those areas paint as flat
''' fills.
''' </summary>
Public Class clsDefaultColorScheme
    Inherits ProfessionalColorTable

    ''' <summary>
    ''' Checked buttons paint red with all three stops equal. Change the three together, or a
    ''' visible blend appears.
    ''' </summary>
    Overrides ReadOnly Property ButtonCheckedGradientBegin() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property
    Overrides ReadOnly Property ButtonCheckedGradientEnd() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property
    Overrides ReadOnly Property ButtonCheckedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property


    ''' <summary>
    ''' Pressed buttons get a black border over a gray fill. The selected (hovered) set below uses
    ''' the same pair, so pressing a hovered button changes nothing visible.
    ''' </summary>
    Overrides ReadOnly Property ButtonPressedBorder() As System.Drawing.Color
        Get
            Return Color.Black
        End Get
    End Property
    Overrides ReadOnly Property ButtonPressedGradientBegin() As System.Drawing.Color
        Get
            Return Color.Gray
        End Get
    End Property
    Overrides ReadOnly Property ButtonPressedGradientEnd() As System.Drawing.Color
        Get
            Return Color.Gray
        End Get
    End Property
    Overrides ReadOnly Property ButtonPressedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Gray
        End Get
    End Property

    Overrides ReadOnly Property ButtonSelectedBorder() As System.Drawing.Color
        Get
            Return Color.Black
        End Get
    End Property
    Overrides ReadOnly Property ButtonSelectedGradientBegin() As System.Drawing.Color
        Get
            Return Color.Gray
        End Get
    End Property
    Overrides ReadOnly Property ButtonSelectedGradientEnd() As System.Drawing.Color
        Get
            Return Color.Gray
        End Get
    End Property
    Overrides ReadOnly Property ButtonSelectedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Gray
        End Get
    End Property


    ''' <summary>
    ''' The Check colours fill the box behind a checked item's mark. All three states share yellow,
    ''' so hovering over or pressing a checked item leaves that box unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property CheckBackground As Color
        Get
            Return Color.Yellow
        End Get
    End Property
    Public Overrides ReadOnly Property CheckPressedBackground As Color
        Get
            Return Color.Yellow
        End Get
    End Property
    Public Overrides ReadOnly Property CheckSelectedBackground As Color
        Get
            Return Color.Yellow
        End Get
    End Property


    ''' <summary>
    ''' The grip is drawn from this dark and light pair. SeparatorDark and SeparatorLight below form
    ''' the same kind of pair for separator lines.
    ''' </summary>
    Overrides ReadOnly Property GripDark() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 190, 179)
        End Get
    End Property
    Overrides ReadOnly Property GripLight() As System.Drawing.Color
        Get
            Return Color.FromArgb(255, 255, 255)
        End Get
    End Property

    ''' <summary>
    ''' Transparent stops let the drop-down background show through the margin column that holds
    ''' item images and check marks.
    ''' </summary>
    Overrides ReadOnly Property ImageMarginGradientBegin() As System.Drawing.Color
        Get
            Return Color.Transparent
        End Get
    End Property
    Overrides ReadOnly Property ImageMarginGradientEnd() As System.Drawing.Color
        Get
            Return Color.Transparent
        End Get
    End Property
    Overrides ReadOnly Property ImageMarginGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Transparent
        End Get
    End Property


    ''' <summary>
    ''' When the renderer paints the margin for a revealed item, it uses these stops instead, so the
    ''' column turns from transparent to cyan.
    ''' </summary>
    Overrides ReadOnly Property ImageMarginRevealedGradientBegin() As System.Drawing.Color
        Get
            Return Color.Cyan
        End Get
    End Property
    Overrides ReadOnly Property ImageMarginRevealedGradientEnd() As System.Drawing.Color
        Get
            Return Color.Cyan
        End Get
    End Property
    Overrides ReadOnly Property ImageMarginRevealedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Cyan
        End Get
    End Property
    Overrides ReadOnly Property MenuBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(128, 128, 128)
        End Get
    End Property
    Overrides ReadOnly Property MenuItemBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(49, 106, 197)
        End Get
    End Property
    ''' <summary>
    ''' This is the only gradient here with distinct stops. A pressed top-level item blends from
    ''' (224,224,224) through Transparent to white, so the centre fades toward what lies behind the
    ''' item.
    ''' </summary>
    Overrides ReadOnly Property MenuItemPressedGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(224, 224, 224)
        End Get
    End Property
    Overrides ReadOnly Property MenuItemPressedGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(255, 255, 255)
        End Get
    End Property
    Overrides ReadOnly Property MenuItemPressedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Transparent
        End Get
    End Property
    ''' <summary>
    ''' MenuItemSelected fills a hovered drop-down item, and the Begin/End pair fills a hovered
    ''' top-level item. Both are dark green, so highlights match at every level.
    ''' </summary>
    Overrides ReadOnly Property MenuItemSelected() As System.Drawing.Color
        Get
            Return Color.DarkGreen
        End Get
    End Property
    Overrides ReadOnly Property MenuItemSelectedGradientBegin() As System.Drawing.Color
        Get
            Return Color.DarkGreen
        End Get
    End Property
    Overrides ReadOnly Property MenuItemSelectedGradientEnd() As System.Drawing.Color
        Get
            Return Color.DarkGreen
        End Get
    End Property
    Overrides ReadOnly Property MenuStripGradientBegin() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property
    ''' <summary>
    ''' End returns Begin, so the menu strip stays flat and a new colour set in Begin reaches both
    ''' stops.
    ''' </summary>
    Overrides ReadOnly Property MenuStripGradientEnd() As System.Drawing.Color
        Get
            Return MenuStripGradientBegin
        End Get
    End Property


    ''' <summary>
    ''' Equal stops give the overflow button a flat fill that stands apart from the red strip it
    ''' sits on.
    ''' </summary>
    Overrides ReadOnly Property OverflowButtonGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(224, 224, 224)
        End Get
    End Property
    Overrides ReadOnly Property OverflowButtonGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(224, 224, 224)
        End Get
    End Property
    Overrides ReadOnly Property OverflowButtonGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(224, 224, 224)
        End Get
    End Property
    ''' <summary>
    ''' The rafting stops paint the ToolStripContainer panels that hold strips, yellow here.
    ''' </summary>
    Overrides ReadOnly Property RaftingContainerGradientBegin() As System.Drawing.Color
        Get
            Return Color.Yellow
        End Get
    End Property
    Overrides ReadOnly Property RaftingContainerGradientEnd() As System.Drawing.Color
        Get
            Return Color.Yellow
        End Get
    End Property
    Overrides ReadOnly Property SeparatorDark() As System.Drawing.Color
        Get
            Return Color.FromArgb(197, 194, 184)
        End Get
    End Property
    Overrides ReadOnly Property SeparatorLight() As System.Drawing.Color
        Get
            Return Color.FromArgb(255, 255, 255)
        End Get
    End Property
    ''' <summary>
    ''' ToolStripBorder outlines tool strips. ToolStripDropDownBackground fills drop-down menus
    ''' behind their items and shows through the transparent image margin.
    ''' </summary>
    Overrides ReadOnly Property ToolStripBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(163, 163, 124)
        End Get
    End Property
    Overrides ReadOnly Property ToolStripDropDownBackground() As System.Drawing.Color
        Get
            Return Color.FromArgb(255, 255, 255)
        End Get
    End Property
    ''' <summary>
    ''' Tool strips use the same flat red as the menu strip, so both kinds of strip match.
    ''' </summary>
    Overrides ReadOnly Property ToolStripGradientBegin() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property
    Overrides ReadOnly Property ToolStripGradientEnd() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property
    Overrides ReadOnly Property ToolStripGradientMiddle() As System.Drawing.Color
        Get
            Return Color.Red
        End Get
    End Property
End Class
