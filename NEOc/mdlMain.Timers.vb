' Starts and stops the GUI's periodic polling timers and shows an offline-mode error.
' pStartGuiTimers and pStopGuiTimers each call the data-retrieval start or stop routine and then
' start or stop tmrCheckOnlineDevices, which does not depend on any view. A retrieval timer is
' started only when its view exists and is visible, and several views share one timer: events,
' triggers, conditions and actions share tmrNEOEventsDataRetrieval; Cobranet sources and broadcast
' share tmrNEOCobranetDataRetrieval; FlexNet and master/backup share tmrNEOFlexNetDataRetrieval.
' Stopping halts each of the seventeen retrieval timers without conditions, so a stop followed by
' a start leaves running only the timers whose views are visible at that moment.
Option Strict Off
Option Explicit On


Imports System.Net.Mime.MediaTypeNames
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Resources
Imports System.Threading
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports WeifenLuo.WinFormsUI
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection

Imports log4net
Imports log4net.layout

Imports FirebaseClient
Imports System.ServiceModel
Imports System.ServiceModel.Description

Imports iTextSharp.text.pdf
Imports iTextSharp.text


Imports System.ComponentModel.Design
Imports NEOc.clsComm
Imports NEOcDataModel.clsFwCheck

Imports System.Data.SqlClient

Partial Module mdlMain

#Region "Application Timers"


