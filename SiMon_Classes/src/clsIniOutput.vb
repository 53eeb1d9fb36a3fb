Option Strict Off
Option Explicit On

Imports System.Security
Imports Newtonsoft.Json

''' <summary>
''' A message for the ini module
''' </summary>
<Serializable()>
Public Class clsIniOutput
    ''' <summary>
    ''' Global ini information after conversion
    ''' </summary>
    ''' <returns></returns>
    <IniOutputDataHolder>
    Public Property [GLOBAL] As New clsIniOutputData

    ''' <summary>
    ''' Crypt pw
    ''' </summary>
    ''' <returns></returns>
    <JsonIgnore>
    Public Property CryptPW As SecureString = SecureStrings.ConvertToSecureString("CHANGE_ME_CRYPT_PASSWORD")

    ''' <summary>
    ''' Ini file version differs from current app version.
    ''' </summary>
    <JsonIgnore>
    Public Property IgnoreVersionMismatch As Boolean

    ''' <summary>
    ''' The path of the file which resulted in this "ini".
    ''' Null, if not from file.
    ''' </summary>
    <JsonIgnore>
    Public Property OriginFilePath As String

    ''' <summary>
    ''' The origin type of this ini file.
    ''' </summary>
    <JsonIgnore>
    Public Property OriginType As IniFileOrigin


    ''' <summary>
    ''' Leaves GLOBAL as an empty data object, so IsValidInit returns False instead of throwing.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(data As clsIniOutputData)
        [GLOBAL] = data
    End Sub

    ''' <summary>
    ''' Requires server, name, user and password for both the C and H sets, plus a known DBType. The
    ''' D set, DBSubType, Crypt and LoggingDirectory are optional, and a whitespace-only value
    ''' counts as missing.
    ''' </summary>
    Public Function IsValidInit() As Boolean
        Dim valid As Boolean = False

        Try
            If String.IsNullOrWhiteSpace([GLOBAL].DBServerC) OrElse String.IsNullOrWhiteSpace([GLOBAL].DBNameC) OrElse
                String.IsNullOrWhiteSpace([GLOBAL].DBUserC) OrElse String.IsNullOrWhiteSpace([GLOBAL].DBPassC) OrElse
                String.IsNullOrWhiteSpace([GLOBAL].DBServerH) OrElse String.IsNullOrWhiteSpace([GLOBAL].DBNameH) OrElse
                String.IsNullOrWhiteSpace([GLOBAL].DBUserH) OrElse String.IsNullOrWhiteSpace([GLOBAL].DBPassH) OrElse
                [GLOBAL].DBType = enumDBType.unknown Then
                Return False
            End If

            valid = True

        Catch ex As Exception
            ' Reached when GLOBAL is Nothing. The error is logged and the settings are reported as
            ' invalid.
            LogError(ex, True)
            valid = False
        End Try

        Return valid
    End Function

End Class
