' Gives the rest of the program one place to drive the main window, its views and its modal
' dialogs, so callers do not touch the forms directly. Shared raise methods turn calls into events
' that subscribers handle. The dialog helpers forward to the shared frmDialog, frmSyncDialog or
' frmCloudDialog instances, filling fixed default arguments. The Equipment, PAVA and list members
' forward to frmMain's views; after a device is added, the discover window is refreshed if it is
' showing. SetClosedProject chains most of the clear helpers into one reset, and the key-change
' methods keep the property view's current key in step with the trees.
Imports Firebase
Imports Firebase.Database
Imports Firebase.Database.Offline


Partial Public Class clsNEOcGUI

    ' Filtro de Equipment & PA/VA Trees
#Region "Live Sources Events Declarations"
    ' Events to PAVA Filters
    '-------------------------------------------------------------------------------------------------------------------
    ' INPUT event to start refresh groupbox with "frmStart" control
    ''' <summary>
    ''' Friend, so only this assembly can raise it; external code can only subscribe.
    ''' </summary>
    Friend Shared Sub raiseLiveSourcesStartRefresh(ByVal waitTxt As String)
        ' Every subscriber of evLiveSourcesStartRefresh receives waitTxt unchanged; with no
        ' subscribers, RaiseEvent does nothing.
        RaiseEvent evLiveSourcesStartRefresh(waitTxt)
    End Sub

    ' INPUT event to stop refresh groupbox with "frmStart" control
    Friend Shared Sub raiseLiveSourcesStopRefresh()
        ' Counterpart of raiseLiveSourcesStartRefresh; raise it after a start so listeners can end
        ' the refresh state they began.
        RaiseEvent evLiveSourcesStopRefresh()
    End Sub

    ' INPUT event to set live source configuration to all devices on network
    Friend Shared Sub raiseSetLiveSourceConfiguration(ByVal devKey As String, ByVal idLiveSrc As String, ByVal srcPrio As String, _
                                                      ByVal ovSysVol As Boolean, ByVal vol As String)
        ' Priority and volume travel as strings exactly as given, so parsing and range checks fall
        ' to the handlers.
        RaiseEvent evSetLiveSourceConfiguration(devKey, idLiveSrc, srcPrio, ovSysVol, vol)
    End Sub
#End Region

    ''' <summary>
    ''' Same start/stop pattern as the live sources, but for output delays; waitTxt reaches handlers
    ''' unchanged.
    ''' </summary>
    Friend Shared Sub raiseOutputDelaysStartRefresh(ByVal waitTxt As String)
        RaiseEvent evOutputDelaysStartRefresh(waitTxt)
    End Sub

    ''' <summary>
    ''' Counterpart of raiseOutputDelaysStartRefresh, with no payload.
    ''' </summary>
    Friend Shared Sub raiseOutputDelaysStopRefresh()
        RaiseEvent evOutputDelaysStopRefresh()
    End Sub

    Friend Shared Sub raiseSetOutputDelays(ByVal devKey As String, ByVal delays() As String)
        ' Arrays are reference types, so handlers get the caller's own delays array, not a copy,
        ' and any change they make is seen by the caller.
        RaiseEvent evSetOutputDelays(devKey, delays)
    End Sub

    ''' <summary>
    ''' The dialogs and frmMain's child views are closed before frmMain itself, while frmMain is
    ''' still open and its view members are reachable.
    ''' </summary>
    Public Sub pCloseNEOcGUI()
        ' Close Form
        '-------------------------------------------------------------------------------------------------------------------------
        frmDialog.Close()
        frmCloudDialog.Close()
        frmStart.Close()        'Library Project and ClsFrmStart Class.
        frmMain.viewProps.Close()
        frmMain.viewPAVA.Close()
        frmMain.viewEquipment.Close()

        frmMain.Close()         'Library Project and ClsFrmMain  Class.
    End Sub

