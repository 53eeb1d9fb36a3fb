Imports System.Security.Cryptography
Imports System.Text
Imports SQLite

''' <summary>
''' A stored login of the viewer: a user (or group) on a host, reached directly or through the router.
''' Two profiles are equal when login name, host and type match.
''' </summary>
Public Class clsUserProfile
    <PrimaryKey>
    <AutoIncrement>
    Public Property ID As Integer
    Public Property LoginName As String = ""
    Public Property DisplayName As String = ""
    Public Property GroupName As String = ""
    Public Property Port As Integer = 80
    Public Property ProfileType As UserProfileType
    Public Property HostIdentifier As String = ""

    ''' <summary>
    ''' An empty displayName becomes "login@host". A group profile stays a group; any other is remote
    ''' (through the router) when isRemote is set.
    ''' </summary>
    Public Shared Function CreateUser(loginName As String, hostIdentifier As String, isGroup As Boolean, displayName As String, groupName As String, isRemote As Boolean) As clsUserProfile
        Dim profile As New clsUserProfile With {
            .LoginName = loginName,
            .HostIdentifier = hostIdentifier,
            .DisplayName = If(String.IsNullOrEmpty(displayName), $"{loginName}@{hostIdentifier}", displayName),
            .GroupName = groupName,
            .ProfileType = If(isGroup, UserProfileType.Group, If(isRemote, UserProfileType.remoteHost, UserProfileType.User))
        }
        Return profile
    End Function

    ''' <summary>
    ''' Stable key of login and host (the key stored passwords were first kept under).
    ''' </summary>
    Public Function GetSimpleHash() As String
        Return GetSha256($"{LoginName}@{HostIdentifier}")
    End Function

    ''' <summary>
    ''' Stable key of login, host, port and type.
    ''' </summary>
    Public Function GetAdvancedHash() As String
        Return GetSha256($"{LoginName}@{HostIdentifier}:{Port}/{CInt(ProfileType)}")
    End Function

    Private Shared Function GetSha256(text As String) As String
        Return Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes(text)))
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As clsUserProfile = TryCast(obj, clsUserProfile)
        Return other IsNot Nothing AndAlso String.Equals(LoginName, other.LoginName) AndAlso
            String.Equals(HostIdentifier, other.HostIdentifier) AndAlso ProfileType = other.ProfileType
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return HashCode.Combine(LoginName, HostIdentifier, ProfileType)
    End Function
End Class

''' <summary>
''' A named group of profiles. Profiles is filled from the mappings, not stored in the bag's row.
''' </summary>
Public Class clsUserProfileBag
    <PrimaryKey>
    <AutoIncrement>
    Public Property ID As Integer
    Public Property BagName As String = ""
    <Ignore>
    Public Property Profiles As New List(Of clsUserProfile)
    <Ignore>
    Public Property IsDisplayBagOnly As Boolean
End Class

Public Class clsUserProfileBagMapping
    <PrimaryKey>
    <AutoIncrement>
    Public Property ID As Integer
    Public Property ProfileID As Integer
    Public Property BagID As Integer
End Class

Public Class clsUserProfileContainer
    Public ReadOnly Property ProfileBags As List(Of clsUserProfileBag)
    Public ReadOnly Property Profiles As List(Of clsUserProfile)
    Public ReadOnly Property ProfilesWithoutBag As List(Of clsUserProfile)

    Public Sub New(profileBags As IEnumerable(Of clsUserProfileBag), profiles As IEnumerable(Of clsUserProfile), profilesWithoutBag As IEnumerable(Of clsUserProfile))
        _ProfileBags = If(profileBags, Enumerable.Empty(Of clsUserProfileBag)).ToList()
        _Profiles = If(profiles, Enumerable.Empty(Of clsUserProfile)).ToList()
        _ProfilesWithoutBag = If(profilesWithoutBag, Enumerable.Empty(Of clsUserProfile)).ToList()
    End Sub
End Class

Public Class clsStringIntegerKeyVal
    <PrimaryKey>
    <AutoIncrement>
    Public Property ID As Integer
    Public Property Key As String
    Public Property Value As Integer
End Class

Public Class clsStringStringKeyVal
    <PrimaryKey>
    <AutoIncrement>
    Public Property ID As Integer
    Public Property Key As String
    Public Property Value As String
End Class

Public Class clsStringBoolKeyVal
    <PrimaryKey>
    <AutoIncrement>
    Public Property ID As Integer
    Public Property Key As String
    Public Property Value As Boolean
End Class
