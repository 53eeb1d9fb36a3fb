Imports System.Xml.Serialization

''' <summary>
''' A rule: when the trigger data point (T...) meets the condition, the target (F...) is set.
''' </summary>
Public Class clsRegel
    Public Property ID As Integer
    Public Property sName As String
    Public Property IstAktiv As Integer
    Public Property TriggerAlways As Integer
    Public Property TTargetDataKonfig As String
    Public Property TTyp As Integer
    Public Property TValue As String
    Public Property BOperator As String
    Public Property FTargetDataKonfig As String
    Public Property FTyp As Integer
    Public Property FValue As String
    Public Property RegelDetails As String
    Public Property RegelErg As String
End Class

''' <summary>
''' A notification with up to five texts, its type and its target.
''' </summary>
Public Class clsMeldung
    Public Property ID As Integer
    Public Property sName As String
    Public Property Text1 As String
    Public Property Text2 As String
    Public Property Text3 As String
    Public Property Text4 As String
    Public Property Text5 As String
    Public Property Typ As Integer
    Public Property Ziel As String
End Class

''' <summary>
''' A mail account. PwIsCrypted tells whether Passwort holds the encrypted form.
''' </summary>
Public Class clsMail
    Public Property ID As Integer
    Public Property sName As String
    Public Property Server As String
    Public Property Port As Integer
    Public Property SSL As Boolean
    Public Property Username As String
    Public Property Passwort As String
    Public Property PwIsCrypted As Boolean
End Class

''' <summary>
''' A data point read from or written to a CMI over UDP.
''' </summary>
Public Class clsConfigUDPCMI
    Public Property ID As Integer
    Public Property refSName As String
    Public Property IP As String
    Public Property Port As Integer
End Class

Public Class clsConfigSNMPManager
    Public Property ID As Integer
    Public Property sName As String
    Public Property IP As String
    Public Property Port As Integer
    Public Property Community As String
    Public Property Aktiv As Integer
End Class

''' <summary>
''' One address read within a read main config; Parent is restored after loading.
''' </summary>
Public Class clsConfigS7ReadSubConfig
    <XmlIgnore>
    Public Property Parent As clsConfigS7ReadMainConfig
    Public Property refDKsName As String
    Public Property Position As Integer
    Public Property BitPosition As Integer
    Public Property Typ As S7Types
    Public Property istAktiv As Integer
End Class

Public Class clsLastgang
    Public Enum CalculationMode
        SevenDays24HoursPerWeek
        Workdays
    End Enum
End Class
