' Holds the host's startup options as one SQLite row, keyed by an auto-incremented ID that JSON
' and XML serialization skip. PrintSettings attributes steer GetPrintableString: properties marked
' True are left out, and GlobalDebugMode prints under the label Debug.
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports SQLite

''' <summary>
''' Represents all the settings which can be defined in the ARGS.ini
''' </summary>
Public Class HostStartupSettings

    <PrimaryKey>
    <AutoIncrement>
    <JsonIgnore>
    <XmlIgnore>
    <PrintSettings(True)>
    Public Property ID As Integer
    <PrintSettings(False, PrintExpression:="Debug")>
    Public Property GlobalDebugMode As Long
    Public Property WebIP As String = String.Empty
    Public Property WebPort As String = String.Empty
    Public Property BindingIPs As String = String.Empty
    Public Property DBCleaner As String = String.Empty
    <PrintSettings(True)>
    Public Property LocalIni As Boolean
    Public Property Silent As Boolean
    Public Property NoHistory As Boolean
    Public Property CallVS As Boolean
    Public Property IgnoreDBMismatch As Boolean
    <PrintSettings(True)>
    Public Property EnableLoggingCallbacks As Boolean

End Class