#Region "'clsDialog functions and subs"
    ''' <summary>
    ''' All dialog helpers call ShowDialog with the same fixed trailing arguments: three empty
    ''' strings, 1, no option box, empty option text. Only the dialog Type, image, flag and
    ''' sometimes longText change between them.
    ''' </summary>
    Friend Shared Function foShowCancelDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, _
                                              Optional ByVal showFlag As String = "") As DialogResult
        ' The DialogResult comes straight from ShowDialog, so callers compare it with DialogResult
        ' values to see which button closed the dialog.
        Return (frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.Cancel, img, showFlag, "", "", "", 1, False, False, "", False))
    End Function
    ''' <summary>
    ''' longText is the only extra setting this helper forwards; it goes in the last argument
    ''' position.
    ''' </summary>
    Friend Shared Function foShowOkDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, _
                                          Optional ByVal showFlag As String = "", Optional longText As Boolean = False) As DialogResult
        Return (frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.Ok, img, showFlag, "", "", "", 1, False, False, "", longText))
    End Function
    Friend Shared Function foShowYesDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, _
                                           Optional ByVal showFlag As String = "") As DialogResult
        Return (frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.Yes, img, showFlag, "", "", "", 1, False, False, "", False))
    End Function
    ''' <summary>
    ''' Only the Yes/No helper forwards showOption, optionDefVal and optionText, so it is the only
    ''' one that can show the extra option.
    ''' </summary>
    Friend Shared Function foShowYesNoDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, _
                                             Optional ByVal showFlag As String = "", Optional ByVal showOption As Boolean = False, Optional ByVal optionDefVal As Boolean = False,
                                             Optional ByVal optionText As String = "", Optional longText As Boolean = False) As DialogResult
        Return (frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.YesNo, img, showFlag, "", "", "", 1, showOption, optionDefVal, optionText, longText))
    End Function
    Friend Shared Function foShowYesNoCancelDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, _
                                                   Optional ByVal showFlag As String = "") As DialogResult
        Return (frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.YesNoCancel, img, showFlag, "", "", "", 1, False, False, "", False))
    End Function
    ''' <summary>
    ''' Uses Type.Wait and Image.Wait on the shared frmDialog and discards the result; close it
    ''' later with pHideWaitDialog.
    ''' </summary>
    Friend Shared Sub pShowWaitDialog(ByVal txt As String, ByVal title As String)
        ' Show Wait Dialog
        '------------------------------------------------------------------------------------------------------------
        frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.Wait, clsFrmDialog.Image.Wait, "", "", "", "", 1, False, False, "", False)
    End Sub
    ''' <summary>
    ''' Hides only when frmDialog is both in wait mode and visible, so a stray call cannot hide an
    ''' Ok or YesNo dialog that is using the same form.
    ''' </summary>
    Friend Shared Sub pHideWaitDialog()
        ' Hide Wait Dialog
        '------------------------------------------------------------------------------------------------------------
        If frmDialog.fbIsWaiting() And frmDialog.Visible Then
            frmDialog.Hide()
        End If
    End Sub
    ''' <summary>
    ''' The limits are set on the shared nudValue before showing, and they persist on the control
    ''' until the next call sets them again.
    ''' </summary>
    Friend Shared Function foShowNudValueDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, Optional ByVal min As Integer = 1, Optional ByVal max As Integer = 10, Optional ByVal showFlag As String = "") As DialogResult
        ' Show Nud Dialog
        '------------------------------------------------------------------------------------------------------------
        frmDialog.nudValue.Minimum = min
        ' NumericUpDown raises Maximum to a new Minimum that exceeds it. For example, with an old
        ' range of 1..10 and a new call of 20..30, Minimum=20 first lifts Maximum to 20, then this
        ' line sets it to 30.
        frmDialog.nudValue.Maximum = max
        Return (frmDialog.ShowDialog(title, txt, clsFrmDialog.Type.NudValue, img, showFlag, "", "", "", 1, False, False, "", False))
    End Function


    ''' <summary>
    ''' Uses a separate form, frmSyncDialog, so a sync wait can be shown and hidden independently of
    ''' frmDialog's state.
    ''' </summary>
    Friend Shared Sub pShowSyncDialog(ByVal txt As String, ByVal title As String)
        ' Show Sync Wait Dialog
        '------------------------------------------------------------------------------------------------------------
        frmSyncDialog.ShowDialog(title, txt, clsFrmDialog.Type.Wait, clsFrmDialog.Image.Wait, "", "", "", "", 1, False, False, "", False)
        ' Raises the sync dialog above other windows of the app after it is shown.
        frmSyncDialog.BringToFront()
    End Sub
    ''' <summary>
    ''' Same guard as pHideWaitDialog, applied to frmSyncDialog.
    ''' </summary>
    Friend Shared Sub pHideSyncDialog()
        ' Hide Sync Wait Dialog
        '------------------------------------------------------------------------------------------------------------
        If frmSyncDialog.fbIsWaiting() And frmSyncDialog.Visible Then
            frmSyncDialog.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Uses its own form, frmCloudDialog, so a cloud message does not share or disturb frmDialog's
    ''' state.
    ''' </summary>
    Friend Shared Function foShowOkCloudDialog(ByVal txt As String, ByVal title As String, ByVal img As clsFrmDialog.Image, Optional ByVal showFlag As String = "", Optional longText As Boolean = False) As DialogResult
        Return (frmCloudDialog.ShowDialog(title, txt, clsFrmDialog.Type.Ok, img, showFlag, "", "", "", 1, False, False, "", longText))
    End Function

