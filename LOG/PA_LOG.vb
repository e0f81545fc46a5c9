<Serializable>
Public Structure LogRecord

    ' Central date and time of fault/warning
    Public fecha As DateTime

    ' True if fault/warning is active
    Public active As Boolean

    ' Fault/warning code
    Public code As UInt16

    ' Input/output index
    Public index As UInt16

    ' Fault/warning text description
    Public text As String

    ' Fault/warning color
    Public color As Integer

    ' Device
    Public device As String

    ' Device net address
    Public netAddress As String

End Structure


''' <summary>
''' Saved JSON holds these numbers, so changing a value breaks reading existing log files.
''' </summary>
Public Enum LogType As Integer
    ''' <summary>
    ''' A new JsonLogFile starts at 0, which is LOG_TYPE_EMG, not this value, so set logType
    ''' explicitly.
    ''' </summary>
    LOG_TYPE_UNKNOWN = -1
    LOG_TYPE_EMG = 0
    LOG_TYPE_FLT = 1
    LOG_TYPE_DIS = 2
    LOG_TYPE_ERR = 3
    LOG_TYPE_FLT_BCK = 4
    LOG_TYPE_PA = 5
End Enum

<Serializable>
Public Structure JsonLogFile
    ' Total number of days
    Public numberOfDays As Integer

    ' Log data array
    Public data() As LogRecord

    ' Date
    Public fecha As DateTime

    ' Device
    Public device As String

    ' Device net address
    Public netAddress As String

    ' LOG type
    Public logType As LogType

    ' LOG description
    Public description As String

    ' ID
    Public id As Integer

End Structure