#End Region


    ''' <summary>
    ''' Retrieval timers are chosen by view visibility, while the online-device timer is started in
    ''' every case once this is called.
    ''' </summary>
    Friend Sub pStartGuiTimers()
        pStartDataRetrievalTimers()
        tmrCheckOnlineDevices.Start()  'TimersOnline
    End Sub

    ''' <summary>
    ''' Mirrors pStartGuiTimers: all retrieval timers stop, then the online-device timer stops.
    ''' </summary>
    Friend Sub pStopGuiTimers()
        pStopDataRetrievalTimers()
        tmrCheckOnlineDevices.Stop()  'TimersOnline
    End Sub

    ''' <summary>
    ''' Each view is tested for Nothing before fbIsVisible is read, because a view that has not been
    ''' created yet is Nothing and reading the property would throw; a view that exists but is
    ''' hidden starts nothing.
    ''' </summary>
    Friend Sub pStartDataRetrievalTimers()
        'if the views are having the control
        If (clsNEOcGUI.frmMain.viewProps.viewEventList IsNot Nothing) Then
            If clsNEOcGUI.frmMain.viewProps.viewEventList.fbIsVisible Then
                ' Four views feed this one timer, and each block checks Enabled first. If the
                ' trigger list and action list are both visible, the trigger block calls Start and
                ' the action block sees Enabled is already True and skips it.
                If (Not tmrNEOEventsDataRetrieval.Enabled) Then
                    tmrNEOEventsDataRetrieval.Start()
                End If
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewTriggerList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewTriggerList.fbIsVisible Then
                If (Not tmrNEOEventsDataRetrieval.Enabled) Then
                    tmrNEOEventsDataRetrieval.Start()
                End If
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewConditionList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbIsVisible Then
                If (Not tmrNEOEventsDataRetrieval.Enabled) Then
                    tmrNEOEventsDataRetrieval.Start()
                End If
            End If


        End If

        If clsNEOcGUI.frmMain.viewProps.viewActionList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewActionList.fbIsVisible Then
                If (Not tmrNEOEventsDataRetrieval.Enabled) Then
                    tmrNEOEventsDataRetrieval.Start()
                End If
            End If

        End If

        If clsNEOcGUI.frmMain.viewProps.viewPresetList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewPresetList.fbIsVisible Then
                ' From here on, each block calls Start directly with no Enabled check, even where
                ' a timer is shared by more than one view.
                tmrNEOPresetsDataRetrieval.Start()
            End If
        End If
        If clsNEOcGUI.frmMain.viewProps.viewZoneList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewZoneList.fbIsVisible Then
                tmrNEOZonesDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewZoneGroupList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.fbIsVisible Then
                tmrNEOZoneGroups.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewGpioList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewGpioList.fbIsVisible Then
                tmrNEOGpioDataRetrieval.Start()
            End If
        End If


        If clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.fbIsVisible Then
                ' The Cobranet sources list and the broadcast view both drive this timer. Both are
                ' tested again further down, so a visible view can cause Start to be called on the
                ' same timer more than once in one pass.
                tmrNEOCobranetDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fbIsVisible Then
                tmrNEOCobranetDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoInfo IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbIsVisible Then
                tmrNEOInfoDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoAccess IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoAccess.fbIsVisible Then
                tmrNEOAccessDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoPttConfig.fbIsVisible Then
                tmrNEOPttConfigDataRetrieval.Start()
            End If
        End If

        If (clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList IsNot Nothing) Then
            If clsNEOcGUI.frmMain.viewProps.viewZalrovioMicsList.fbIsVisible Then
                ' The Zalrovio microphone list is the only view that drives this device-retrieval
                ' timer.
                tmrZalrovioDevsDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.fbIsVisible Then
                tmrNEOAdvancedDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbIsVisible Then
                tmrNEOSerialPortsDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fbIsVisible Then
                tmrNEOCobranetDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.fbIsVisible Then
                tmrNEOCobranetDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoFlexNet.fbIsVisible Then
                tmrNEOFlexNetDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoScreensaver.fbIsVisible Then
                tmrNEOScreensaverDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewPAZClist IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewPAZClist.fbIsVisible Then
                tmrPAZCdataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewSpeakerLinesList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewSpeakerLinesList.fbIsVisible Then
                tmrNEOSpeakerLinesDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewStatusInputList IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewStatusInputList.fbIsVisible Then
                tmrNEOStatusInputsDataRetrieval.Start()
            End If
        End If

        If clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup IsNot Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoPlusMasterBackup.fbIsVisible Then
                ' The master/backup view uses the FlexNet timer rather than a timer of its own, so
                ' it refreshes on the same schedule as viewNeoFlexNet.
                tmrNEOFlexNetDataRetrieval.Start()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stops each timer that pStartDataRetrievalTimers can start, visible or not.
    ''' tmrCheckOnlineDevices is left out, so a caller that stops only retrieval keeps online
    ''' checking running.
    ''' </summary>
    Friend Sub pStopDataRetrievalTimers()
        tmrNEOEventsDataRetrieval.Stop()
        tmrNEOPresetsDataRetrieval.Stop()
        tmrNEOZonesDataRetrieval.Stop()
        tmrNEOZoneGroups.Stop()

        tmrNEOGpioDataRetrieval.Stop()


        tmrNEOInfoDataRetrieval.Stop()
        tmrNEOAccessDataRetrieval.Stop()
        tmrNEOPttConfigDataRetrieval.Stop()

        tmrZalrovioDevsDataRetrieval.Stop()
        tmrNEOAdvancedDataRetrieval.Stop()
        tmrNEOSerialPortsDataRetrieval.Stop()
        tmrNEOCobranetDataRetrieval.Stop()
        tmrNEOScreensaverDataRetrieval.Stop()
        tmrNEOFlexNetDataRetrieval.Stop()

        tmrPAZCdataRetrieval.Stop()
        tmrNEOSpeakerLinesDataRetrieval.Stop()
        tmrNEOStatusInputsDataRetrieval.Stop()
    End Sub

    Friend Sub pShowErrorActionNotValidInOfflineMode()
        ' A Microsoft.VisualBasic.Collection is used here, where items can be stored under a
        ' string key.
        Dim varErrors As Microsoft.VisualBasic.Collection
        varErrors = New Microsoft.VisualBasic.Collection
        ' The single entry holds the ACTION_NOT_VALID_IN_OFFLINE_MODE result code under the key
        ' "state", the form pShowErrorDialog receives its error entries in.
        varErrors.Add(API_RESULT.ACTION_NOT_VALID_IN_OFFLINE_MODE, "state")
        ' The second argument is passed as an empty string.
        pShowErrorDialog(varErrors, "")
        ' The collection is emptied after the dialog call returns.
        varErrors.Clear()
    End Sub

End Module
