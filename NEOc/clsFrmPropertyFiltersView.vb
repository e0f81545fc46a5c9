' Builds a flat list of filter entries in the tvFilters tree for the item the main form has
' selected, and turns the chosen entry into a call that fills the main form's property view.
' setFilters rebuilds the tree from the item's type string and the user's permissions.
' pClearFilterList puts two header nodes tagged "C" and "V" at the top, pAddConfigurationFilter
' and pAddViewFilter insert entries right below the matching header, and pRemoveEmptyCategories
' drops any header left without entries. tvFilters_SelectedNode maps the chosen node's tag
' constant to a pShowViewItemList call, passing currentKey where the list is bound to one item.
' currentFilterIndex and currentFilterText remember the chosen entry, so after a rebuild for
' another item setFilters can reselect the entry with the same caption or, failing that, the same
' position.
#Region "Imports"
Imports System.Windows.Forms
#End Region

#Region "Namespace"
#End Region

Partial Public Class clsFrmPropertyFiltersView

#Region "Atributos Tag Filtros"
    'Generales
    Public Const FILTER_DEV_ROOT_LOGS As String = "DEVrootLogs"
    ''' <summary>
    ''' Each tag constant is stored twice on a node: as its Tag, which tvFilters_SelectedNode
    ''' switches on, and as its Name, which pSelectFilter searches with Nodes.Find. A value must
    ''' stay distinct from every other constant that can share a tree, because pSelectFilter acts
    ''' only when Find returns exactly one node and Select Case runs the first Case that matches.
    ''' </summary>
    Public Const FILTER_PAVA_ROOT_LOGS As String = "PAVArootLogs"
    Public Const FILTER_VAS_CONFIG_GENERAL As String = "VASconfigGeneral"
    Public Const FILTER_PRESETS As String = "Presets"

    ''' <summary>
    ''' setFilters adds the VAS event set when the profile has VAS_Conf. Otherwise it adds the PAS
    ''' set when the profile has PAS_Conf, and otherwise only FILTER_VAS_EVENTS_STATE.
    ''' </summary>
    Public Const FILTER_VAS_EVENTS_STATE As String = "VASeventsState"
    Public Const FILTER_VAS_EVENTS_CONFIG As String = "VASeventsConfig"
    Public Const FILTER_VAS_EVENTS_TRIGGERS As String = "VASeventsTriggers"
    Public Const FILTER_VAS_EVENTS_CONDITIONS As String = "VASeventsConditions"
    Public Const FILTER_VAS_EVENTS_ACTIONS As String = "VASeventsActions"
    Public Const FILTER_VAS_EVENT As String = "VASevent"
    Public Const FILTER_PAS_EVENTS_STATE As String = "PASeventsState"
    Public Const FILTER_PAS_EVENTS_CONFIG As String = "PASeventsConfig"
    Public Const FILTER_PAS_EVENTS_TRIGGERS As String = "PASeventsTriggers"
    Public Const FILTER_PAS_EVENTS_CONDITIONS As String = "PASeventsConditions"
    Public Const FILTER_PAS_EVENTS_ACTIONS As String = "PASeventsActions"
    Public Const FILTER_PAS_EVENT As String = "PASevent"

    ''' <summary>
    ''' The PAVAsources, PAVAaudiosources and PAVAmessages types choose from these tags. A profile
    ''' with configuration rights gets the General or Transfer tags, and one without them gets the
    ''' State tags.
    ''' </summary>
    Public Const FILTER_VAS_SOURCES_STATE As String = "VASsourcesState"
    Public Const FILTER_VAS_SOURCES_EMICS_STATE As String = "VASsourcesEmicsState"
    Public Const FILTER_VAS_SOURCES_EMICS_GENERAL As String = "VASsourcesEmicsGeneral"
    Public Const FILTER_VAS_SOURCES_MSGS_STATE As String = "VASsourcesMsgsState"
    Public Const FILTER_VAS_SOURCES_MSGS_GENERAL As String = "VASsourcesMsgsGeneral"
    Public Const FILTER_VAS_SOURCES_MSGS_TRANSFER As String = "VASsourcesMsgsTransfer"
    Public Const FILTER_VAS_SOURCES_MICS_STATE As String = "VASsourcesMicsState"
    Public Const FILTER_VAS_SOURCES_EMICS As String = "VASsourcesEmics"
    Public Const FILTER_VAS_SOURCES_MSGS As String = "VASsourcesMsgs"
    Public Const FILTER_VAS_SOURCES_MICS As String = "VASsourcesMics"
    Public Const FILTER_PAS_SOURCES_STATE As String = "PASsourcesState"
    Public Const FILTER_PAS_SOURCES_AUDIO_STATE As String = "PASsourcesAudioState"
    Public Const FILTER_PAS_SOURCES_MSGS_STATE As String = "PASsourcesMsgsState"
    Public Const FILTER_PAS_SOURCES_MSGS_TRANSFER As String = "PASsourcesMsgsTransfer"
    Public Const FILTER_PAS_SOURCES_MICS_STATE As String = "PASsourcesMicsState"
    Public Const FILTER_PAS_SOURCES_MICS_GENERAL As String = "PASsourcesMicsGeneral"
    Public Const FILTER_PAS_SOURCES_AUDIO As String = "PASsourcesAudio"
    Public Const FILTER_PAS_SOURCES_MSGS As String = "PASsourcesMsgs"
    Public Const FILTER_PAS_SOURCES_MICS As String = "PASsourcesMics"

    Public Const FILTER_VAS_MATRIX_STATE As String = "VASmatrixState"
    Public Const FILTER_VAS_MATRIX_ROUTING As String = "VASmatrixRouting"
    Public Const FILTER_PAS_MATRIX_STATE As String = "PASmatrixState"
    Public Const FILTER_PAS_MATRIX_ROUTING As String = "PASmatrixRouting"

    ''' <summary>
    ''' PAVAzones adds the plural zone and group tags, and PAVAzone adds the singular
    ''' FILTER_*_ZONE_* tags. The VAS or PAS set is chosen by whether the profile has VAS_Conf or
    ''' only PAS_Conf, and a profile with neither gets the VAS State tags.
    ''' </summary>
    Public Const FILTER_VAS_ZONES_STATE As String = "VASzonesState"
    Public Const FILTER_VAS_ZONES_ZONES As String = "VASzonesZones"
    Public Const FILTER_VAS_ZONES_GROUPS_STATE As String = "VASzonesGroupsState"
    Public Const FILTER_VAS_ZONES_GROUPS As String = "VASzonesGroups"
    Public Const FILTER_VAS_ZONE_STATE As String = "VASzoneState"
    Public Const FILTER_VAS_ZONE_ZONE As String = "VASzoneZone"
    Public Const FILTER_PAS_ZONES_STATE As String = "PASzonesState"
    Public Const FILTER_PAS_ZONES_ZONES As String = "PASzonesZones"
    Public Const FILTER_PAS_ZONES_GROUPS_STATE As String = "PASzonesGroupsState"
    Public Const FILTER_PAS_ZONES_GROUPS As String = "PASzonesGroups"
    Public Const FILTER_PAS_ZONE_STATE As String = "PASzoneState"
    Public Const FILTER_PAS_ZONE_ZONE As String = "PASzoneZone"

    ''' <summary>
    ''' FILTER_DEV_OUTCH is the only configuration entry of the DEVroot type.
    ''' </summary>
    Public Const FILTER_DEV_OUTCH As String = "SysOutCh"
    Public Const FILTER_DEV_SPKLN As String = "SysSpkLn"
    ''' <summary>
    ''' The neomaster and neomasterplus types add the NEOMaster tags. The CobraNet ones are added
    ''' only for neomaster, and the AES67 and master backup ones only for neomasterplus.
    ''' </summary>
    Public Const FILTER_DEV_NEOMASTER_LOG As String = "NEOMasterLog"
    Public Const FILTER_DEV_NEOMASTER_INFO As String = "NEOMasterInfo"
    Public Const FILTER_DEV_NEOMASTER_CONFIG As String = "NEOMasterCONFIG"
    Public Const FILTER_DEV_NEOMASTER_INCH As String = "NEOMasterInCh"
    Public Const FILTER_DEV_NEOMASTER_OUTCH As String = "NEOMasterOutCh"
    Public Const FILTER_DEV_NEOMASTER_SPKLN As String = "NEOMasterSpkLn"
    Public Const FILTER_DEV_NEOMASTER_STATUS_INPUTS As String = "NEOMasterStatusInputs"
    Public Const FILTER_DEV_NEOMASTER_GPIO As String = "NEOMasterGpio"

    Public Const FILTER_DEV_NEOMASTER_COBRANET_SOURCES As String = "NEOMasterCNsources"
    Public Const FILTER_DEV_NEOMASTER_COBRANET_BROADCAST As String = "NEOMasterCNbroadcast"
    Public Const FILTER_DEV_NEOMASTER_AES67_TRANSMISSION As String = "NEOMasterAES67Transmission"
    Public Const FILTER_DEV_NEOMASTER_AES67_SOURCES As String = "NEOMasterAES67sources"
    Public Const FILTER_DEV_NEOMASTER_MASTER_BACKUP As String = "NEOMasterMasterBackup"

    Public Const FILTER_DEV_NEOMASTER_SCREENSAVER As String = "NEOMasterScreensaver"
    Public Const FILTER_DEV_NEOMASTER_FLEXNET As String = "NEOMasterFlexNet"
    Public Const FILTER_DEV_NEOMASTER_ACCTRL As String = "NEOMasterAccCtrl"
    Public Const FILTER_DEV_NEOMASTER_PTTCFG As String = "NEOMasterPttConfig"
    Public Const FILTER_DEV_NEOMASTER_ADVANCED As String = "NEOMasterAdvanced"
    Public Const FILTER_DEV_NEOMASTER_MANUFACTURER As String = "NEOMasterManufacturer"
    Public Const FILTER_DEV_NEOMASTER_VLAN As String = "NEOMasterVLAN"
    Public Const FILTER_DEV_NEOMASTER_SERIAL_PORTS As String = "NEOMasterSerialPorts"

    ''' <summary>
    ''' The neoextension and neoextensionplus types add the NEOExt tags. OUTCH_DELAYS, PRIO_INPUT
    ''' and LIVE_SOURCES have no NEOMaster counterpart, and in setFilters several of these tags also
    ''' depend on the extension's model code.
    ''' </summary>
    Public Const FILTER_DEV_NEOEXT_LOG As String = "NEOExtLog"
    Public Const FILTER_DEV_NEOEXT_INFO As String = "NEOExtInfo"
    Public Const FILTER_DEV_NEOEXT_CONFIG As String = "NEOExtConfig"
    Public Const FILTER_DEV_NEOEXT_OUTCH As String = "NEOExtOutCh"
    Public Const FILTER_DEV_NEOEXT_OUTCH_DELAYS As String = "NEOExtOutChDelays"
    Public Const FILTER_DEV_NEOEXT_SPKLN As String = "NEOExtSpkLn"
    Public Const FILTER_DEV_NEOEXT_STATUS_INPUTS As String = "NEOExtStatusInputs"
    Public Const FILTER_DEV_NEOEXT_FLEXNET As String = "NEOExtFlexNet"
    Public Const FILTER_DEV_NEOEXT_PRIO_INPUT As String = "NEOExtPrioInput"
    Public Const FILTER_DEV_NEOEXT_COBRANET_BROADCAST As String = "NEOExtCNbroadcast"
    Public Const FILTER_DEV_NEOEXT_AES67_TRANSMISSION As String = "NEOExtAES67Transmission"
    Public Const FILTER_DEV_NEOEXT_LIVE_SOURCES As String = "NEOExtLiveSources"
    Public Const FILTER_DEV_NEOEXT_ADVANCED As String = "NEOExtAdvanced"
    Public Const FILTER_DEV_NEOEXT_MANUFACTURER As String = "NEOExtManufacturer"

    ''' <summary>
    ''' These PAVA mic tags belong to the PAVAsources type. General needs DEV_Conf, and outside the
    ''' VAS_Conf branch it also needs PAS_Conf; otherwise the State tag is used.
    ''' </summary>
    Public Const FILTER_PAVA_MICS_STATE As String = "PAVAMicsState"
    Public Const FILTER_PAVA_MICS_GENERAL As String = "PAVAMicsGeneral"

    ''NEO PLUS
    Public Const FILTER_DEV_ACSINET_DOMAIN_STATE As String = "DEVZalrovioNetDomainState"
    ''' <summary>
    ''' PAVAacsi and DEVacsi add the domain and profile pairs only when Sistema.isNeoPlusProject is
    ''' True.
    ''' </summary>
    Public Const FILTER_DEV_ACSINET_DOMAIN_GENERAL As String = "DEVZalrovioNetDomainGeneral"
    Public Const FILTER_DEV_ACSINET_PROFILES_STATE As String = "DEVZalrovioNetProfilesState"
    Public Const FILTER_DEV_ACSINET_PROFILES_GENERAL As String = "DEVZalrovioNetProfilesGeneral"

    ''' <summary>
    ''' FILTER_DEV_MICS_GENERAL and FILTER_DEV_MICS_STATE form the bus entry of PAVAacsi and
    ''' DEVacsi, with a different caption in a Neo Plus project.
    ''' </summary>
    Public Const FILTER_DEV_MICS_STATE As String = "DEVMicsState"
    Public Const FILTER_DEV_MICS_GENERAL As String = "DEVMicsGeneral"
    Public Const FILTER_DEV_MICS_PA_STATE As String = "DEVMicsPaState"
    Public Const FILTER_DEV_MICS_VA_STATE As String = "DEVMicsVaState"

    ''' <summary>
    ''' The MPS set serves the mpsmic, mpsmicplus and nexoacsi types, and the VAP set serves the
    ''' vapmic and vapdemic types. Each gives Buttons plus General with configuration rights, or
    ''' Buttons plus State without them.
    ''' </summary>
    Public Const FILTER_PAVA_MPS_STATE As String = "PAVAMPSState"
    Public Const FILTER_PAVA_MPS_CONFIG As String = "PAVAMPSConfig"
    Public Const FILTER_PAVA_MPS_ZBUTTONS_CONFIG As String = "PAVAMPSZButtonsConfig"
    Public Const FILTER_PAVA_MPS_ZBUTTONS_STATE As String = "PAVAMPSZButtonsState"

    Public Const FILTER_PAVA_VAP_STATE As String = "PAVAVAPState"
    Public Const FILTER_PAVA_VAP_CONFIG As String = "PAVAVAPConfig"
    Public Const FILTER_PAVA_VAP_ZBUTTONS_CONFIG As String = "PAVAVAPZButtonsConfig"
    Public Const FILTER_PAVA_VAP_ZBUTTONS_STATE As String = "PAVAVAPZButtonsState"

    ''' <summary>
    ''' The PAZC pair serves the DEVacc and DEVaccPAZC types, and the VCC pair serves the pazc type.
    ''' </summary>
    Public Const FILTER_DEV_PAZC_STATE As String = "DEVPAZCState"
    Public Const FILTER_DEV_PAZC_CONFIG As String = "DEVPAZCConfig"

    Public Const FILTER_DEV_VCC_STATE As String = "DEVVCCState"
    Public Const FILTER_DEV_VCC_CONFIG As String = "DEVVCCConfig"

    Public Const FILTER_DEV_MPS As String = "DEVMPS"
    Public Const FILTER_DEV_VAP As String = "DEVVAP"
    Public Const FILTER_DEV_VCC As String = "DEVVCC"

