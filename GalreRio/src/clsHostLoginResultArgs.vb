' Carries the outcome of a host login request, and the constructor used decides which kind it is:
' a failure with a main and a detail reason, or a success with the socket, startup schema and user
' XAML tag.
Imports SiMon_Classes

Public Class clsHostLoginResultArgs

    Public ReadOnly Property WasSuccessful As Boolean = False
    Public ReadOnly Property ResultingSocket As IWebsocket
    Public ReadOnly Property UnsuccessfulReason As UnsuccessfulHostRequestReason
    Public ReadOnly Property UnsuccessfulDetailReason As UnsuccessfulHostRequestReason
    Public ReadOnly Property StartupSchema As String = ""
    Public ReadOnly Property UserXamlTag As String = ""
    ''' <summary>
    ''' On failure WasSuccessful stays False and ResultingSocket stays Nothing, and the detail
    ''' reason falls back to Unknown.
    ''' </summary>
    Public Sub New(unsuccessfulReason As UnsuccessfulHostRequestReason, Optional unsuccessfulDetailReason As UnsuccessfulHostRequestReason = UnsuccessfulHostRequestReason.Unknown)
        Me.UnsuccessfulReason = unsuccessfulReason
        Me.UnsuccessfulDetailReason = unsuccessfulDetailReason
    End Sub
    ''' <summary>
    ''' Writes the backing fields because the properties are read-only; schema and tag default to
    ''' empty strings.
    ''' </summary>
    Public Sub New(socket As IWebsocket, Optional startupschema As String = "", Optional userxamltag As String = "")
        _WasSuccessful = True
        _ResultingSocket = socket
        _StartupSchema = startupschema
        _UserXamlTag = userxamltag
    End Sub



End Class
