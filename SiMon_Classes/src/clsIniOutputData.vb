''' <summary>
''' Holds the flat settings read from either file format: the database type and subtype, three sets
''' of server, name, user and password labelled C, H and D, the Crypt value and a logging directory.
''' Only the three password properties carry IniOutput(True), which IniJSONParser checks before
''' decrypting a value in place; Crypt is decrypted separately into CryptPW.
''' </summary>
Public Class clsIniOutputData

    <IniOutputAttribute(False)>
    Public Property DBType As enumDBType

    <IniOutputAttribute(False)>
    Public Property DBSubType As String

    <IniOutputAttribute(False)>
    Public Property Crypt As String

    <IniOutputAttribute(False)>
    Public Property DBServerC As String

    <IniOutputAttribute(False)>
    Public Property DBServerH As String

    <IniOutputAttribute(False)>
    Public Property DBServerD As String

    <IniOutputAttribute(False)>
    Public Property DBNameC As String

    <IniOutputAttribute(False)>
    Public Property DBNameH As String

    <IniOutputAttribute(False)>
    Public Property DBNameD As String

    <IniOutputAttribute(False)>
    Public Property DBUserH As String

    <IniOutputAttribute(False)>
    Public Property DBUserC As String

    <IniOutputAttribute(False)>
    Public Property DBUserD As String

    <IniOutputAttribute(True)>
    Public Property DBPassH As String

    <IniOutputAttribute(True)>
    Public Property DBPassC As String

    <IniOutputAttribute(True)>
    Public Property DBPassD As String

    <IniOutputAttribute(False)>
    Public Property LoggingDirectory As String


End Class