#End Region

#Region "Atributos Privados"
    ''' <summary>
    ''' Holds the two node images added in the Load handler, where it also becomes the tree's
    ''' ImageList.
    ''' </summary>
    Private PropsImageList = New ImageList
    Private deselecting As Boolean = False
    ''' <summary>
    ''' Type string of the last completed rebuild. pClearFilterList empties it, so a later
    ''' setFilters call with the same type still rebuilds the tree.
    ''' </summary>
    Private currentType = String.Empty
    ''' <summary>
    ''' Key of the item whose filters are shown. It is handed to pShowViewItemList for lists bound
    ''' to one item, and fsGetCurrentKey returns it.
    ''' </summary>
    Private currentKey = String.Empty
    ''' <summary>
    ''' Counts the entries added under each header since the last clear; pRemoveEmptyCategories
    ''' removes any header whose count is zero. A Byte is enough, since one rebuild adds at most
    ''' fourteen configuration entries (neomasterplus with NEO_Advanced).
    ''' </summary>
    Private viewFiltersCount As Byte = 0
    Private configFiltersCount As Byte = 0
    ''' <summary>
    ''' Position of the chosen entry in tvFilters.Nodes. Whenever the tree has nodes, index 0 is a
    ''' header and index 1 is the first real entry, and tvFilters_afterSelect keeps the highlight on
    ''' this index.
    ''' </summary>
    Private currentFilterIndex As Integer = 0
    ''' <summary>
    ''' Caption of the chosen entry. After a rebuild, pSetCurrentIndexNodeByCurrentTag matches it
    ''' against the node texts, so the same kind of entry stays chosen when the user moves to
    ''' another item.
    ''' </summary>
    Private currentFilterText As String = String.Empty
    ''' <summary>
    ''' Caches Sistema.fbKeyIsFromNeoPlusBackup for currentKey. It is refreshed each time currentKey
    ''' is set and returned by fbCurrentKeyIsFromNeoPlusBackup.
    ''' </summary>
    Private currentKeyIsNeoPlusBackup As Boolean = False
#End Region

#Region "Declaraciones Privadas"
    ''' <summary>
    ''' Header nodes, built anew by each pClearFilterList call. The add methods insert relative to
    ''' their current Index, so both must be in the tree before any entry is added.
    ''' </summary>
    Private View_Node As TreeNode
    Private Conf_Node As TreeNode
#End Region

#Region "Constructor/Inicializador"
    ''' <summary>
    ''' The DrawNode handler is attached by hand. WinForms raises DrawNode only when the tree's
    ''' DrawMode is an owner-draw mode.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        AddHandler tvFilters.DrawNode, AddressOf tvFilters_DrawNode
    End Sub

