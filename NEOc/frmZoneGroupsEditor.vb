''' <summary>
''' Code part is empty; the designer part holds the zone group editor's split containers, filled by
''' clsFormZoneGroupEditor.
''' </summary>
Public Class frmZoneGroupsEditor

End Class