#End Region

#Region "'clsFrmMain's property setters"
    ''' <summary>
    ''' Builds the "user : profile" text, places the icon and label itself, and sizes both
    ''' explicitly instead of relying on AutoSize. For example, userName "admin", profile
    ''' "Installer", account "acc1" and no real name give "admin : Installer (acc1)".
    ''' </summary>
    Public Sub ShowCurrentUserAndProfile(ByVal userName As String, userProfile As String, Optional userAccount As String = "", Optional ByVal userRealName As String = "")
        ' A suffix is added only when its value is neither Nothing nor empty, so no empty "()"
        ' appears.
        If userAccount IsNot Nothing AndAlso userAccount <> String.Empty Then userProfile = userProfile & " (" & userAccount & ")"
        If userRealName IsNot Nothing AndAlso userRealName <> String.Empty Then userName = userName & " (" & userRealName & ")"

        Dim pnl As Panel = frmMain.pnlCurrentUser
        Dim lbl As Label = frmMain.lblUserAndProfile
        Dim pic As PictureBox = frmMain.pbxUser
        Dim txt As String = userName & " : " & userProfile

        ' Layout is suspended and the panel widened to at least 10000 px, so the auto-sized label
        ' is not squeezed by the panel while it is measured.
        pnl.SuspendLayout()
        pnl.AutoSize = False
        pnl.AutoScroll = False
        pnl.Padding = New Padding(0)
        pnl.Width = Math.Max(pnl.Width, 10000)

        ' With both names empty, txt is " : ", which trims to ":", so the icon is hidden along
        ' with the empty text.
        If txt.Trim() = ":" OrElse txt.Trim() = String.Empty Then
            pic.Visible = False
        Else
            pic.Visible = True
        End If

        pic.Margin = New Padding(0)
        lbl.Margin = New Padding(0)
        ' UseMnemonic=False keeps a literal "&" in a user name from being read as an access-key
        ' marker.
        lbl.UseMnemonic = False
        lbl.AutoEllipsis = False
        lbl.Text = txt
        lbl.AutoSize = True
        ' A MaximumSize of 0,0 removes any size cap, so AutoSize yields the full single-line
        ' width.
        lbl.MaximumSize = New Size(0, 0)

        pic.Left = 0
        pic.Top = 0
        ' The label starts where the icon ends, putting them side by side on one row.
        lbl.Left = pic.Width
        lbl.Top = 0
        ' ResumeLayout(True) runs the pending layout, so the sizes read below are up to date.
        pnl.ResumeLayout(True)

        Dim picWidth As Integer = pic.Width
        Dim flags As TextFormatFlags = TextFormatFlags.NoClipping Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding
        ' The width is the largest of three measures: TextRenderer, GetPreferredSize and, when
        ' possible, GDI+ MeasureString. Using the largest keeps the text from being cut by any one
        ' renderer's result.
        Dim measured As Size = TextRenderer.MeasureText(txt, lbl.Font, New Size(10000, 10000), flags)
        Dim preferred As Size = lbl.GetPreferredSize(New Size(10000, 10000))
        Dim textWidth As Integer = measured.Width
        Dim lblWidth, lblHeight, pnlWidth As Integer

        ' CreateGraphics needs a window handle, so before the label has one, only the first two
        ' measures count.
        If lbl.IsHandleCreated Then
            Using g As Graphics = lbl.CreateGraphics()
                textWidth = Math.Max(textWidth, CInt(Math.Ceiling(g.MeasureString(txt, lbl.Font).Width)))
            End Using
        End If

        ' For example, measured 180, preferred 184 and MeasureString 190.4 (rounded up to 191)
        ' give 191 + 24 = 215 px.
        lblWidth = Math.Max(Math.Max(preferred.Width, measured.Width), textWidth) + 24
        ' The height is at least the font height plus 6, and at least the icon height, so text and
        ' icon fit in one top-aligned row.
        lblHeight = Math.Max(lbl.Font.Height + 6, Math.Max(preferred.Height, measured.Height))
        lblHeight = Math.Max(lblHeight, pic.Height)

        ' AutoSize is turned off so the computed size is kept instead of being recalculated.
        lbl.AutoSize = False
        lbl.Size = New Size(lblWidth, lblHeight)
        pic.Top = 0
        lbl.Top = 0

        pnl.SuspendLayout()
        ' For example, a 24 px icon with a 215 px label gives 24 + 215 + 8 = 247 px.
        pnlWidth = picWidth + lblWidth + 8
        pnl.Width = pnlWidth
        ' The panel height only ever grows here, to one pixel past the lower of the icon and label
        ' bottoms; it is never reduced.
        If pnl.Height < Math.Max(pic.Bottom, lbl.Bottom) + 1 Then
            pnl.Height = Math.Max(pic.Bottom, lbl.Bottom) + 1
        End If
        pnl.ResumeLayout(True)

        ' Right-aligns the panel with pnlMenuPrincipal and keeps its Y. For example, a menu Right
        ' of 1200 and a panel width of 247 put the panel's X at 953.
        pnl.Location = New Point(frmMain.pnlMenuPrincipal.Right - pnl.Width, pnl.Location.Y)

        ' Both the icon and the label show the full text as a tooltip.
        frmMain.ttMainForm.SetToolTip(pic, txt)
        frmMain.ttMainForm.SetToolTip(lbl, txt)

    End Sub
    ''' <summary>
    ''' The form caption is copied from the custom title label, so the two always show the same
    ''' "project - app version" string.
    ''' </summary>
    Public Sub ShowProjectNameOnTop(ByVal pjName As String)
        ' Show Project Name and statuses on form's Title
        '-------------------------------------------------------------------
        frmMain.lblWindowTitle.Text = pjName & " - " & fsGetAppNameAndVersion(True)
        frmMain.Text = frmMain.lblWindowTitle.Text
    End Sub
    ''' <summary>
    ''' Opening needs only the status switch; pSetMainFormStatus applies the window changes for it.
    ''' </summary>
    Public Sub SetOpenProject()
        ' Modify windows according an open project
        '-------------------------------------------------------------------------------------------------------------
        frmMain.pSetMainFormStatus(clsFrmMain.MainFormStatus.ProjectOpen)
    End Sub
    Public Sub SetClosedProject()
        ' Modify windows according a close project
        '-------------------------------------------------------------------------------------------------------------
        frmMain.pSetSystemLinked(False)
        ' The remembered selection is reset to an empty key in the Equipment view, so no key from
        ' the closed project stays selected.
        selectedTreeItem.key = ""
        selectedTreeItem.type = ""
        selectedTreeItem.view = clsFrmMain.MainFormView.Equipment

        pEquipment_ClearView()
        pPAVA_ClearView()
        pClearEventManagerLists()
        pClearZoneList()
        pClearLogList()
        pClearPresetList()

        frmMain.ClearFilters()

        ' The title drops the project name and shows only the app name and version.
        frmMain.lblWindowTitle.Text = fsGetAppNameAndVersion(True)
        frmMain.Text = frmMain.lblWindowTitle.Text

        ' Clear the files upload progress percent label
        frmMain.pSetUploadAudioFilesProgress(String.Empty)

        ' Call the MainFormStatus 
        frmMain.pSetMainFormStatus(clsFrmMain.MainFormStatus.ProjectClosed)
        '-------------------------------------------------------
        frmMain.viewProps.viewFilters.pResetFilterIndexAndCurrentKey()
        ' The filter index and current key are reset first, then the current view is cleared and
        ' the property area shows nothing.
        frmMain.viewProps.pCurrentViewClear()
        frmMain.viewProps.pShowNothing()
        ' This closes a wait dialog left open during closing, but only if frmDialog is actually
        ' waiting and visible.
        pHideWaitDialog()

    End Sub