#End Region

#Region "Eventos base"
    ''' <summary>
    ''' Sets up the tree's look and then calls pClearFilterList, so both headers exist before the
    ''' first setFilters call.
    ''' </summary>
    Private Sub frmPropertyFiltersView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PropsImageList.Images.Add(My.Resources.nodeImageResizer)
        PropsImageList.Images.Add(My.Resources.VASIcon)

        tvFilters.Scrollable = True
        tvFilters.ImageList = PropsImageList
        ' An ItemHeight of 25 leaves room for the 22 by 22 node images set two lines below.
        tvFilters.ItemHeight = 25
        tvFilters.Font = New Font(clsNEOcGUI.defaultFontFamily, 9.0!)
        tvFilters.ImageList.ImageSize = New Size(New Point(22, 22))
        Me.HScroll = False

        pClearFilterList()
    End Sub

    ''' <summary>
    ''' Pulls any selection change back to Nodes(currentFilterIndex), undoing a selection not made
    ''' through tvFilters_SelectedNode. On Error Resume Next covers an index outside the node list,
    ''' such as on an empty tree.
    ''' </summary>
    Private Sub tvFilters_afterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvFilters.AfterSelect
        On Error Resume Next
        tvFilters.SelectedNode = tvFilters.Nodes(currentFilterIndex)
    End Sub

    ''' <summary>
    ''' Finds the node under the click coordinates and routes it through tvFilters_SelectedNode,
    ''' which decides whether the property view changes.
    ''' </summary>
    Private Sub tvFilters_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvFilters.NodeMouseClick
        On Error Resume Next
        Dim ptNode As Point = New Point(e.X, e.Y)
        Dim actNode As TreeNode = tvFilters.GetNodeAt(ptNode)
        tvFilters_SelectedNode(actNode)
    End Sub

    ''' <summary>
    ''' Makes a node the current filter. A header is redirected to an entry, and a real entry's tag
    ''' picks which list pShowViewItemList shows. nodeUpdateX becomes False only when a header not
    ''' at currentFilterIndex was clicked; the current entry is then reselected without reloading
    ''' the property view.
    ''' </summary>
    Private Sub tvFilters_SelectedNode(ByVal node As TreeNode)
        On Error Resume Next
        Dim nodeUpdateX As Boolean = True
        ' Choosing the entry that is already selected does nothing, so the property view is not
        ' rebuilt. setFilters clears SelectedNode before it calls here.
        If node.IsSelected Then
            Exit Sub
        End If

        ' Headers carry the tags C and V and show nothing of their own. Example: right after a
        ' rebuild, with currentFilterIndex 0, clicking the header at index 0 moves the index to 1
        ' (the first entry) and shows it. Clicking the other header while entry 5 is current keeps
        ' index 5 and reselects it with nodeUpdateX False.
        If node.Tag.ToString = "C" Or node.Tag.ToString = "V" Then
            If node.Index = currentFilterIndex Then
                currentFilterIndex = 1
            Else
                nodeUpdateX = False
            End If
            ' currentFilterText follows the node the header was redirected to, so a later rebuild
            ' matches against that caption.
            node = tvFilters.Nodes(currentFilterIndex)
            currentFilterText = node.Text
        End If

        ' The tag is tested again because the header branch above may have replaced node. If the
        ' redirected index also holds a header, nothing more happens.
        If node.Tag.ToString <> "C" And node.Tag.ToString <> "V" Then
            ' The index and text are stored before SelectedNode is set. Setting SelectedNode
            ' raises AfterSelect, whose handler selects Nodes(currentFilterIndex), so storing them
            ' later would pull the highlight back to the old entry.
            currentFilterIndex = node.Index
            currentFilterText = node.Text
            tvFilters.SelectedNode = node

            If nodeUpdateX Then
                ' Layout of the property view is suspended while pShowViewItemList swaps its
                ' content, and resumed after the Select Case.
                clsNEOcGUI.frmMain.viewProps.SuspendLayout()
                ' Tag holds the constant given to pAddViewFilter or pAddConfigurationFilter.
                ' Several tags share one list kind and differ only in the arguments after it, so
                ' those arguments must match the pattern of their group.
                Select Case node.Tag
                    Case FILTER_PRESETS
                        'VA uConfig Presets
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Presets)

                    ' The root, master and extension logs all use the Logs list, each passing its
                    ' own tag as the second argument along with currentKey.
                    Case FILTER_DEV_ROOT_LOGS
                        'Root Logs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Logs, FILTER_DEV_ROOT_LOGS, currentKey)

                    ' Passes the same Booleans as the PA configuration zone tags (False, then
                    ' True), with ChOut and an empty key.
                    Case FILTER_DEV_OUTCH
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, True, clsFormZoneList.ItemTypeToShow.ChOut)

                    Case FILTER_DEV_SPKLN
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoSpeakerLines, currentKey)

                    Case FILTER_PAVA_ROOT_LOGS
                        'Root Logs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Logs, FILTER_PAVA_ROOT_LOGS, currentKey)

                    Case FILTER_VAS_CONFIG_GENERAL
                        'VA uConfig variables
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.VaConfig)

                    ' Event State tags pass False as the last argument. The configuration tags
                    ' pass EventEditActive And the VAS_Conf or PAS_Conf permission, so those lists
                    ' are editable only when both are True. The first Boolean is True for VAS tags
                    ' and False for PAS tags.
                    Case FILTER_VAS_EVENTS_STATE
                        'VA Eventos Estado
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Events, True, False)
                    Case FILTER_VAS_EVENTS_TRIGGERS
                        'VA Eventos Disparadores
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Triggers, True, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))
                    Case FILTER_VAS_EVENTS_CONDITIONS
                        'VA Eventos Condiciones
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Conditions, True, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))
                    Case FILTER_VAS_EVENTS_ACTIONS
                        'VA Eventos  Acciones
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Actions, True, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))
                    Case FILTER_VAS_EVENTS_CONFIG
                        'VA Eventos  configurtion filter
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Events, True, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf))
                    Case FILTER_PAS_EVENTS_STATE
                        'PA Eventos Estado
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Events, False, False)
                    Case FILTER_PAS_EVENTS_TRIGGERS
                        'PA Eventos Disparadores
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Triggers, False, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf))
                    Case FILTER_PAS_EVENTS_CONDITIONS
                        'PA Eventos Condiciones
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Conditions, False, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf))
                    Case FILTER_PAS_EVENTS_ACTIONS
                        'PA Eventos  Acciones
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Actions, False, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf))
                    Case FILTER_PAS_EVENTS_CONFIG
                        'PA Eventos  configurtion filter
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Events, False, Sistema.EventEditActive And currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf))
                    ' Zone, matrix, source and channel tags all open the Zones list as key,
                    ' Boolean, Boolean, item type. The first Boolean is True for VAS tags and
                    ' False for PAS tags, and the second is False for State tags and True for
                    ' configuration tags. Plural tags pass String.Empty as the key, and the
                    ' singular zone tags pass currentKey.
                    Case FILTER_VAS_ZONES_STATE
                        'VA Zones state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, True, False, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_VAS_ZONES_ZONES
                        'VA Zones Zone
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, True, True, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_VAS_ZONE_STATE
                        'VA Zone state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, True, False, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_VAS_ZONE_ZONE
                        'VA Zone Zone
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, True, True, clsFormZoneList.ItemTypeToShow.Zone)
                    ' The matrix tags follow the same Boolean pattern as the zone tags, with
                    ' ItemTypeToShow.Matrix.
                    Case FILTER_VAS_MATRIX_STATE
                        'VA Matrix state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, True, False, clsFormZoneList.ItemTypeToShow.Matrix)
                    Case FILTER_VAS_MATRIX_ROUTING
                        'VA Matrix routing
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, True, True, clsFormZoneList.ItemTypeToShow.Matrix)

                    Case FILTER_PAS_ZONES_STATE
                        'PA Zones state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, False, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_PAS_ZONES_ZONES
                        'PA Zones Zone
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, True, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_PAS_ZONE_STATE
                        'PA Zone state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, False, False, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_PAS_ZONE_ZONE
                        'PA Zone Zone
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, False, True, clsFormZoneList.ItemTypeToShow.Zone)
                    Case FILTER_PAS_MATRIX_STATE
                        'PA Matrix state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, False, clsFormZoneList.ItemTypeToShow.Matrix)
                    Case FILTER_PAS_MATRIX_ROUTING
                        'PA Matrix routing
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, True, clsFormZoneList.ItemTypeToShow.Matrix)
                    ' One Case serves both group configuration tags and another both group State
                    ' tags, so VAS and PAS reach ZoneGroups with only the True or False flag.
                    Case FILTER_PAS_ZONES_GROUPS, FILTER_VAS_ZONES_GROUPS
                        'VA/PA Groups
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZoneGroups, True)
                    Case FILTER_PAS_ZONES_GROUPS_STATE, FILTER_VAS_ZONES_GROUPS_STATE
                        'VA/PA Groups state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZoneGroups, False)

                    ' Audio source tags exist only for PAS, so the first Boolean is always False.
                    Case FILTER_PAS_SOURCES_AUDIO_STATE
                        'PA Sources audio state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, False, clsFormZoneList.ItemTypeToShow.AudioSource)
                    Case FILTER_PAS_SOURCES_AUDIO
                        'PA Sources audio
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, True, clsFormZoneList.ItemTypeToShow.AudioSource)
                    ' One Case serves both message State tags with the PAS pattern (False, False).
                    ' The two Transfer tags below differ only in the first Boolean.
                    Case FILTER_PAS_SOURCES_MSGS_STATE, FILTER_VAS_SOURCES_MSGS_STATE
                        'PA/VA msgs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, False, clsFormZoneList.ItemTypeToShow.Message)
                    Case FILTER_PAS_SOURCES_MSGS_TRANSFER
                        'PA msgs transfer
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, False, True, clsFormZoneList.ItemTypeToShow.Message)
                    Case FILTER_VAS_SOURCES_MSGS_TRANSFER
                        'VA msgs transfer
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, String.Empty, True, True, clsFormZoneList.ItemTypeToShow.Message)

                    ' ZALROVIO tags call the list as key, item type, Boolean, model. The Boolean
                    ' is False for State tags and True for General or Config tags. The model is
                    ' VAP for the VA mic tags, MPS for the PA ones and All for the DEV bus and
                    ' profile tags.
                    Case FILTER_VAS_SOURCES_EMICS_STATE
                        'VA Sources emics state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.VAP)
                    Case FILTER_VAS_SOURCES_EMICS_GENERAL
                        'VA Sources emics general
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, True, clsFormZalrovioMicsList.ZalrovioModel.VAP)

                    Case FILTER_PAVA_MICS_STATE
                        'Pava Sources mics state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.MPS)
                    Case FILTER_PAVA_MICS_GENERAL
                        'Pava Sources mics general
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, True, clsFormZalrovioMicsList.ZalrovioModel.MPS)

                    ' The per-device MPS and VAP tags pass currentKey where the list-wide mic tags
                    ' above pass String.Empty. The Buttons tags switch the item type to Button.
                    Case FILTER_PAVA_MPS_STATE
                        'MPS state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.MPS)
                    Case FILTER_PAVA_MPS_CONFIG
                        'MPS general
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Mic, True, clsFormZalrovioMicsList.ZalrovioModel.MPS)

                    Case FILTER_PAVA_MPS_ZBUTTONS_STATE
                        'MPS Zones with Buttons State
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Button, False, clsFormZalrovioMicsList.ZalrovioModel.MPS)
                    Case FILTER_PAVA_MPS_ZBUTTONS_CONFIG
                        'MPS Zones with Buttons
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Button, True, clsFormZalrovioMicsList.ZalrovioModel.MPS)

                    Case FILTER_PAVA_VAP_STATE
                        'VA Device
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.VAP)
                    Case FILTER_PAVA_VAP_CONFIG
                        'VA Device general
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Mic, True, clsFormZalrovioMicsList.ZalrovioModel.VAP)

                    Case FILTER_PAVA_VAP_ZBUTTONS_STATE
                        'VA Zones with Buttons State
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Button, False, clsFormZalrovioMicsList.ZalrovioModel.VAP)
                    Case FILTER_PAVA_VAP_ZBUTTONS_CONFIG
                        'VA Zones with Buttons
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Button, True, clsFormZalrovioMicsList.ZalrovioModel.VAP)

                    Case FILTER_DEV_MICS_STATE
                        'ZALROVIO Devices state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.All)
                    Case FILTER_DEV_MICS_GENERAL
                        'ZALROVIO Devices general
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, True, clsFormZalrovioMicsList.ZalrovioModel.All)

                    ' The PA and VA state tags narrow the same state view to the MPS or VAP model.
                    Case FILTER_DEV_MICS_PA_STATE
                        'ZALROVIO PA Devices state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.MPS)
                    Case FILTER_DEV_MICS_VA_STATE
                        'ZALROVIO VA Devices state
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.VAP)

                    ' Same arguments, key included, as FILTER_PAVA_MPS_STATE and
                    ' FILTER_PAVA_VAP_STATE, under separate tags.
                    Case FILTER_DEV_MPS
                        'ZALROVIO uMPS micros
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.MPS)
                    Case FILTER_DEV_VAP
                        'ZALROVIO uVAP micros
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, currentKey, clsFormZalrovioMicsList.ItemTypeToShow.Mic, False, clsFormZalrovioMicsList.ZalrovioModel.VAP)

                    ' Master input and output channels use the PA configuration Booleans (False,
                    ' True) with currentKey.
                    Case FILTER_DEV_NEOMASTER_INCH
                        'NEO inputs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, False, True, clsFormZoneList.ItemTypeToShow.ChIn)
                    Case FILTER_DEV_NEOMASTER_OUTCH
                        'NEO outputs (audio service)
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, False, True, clsFormZoneList.ItemTypeToShow.ChOut)
                    ' CobraNet and AES67 inputs share NeoCobranetSources and differ only in the
                    ' last Boolean: False for CobraNet, True for AES67.
                    Case FILTER_DEV_NEOMASTER_COBRANET_SOURCES
                        'NEO cobranet sources
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoCobranetSources, currentKey, False)
                    Case FILTER_DEV_NEOMASTER_AES67_SOURCES
                        'NEO AES67 sources
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoCobranetSources, currentKey, True)
                    ' For broadcast tags the second argument is True for the NEOMaster tags and
                    ' False for the NEOExt tags. The third is False for CobraNet and True for
                    ' AES67.
                    Case FILTER_DEV_NEOMASTER_COBRANET_BROADCAST
                        'NEO cobranet broadcast
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast, currentKey, True, False)
                    Case FILTER_DEV_NEOMASTER_AES67_TRANSMISSION
                        'NEO AES67 broadcast
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast, currentKey, True, True)
                    Case FILTER_DEV_NEOMASTER_SCREENSAVER
                        'NEO screensaver
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoScreensaver)
                    Case FILTER_DEV_NEOMASTER_LOG
                        'NEO logs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Logs, FILTER_DEV_NEOMASTER_LOG, currentKey)
                    Case FILTER_DEV_NEOMASTER_GPIO
                        'NEO GPIO
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoGpio, currentKey)
                    ' NeoInfo takes two Booleans before the key. The first is False for NEOMaster
                    ' and True for NEOExt; the second is False for Info and True for Config.
                    ' setFilters adds the Info tags for profiles without DEV_Conf and the Config
                    ' tags for profiles with it.
                    Case FILTER_DEV_NEOMASTER_INFO
                        'NEO info
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoInfo, False, False, currentKey)
                    Case FILTER_DEV_NEOMASTER_CONFIG
                        'NEO config
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoInfo, False, True, currentKey)

                    Case FILTER_DEV_NEOEXT_INFO
                        'NEO info
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoInfo, True, False, currentKey)
                    Case FILTER_DEV_NEOEXT_CONFIG
                        'NEO config
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoInfo, True, True, currentKey)

                    Case FILTER_DEV_NEOMASTER_ACCTRL
                        'NEO Access control
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoAccess, currentKey)
                    Case FILTER_DEV_NEOMASTER_PTTCFG
                        'NEO PTT config
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoPttConfig, currentKey)
                    ' The trailing Boolean is True for the master and False for the extension
                    ' status inputs below.
                    Case FILTER_DEV_NEOMASTER_STATUS_INPUTS
                        'NEO Status Inputs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoStatusInputs, currentKey, True)
                    Case FILTER_DEV_NEOMASTER_SPKLN
                        'NEO SPKLN names
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoSpeakerLines, currentKey)
                    Case FILTER_DEV_NEOMASTER_MASTER_BACKUP
                        'NEO Master Backup
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.MasterBackup, currentKey)
                    ' PAZC and VCC tags share the PAZC list. The PAZC pair passes an empty key and
                    ' the VCC pair passes currentKey, and each pair ends with False for State and
                    ' True for Config.
                    Case FILTER_DEV_PAZC_STATE
                        'PAzc state view
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.PAZC, String.Empty, False)
                    Case FILTER_DEV_PAZC_CONFIG
                        'PAzc config view
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.PAZC, String.Empty, True)
                    Case FILTER_DEV_VCC_STATE
                        'PAzc state view
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.PAZC, currentKey, False)
                    Case FILTER_DEV_VCC_CONFIG
                        'PAzc config view
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.PAZC, currentKey, True)
                    Case FILTER_DEV_NEOMASTER_SERIAL_PORTS
                        'NEO Serial ports
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoSerialPorts, currentKey)
                    ' Advanced and Manufacturer tags share NeoAdvanced, told apart by
                    ' clsFormNEOadvanced.FILTERS.
                    Case FILTER_DEV_NEOMASTER_ADVANCED
                        'NEO Master advanced setup
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoAdvanced, clsFormNEOadvanced.FILTERS.ADVANCED, currentKey)
                    Case FILTER_DEV_NEOMASTER_MANUFACTURER
                        'NEO Master manufacturer setup
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoAdvanced, clsFormNEOadvanced.FILTERS.MANUFACTURER, currentKey)

                    Case FILTER_DEV_NEOMASTER_FLEXNET
                        'NEO Master FlexNet
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoFlexNet, currentKey)

                    Case FILTER_DEV_NEOEXT_LOG
                        'NEO Extension logs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Logs, FILTER_DEV_NEOEXT_LOG, currentKey)

                    Case FILTER_DEV_NEOEXT_OUTCH
                        'NEO EXT outputs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Zones, currentKey, False, True, clsFormZoneList.ItemTypeToShow.ChOut)
                    ' The delays list also needs the equipment's model and IP, which are looked up
                    ' through Sistema.getEquipment.
                    Case FILTER_DEV_NEOEXT_OUTCH_DELAYS
                        'NEO EXT outputs config delays
                        Dim nModel As String = String.Empty
                        Dim nIP As String = String.Empty

                        ' Model and IP are read only when the key is not empty; with an empty key
                        ' both reach the list as String.Empty.
                        If currentKey <> String.Empty Then
                            nModel = Sistema.getEquipment(currentKey).Model
                            nIP = CType(Sistema.getEquipment(currentKey), NEOExtension).IP
                        End If
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.OutputDelays, currentKey, nModel, nIP)

                    Case FILTER_DEV_NEOEXT_SPKLN
                        'NEO EXT SPKLN names
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoSpeakerLines, currentKey)
                    Case FILTER_DEV_NEOEXT_STATUS_INPUTS
                        'NEO EXT Status Inputs
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoStatusInputs, currentKey, False)

                    Case FILTER_DEV_NEOEXT_FLEXNET
                        'NEO EXT FlexNet
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoFlexNet, currentKey)

                    Case FILTER_DEV_NEOEXT_PRIO_INPUT
                        'NEO EXT Priority Input
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoPrioConfig, currentKey)

                    Case FILTER_DEV_NEOEXT_LIVE_SOURCES
                        'NEO EXT Live Sources
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoLiveSources, currentKey)

                    Case FILTER_DEV_NEOEXT_COBRANET_BROADCAST
                        'NEO EXT cobranet broadcast
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast, currentKey, False, False)
                    Case FILTER_DEV_NEOEXT_AES67_TRANSMISSION
                        'NEO EXT AES67 broadcast
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoCobranetBroadcast, currentKey, False, True)
                    Case FILTER_DEV_NEOEXT_ADVANCED
                        'NEO EXT advanced setup
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoAdvanced, clsFormNEOadvanced.FILTERS.ADVANCED, currentKey)
                    Case FILTER_DEV_NEOEXT_MANUFACTURER
                        'NEO EXT manufacturer setup
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.NeoAdvanced, clsFormNEOadvanced.FILTERS.MANUFACTURER, currentKey)

                    ' The domain list takes a single Boolean: True for General, False for State.
                    Case FILTER_DEV_ACSINET_DOMAIN_GENERAL
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIONetDomain, True)
                    Case FILTER_DEV_ACSINET_DOMAIN_STATE
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIONetDomain, False)

                    ' The profile tags reuse the ZALROVIO list with ItemTypeToShow.Profile and
                    ' model All.
                    Case FILTER_DEV_ACSINET_PROFILES_GENERAL
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Profile, True, clsFormZalrovioMicsList.ZalrovioModel.All)
                    Case FILTER_DEV_ACSINET_PROFILES_STATE
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.ZALROVIO, String.Empty, clsFormZalrovioMicsList.ItemTypeToShow.Profile, False, clsFormZalrovioMicsList.ZalrovioModel.All)

                    ' A tag with no Case of its own, including a header tag, clears the property
                    ' view.
                    Case Else
                        clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.None)
                End Select
                clsNEOcGUI.frmMain.viewProps.ResumeLayout()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the tree and puts back the two headers, Conf_Node at index 0 and View_Node at index
    ''' 1, with both counts at zero. Every entry added afterwards is placed relative to them.
    ''' Resetting currentType makes the next setFilters call rebuild even for the same type.
    ''' </summary>
    Public Sub pClearFilterList()
        On Error Resume Next
        currentType = String.Empty
        Me.tvFilters.Nodes.Clear()

        ' Conf_Node is added first, so configuration entries, inserted just below it, always come
        ' before the View header and its entries.
        Conf_Node = New TreeNode()
        Conf_Node.Text = My.Resources.StringResources.Configuracion
        Conf_Node.Tag = "C"
        Me.tvFilters.Nodes.Add(Conf_Node)

        View_Node = New TreeNode()
        View_Node.Text = My.Resources.StringResources.Examinar
        View_Node.Tag = "V"
        Me.tvFilters.Nodes.Add(View_Node)

        viewFiltersCount = 0
        configFiltersCount = 0

        tvFilters.ExpandAll()
    End Sub

    ''' <summary>
    ''' Adds an entry under View_Node. Name is set to the tag so pSelectFilter can find it with
    ''' Nodes.Find.
    ''' </summary>
    Private Sub pAddViewFilter(text As String, tag As String)
        Dim newFilterNode As New TreeNode()
        newFilterNode.Text = text
        newFilterNode.Tag = tag
        newFilterNode.Name = tag
        ' Each entry goes right below the header, so entries appear in reverse order of the calls.
        ' Example: adding A and then B under View_Node gives View, B, A.
        tvFilters.Nodes.Insert(View_Node.Index + 1, newFilterNode)
        viewFiltersCount += 1
    End Sub

    Private Sub pAddConfigurationFilter(text As String, tag As String, Optional permCheck As Boolean = True)
        ' With permCheck True, the entry is dropped and not counted when the main form shows the
        ' Equipment view and the profile lacks DEV_Conf. Callers pass False for entries already
        ' gated by PA, VA or ZALROVIO rights, so that this device check does not hide them.
        If permCheck _
            And (frmMain.CurrentView = clsFrmMain.MainFormView.Equipment) _
            And Not currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then

        Else
            Dim newFilterNode As New TreeNode()
            newFilterNode.Text = text
            newFilterNode.Tag = tag
            newFilterNode.Name = tag
            ' Inserts below Conf_Node the same way. Each insert pushes View_Node and its entries
            ' one index down, which is why pAddViewFilter reads View_Node.Index on each call.
            tvFilters.Nodes.Insert(Conf_Node.Index + 1, newFilterNode)
            configFiltersCount += 1
        End If
    End Sub

    ''' <summary>
    ''' Runs after all entries are added. Removing a header shifts the later indices, so this must
    ''' run before currentFilterIndex is used again. If both counts are zero the tree ends empty.
    ''' Each kept header has at least one entry, so the tree holds either no nodes or at least two,
    ''' and index 1 is then the first entry.
    ''' </summary>
    Private Sub pRemoveEmptyCategories()
        If viewFiltersCount = 0 Then
            View_Node.Remove()
        End If

        If configFiltersCount = 0 Then
            Conf_Node.Remove()
        End If
    End Sub

    ''' <summary>
    ''' Selects an entry by its tag constant; Find searches the Name, which the add methods set to
    ''' the tag. If the current type did not add that tag, Find returns nothing and the call has no
    ''' effect.
    ''' </summary>
    Public Sub pSelectFilter(tag As String)
        On Error Resume Next
        Dim filterNode() As TreeNode = tvFilters.Nodes.Find(tag, True)
        If filterNode.Length = 1 Then
            Me.tvFilters_SelectedNode(filterNode(0))
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the filter list for an item of the given type and key, then reselects an entry when
    ''' the key has changed. With update True both steps run even for the same item. A type change
    ''' with the same key rebuilds the tree but skips the reselect block below.
    ''' </summary>
    Public Sub setFilters(ByVal type As String, ByVal key As String, Optional update As Boolean = False)
        On Error Resume Next
        If currentType <> type _
            OrElse currentKey <> key _
            OrElse update Then
            'filters cleaning in redefinitions
            pClearFilterList()

            ' Each Case adds its entries in reverse of their display order (see pAddViewFilter).
            ' The permission checks choose between a configuration entry and a state entry for the
            ' same topic.
            Select Case type
                ' In the Equipment view, a profile without DEV_Conf loses the FILTER_DEV_OUTCH
                ' entry through the default permCheck, which leaves only Logs.
                Case "DEVroot"
                    'Root filters
                    pAddViewFilter(My.Resources.StringResources.Logs, FILTER_DEV_ROOT_LOGS)

                    pAddConfigurationFilter(My.Resources.StringResources.SalidasDeAmplificacion, FILTER_DEV_OUTCH)

                ' Presets needs PAS_Conf and the VA entry needs VAS_Conf, and both also go through
                ' the default permCheck. With neither right only Logs remains and the
                ' Configuration header is removed.
                Case "PAVAroot"
                    'Root filters
                    pAddViewFilter(My.Resources.StringResources.Logs, FILTER_PAVA_ROOT_LOGS)

                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        pAddConfigurationFilter(My.Resources.StringResources.Presets, FILTER_PRESETS)
                    End If

                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                        pAddConfigurationFilter(My.Resources.StringResources.VA, FILTER_VAS_CONFIG_GENERAL)
                    End If

                ' VAS_Conf takes precedence over PAS_Conf, so a profile with both gets only the VA
                ' event entries. They are displayed as Eventos, Disparadores, Condiciones,
                ' Acciones.
                Case "PAVAevents"
                    'VA events
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                        pAddConfigurationFilter(My.Resources.StringResources.Acciones, FILTER_VAS_EVENTS_ACTIONS)
                        pAddConfigurationFilter(My.Resources.StringResources.Condiciones, FILTER_VAS_EVENTS_CONDITIONS)
                        pAddConfigurationFilter(My.Resources.StringResources.Disparadores, FILTER_VAS_EVENTS_TRIGGERS)
                        pAddConfigurationFilter(My.Resources.StringResources.Eventos, FILTER_VAS_EVENTS_CONFIG)
                    Else

                        'PA events
                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                            pAddConfigurationFilter(My.Resources.StringResources.Acciones, FILTER_PAS_EVENTS_ACTIONS)
                            pAddConfigurationFilter(My.Resources.StringResources.Condiciones, FILTER_PAS_EVENTS_CONDITIONS)
                            pAddConfigurationFilter(My.Resources.StringResources.Disparadores, FILTER_PAS_EVENTS_TRIGGERS)
                            pAddConfigurationFilter(My.Resources.StringResources.Eventos, FILTER_PAS_EVENTS_CONFIG)
                        Else
                            ' Without either right a single State entry is shown, using the VAS
                            ' state tag.
                            pAddViewFilter(My.Resources.StringResources.Estado, FILTER_VAS_EVENTS_STATE)
                        End If
                    End If

                ' With VAS_Conf, audio sources and VA message transfer become configuration
                ' entries, and DEV_Conf decides whether each mic entry is General or State.
                ' FILTER_PAS_SOURCES_AUDIO is used in this branch as well.
                Case "PAVAsources"
                    'sources
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then

                        pAddConfigurationFilter(My.Resources.StringResources.FuentesAudio, FILTER_PAS_SOURCES_AUDIO)
                        pAddConfigurationFilter(My.Resources.StringResources.Mensajes, FILTER_VAS_SOURCES_MSGS_TRANSFER)

                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                            'VA is configuration permission
                            'PA mics link filter
                            pAddConfigurationFilter(My.Resources.StringResources.MicrofonosPA, FILTER_PAVA_MICS_GENERAL)
                        Else
                            'PA mics link filter
                            pAddViewFilter(My.Resources.StringResources.MicrofonosPA, FILTER_PAVA_MICS_STATE)
                        End If

                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                            'VA is configuration permission
                            'VA mics link filter
                            pAddConfigurationFilter(My.Resources.StringResources.MicrofonosVA, FILTER_VAS_SOURCES_EMICS_GENERAL)
                        Else
                            pAddViewFilter(My.Resources.StringResources.MicrofonosVA, FILTER_VAS_SOURCES_EMICS_STATE)
                        End If

                    Else
                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                            'PA sources
                            pAddConfigurationFilter(My.Resources.StringResources.FuentesAudio, FILTER_PAS_SOURCES_AUDIO)
                            ' Only the message entry passes permCheck False. In the Equipment view
                            ' without DEV_Conf, the audio sources entry above is dropped while
                            ' messages stay.
                            pAddConfigurationFilter(My.Resources.StringResources.Mensajes, FILTER_PAS_SOURCES_MSGS_TRANSFER, False)
                        Else
                            pAddViewFilter(My.Resources.StringResources.FuentesAudio, FILTER_PAS_SOURCES_AUDIO_STATE)
                            pAddViewFilter(My.Resources.StringResources.Mensajes, FILTER_VAS_SOURCES_MSGS_STATE)
                        End If
                        ' In this branch the PA mic entry is configurable only with both PAS_Conf
                        ' and DEV_Conf, and the VA mic entry is always a State entry.
                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) And currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                            'PA mics link filter
                            pAddConfigurationFilter(My.Resources.StringResources.MicrofonosPA, FILTER_PAVA_MICS_GENERAL, False)
                        Else
                            'PA mics link filter
                            pAddViewFilter(My.Resources.StringResources.MicrofonosPA, FILTER_PAVA_MICS_STATE)
                        End If
                        pAddViewFilter(My.Resources.StringResources.MicrofonosVA, FILTER_VAS_SOURCES_EMICS_STATE)
                    End If

                ' VAS_Conf takes precedence, and PAS_Conf comes next and skips the device check
                ' with permCheck False; with neither, the VAS State tags are used. Display order
                ' is Zonas, then GruposDeZonasCorto.
                Case "PAVAzones"
                    'zones
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                        'VA zones/groups
                        pAddConfigurationFilter(My.Resources.StringResources.GruposDeZonasCorto, FILTER_VAS_ZONES_GROUPS)
                        pAddConfigurationFilter(My.Resources.StringResources.Zonas, FILTER_VAS_ZONES_ZONES)
                    ElseIf currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        'PA zones/groups
                        pAddConfigurationFilter(My.Resources.StringResources.GruposDeZonasCorto, FILTER_PAS_ZONES_GROUPS, False)
                        pAddConfigurationFilter(My.Resources.StringResources.Zonas, FILTER_PAS_ZONES_ZONES, False)
                    Else
                        'VA zones/groups
                        pAddViewFilter(My.Resources.StringResources.GruposDeZonasCorto, FILTER_VAS_ZONES_GROUPS_STATE)
                        pAddViewFilter(My.Resources.StringResources.Zonas, FILTER_VAS_ZONES_STATE)
                    End If

                ' The same precedence applies to a single zone, and each branch adds exactly one
                ' entry.
                Case "PAVAzone"
                    'zone
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                        'VA zone filter
                        pAddConfigurationFilter(My.Resources.StringResources.Zonas, FILTER_VAS_ZONE_ZONE)

                    ElseIf currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        'PA zone filter
                        pAddConfigurationFilter(My.Resources.StringResources.Zonas, FILTER_PAS_ZONE_ZONE, False)
                    Else
                        'VA zone state filter
                        pAddViewFilter(My.Resources.StringResources.Estado, FILTER_VAS_ZONE_STATE)

                    End If

                ' Only PAS_Conf decides here, and the configuration entry keeps the default
                ' permCheck.
                Case "PAVAaudiosources"
                    'Audio sources filter
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        'PA audio sources filter 
                        pAddConfigurationFilter(My.Resources.StringResources.FuentesAudio, FILTER_PAS_SOURCES_AUDIO)
                    Else
                        'PA audio sources state filter 
                        pAddViewFilter(My.Resources.StringResources.Estado, FILTER_PAS_SOURCES_AUDIO_STATE)
                    End If


                ' Message transfer uses the VAS_Conf, then PAS_Conf, then State order.
                Case "PAVAmessages"
                    'Messages (aud and vis) filter
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) Then
                        'VA messages filter 
                        pAddConfigurationFilter(My.Resources.StringResources.TransferenciaDeMensajes, FILTER_VAS_SOURCES_MSGS_TRANSFER)
                    ElseIf currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        'PA messages filter 
                        pAddConfigurationFilter(My.Resources.StringResources.TransferenciaDeMensajes, FILTER_PAS_SOURCES_MSGS_TRANSFER, False)
                    Else
                        'messages state filter 
                        pAddViewFilter(My.Resources.StringResources.Estado, FILTER_VAS_SOURCES_MSGS_STATE)
                    End If

                ' Any of the three configuration rights gives configuration entries, all with
                ' permCheck False. In a Neo Plus project three entries are displayed in the order
                ' ZALROVIONetDominio, ZALROVIOBusLocal, ZALROVIONetPerfilesMic. Otherwise there is
                ' one entry, captioned General or Estado.
                Case "PAVAacsi"
                    'ZALROVIO filters
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) _
                        OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) _
                        OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        If Sistema.isNeoPlusProject Then
                            pAddConfigurationFilter(My.Resources.StringResources.ZALROVIONetPerfilesMic, FILTER_DEV_ACSINET_PROFILES_GENERAL, False)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddConfigurationFilter(My.Resources.StringResources.ZALROVIOBusLocal, FILTER_DEV_MICS_GENERAL, False)
                        Else
                            pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_DEV_MICS_GENERAL, False)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddConfigurationFilter(My.Resources.StringResources.ZALROVIONetDominio, FILTER_DEV_ACSINET_DOMAIN_GENERAL, False)
                        End If
                    Else
                        If Sistema.isNeoPlusProject Then
                            pAddViewFilter(My.Resources.StringResources.ZALROVIONetPerfilesMic, FILTER_DEV_ACSINET_PROFILES_STATE)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddViewFilter(My.Resources.StringResources.ZALROVIOBusLocal, FILTER_DEV_MICS_STATE)
                        Else
                            pAddViewFilter(My.Resources.StringResources.Estado, FILTER_DEV_MICS_STATE)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddViewFilter(My.Resources.StringResources.ZALROVIONetDominio, FILTER_DEV_ACSINET_DOMAIN_STATE)
                        End If
                    End If

                ' DEVacsi repeats the PAVAacsi branch line for line, so a change to one must be
                ' made in the other to keep them alike.
                Case "DEVacsi"
                    'ZALROVIO filters
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) _
                        OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) _
                        OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                        If Sistema.isNeoPlusProject Then
                            pAddConfigurationFilter(My.Resources.StringResources.ZALROVIONetPerfilesMic, FILTER_DEV_ACSINET_PROFILES_GENERAL, False)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddConfigurationFilter(My.Resources.StringResources.ZALROVIOBusLocal, FILTER_DEV_MICS_GENERAL, False)
                        Else
                            pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_DEV_MICS_GENERAL, False)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddConfigurationFilter(My.Resources.StringResources.ZALROVIONetDominio, FILTER_DEV_ACSINET_DOMAIN_GENERAL, False)
                        End If
                    Else
                        If Sistema.isNeoPlusProject Then
                            pAddViewFilter(My.Resources.StringResources.ZALROVIONetPerfilesMic, FILTER_DEV_ACSINET_PROFILES_STATE)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddViewFilter(My.Resources.StringResources.ZALROVIOBusLocal, FILTER_DEV_MICS_STATE)
                        Else
                            pAddViewFilter(My.Resources.StringResources.Estado, FILTER_DEV_MICS_STATE)
                        End If
                        If Sistema.isNeoPlusProject Then
                            pAddViewFilter(My.Resources.StringResources.ZALROVIONetDominio, FILTER_DEV_ACSINET_DOMAIN_STATE)
                        End If
                    End If

                ' The entries depend on the main form's current view. Equipment and PAVA give the
                ' same entries, and any other view adds none, which removes both headers and
                ' leaves the tree empty.
                Case "mpsmic", "mpsmicplus", "nexoacsi"

                    Select Case frmMain.CurrentView

                        Case clsFrmMain.MainFormView.Equipment
                            If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                                pAddConfigurationFilter(My.Resources.StringResources.Botones, FILTER_PAVA_MPS_ZBUTTONS_CONFIG, False)
                                pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_PAVA_MPS_CONFIG, False)
                            Else
                                pAddViewFilter(My.Resources.StringResources.Botones, FILTER_PAVA_MPS_ZBUTTONS_STATE)
                                pAddViewFilter(My.Resources.StringResources.Estado, FILTER_PAVA_MPS_STATE)
                            End If

                        Case clsFrmMain.MainFormView.PAVA
                            If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                                pAddConfigurationFilter(My.Resources.StringResources.Botones, FILTER_PAVA_MPS_ZBUTTONS_CONFIG, False)
                                pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_PAVA_MPS_CONFIG, False)
                            Else
                                pAddViewFilter(My.Resources.StringResources.Botones, FILTER_PAVA_MPS_ZBUTTONS_STATE)
                                pAddViewFilter(My.Resources.StringResources.Estado, FILTER_PAVA_MPS_STATE)
                            End If
                    End Select


                ' Same structure as the MPS types, using the VAP tags.
                Case "vapmic", "vapdemic"
                    Select Case frmMain.CurrentView
                        Case clsFrmMain.MainFormView.Equipment

                            If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                                pAddConfigurationFilter(My.Resources.StringResources.Botones, FILTER_PAVA_VAP_ZBUTTONS_CONFIG, False)
                                pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_PAVA_VAP_CONFIG, False)
                            Else
                                pAddViewFilter(My.Resources.StringResources.Botones, FILTER_PAVA_VAP_ZBUTTONS_STATE)
                                pAddViewFilter(My.Resources.StringResources.Estado, FILTER_PAVA_VAP_STATE)
                            End If
                        Case clsFrmMain.MainFormView.PAVA
                            If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.VAS_Conf) _
                                OrElse currentProfile.fbGetPermission(clsUserProfile.appPermissions.PAS_Conf) Then
                                pAddConfigurationFilter(My.Resources.StringResources.Botones, FILTER_PAVA_VAP_ZBUTTONS_CONFIG, False)
                                pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_PAVA_VAP_CONFIG, False)
                            Else
                                pAddViewFilter(My.Resources.StringResources.Botones, FILTER_PAVA_VAP_ZBUTTONS_STATE)
                                pAddViewFilter(My.Resources.StringResources.Estado, FILTER_PAVA_VAP_STATE)
                            End If
                    End Select

                ' DEVctrl shows the master's Config or Info list as one entry captioned
                ' Controlador, chosen by DEV_Conf.
                Case "DEVctrl"
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        pAddConfigurationFilter(My.Resources.StringResources.Controlador, FILTER_DEV_NEOMASTER_CONFIG)
                    Else
                        pAddViewFilter(My.Resources.StringResources.Controlador, FILTER_DEV_NEOMASTER_INFO)
                    End If

                ' Example: with DEV_Logs, DEV_Conf and no NEO_Advanced, type neomaster gives 15
                ' nodes. Conf_Node is at 0, and Info, EntradasDeAudio, SalidasDeAmplificacion,
                ' CobranetEntradas, CobranetDifusion, LineasDeAltavoces, EntradasYSalidasDeEstado,
                ' GPIO, PuertosSerie, FlexNet, ControlDeAcceso and ConfiguracionMicrofonoPTT fill
                ' 1 to 12. View_Node is at 13 and Logs at 14.
                Case "neomaster", "neomasterplus"
                    'master filters
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Logs) Then
                        pAddViewFilter(My.Resources.StringResources.Logs, FILTER_DEV_NEOMASTER_LOG)
                    End If

                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        'configuration permission filters
                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.NEO_Advanced) Then
                            pAddConfigurationFilter(My.Resources.StringResources.Avanzado, FILTER_DEV_NEOMASTER_ADVANCED)
                        End If
                        pAddConfigurationFilter(My.Resources.StringResources.ConfiguracionMicrofonoPTT, FILTER_DEV_NEOMASTER_PTTCFG)
                        pAddConfigurationFilter(My.Resources.StringResources.ControlDeAcceso, FILTER_DEV_NEOMASTER_ACCTRL)
                        pAddConfigurationFilter(My.Resources.StringResources.FlexNet, FILTER_DEV_NEOMASTER_FLEXNET)
                        pAddConfigurationFilter(My.Resources.StringResources.PuertosSerie, FILTER_DEV_NEOMASTER_SERIAL_PORTS)
                        pAddConfigurationFilter(My.Resources.StringResources.GPIO, FILTER_DEV_NEOMASTER_GPIO)
                        pAddConfigurationFilter(My.Resources.StringResources.EntradasYSalidasDeEstado, FILTER_DEV_NEOMASTER_STATUS_INPUTS)
                        pAddConfigurationFilter(My.Resources.StringResources.LineasDeAltavoces, FILTER_DEV_NEOMASTER_SPKLN)
                        ' neomasterplus replaces the two CobraNet entries with the AES67 pair and
                        ' adds master backup, so it has one entry more than neomaster.
                        If type = "neomasterplus" Then
                            'master plus filters
                            pAddConfigurationFilter(My.Resources.StringResources.AES67Transmision, FILTER_DEV_NEOMASTER_AES67_TRANSMISSION)
                            pAddConfigurationFilter(My.Resources.StringResources.AES67Entradas, FILTER_DEV_NEOMASTER_AES67_SOURCES)
                            pAddConfigurationFilter(My.Resources.StringResources.NeoPlusMasterBackupConfiguracion, FILTER_DEV_NEOMASTER_MASTER_BACKUP)
                        Else
                            'non master plus filters
                            pAddConfigurationFilter(My.Resources.StringResources.CobranetDifusion, FILTER_DEV_NEOMASTER_COBRANET_BROADCAST)
                            pAddConfigurationFilter(My.Resources.StringResources.CobranetEntradas, FILTER_DEV_NEOMASTER_COBRANET_SOURCES)
                        End If
                        pAddConfigurationFilter(My.Resources.StringResources.SalidasDeAmplificacion, FILTER_DEV_NEOMASTER_OUTCH)
                        pAddConfigurationFilter(My.Resources.StringResources.EntradasDeAudio, FILTER_DEV_NEOMASTER_INCH)
                        pAddConfigurationFilter(My.Resources.StringResources.Info, FILTER_DEV_NEOMASTER_CONFIG)

                    Else
                        'view config filters
                        pAddViewFilter(My.Resources.StringResources.Info, FILTER_DEV_NEOMASTER_INFO)
                    End If

                ' DEVacc, DEVaccPAZC and pazc each add a single entry: configuration with
                ' DEV_Conf, State without it.
                Case "DEVacc"
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        'configuration permission filters
                        pAddConfigurationFilter(My.Resources.StringResources.ControladoresZonasPA, FILTER_DEV_PAZC_CONFIG)
                    Else
                        'view config filters
                        pAddViewFilter(My.Resources.StringResources.ControladoresZonasPA, FILTER_DEV_PAZC_STATE)
                    End If

                Case "DEVaccPAZC"
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        'configuration permission filters
                        pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_DEV_PAZC_CONFIG)
                    Else
                        'view config filters
                        pAddViewFilter(My.Resources.StringResources.Estado, FILTER_DEV_PAZC_STATE)
                    End If

                Case "pazc"
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        'configuration permission filters
                        pAddConfigurationFilter(My.Resources.StringResources.General, FILTER_DEV_VCC_CONFIG)
                    Else
                        'view config filters
                        pAddViewFilter(My.Resources.StringResources.Estado, FILTER_DEV_VCC_STATE)
                    End If

                ' DEVext uses the extension's Config or Info list as one entry, chosen by
                ' DEV_Conf.
                Case "DEVext"
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        'configuration permission filters
                        pAddConfigurationFilter(My.Resources.StringResources.Extensiones, FILTER_DEV_NEOEXT_CONFIG)
                    Else
                        'view config filters
                        pAddViewFilter(My.Resources.StringResources.Extensiones, FILTER_DEV_NEOEXT_INFO)
                    End If

                ' Extensions follow the master pattern. The equipment for key is read as a
                ' NEOExtension to pick the model-specific entries.
                Case "neoextension", "neoextensionplus"
                    'extension filters
                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Logs) Then
                        pAddViewFilter(My.Resources.StringResources.Logs, FILTER_DEV_NEOEXT_LOG)
                    End If

                    If currentProfile.fbGetPermission(clsUserProfile.appPermissions.DEV_Conf) Then
                        'configuration permission filters
                        If currentProfile.fbGetPermission(clsUserProfile.appPermissions.NEO_Advanced) Then
                            pAddConfigurationFilter(My.Resources.StringResources.Avanzado, FILTER_DEV_NEOEXT_ADVANCED)
                        End If
                        pAddConfigurationFilter(My.Resources.StringResources.PrioConfig, FILTER_DEV_NEOEXT_PRIO_INPUT)
                        pAddConfigurationFilter(My.Resources.StringResources.FlexNet, FILTER_DEV_NEOEXT_FLEXNET)
                        pAddConfigurationFilter(My.Resources.StringResources.EntradasYSalidasDeEstado, FILTER_DEV_NEOEXT_STATUS_INPUTS)
                        pAddConfigurationFilter(My.Resources.StringResources.LineasDeAltavoces, FILTER_DEV_NEOEXT_SPKLN)
                        ' Only the NeoExtension4CN model gets a broadcast entry: AES67 for
                        ' neoextensionplus, CobraNet otherwise.
                        If CType(Sistema.getEquipment(key), NEOExtension).ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NeoExtension4CN Then
                            If type = "neoextensionplus" Then
                                'extension plus filter
                                pAddConfigurationFilter(My.Resources.StringResources.AES67Transmision, FILTER_DEV_NEOEXT_AES67_TRANSMISSION)
                            Else
                                'non extension plus filter
                                pAddConfigurationFilter(My.Resources.StringResources.CobranetDifusion, FILTER_DEV_NEOEXT_COBRANET_BROADCAST)
                            End If
                        End If
                        ' Output delays are offered for four model codes, while the live sources
                        ' entry below is offered only for NeoExtension4CN.
                        If CType(Sistema.getEquipment(key), NEOExtension).ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NeoExtension4CN Or
                            CType(Sistema.getEquipment(key), NEOExtension).ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NeoExtensionOEM Or
                            CType(Sistema.getEquipment(key), NEOExtension).ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NeoExtension4 Or
                            CType(Sistema.getEquipment(key), NEOExtension).ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NeoExtension4X Then
                            pAddConfigurationFilter(My.Resources.StringResources.SalidaRetardos, FILTER_DEV_NEOEXT_OUTCH_DELAYS)
                        End If
                        pAddConfigurationFilter(My.Resources.StringResources.SalidasDeAmplificacion, FILTER_DEV_NEOEXT_OUTCH)
                        If CType(Sistema.getEquipment(key), NEOExtension).ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NeoExtension4CN Then
                            pAddConfigurationFilter(My.Resources.StringResources.FuentesLive, FILTER_DEV_NEOEXT_LIVE_SOURCES)
                        End If
                        pAddConfigurationFilter(My.Resources.StringResources.Info, FILTER_DEV_NEOEXT_CONFIG)
                    Else
                        'view config filters
                        pAddViewFilter(My.Resources.StringResources.Info, FILTER_DEV_NEOEXT_INFO)
                    End If

                ' An unknown type adds no entries and clears the property view;
                ' pRemoveEmptyCategories then removes both headers.
                Case Else
                    frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.None)

            End Select

            ' Headers are pruned before currentType is stored and before the reselect below reads
            ' node indices.
            pRemoveEmptyCategories()
            currentType = type
        End If

        ' Reselection runs for a new key or a forced update, reusing the caption or position of
        ' the previous entry.
        If currentKey <> key _
            OrElse update Then
            currentKey = key
            currentKeyIsNeoPlusBackup = Sistema.fbKeyIsFromNeoPlusBackup(currentKey)
            ' Cleared because tvFilters_SelectedNode returns early for a node that is already
            ' selected.
            tvFilters.SelectedNode = Nothing
            'convert the selected tag to the updated index
            If tvFilters.Nodes.Count > 0 Then
                ' The tree is not empty here, so it holds at least two nodes and the resolved
                ' index names an existing node. If that node is a header, tvFilters_SelectedNode
                ' redirects it.
                pSetCurrentIndexNodeByCurrentTag()
                tvFilters_SelectedNode(tvFilters.Nodes(currentFilterIndex))
            Else
                ' With no nodes, the property view is cleared instead.
                frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.None)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Matches on node text, not on the tag: the first node whose text equals currentFilterText
    ''' gives the new index. Example: an entry captioned Info at index 9 for one item and at index 5
    ''' for the next moves currentFilterIndex from 9 to 5.
    ''' </summary>
    Public Sub pSetCurrentIndexNodeByCurrentTag()
        Dim filterFound As Boolean = False
        For Each node As TreeNode In tvFilters.Nodes
            If node.Text = currentFilterText Then
                currentFilterIndex = node.Index
                filterFound = True
                Exit For
            End If
        Next

        ' With no caption match, the old position is kept if it still exists. Otherwise the index
        ' falls back to 1, the first entry, and that entry's caption becomes current. Example:
        ' index 12 in a tree of 4 nodes becomes 1.
        If Not filterFound Then
            If currentFilterIndex >= tvFilters.Nodes.Count Then
                currentFilterIndex = 1

                If tvFilters.Nodes.Count > 0 Then
                    currentFilterText = tvFilters.Nodes(currentFilterIndex).Text
                Else
                    currentFilterText = String.Empty
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the key last stored by setFilters or pUpateCurrentKey.
    ''' </summary>
    Public Function fsGetCurrentKey() As String
        Return currentKey
    End Function

    ''' <summary>
    ''' Changes the key and its backup flag without rebuilding or reselecting. A later setFilters
    ''' call with this same key sees no key change and skips the reselect.
    ''' </summary>
    Public Sub pUpateCurrentKey(newKey As String)
        currentKey = newKey
        currentKeyIsNeoPlusBackup = Sistema.fbKeyIsFromNeoPlusBackup(currentKey)
    End Sub

    ''' <summary>
    ''' Clears the remembered entry and key, so the next setFilters call with a non-empty key
    ''' reselects. With index 0 and no caption match, the header at 0 is chosen and
    ''' tvFilters_SelectedNode moves on to index 1, the first entry.
    ''' </summary>
    Public Sub pResetFilterIndexAndCurrentKey()
        currentFilterIndex = 0
        currentFilterText = String.Empty
        currentKey = String.Empty
        currentKeyIsNeoPlusBackup = False
    End Sub

    ''' <summary>
    ''' Returns the flag cached when currentKey was last set, without calling Sistema again.
    ''' </summary>
    Public Function fbCurrentKeyIsFromNeoPlusBackup() As Boolean
        Return currentKeyIsNeoPlusBackup
    End Function
#End Region

End Class
#Region "Namespace End"
#End Region
