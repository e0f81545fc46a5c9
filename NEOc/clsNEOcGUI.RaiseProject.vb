' Holds the GUI's shared row colours, button height and font name, and hands out a single lazily
' created clsNEOcGUI instance. The raise methods are Friend entry points that re-raise the class's
' shared events, so other parts of the assembly can signal project, application and setting
' changes through one object. raiseTreeItemSelected also updates the shared selectedTreeItem
' record, and raises its event only when the selection actually changes.
Imports LOG
Imports Firebase.Storage
Imports System.Drawing.Printing
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class clsNEOcGUI

    'Instance as singleton

    Public Shared cBACKCOLOR_DGV_ROW_MOUSEOVER As Object = Color.FromArgb(128, 255, 255)
    Public Shared cBACKCOLOR_DGV_ROW_SELECTED As Object = Color.FromArgb(215, 215, 255)
    Public Shared cBACKCOLOR_DGV_ROW_ADD As Object = Color.FromArgb(255, 240, 255, 240)
    Public Shared cBACKCOLOR_DGV_ROW_ALT_BACK As Object = Color.FromArgb(255, 255, 255, 255)
    Public Shared cBACKCOLOR_DGV_ROW_BACK As Object = Color.FromArgb(255, 240, 240, 240)

    ''' <summary>
    ''' The update-parameter and discover palettes reuse the same RGB values, such as grey
    ''' 128,128,128 and orange-red 255,69,0, so the row colour alone does not tell the two lists
    ''' apart.
    ''' </summary>
    Public Shared cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_PENDIG As Object = Color.FromArgb(128, 128, 128)
    Public Shared cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_CURRENT As Object = Color.FromArgb(0, 0, 0)
    Public Shared cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_OK As Object = Color.FromArgb(0, 128, 0)
    Public Shared cBACKCOLOR_DGV_ROW_UPDATE_DEVICE_PARAMETERS_ERRORS As Object = Color.FromArgb(255, 69, 0)

    Public Shared cBACKCOLOR_DGV_ROW_DISCOVER_MELDAREL_ONLY As Object = Color.FromArgb(255, 69, 0)
    Public Shared cBACKCOLOR_DGV_ROW_DISCOVER_LINKED_DEVICE As Object = Color.FromArgb(0, 0, 0)
    Public Shared cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_LIVE_DEVICE As Object = Color.FromArgb(0, 128, 0)
    Public Shared cBACKCOLOR_DGV_ROW_DISCOVER_UNLINKED_PROJECT_DEVICE As Object = Color.FromArgb(0, 128, 0)
    Public Shared cBACKCOLOR_DGV_ROW_DISCOVER_DEVICE_TIMEOUT As Object = Color.FromArgb(128, 128, 128)

    ''' <summary>
    ''' The height is boxed As Object like the colours, so it needs a cast before numeric use.
    ''' </summary>
    Public Shared cDEFAULT_BUTTON_HEIGHT As Object = 22

    Public Shared defaultFontFamily As String = "Century Gothic" 'This font MUST be present on the system

    Public Shared closed As Boolean = False
    Public Shared StartScreen As Screen = Nothing

    'Keeps reference to the tree item actually selected

    Protected Sub New()
    End Sub
    ''' <summary>
    ''' Creates the instance on the first call and returns that same instance afterwards. The
    ''' constructor is Protected, so code outside the class hierarchy must obtain the instance here.
    ''' </summary>
    Public Shared Function foGetNEOcGUI() As clsNEOcGUI
        If _thisGUI Is Nothing Then
            _thisGUI = New clsNEOcGUI()
        End If
        Return _thisGUI
    End Function

    Friend Shared Sub raiseNewProjectEvent()
        RaiseEvent evNewProject()
    End Sub
    Friend Shared Sub raiseOpenProjectEvent()
        RaiseEvent evOpenProject()
    End Sub
    Friend Shared Sub raiseCloseProjectEvent()
        RaiseEvent evCloseProject()
    End Sub
    Friend Shared Sub raiseSaveProjectEvent()
        RaiseEvent evSaveProject()
    End Sub
    Friend Shared Sub raiseSaveAsProjectEvent()
        RaiseEvent evSaveAsProject()
    End Sub
    ''' <summary>
    ''' toFile is forwarded unchanged, so the handler chooses between file and printer output.
    ''' </summary>
    Friend Shared Sub raisePrintProjectEvent(toFile As Boolean)
        RaiseEvent evPrintProject(toFile)
    End Sub
    Friend Shared Sub raiseOpenRecentProjectEvent(recentPrj As String)
        RaiseEvent evOpenRecentProjectEvent(recentPrj)
    End Sub
    Friend Shared Sub raiseExitAppEvent()
        RaiseEvent evExitApp()
    End Sub
    Friend Shared Sub raiseRestartAppEvent()
        RaiseEvent evRestartApp()
    End Sub
    Friend Shared Sub raiseChangeConnectionMode()
        RaiseEvent evChangeConnectionMode()
    End Sub
    Friend Shared Sub raiseChangeLanguage()
        RaiseEvent evChangeLanguage()
    End Sub
    Friend Shared Sub raiseChangeDateFormat()
        RaiseEvent evChangeDateFormat()
    End Sub


    Friend Shared Sub raiseTreeItemSelected(type As String, key As String, view As clsFrmMain.MainFormView)
        ' Raises the event when any of type, key or view differs from the stored selection. The
        ' event carries only type and key, so a view-only change, such as type "A", key "1" with a
        ' new view, raises it with the same arguments as before.
        If (selectedTreeItem.type <> type) Or ((selectedTreeItem.type = type) And (selectedTreeItem.key <> key)) Or ((selectedTreeItem.type = type) And (selectedTreeItem.key = key) And (selectedTreeItem.view <> view)) Then
            selectedTreeItem.type = type
            selectedTreeItem.key = key
            selectedTreeItem.view = view
            RaiseEvent evTreeItemSelected(type, key)
        End If
    End Sub

    Friend Shared Sub raiseChangeSystemLinkState(update As Boolean)
        RaiseEvent evChangeSystemLinkState(update)
    End Sub


    Friend Shared Sub raiseImportSystemFromProject()
        RaiseEvent evImportSystemFromProject()
    End Sub
    Friend Shared Sub raiseExportSystemFromProject()
        RaiseEvent evExportSystemFromProject()
    End Sub

End Class