#End Region

#Region "'clsEquipmentView's property setters"
    ''' <summary>
    ''' The tree is cleared first, then its selection is set to Nothing so no removed node stays
    ''' selected.
    ''' </summary>
    Public Sub pEquipment_ClearView()
        ' Clear All Equipment View
        '----------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pClearTreeEquipment()
        ' Setting SelectedNode to Nothing leaves the Equipment tree with no highlighted node.
        frmMain.viewEquipment.tvEquipment.SelectedNode = Nothing

    End Sub
    Public Function fcEquipmentKeysInView() As Collection
        ' Return all equipment keys included in view
        ' ---------------------------------------------------------------------------------------------------
        Return frmMain.viewEquipment.fcEquipmentKeysInView()
    End Function
    Public Sub pEquipment_RenameItem(ByVal newName As String, ByVal key As String)
        ' Rename any item with some key in whole Equipment View
        ' ---------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pRenameItem(newName, key)
    End Sub
    Public Sub pEquipment_RemoveItem(ByVal key As String)
        ' Remove some Equipment item with some key
        '-------------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pRemoveItem(key)
    End Sub
    ''' <summary>
    ''' An extension mic is added through pAddVAMic. As in each add method below, the discover
    ''' window's project device list is refreshed only while that window is visible.
    ''' </summary>
    Public Sub pEquipment_AddEMic(ByVal name As String, ByVal key As String, ByVal type As String)
        ' Add an Extension's EMic
        '----------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pAddVAMic(name, key, type)

        If frmDiscover.fbVisible() Then
            frmDiscover.pUpdateProjectDevices(Nothing, True)
        End If

    End Sub
    Public Sub pEquipment_AddPAMic(ByVal name As String, ByVal key As String, ByVal type As String)
        ' Add a PA Mic
        '----------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pAddPAMic(name, key, type)

        If frmDiscover.fbVisible() Then
            frmDiscover.pUpdateProjectDevices(Nothing, True)
        End If
    End Sub
    ''' <summary>
    ''' The "DEVacsi" and "PAVAacsi" group nodes in both trees are relabelled on every controller
    ''' add. An exact "neomasterplus" type picks one resource label, and any other type picks the
    ''' other.
    ''' </summary>
    Public Sub pEquipment_AddController(ByVal name As String, ByVal key As String, ByVal type As String, isBackup As Boolean)
        ' Add a Controller
        '------------------------------------------------------------------------------------------------------
        If type = "neomasterplus" Then
            frmMain.viewEquipment.pRenameItem(My.Resources.StringResources.ACSIyACSINET, "DEVacsi")
            frmMain.viewPAVA.pRenameItem(My.Resources.StringResources.ACSIyACSINET, "PAVAacsi")
        Else
            frmMain.viewEquipment.pRenameItem(My.Resources.StringResources.ACSIdispositivos, "DEVacsi")
            frmMain.viewPAVA.pRenameItem(My.Resources.StringResources.ACSIdispositivos, "PAVAacsi")
        End If

        ' isBackup sends the new node to the backup-controller method instead of the normal one.
        If isBackup Then
            frmMain.viewEquipment.pAddControllerBackup(name, key, type)
        Else
            frmMain.viewEquipment.pAddController(name, key, type)
        End If

        If frmDiscover.fbVisible() Then
            frmDiscover.pUpdateProjectDevices(Nothing, True)
        End If

    End Sub
    Public Sub pEquipment_AddExtension(ByVal name As String, ByVal key As String, ByVal type As String)
        ' Add an Extension
        '-----------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pAddExtension(name, key, type)

        If frmDiscover.fbVisible() Then
            frmDiscover.pUpdateProjectDevices(Nothing, True)
        End If

    End Sub
    Public Sub pEquipment_AddPAZCtrl(ByVal name As String, ByVal key As String, ByVal type As String)
        ' Add an Zone Controller
        '-----------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pAddPAZCtrl(name, key, type)
        If frmDiscover.fbVisible() Then
            frmDiscover.pUpdateProjectDevices(Nothing, True)
        End If
    End Sub
    ''' <summary>
    ''' After one device's flags change, the group link status is recomputed so group nodes reflect
    ''' their children. The optional flags default to False.
    ''' </summary>
    Public Sub pEquipment_SetOnlineStatus(ByVal key As String, ByVal linked As Boolean, ByVal online As Boolean,
                                          Optional wrong As Boolean = False, Optional l2o As Boolean = False, Optional hybern As Boolean = False)
        ' Set a device online by checking its key
        '-----------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pSetDeviceLinkStatus(key, linked, online, wrong, l2o, hybern)
        frmMain.viewEquipment.pCheckDevGroupLinkStatus()
    End Sub
    ''' <summary>
    ''' As in the other status setters, the group status is recomputed after the device change.
    ''' </summary>
    Public Sub pEquipment_SetOfflineStatus(ByVal key As String)
        ' Set all devices with the given key offline
        ' -------------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pSetDeviceOfflineStatus(key)
        frmMain.viewEquipment.pCheckDevGroupLinkStatus()
    End Sub
    Public Sub pEquipment_ClearOnlineStatus()
        ' Set all devices offline
        ' -------------------------------------------------------------------------------------------------------
        frmMain.viewEquipment.pClearDeviceLinkStatus()
        frmMain.viewEquipment.pCheckDevGroupLinkStatus()
    End Sub
    ''' <summary>
    ''' Changes the key only in the Equipment tree; pDevice_ChangeKey also changes it in the PAVA
    ''' tree.
    ''' </summary>
    Public Sub pEquipment_ChangeKey(ByVal key As String, ByVal newKey As String)

        ' change a key by another in all trees
        frmMain.viewEquipment.pChangeKey(key, newKey)

        ' Change key if the device currently is being displayed
        If frmMain.viewProps.viewFilters.fsGetCurrentKey() = key Then
            ' If the changed key is the one the property view shows, the filter key is moved to
            ' the new key, the view is updated and its data is marked for refresh, so it does not
            ' keep pointing at the old key.
            frmMain.viewProps.viewFilters.pUpateCurrentKey(newKey)
            frmMain.UpdateCurrentMainFormView()  'Only if key exist
            frmMain.viewProps.pCurrentViewNeedDataRefresh()
        End If

    End Sub

