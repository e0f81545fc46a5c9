Option Strict Off
Option Explicit On

Imports NEOc.My
Imports LogLibrary
Imports System.ComponentModel
Imports System.Threading
Imports System.Collections.Generic
Imports System.IO
Imports NEOc.clsNEO.NEOPackType
Imports NEOc.Form_Main
Imports System.Xml.Serialization
Imports NEOc.clsNEO
Imports NEOc.enums
Imports System.Timers
Imports System.Reflection
Imports Core.Core.Exceptions
Imports FireBaseClient
Imports MELDAREL.eCloud.L4ToGrpc

Partial Module mdlMain
#Region "Constants"
    'Controls if the welcome form is displayed at application startup
    'Constants used to give the beta version of NEOC a different naming

    'Constants used for Timers

    'Language Constants

    'Date Format Constants

    '*********************************************
    '*** NEO COMMUNICATION CONTANTS DEFINITION ***
    '*********************************************

    'Special IDs Definition constants

    'Constans EQ controls
    Public Const CH_EQ_COEF_MAX As Double = 16
    ''' <summary>
    ''' The minimum is derived from the maximum, giving a range of -16 to 16. Changing
    ''' CH_EQ_COEF_MAX moves both ends.
    ''' </summary>
    Public Const CH_EQ_COEF_MIN As Double = -CH_EQ_COEF_MAX

    'Constants EM and AL Msg Type description

    'Constants PRINT PRIORITY defines

    'Constant defines used for global settings and limitations in Event Manager

    'Constant defines, defines the maximum lengths of some EMCC audio record objects description fields

#End Region

#Region "Public Methods"

#Region "Combo Box Options"
    'VIAS Interna Commands

    'NEO COMMUNICATION CONSTANTS DEFINITION
    ''' <summary>
    ''' Both limits are declared without an As clause, so the fields are Object holding a boxed
    ''' UShort, and any arithmetic or comparison on them is late-bound. They are variables, not
    ''' constants, so any code can overwrite them.
    ''' </summary>
    Public ZALROVIO_TOTAL_DIRS = CType(32US, UShort)
    Public ZALROVIO_TOTAL_BUTTONS = CType(64US, UShort)

    'NEO COMMUNICATION CONSTANTS DEFINITION
#End Region

    'NEO Project Info.

    'NEO RECENT Projects

    'Lists to the other NEOs descriptions

    'Timers added event  in the NEO list view
    'Timers added preset in the NEO list view
    'Timers added zones  in the NEO list view
    'Timers added zone places in the zone view list
    'Timers added asci devs in the NEO PA-ZALROVIO list view
    'Mutex to be used when reading the PA Mic data

    'Timers added to NEO list view

    'TIMER NEO Date and Time
    'Timer Check online devices
    ' Timer that allows to count the time since last access to the discovered devices.

    'TIMER NEO Check file transfer status
    'TIMER NEO Check firmware update status
    'Mutex to be used when reading the NEO file transfer information
    'Mutex to be used when reading equipment data information

    'L4ToGrpc client to connect to the GRPC server
    'External flag to set when WinL4CloudPublisher.exe is running
    'Cloud mode NEOC ID

    'Flag to set when the NEO is connected with the Cloud via WinL4CloudPublisher.exe

    'Flag to set when the Cloud connection with the NEO has been established over Firebase

    'Flag to set when the Cloud connection with the NEO has been lost over Firebase

    'Flag to cancel cloud connection with the NEO

    'EvacCloud API V2.0

    'Last firebase user UID connected via LAN

    'ECI Cloud Parent Name (Firebase / Last Will and Testament / Presence ... )

    'ECI Cloud Core Parent Name (Firebase / Last Will and Testament / Presence ... )

    'Real name of the logged in cloud user

    'Flag to set when NEO data retrieval & update have ended

#End Region

End Module
