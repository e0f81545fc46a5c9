' Declares the main window's state: minimum screen-size constants, references to the tree,
' property, preferences and report forms, status-bar LED colours, saved size and position values,
' and the status-bar labels and menu items bound through WithEvents. A window-placement helper
' calls the native user32 routine on Windows NT platforms and otherwise sets the form's Bounds
' directly, so callers have one entry point on either platform. The fields are instance members
' and start at their type defaults unless an initializer is given.
Imports log4net
Imports System.Net.WebRequestMethods

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class clsFrmMain
    Inherits System.Windows.Forms.Form

#Region " CONSTANTS "

    ''' <summary>
    ''' Public constants, so any code can read them as clsFrmMain.MIN_RESOLUTION_X and
    ''' clsFrmMain.MIN_RESOLUTION_Y without an instance of the form.
    ''' </summary>
    Public Const MIN_RESOLUTION_X As Integer = 800
    Public Const MIN_RESOLUTION_Y As Integer = 600

#End Region

#Region " PRIVATE VARIABLES "

    ''' <summary>
    ''' These public fields are Nothing until assigned, so code that reads them must allow for that.
    ''' </summary>
    Public viewPAVA As clsFrmTreePAVA
    Public viewEquipment As clsFrmTreeEquipment
    Public viewProps As clsFrmPropertyViewMain
    Public CurrentView As MainFormView

    Public frmPreferences As clsFormPreferences
    Public frmPrintProject As clsFormReport

    ''' <summary>
    ''' Colours of the status-bar LEDs (pSetStatusLed).
    ''' </summary>
    Public COLOR_LED_UNDEFINED As Color = Color.White
    ''' <summary>
    ''' These colours are instance fields rather than constants, so each form instance can change
    ''' them at run time.
    ''' </summary>
    Public COLOR_LED_OFF As Color = Color.Gray
    Public COLOR_LED_ON As Color = Color.LimeGreen

    Dim _mainFormStatus As MainFormStatus

    Dim _dragging As Boolean
    Dim _mousex As Integer
    Dim _mousey As Integer
    Dim _initialWidth As Integer
    Dim _initialHeight As Integer

    Dim _restoreWidth As Integer
    Dim _restoreHeight As Integer
    Dim _restoreTop As Integer
    Dim _restoreLeft As Integer
    Dim _windowState As FormWindowState

    ''' <summary>
    ''' Declared As Object, so any use of this value is late bound and its type is checked only at
    ''' run time.
    ''' </summary>
    Dim _originalExStyle As Object
    Dim _enable_WS_EX_COMPOSITED As Boolean

    Dim _closing As Boolean

    ''' <summary>
    ''' The array is Nothing until assigned, so its length cannot be read before then.
    ''' </summary>
    Dim _extraInfoTexts() As String

    ''' <summary>
    ''' Cor do scListView caso o mesmo não esteja associado ao Servidor L3
    ''' </summary>
    ''' <remarks></remarks>
    Dim VIEW_BACK_COLOR_UNLINKED As Color
    ''' <summary>
    ''' Cor do scListView caso o mesmo esteja associado ao Servidor L3 e desconectada do mesmo
    ''' </summary>
    ''' <remarks></remarks>
    Dim VIEW_BACK_COLOR_LINKED_AND_DISCONNECTED As Color
    ''' <summary>
    ''' Cor do scListView caso o mesmo esteja associado ao Servidor L3 e conectada ao servidor
    ''' </summary>
    ''' <remarks></remarks>
    Dim VIEW_BACK_COLOR_LINKED_AND_CONNECTED As Color

#End Region

#Region " PRIVATE VARIABLES SHARED WITH OTHER PARTIAL PARTS "

    ''' <summary>
    ''' Friend makes these fields visible to the whole assembly, not just to the other partial
    ''' parts. As strings, they stay Nothing until assigned.
    ''' </summary>
    Friend auxCoreProject As String
    Friend auxCoreCountry As String
    Friend auxCoreLocation As String
    Friend auxCoreParentName As String

#End Region

#Region " CONTROLS "

    ''' <summary>
    ''' Container for designer-created components that need disposing along with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls through Handles clauses. Assigning a new
    ''' object to one of these fields moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents mnuPrincipalToolsUploadProjectBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsDownloadProjectBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnEnterEditMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExitEditModeConfirm As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExitEditModeDiscard As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuPrincipalToolsResetEvents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalViewPAVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblEventsEdit As System.Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' A Windows Forms timer, so its Tick event runs on the UI thread and can touch the controls
    ''' directly.
    ''' </summary>
    Friend WithEvents tmrMaximized As System.Windows.Forms.Timer
    Friend WithEvents pnlBottomBarStatus As clsDoubleBufferedFlowLayoutPanel
    Friend WithEvents _lblSysCtrl As System.Windows.Forms.Label
    Friend WithEvents _lblSysCtrl_Defined As System.Windows.Forms.Label
    Friend WithEvents _lblSysCtrl_Attached As System.Windows.Forms.Label
    Friend WithEvents _lblSysCtrl_Online As System.Windows.Forms.Label
    Friend WithEvents _lblECloud As System.Windows.Forms.Label
    Friend WithEvents _lblECloud_State As System.Windows.Forms.Label
    Friend WithEvents _lblSysLink As System.Windows.Forms.Label
    Friend WithEvents _lblSysLink_State As System.Windows.Forms.Label
    Friend WithEvents _lblSysData As System.Windows.Forms.Label
    Friend WithEvents _lblSysData_Updated As System.Windows.Forms.Label
    Friend WithEvents _lblEMG As System.Windows.Forms.Label
    Friend WithEvents _lblEMG_State As System.Windows.Forms.Label
    Friend WithEvents _lblFLT As System.Windows.Forms.Label
    Friend WithEvents _lblFLT_State As System.Windows.Forms.Label
    Friend WithEvents _lblDIS As System.Windows.Forms.Label
    Friend WithEvents _lblDIS_State As System.Windows.Forms.Label
    Friend WithEvents _lblEventsEditMode As System.Windows.Forms.Label
    Friend WithEvents _lblEventsEditMode_State As System.Windows.Forms.Label
    Friend WithEvents _lblUPDATING As System.Windows.Forms.Label
    Friend WithEvents _lblUPDATING_State As System.Windows.Forms.Label
    Friend WithEvents _lblMSGUPLOAD As System.Windows.Forms.Label
    Friend WithEvents _lblMSGUPLOAD_State As System.Windows.Forms.Label
    Friend WithEvents _lblExtraInfo As System.Windows.Forms.Label
    Friend WithEvents mnuPrincipalProjectChangeConnectionModeTool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pnlMainTopConnection As clsDoubleBufferedPanel
    Friend WithEvents lblConnectionInfo As System.Windows.Forms.Label
    Friend WithEvents pbxTopBarMeldarelLogo As System.Windows.Forms.PictureBox
    Friend WithEvents ttMainForm As System.Windows.Forms.ToolTip
    Friend WithEvents _lblBACKUP As System.Windows.Forms.Label
    Friend WithEvents _lblBACKUP_State As System.Windows.Forms.Label
    Friend WithEvents mnuPrincipalToolsUploadProjectBackupMain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsUploadProjectBackupBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsRemoveProjectBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsDownloadProjectBackupMain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsDownloadProjectBackupBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsRemoveProjectBackupMain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrincipalToolsRemoveProjectBackupBackup As System.Windows.Forms.ToolStripMenuItem

#End Region

#Region " API "

    ''' <summary>
    ''' The Alias binds this declaration to the user32 export named SetWindowPos. That leaves the
    ''' plain name free for the wrapper below. Window handles and flags are passed as 32-bit
    ''' Integers.
    ''' </summary>
    Private Declare Function SetWindowPosW32 Lib "User32" Alias "SetWindowPos" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    ' user32 exists only on Windows; elsewhere the window is placed through Bounds.
    Private Function SetWindowPos(ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
        ' On Windows the native result is returned unchanged, and nonzero means success.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return SetWindowPosW32(hwnd, hWndInsertAfter, x, y, cx, cy, wFlags)
        ' The other branch ignores hwnd, hWndInsertAfter and wFlags and uses only position and
        ' size. For example, SetWindowPos(h, 0, 10, 20, 800, 600, f) sets Bounds to (10, 20, 800,
        ' 600), which moves and resizes the form in one assignment.
        Bounds = New Rectangle(x, y, cx, cy)
        ' Returns nonzero to match the native success result, so a caller that tests for zero
        ' treats this branch as success.
        Return 1
    End Function

#End Region

End Class
