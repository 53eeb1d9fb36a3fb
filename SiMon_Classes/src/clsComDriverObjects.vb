' Defines status and type enums for a message driver, plus two plain data records. clsCom_Devices
' describes one target device, and clsCom_Interface holds one message with its type, state,
' subtype, caller, object and five text fields. No behaviour is defined here; the records only
' carry values typed by the enums in clsComServer.
Option Explicit On
Option Strict On

Public Class clsComServer

    ''' <summary>
    ''' No member has the value 0, so a freshly created clsCom_Devices has a DEV_ENABLED value that
    ''' matches neither named state.
    ''' </summary>
    Public Enum DEV_ENABLED 'Pflegt der Treiber, common nicht beschreiben!
        DEV_ONLINE = 1 'Treiber ist dran
        DEV_OFFLINE = 2 'Treiber Problem - Beim Treiberstart auf = setzen
    End Enum

    Public Enum MSGSTATE
        ''' <summary>
        ''' As the zero member, WAITING is the state a new clsCom_Interface has before Msg_STATE is
        ''' set.
        ''' </summary>
        MSGSTATE_WAITING = 0
        MSGSTATE_RETRY = 1 'zB nicht erreichbar - versuch das weiter
        MSGSTATE_PROCESSING = 2 'wird verarbeitet
        MSGSTATE_ERROR = 3 'nicht mehr versuchen
        MSGSTATE_ACK = 4
        MSGSTATE_IGNORED = 5
        MSGSTATE_CLEARED = 6
    End Enum

    Public Enum MSGSUBTYPE
        MSGTYPE_ERROR_REPORT = 0
        MSGTYPE_ERROR_CLEARED = 1
        MSGTYPE_ERROR_ALLCLEARED = 2
    End Enum
    Public Enum MSGTYPE
        MSGTYPE_UNKNOWN = 0
        MSGTYPE_ERROR = 1
        MSGTYPE_STATISTIC = 2
        MSGTYPE_USERMESSAGE = 3
        MSGTYPE_ALIVE = 4
    End Enum

End Class

Public Class clsCom_Devices

    Public Property NAME As String
    Public Property COM_TYPE As Long
    ''' <summary>
    ''' The property has the same name as the enum, so its type must be written out as
    ''' clsComServer.DEV_ENABLED.
    ''' </summary>
    Public Property DEV_ENABLED As clsComServer.DEV_ENABLED
    Public Property CALLNR As String
    Public Property EMAIL As String
    Public Property USAGE As Long
    Public Property REPORT_ERR_CLEARED As Long

End Class

Public Class clsCom_Interface


    Public Property Error_ID As Long
    Public Property Error_NR As Long
    Public Property Msg_TYPE As clsComServer.MSGTYPE
    Public Property Msg_CALLER As String
    Public Property Msg_STATE As clsComServer.MSGSTATE
    Public Property Msg_SUBTYPE As clsComServer.MSGSUBTYPE
    Public Property Msg_OBJECT As String
    Public Property Text1 As String
    Public Property Text2 As String
    Public Property Text3 As String
    Public Property Text4 As String
    Public Property Text5 As String
    Public Property TOGGLE As Long

End Class
