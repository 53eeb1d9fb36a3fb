' Represents a user account with name, rights and a password kept as a hash. SetPassword(String)
' hashes the text through CryptPasswort with a fresh salt from SiMonUserCrypt.GenerateSalt, then
' stores the hash bytes in PasswortHash and a space-joined text of them in Passwort.
' SetPassword(Byte()) stores given hash bytes without hashing. The shared Basic values supply the
' salt length, hash length and iteration count. The role checks derive from rightConfigView alone,
' and GetIdentifier and SetIdentifier use Benutzername.
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports OneOf
Imports OneOf.Types
Imports System.Text.Json.Serialization

Public Class clsUser
    Implements INotifyPropertyChanged
    Implements IDevOpsChangeable(Of clsUser)
    Implements ISavable

    ''' <summary>
    ''' Changing BasicIterations affects only users created afterwards, since HashIterations copies
    ''' it at construction; BasicSaltLength and BasicHashLength are also read on every later
    ''' SetPassword call.
    ''' </summary>
    Public Shared BasicHashLength As Integer = 50
    Public Shared BasicSaltLength As Integer = 100
    Public Shared BasicIterations As Integer = 600000

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsUser).GetIdentifier
        Return Benutzername
    End Function

    ''' <summary>
    ''' The first value becomes Benutzername; further values are ignored, and a null or empty call
    ''' does nothing.
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsUser).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return

        Benutzername = identifierValues(0)
    End Sub

    Public Function ShallowEquals(other As clsUser) As OneOf.OneOf(Of [True], UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsUser).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsUser).GetDevOpsSaveType
        Return DevOpsSaveType.Users
    End Function

    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public ReadOnly Property IsSystemAdministrator As Boolean
        Get
            Return Me.rightConfigView = UserTyp._SysAdmin
        End Get
    End Property

    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public ReadOnly Property IsAdministrator As Boolean
        Get
            Return Me.rightConfigView = UserTyp._Admin
        End Get
    End Property

    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public ReadOnly Property IsAtLeastAdministrator As Boolean
        Get
            ' True exactly when rightConfigView is one of the two highest of the four UserTyp
            ' members; _User and _Konfig give False.
            Return Me.rightConfigView = UserTyp._Admin OrElse Me.rightConfigView = UserTyp._SysAdmin
        End Get
    End Property

    Public Enum UserTyp
        <Description("User")> _User
        <Description("Konfigurator")> _Konfig
        <Description("Administrator")> _Admin
        <Description("System-Administrator")> _SysAdmin
    End Enum

    Public Property ID As Long
        Get
            Return m_ID
        End Get
        Set(value As Long)
            m_ID = value
        End Set
    End Property
    Private m_ID As Long

    Public Property Benutzername As String
        Get
            Return m_Benutzername
        End Get
        Set(value As String)
            m_Benutzername = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_Benutzername As String = ""

    ''' <summary>
    ''' Assigning Passwort directly stores the text as given and leaves PasswortHash and HashSalt
    ''' unchanged; SetPassword writes the field behind it instead.
    ''' </summary>
    <ShallowEqualProperty(False, False)>
    Public Property Passwort As String ''Multi-user simultan nicht erlaubt!
        Get
            Return m_Passwort
        End Get
        Set(value As String)
            m_Passwort = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_Passwort As String = ""

    Public Property istOnline As Long
        Get
            Return m_istOnline
        End Get
        Set(value As Long)
            m_istOnline = value
        End Set
    End Property
    Private m_istOnline As Long

    <ShallowEqualProperty(True, False)>
    Public Property startupSchema As String ''Multi-user simultan nicht erlaubt!
        Get
            Return m_startupSchema
        End Get
        Set(value As String)
            m_startupSchema = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_startupSchema As String = ""

    ''' <summary>
    ''' rightConfigView and the right integers below raise no PropertyChanged, so the derived
    ''' Is*Administrator properties are not announced when the role changes either.
    ''' </summary>
    <ShallowEqualProperty(True, False)>
    Public Property rightConfigView As UserTyp
        Get
            Return m_rightConfigView
        End Get
        Set(value As UserTyp)
            m_rightConfigView = value
        End Set
    End Property
    Private m_rightConfigView As UserTyp

    <ShallowEqualProperty(True, False)>
    Public Property rightUserView As Integer
        Get
            Return m_rightUserView
        End Get
        Set(value As Integer)
            m_rightUserView = value
        End Set
    End Property
    Private m_rightUserView As Integer

    <ShallowEqualProperty(True, False)>
    Public Property rightRegelView As Integer
        Get
            Return m_rightRegelView
        End Get
        Set(value As Integer)
            m_rightRegelView = value
        End Set
    End Property
    Private m_rightRegelView As Integer

    <ShallowEqualProperty(True, False)>
    Public Property rightXAMLView As Integer
        Get
            Return m_rightXAMLView
        End Get
        Set(value As Integer)
            m_rightXAMLView = value
        End Set
    End Property
    Private m_rightXAMLView As Integer

    <ShallowEqualProperty(True, False)>
    Public Property rightDKView As Integer
        Get
            Return m_rightDKView
        End Get
        Set(value As Integer)
            m_rightDKView = value
        End Set
    End Property
    Private m_rightDKView As Integer

    <ShallowEqualProperty(True, False)>
    Public Property rightCalcView As Integer
        Get
            Return m_rightCalcView
        End Get
        Set(value As Integer)
            m_rightCalcView = value
        End Set
    End Property
    Private m_rightCalcView As Integer

    <ShallowEqualProperty(True, False)>
    Public Property UserXamlTag As String
        Get
            Return m_UserXamlTag
        End Get
        Set(value As String)
            m_UserXamlTag = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_UserXamlTag As String = ""

    ''' <summary>
    ''' Hashes the UTF-8 bytes of input with SiMonUserCrypt.GenerateHash, passing HashIterations and
    ''' the given HashLength. A new salt is written to HashSalt before hashing, so every call
    ''' changes the instance's salt, and the hash has to be stored together with it. Returns False
    ''' after logging if any step throws and True otherwise; output is meaningful only on True.
    ''' </summary>
    Public Function CryptPasswort(input As String, ByRef output As Byte(), HashLength As Integer) As Boolean
        Try
            output = System.Text.Encoding.UTF8.GetBytes(input)
            HashSalt = SiMonUserCrypt.GenerateSalt(BasicSaltLength)

            output = SiMonUserCrypt.GenerateHash(output, HashSalt, HashIterations, HashLength)

        Catch ex As Exception
            LogError(ex, True)
            Return False
        End Try

        Return True
    End Function
    Public Sub SetPassword(input As String)
        Try
            Dim outBytes As Byte() = Nothing

            ' PasswortHash and Passwort are replaced only when hashing succeeded; on failure the
            ' previous hash stays.
            If CryptPasswort(input, outBytes, clsUser.BasicHashLength) Then
                PasswortHash = outBytes


                ' Writing the backing field skips the Passwort setter, so no PropertyChanged is
                ' raised for this change.
                m_Passwort = String.Join(" ", PasswortHash)

            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores already hashed bytes as they are; HashSalt and HashIterations are left unchanged, so
    ''' they have to be the values those bytes were made with.
    ''' </summary>
    Public Sub SetPassword(input As Byte())
        Try
            PasswortHash = input

            m_Passwort = String.Join(" ", PasswortHash)

        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each new instance gets its own salt at construction, sized by BasicSaltLength as it is at
    ''' that moment; CryptPasswort replaces it on every hash.
    ''' </summary>
    Public Property HashSalt As Byte() = SiMonUserCrypt.GenerateSalt(BasicSaltLength)
    Public Property HashIterations As Integer = clsUser.BasicIterations
    Public Property PasswortHash As Byte()

    Private _HasUnsavedChanges As Boolean
    Public Property HasUnsavedChanges As Boolean Implements ISavable.HasUnsavedChanges
        Get
            Return _HasUnsavedChanges
        End Get
        Set(value As Boolean)
            _HasUnsavedChanges = value
            NotifyPropertyChanged(NameOf(HasUnsavedChanges))
        End Set
    End Property

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class
