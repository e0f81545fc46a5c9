''' <summary>
''' Paints each node of an owner-drawn tree whose ImageKey encodes the node kind and, for device
''' nodes, a link state. tvSystem_DrawNode fills the row background, then draws up to three 20x20
''' icons to the left of the node's label bounds (expander, kind icon, link icon), and finally the
''' text. The kind is found by stripping every suffix character from ImageKey and matching the rest
''' against the NODE_ constants. The link state comes from the suffix that ImageKey ends with, and
''' only keys starting with NODE_DEV_PREFIX get a link icon and shifted text.
''' </summary>
Module mdlTreeViewSystemDrawNode

    ''' <summary>
    ''' Any ImageKey beginning with this prefix is treated as a device node, which includes every
    ''' NODE_DEV kind constant below.
    ''' </summary>
    Public Const NODE_DEV_PREFIX As String = "DEV"
    Public Const NODE_PAVAroot As String = "PAVAroot"
    Public Const NODE_PAVAsources As String = "PAVAsources"
    Public Const NODE_PAVAacsi As String = "PAVAacsi"
    Public Const NODE_PAVAvamic As String = "PAVAvamic"
    Public Const NODE_PAVApamic As String = "PAVApamic"
    Public Const NODE_PAVAmessages As String = "PAVAmessages"
    ''' <summary>
    ''' The constant's name and value differ, and only the value is compared against ImageKey.
    ''' </summary>
    Public Const NODE_PAVAaudioinputs As String = "PAVAaudiosources"
    Public Const NODE_PAVAzones As String = "PAVAzones"
    Public Const NODE_PAVAzone As String = "PAVAzone"
    Public Const NODE_PAVAevents As String = "PAVAevents"
    Public Const NODE_PAVAevent As String = "PAVAevent"
    Public Const NODE_chOut As String = "chOut"
    Public Const NODE_DEVroot As String = "DEVroot"
    Public Const NODE_DEVacsi As String = "DEVacsi"
    Public Const NODE_DEVmicEitem As String = "DEVmicEitem"
    Public Const NODE_DEVFPitem As String = "DEVFPitem"
    Public Const NODE_DEVRCPitem As String = "DEVRCPitem"
    Public Const NODE_DEVmicPAitem As String = "DEVmicPAitem"
    Public Const NODE_DEVctrl As String = "DEVctrl"
    Public Const NODE_DEVctrlItem As String = "DEVctrlItem"
    Public Const NODE_DEVctrlBackupItem As String = "DEVctrlBackupItem"
    Public Const NODE_DEVext As String = "DEVext"
    Public Const NODE_DEVextItem As String = "DEVextItem"
    Public Const NODE_DEVacc As String = "DEVacc"
    Public Const NODE_DEVaccPAZC As String = "DEVaccPAZC"
    Public Const NODE_DEVaccPAZCitem As String = "DEVaccPAZCitem"


    ''' <summary>
    ''' Link-state suffixes appended to a device ImageKey; none of the kind constants contain these
    ''' characters, so stripping them leaves the bare kind name.
    ''' </summary>
    Public Const NODE_DEV_LINK_ON_SUFFIX As String = "+"
    Public Const NODE_DEV_LINK_OFF_SUFFIX As String = "-"
    Public Const NODE_DEV_LINK_WRONG_SUFFIX As String = "."
    Public Const NODE_DEV_LINK_TO_OTHER_SUFFIX As String = "_"

    ''' <summary>
    ''' Also a suffix, checked last among the link states, and drawn with the same icon as the on
    ''' state.
    ''' </summary>
    Public Const NODE_DEV_LINK_HIBERNATION As String = "<"

    ''' <summary>
    ''' Text shift for device nodes, so that the label starts clear of the link icon drawn from Left
    ''' - 6 to Left + 14.
    ''' </summary>
    Public Const NODE_DEV_X_TEXT_OFFSET As Integer = 21
    ''' <summary>
    ''' Handler for a TreeView DrawNode event; it reads only e.Node, e.Bounds and e.Graphics and
    ''' keeps no state between calls.
    ''' </summary>
    Public Sub tvSystem_DrawNode(ByVal sender As Object, ByVal e As DrawTreeNodeEventArgs)

        ' Invisible nodes return before any brush is created, so nothing needs disposing on this
        ' path.
        If e.Node.IsVisible = False Then
            ' DO NOT DRAW: bail out...
            Exit Sub
        Else


            '------------------------------------------------------------------------------
            '   setup node contents
            '------------------------------------------------------------------------------
            Dim img As Image
            Dim nodeText As String
            ' Stays 0 for non-device nodes, so their text sits at the label's left edge.
            Dim nodeTextOffsetX As Integer = 0
            Dim nodeContainsDevice As Boolean = False
            Dim nodeDeviceLinkStateON As Boolean = False
            Dim nodeDeviceLinkStateOFF As Boolean = False
            Dim nodeDeviceLinkStateERR As Boolean = False
            Dim nodeDeviceLinkStateOnLink As Boolean = False
            Dim nodeDeviceLinkHibernation As Boolean = False

            '------------------------------------------------------------------------------
            '   setup brushes
            '------------------------------------------------------------------------------

            Dim backgroundBrush As Brush = New SolidBrush(e.Node.TreeView.BackColor)
            ' Both brushes are created on every call and disposed at the end of the method.
            Dim selectedBrush As Brush = New SolidBrush(Color.FromArgb(215, 215, 255))

            '------------------------------------------------------------------------------
            '   draw the background if selected.
            '------------------------------------------------------------------------------
            If e.Node.IsSelected Then
                ' The whole row in e.Bounds is filled first, so icons and text are always painted
                ' over a fresh background.
                e.Graphics.FillRectangle(selectedBrush, e.Bounds)
            Else
                e.Graphics.FillRectangle(backgroundBrush, e.Bounds)
            End If

            Dim iconPoint As Point
            Dim iconSize As Size
            Dim iconRect As Rectangle

            '------------------------------------------------------------------------------
            '   draw the plux/minux icon if there are children
            '------------------------------------------------------------------------------
            iconPoint = New Point(e.Node.Bounds.Left - 50, e.Node.Bounds.Top + 2)
            ' The expander sits 50 pixels left of the label; for a label at Left 100, Top 40 it
            ' covers x 50 to 70 and y 42 to 62.
            iconSize = New Point(20, 20)
            iconRect = New Rectangle(iconPoint, iconSize)
            ' Only nodes with children get a plus or minus icon, chosen by whether the node is
            ' expanded.
            If e.Node.Nodes.Count > 0 Then
                If e.Node.IsExpanded Then
                    img = My.Resources.minusIcon
                Else
                    img = My.Resources.plusIcon
                End If
                e.Graphics.DrawImage(img, iconRect)
            End If


            '------------------------------------------------------------------------------
            '   draw the node icon...
            '------------------------------------------------------------------------------
            iconPoint = New Point(e.Node.Bounds.Left - 27, e.Node.Bounds.Top + 2)
            ' Kind icon column, 27 pixels left of the label, between the expander and the link
            ' icon.
            iconSize = New Point(20, 20)

            iconRect = New Rectangle(iconPoint, iconSize)
            ' Cleared so that a key matching no case below draws no kind icon, instead of
            ' repeating the expander image left in img.
            img = Nothing
            ' Only the last character decides the link state, and the first matching suffix wins;
            ' a device key with none of these suffixes still gets the text offset but no link
            ' icon.
            If e.Node.ImageKey.StartsWith(NODE_DEV_PREFIX) Then
                nodeContainsDevice = True
                nodeTextOffsetX = NODE_DEV_X_TEXT_OFFSET
                If e.Node.ImageKey.EndsWith(NODE_DEV_LINK_WRONG_SUFFIX) Then
                    nodeDeviceLinkStateERR = True
                ElseIf e.Node.ImageKey.EndsWith(NODE_DEV_LINK_ON_SUFFIX) Then
                    nodeDeviceLinkStateON = True
                ElseIf e.Node.ImageKey.EndsWith(NODE_DEV_LINK_OFF_SUFFIX) Then
                    nodeDeviceLinkStateOFF = True
                ElseIf e.Node.ImageKey.EndsWith(NODE_DEV_LINK_TO_OTHER_SUFFIX) Then
                    nodeDeviceLinkStateOnLink = True
                ElseIf e.Node.ImageKey.EndsWith(NODE_DEV_LINK_HIBERNATION) Then
                    nodeDeviceLinkHibernation = True
                End If
            End If
            ' Replace removes every occurrence, not only a trailing one; for "DEVextItem_" the
            ' result is "DEVextItem", which selects systemDevicesSlaveIcon, and the link state is
            ' on-link.
            nodeText = e.Node.ImageKey
            nodeText = nodeText.Replace(NODE_DEV_LINK_ON_SUFFIX, String.Empty)
            nodeText = nodeText.Replace(NODE_DEV_LINK_OFF_SUFFIX, String.Empty)
            nodeText = nodeText.Replace(NODE_DEV_LINK_WRONG_SUFFIX, String.Empty)
            nodeText = nodeText.Replace(NODE_DEV_LINK_TO_OTHER_SUFFIX, String.Empty)
            nodeText = nodeText.Replace(NODE_DEV_LINK_HIBERNATION, String.Empty)
            Select Case nodeText
                Case Is = NODE_chOut
                    img = My.Resources.outCHIcon

                Case Is = NODE_PAVAroot
                    img = My.Resources.VASIcon
                Case Is = NODE_PAVAsources
                    img = My.Resources.sourcePASIcon
                Case Is = NODE_PAVAmessages
                    img = My.Resources.sourceMsgPASIcon
                Case Is = NODE_PAVAaudioinputs
                    img = My.Resources.sourceAudioPASIcon
                Case Is = NODE_PAVAzones
                    img = My.Resources.zonesPASIcon
                Case Is = NODE_PAVAzone
                    img = My.Resources.zonePASIcon
                Case Is = NODE_PAVAevents
                    img = My.Resources.eventsPASIcon
                Case Is = NODE_PAVAevent
                    img = My.Resources.eventPASicon

                Case Is = NODE_DEVroot
                    img = My.Resources.DevicesViewIcon
                Case Is = NODE_PAVAacsi
                    img = My.Resources.devicesMicsIcon
                Case Is = NODE_DEVacsi
                    img = My.Resources.devicesMicsIcon
                ' Several device and PAVA kinds share one icon, but the PAVA keys lack the DEV
                ' prefix, so they never get a link icon or text offset.
                Case Is = NODE_DEVmicEitem, Is = NODE_DEVRCPitem, Is = NODE_DEVFPitem, Is = NODE_PAVAvamic
                    img = My.Resources.inFPVASIcon


                Case Is = NODE_DEVmicPAitem, Is = NODE_PAVApamic
                    img = My.Resources.sourceMicPASIcon

                Case Is = NODE_DEVctrl
                    img = My.Resources.systemControllerIcon
                Case Is = NODE_DEVctrlItem
                    img = My.Resources.systemDevicesControllerIcon
                Case Is = NODE_DEVctrlBackupItem
                    img = My.Resources.systemDevicesControllerBackupIcon

                Case Is = NODE_DEVext
                    img = My.Resources.systemSlaveIcon
                Case Is = NODE_DEVextItem
                    img = My.Resources.systemDevicesSlaveIcon

                Case Is = NODE_DEVacc
                    img = My.Resources.systemAccessoriesIcon
                Case Is = NODE_DEVaccPAZC
                    img = My.Resources.systemAccessoriesDevicesControllerIcon
                Case Is = NODE_DEVaccPAZCitem
                    img = My.Resources.systemDevicesZoneControllerIcon

                ' Unknown kinds leave img as Nothing, so only the text is drawn for them.
                Case Else

            End Select
            If img IsNot Nothing Then
                e.Graphics.DrawImage(img, iconRect)
            End If

            '------------------------------------------------------------------------------
            '   draw the link icon ...
            '------------------------------------------------------------------------------
            If nodeContainsDevice Then
                ' Link icon column at Left - 6; with the 21-pixel text offset it ends just before
                ' the device label text begins.
                iconPoint = New Point(e.Node.Bounds.Left - 6, e.Node.Bounds.Top + 2)
                iconSize = New Point(20, 20)
                iconRect = New Rectangle(iconPoint, iconSize)
                If nodeDeviceLinkStateERR Then
                    e.Graphics.DrawImage(My.Resources.linkWrongIcon2, iconRect)
                ElseIf nodeDeviceLinkStateON Then
                    e.Graphics.DrawImage(My.Resources.linkIcon, iconRect)
                ElseIf nodeDeviceLinkStateOFF Then
                    e.Graphics.DrawImage(My.Resources.linkDisconnectedIcon, iconRect)
                ElseIf nodeDeviceLinkStateOnLink Then
                    e.Graphics.DrawImage(My.Resources.linkToOtherIcon, iconRect)
                ElseIf nodeDeviceLinkHibernation Then
                    ' Hibernation reuses the on icon, so in the tree it looks the same as a
                    ' connected link.
                    e.Graphics.DrawImage(My.Resources.linkIcon, iconRect)
                End If
            End If


            '------------------------------------------------------------------------------
            '   draw the text
            '------------------------------------------------------------------------------
            Dim font As Font = e.Node.NodeFont
            ' Falls back to a 9-point regular font when the node has no font of its own.
            If font Is Nothing Then font = CustomFont.GetInstance(9.0F, FontStyle.Regular)
            ' Text is always black on both the selected and plain backgrounds, and Top + 3 lines
            ' it up with icons drawn at Top + 2.
            e.Graphics.DrawString(e.Node.Text, font, Brushes.Black, e.Node.Bounds.Left + nodeTextOffsetX, e.Node.Bounds.Top + 3)


            '------------------------------------------------------------------------------
            '   dispose tmp objects
            '------------------------------------------------------------------------------
            backgroundBrush.Dispose()
            selectedBrush.Dispose()

        End If

    End Sub


End Module