#End Region

#Region "'clsPAVAView's property setters"
    ' Facilities
    Public Sub pPAVA_ClearView()
        ' Clear All PAVA Sources View
        '----------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pClearTreePAVA()
        frmMain.viewPAVA.tvPAVA.SelectedNode = Nothing
    End Sub
    Public Sub pPAVA_RenameItem(ByVal newName As String, ByVal key As String)
        ' Rename any item which has some key in whole PAVA Sources View
        ' ---------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pRenameItem(newName, key)

    End Sub
    Public Sub pPAVA_RemoveItem(ByVal key As String)
        ' Remove some PAVA Sources View item with some key
        '-------------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pRemoveItem(key)
    End Sub
    Public Sub pPAVA_AddPAMic(ByVal name As String, ByVal key As String, ByVal type As String)
        ' Add an PA Mic
        '----------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pAddPAMicSource(name, key, type)
    End Sub
    Public Sub pPAVA_AddVAMic(ByVal name As String, ByVal key As String, ByVal type As String)
        ' Add an VA Mic
        '----------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pAddVAMicSource(name, key, type)
    End Sub

    Public Sub pPAVA_AddZone(ByVal name As String, ByVal key As String)
        ' Add a Zone
        '-----------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pAddZone(name, key)
    End Sub
    Public Sub pPAVA_RemoveZone(ByVal key As String)
        ' Remove some Zone with some key
        '-------------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pRemoveZone(key)

    End Sub
    Public Sub pPAVA_ClearZones()
        ' Remove all Zones
        '-------------------------------------------------------------------------------------------------------
        frmMain.viewPAVA.pClearZones()
    End Sub
    ''' <summary>
    ''' Returns the zone node count reported by the PAVA view.
    ''' </summary>
    Public Function fiPAVA_GetNumZones() As Integer
        ' Retrieves number of zone nodes
        ' --------------------------------------------------------------------------------------------------------
        Return frmMain.viewPAVA.fiGetNumZones()
    End Function

#End Region

#Region "'Controls' property setters"

    ''' <summary>
    ''' Renames the key in both trees, then applies the same current-key update as
    ''' pEquipment_ChangeKey.
    ''' </summary>
    Public Sub pDevice_ChangeKey(ByVal oldkey As String, ByVal newkey As String)
        ' change a key by another in all trees
        frmMain.viewEquipment.pChangeKey(oldkey, newkey)
        frmMain.viewPAVA.pChangeKey(oldkey, newkey)

        ' Change key if the device currently is being displayed
        If frmMain.viewProps.viewFilters.fsGetCurrentKey() = oldkey Then
            frmMain.viewProps.viewFilters.pUpateCurrentKey(newkey)
            frmMain.UpdateCurrentMainFormView()  'Only if key exist
            frmMain.viewProps.pCurrentViewNeedDataRefresh()
        End If

    End Sub
    ''' <summary>
    ''' Each list view is checked for Nothing before use, since a view may not exist yet. Each
    ''' existing list is emptied and pNeedDataRefresh(False) is called on it.
    ''' </summary>
    Public Sub pClearEventManagerLists()
        ' Clear Projects List
        '----------------------------------------------------------------------------------------------------------
        If frmMain.viewProps.viewActionList IsNot Nothing Then
            frmMain.viewProps.viewActionList.pClearList()
            frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
        End If
        If frmMain.viewProps.viewEventList IsNot Nothing Then
            frmMain.viewProps.viewEventList.pClearList()
            frmMain.viewProps.viewEventList.pNeedDataRefresh(False)
        End If
        If frmMain.viewProps.viewConditionList IsNot Nothing Then
            frmMain.viewProps.viewConditionList.pClearList()
            frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
        End If
        If frmMain.viewProps.viewTriggerList IsNot Nothing Then
            frmMain.viewProps.viewTriggerList.pClearList()
            frmMain.viewProps.viewTriggerList.pNeedDataRefresh(False)
        End If


    End Sub
    ''' <summary>
    ''' Clears both the preset list and the preset backup list, each only if its view exists.
    ''' </summary>
    Public Sub pClearPresetList()
        ' Clear All Presets lists and update View
        '-------------------------------------------------------------------------------------------------------
        If frmMain.viewProps.viewPresetList IsNot Nothing Then
            frmMain.viewProps.viewPresetList.pClearPresets()
            frmMain.viewProps.viewPresetList.pNeedDataRefresh()
        End If

        If frmMain.viewProps.viewPresetBackupList IsNot Nothing Then
            frmMain.viewProps.viewPresetBackupList.pClearPresets()
            frmMain.viewProps.viewPresetBackupList.pNeedDataRefresh()
        End If

    End Sub
    Public Sub pClearZoneList()
        ' Clear Zones In list and update View
        '-------------------------------------------------------------------------------------------------------
        If frmMain.viewProps.viewZoneList IsNot Nothing Then
            ' Clears only the zone grid (the main controller target).
            frmMain.viewProps.viewZoneList.pClearList(Sys.SYSCTRL_TARGET.MAIN_CONTROLLER)
            ' Called without arguments, unlike pNeedDataRefresh(False) in pClearEventManagerLists.
            frmMain.viewProps.viewZoneList.pNeedDataRefresh()
        End If
    End Sub
    Public Sub pClearLogList()
        ' Clear Log List
        '-------------------------------------------------------------------------------------------------------
        If frmMain.viewProps.viewLogList IsNot Nothing Then
            ' Only the logs are cleared; no refresh flag is set on the log view.
            frmMain.viewProps.viewLogList.pClearLogs()
        End If
    End Sub
    Public Sub pClearUserList()
    End Sub
    Public Sub pSetBottomBarStatusText(ByVal txt As String)
        ' Set Bottom Bar Status
        '-------------------------------------------------------------------------------------------------------
        frmMain.lblBottomBarStatus.Text = txt
    End Sub

    ''' <summary>
    ''' Returns True only for one or more hex digits and nothing else. For example, "1f" and "A0B"
    ''' give True, while "0x1F" (because of the x) and "" give False.
    ''' </summary>
    Public Shared Function fbIsValidHEX(s As String)
        ' The ^ and $ anchors force the whole string to match, not just part of it.
        Dim regex As New System.Text.RegularExpressions.Regex("^[a-fA-F0-9]+$")
        Dim ValidHex_loc As Boolean = False
        If s = String.Empty Then
            ValidHex_loc = False
        Else
            ValidHex_loc = regex.IsMatch(s)
        End If
        Return ValidHex_loc
    End Function
    ''' <summary>
    ''' Pair with pResumeLayout, so that layout on frmMain starts again after batch changes.
    ''' </summary>
    Public Sub pSuspendLayout()
        frmMain.SuspendLayout()
    End Sub
    Public Sub pResumeLayout()
        frmMain.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Reads the key currently held by the property view's filters.
    ''' </summary>
    Public Function fsGetCurrentSystemTreeNodeKey() As String
        Return frmMain.viewProps.viewFilters.fsGetCurrentKey()
    End Function
    ''' <summary>
    ''' The result comes straight from the filters view's fbCurrentKeyIsFromNeoPlusBackup.
    ''' </summary>
    Public Function fbGetCurrentSystemTreeNodeKeyIsNeoBackup() As Boolean
        Return frmMain.viewProps.viewFilters.fbCurrentKeyIsFromNeoPlusBackup()
    End Function
    Public Shared Sub EnableDoubleBuffered(ByVal dgv As DataGridView)
        'Scroll nas preset list com muitas linhas estava lento e pode ficar mais suave com a linha abaixo. 
        Dim dgvType As Type = dgv.[GetType]()
        ' DoubleBuffered is a protected property of Control, so it can only be reached by
        ' reflection with Instance and NonPublic binding flags.
        Dim pi As Reflection.PropertyInfo = dgvType.GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        pi.SetValue(dgv, True, Nothing)
    End Sub

    ''' <summary>
    ''' Centers frm on the parent's client area in screen coordinates or, with no parent, on the
    ''' working area of the screen that holds frm's location. For example, bounds with left 100 and
    ''' width 800 and a form 400 wide give x = 100 + 400 \ 2 = 300.
    ''' </summary>
    Friend Shared Sub pCenterForm(ByRef frm As Form, Optional ByVal parent As Form = Nothing)
        Try
            Dim parentBounds As Rectangle
            If Not parent Is Nothing Then
                If parent.Enabled Then
                    parentBounds = parent.RectangleToScreen(parent.ClientRectangle)
                Else
                    parentBounds = parent.RectangleToScreen(parent.ClientRectangle)
                End If
            Else
                parentBounds = Screen.FromPoint(frm.Location).WorkingArea
            End If
            ' Integer division (\) keeps the coordinates whole; a form larger than the bounds gets
            ' a position left of or above the bounds' edge.
            Dim x = parentBounds.Left + (parentBounds.Width - frm.Width) \ 2
            Dim y = parentBounds.Top + (parentBounds.Height - frm.Height) \ 2
            ' Any exception is swallowed, so on failure frm keeps its current location.
            frm.Location = New Point(x, y)
        Catch ex As Exception
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' These delegate types fix the handler signatures for events declared with them; a handler
    ''' must match the parameters, including ByRef, exactly.
    ''' </summary>
    Public Delegate Sub evZALROVIONetDeviceLockingEventHandler(ByVal lock As Boolean, ByVal ids() As Integer, ByVal uids() As String)
    Public Delegate Sub evZalrovio2DevDeleteEventHandler(ByVal addr As Byte)
    Public Delegate Sub evZalrovio2SetConfigEventHandler(ByVal zalrovioMics() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, ByVal zalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, ByVal zalrovioPnP As Boolean, ByVal zalrovioNetDomainCfg As MELDAREL.Device.NEO240EN.stACSINET_CONFIG)
    Public Delegate Sub evZalrovioDevAddEventHandler(ByVal zalrovioDir As String, ByVal zalrovioModel As clsFormZalrovioMicsList.ZalrovioModel)
    Public Delegate Sub evZalrovioDevDeleteEventHandler(ByVal keyMic As String)
    Public Delegate Sub evZalrovioDevEditButtonZonesEventHandler(ByVal keyMic As String, ByVal idbutton As String, ByVal zones() As String)
    Public Delegate Sub evZalrovioDevEditDescEventHandler(ByVal keyMic As String, ByVal desc As String)
    Public Delegate Sub evZalrovioDevEditPrioEventHandler(ByVal keyMic As String, ByVal prio As String)
    Public Delegate Sub evZalrovioDevEditVolPAEventHandler(ByVal keyMic As String, ByVal volPA As String)
    Public Delegate Sub evZalrovioDevEditVolVAEventHandler(ByVal keyMic As String, ByVal volVA As String)
    ''' <summary>
    ''' The ByRef Collections let a handler fill sysZones and buttonZones, and the code that raises
    ''' the event reads them afterwards.
    ''' </summary>
    Public Delegate Sub evZalrovioDevRequestButtonZonesEventHandler(ByVal keyMic As String, ByVal idButton As String, ByRef sysZones As Collection, ByRef buttonZones As Collection)
    ''' <summary>
    ''' The ByRef array lets a handler return the free ZALROVIO directions to the code that raises the
    ''' event.
    ''' </summary>
    Public Delegate Sub evZalrovioDevRequestFreeZalrovioDirsEventHandler(ByRef freeDirs() As String)
    Public Delegate Sub evZalrovioDevsStartRefreshEventHandler(ByVal waitTxT As String)
    Public Delegate Sub evZalrovioDevsStopRefreshEventHandler()
    ''' <summary>
    ''' The action payload travels as Object, so handlers must cast it to the type they expect.
    ''' </summary>
    Public Delegate Sub evAddActionEventHandler(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal type As String, ByVal subtype As String, ByVal action As Object)
    Public Delegate Sub evAddConditionEventHandler(ByVal expr As String, ByVal name As String, ByVal desc As String)
    ''' <summary>
    ''' The event is described by many string fields plus flags, and ev carries the underlying
    ''' object as Object.
    ''' </summary>
    Public Delegate Sub evAddEventEventHandler(ByVal id As String, ByVal name As String, ByVal desc As String, ByVal state As Boolean, ByVal priority As String, ByVal override As String, ByVal stackable As Boolean, ByVal timeout As String, ByVal isVA As Boolean, ByVal isEvac As Boolean, ByVal ev As Object)
    Public Delegate Sub evAddNZonesEventHandler()
    Public Delegate Sub evAddNewEquipmentEventHandler(ByVal type As String, ByVal addr As String, ByVal model As String)
    ''' <summary>
    ''' The whole discovered-device structure is passed, so handlers read whatever fields they need
    ''' from it.
    ''' </summary>
    Public Delegate Sub evAddNewLiveEquipmentEventHandler(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)

End Class
