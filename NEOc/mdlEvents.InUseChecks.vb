' Answers yes/no questions about the configuration of the active NEO controller: whether an event
' is enabled, in use or a VA event, and whether a trigger, condition or action is in use. Each
' function first asks fcCheckNeoMasterAvailable for a state of API_RESULT.OK. It then scans one of
' the installed lists under DLLReference.NeoConfig.events (eInstalled, tInstalled, cInstalled or
' aInstalled) for the matching id or code. An unavailable master, a missing list or an unmatched
' key gives False, and the first matching entry decides the answer. The enum and the two
' structures at the end are plain data definitions declared alongside.
Imports NEOc.MELDAREL.Device.NEO240EN
Imports NEOc.MELDAREL.Device.NEO240EN.sUDP_FILE_STRUCT_HEADER.sT_ID_INFO
Imports NEOc.MELDAREL.Device.NEO240EN.NEO
Imports NEOc.clsStringUtils
Imports NEOc.General
Imports NEOc.MELDAREL.Device
Imports NEOc.mdlMain

Partial Module mdlEvents

    ''' <summary>
    ''' Returns True only when an entry with this id exists and its enabled flag is set; a disabled
    ''' first match ends the scan with False, so a later entry with the same id is never consulted.
    ''' </summary>
    Private Function fbEventEnabled(ByVal id As Byte) As Boolean
        Dim bResult As Boolean = False
        If fcCheckNeoMasterAvailable().item("state") = API_RESULT.OK Then
            With Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events
                ' The Nothing check keeps an unassigned list from throwing in the For Each; the
                ' result then stays False.
                If .eInstalled IsNot Nothing Then
                    For Each tEvent In .eInstalled
                        If tEvent.id = id Then
                            If Not tEvent.enabled Then Exit For
                            bResult = True
                            Exit For
                        End If
                    Next
                End If
            End With
        End If
        Return bResult
    End Function
    ''' <summary>
    ''' Returns the in_use flag of the first event whose id matches. On Error Resume Next means a
    ''' failure while reading the controller or its list skips ahead, leaving bResult at False
    ''' unless the match had already been read.
    ''' </summary>
    Private Function fbEventInUse(ByVal id As Byte) As Boolean

        On Error Resume Next
        Dim bResult As Boolean = False
        Dim cResult As Collection
        cResult = fcCheckNeoMasterAvailable()
        If cResult.item("state") = API_RESULT.OK Then
            Dim dev As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            With dev.DLLReference.NeoConfig.events
                If .eInstalled IsNot Nothing Then
                    For Each tEvent In .eInstalled
                        If tEvent.id = id Then
                            bResult = tEvent.in_use
                            Exit For
                        End If
                    Next
                End If
            End With
        End If

        Return bResult

    End Function
    ''' <summary>
    ''' Same lookup as fbEventInUse but reports the vaEvent flag, so an id with no entry reads as
    ''' not VA.
    ''' </summary>
    Private Function fbEventIsVA(ByVal id As Byte) As Boolean

        On Error Resume Next
        Dim bResult As Boolean = False
        Dim cResult As Collection
        cResult = fcCheckNeoMasterAvailable()
        If cResult.item("state") = API_RESULT.OK Then
            Dim dev As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            With dev.DLLReference.NeoConfig.events
                If .eInstalled IsNot Nothing Then
                    For Each tEvent In .eInstalled
                        If tEvent.id = id Then
                            bResult = tEvent.vaEvent
                            Exit For
                        End If
                    Next
                End If
            End With
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Triggers are keyed by a String code rather than a Byte id; the first entry in tInstalled
    ''' whose code equals the argument supplies in_use.
    ''' </summary>
    Private Function fbTriggerInUse(ByVal code As String) As Boolean

        On Error Resume Next
        Dim bResult As Boolean = False
        Dim cResult As Collection
        cResult = fcCheckNeoMasterAvailable()
        If cResult.item("state") = API_RESULT.OK Then
            Dim dev As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            With dev.DLLReference.NeoConfig.events
                If .tInstalled IsNot Nothing Then
                    For Each tTrigger In .tInstalled
                        If tTrigger.code = code Then
                            bResult = tTrigger.in_use
                            Exit For
                        End If
                    Next
                End If
            End With
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Same pattern over cInstalled, returning in_use of the first entry whose id matches.
    ''' </summary>
    Private Function fbConditionInUse(ByVal id As Byte) As Boolean

        On Error Resume Next
        Dim bResult As Boolean = False
        Dim cResult As Collection
        cResult = fcCheckNeoMasterAvailable()
        If cResult.item("state") = API_RESULT.OK Then
            Dim dev As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            With dev.DLLReference.NeoConfig.events
                If .cInstalled IsNot Nothing Then
                    For Each tCondition In .cInstalled
                        If tCondition.id = id Then
                            bResult = tCondition.in_use
                            Exit For
                        End If
                    Next
                End If
            End With
        End If

        Return bResult

    End Function
    ''' <summary>
    ''' Same pattern over aInstalled, returning in_use of the first entry whose id matches.
    ''' </summary>
    Private Function fbActionInUse(ByVal id As Byte) As Boolean

        On Error Resume Next
        Dim bResult As Boolean = False
        Dim cResult As Collection
        cResult = fcCheckNeoMasterAvailable()
        If cResult.item("state") = API_RESULT.OK Then
            Dim dev As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            With dev.DLLReference.NeoConfig.events
                If .aInstalled IsNot Nothing Then
                    For Each tAction In .aInstalled
                        If tAction.id = id Then
                            bResult = tAction.in_use
                            Exit For
                        End If
                    Next
                End If
            End With
        End If

        Return bResult
    End Function


    ''' <summary>
    ''' PAVA is 3, which equals PA Or VA (1 Or 2), so the values combine as bit flags.
    ''' </summary>
    Public Enum PAVAavailability
        PA = 1
        VA = 2
        PAVA = 3
    End Enum

    ''' <summary>
    ''' Every field is a String, including id, so ids are held as text rather than as the Byte ids
    ''' used by the lookups above.
    ''' </summary>
    Public Structure stOVERRIDE_INFO
        Dim id As String
        Dim device As String
        Dim label As String
        Dim zone As String
        Dim usedBy As String
    End Structure

    Public Structure stGPIO_INFO
        Dim id As String
        Dim device As String
        Dim label As String
        Dim direction As String
        Dim activation As String
        Dim usedBy As String
    End Structure

End Module
