' Holds one named piece of XAML markup (bXAML) with a label (bez), plus runtime-only members that
' are kept out of XML and Newtonsoft JSON output. Most setters raise PropertyChanged with no
' property name, which INotifyPropertyChanged consumers read as every property having changed;
' only HasUnsavedChanges names itself. Replacing the markup drops the object held in myObjectBAML,
' so it has to be built again from the new text. The IDevOpsChangeable members use sName as the
' identifier.
Imports System.ComponentModel
Imports System.Text.Json.Serialization
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports OneOf
Imports OneOf.Types

Public Class clsSchemaXAML
    Implements INotifyPropertyChanged
    Implements ISavable
    Implements IDevOpsChangeable(Of clsSchemaXAML)

    Private Sub NotifyPropertyChanged(Optional info As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsSchemaXAML).GetIdentifier
        Return sName
    End Function

    ''' <summary>
    ''' Renames the entry from the first value and ignores any others; a null or empty call changes
    ''' nothing. The label follows the rename only while it still equals the old name: with sName
    ''' "A" and bez "A", SetIdentifier("B") leaves both as "B", whereas a bez of "Chart" stays
    ''' "Chart".
    ''' </summary>
    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsSchemaXAML).SetIdentifier
        If identifierValues Is Nothing OrElse identifierValues.Length = 0 Then Return

        Dim OldName = sName
        sName = identifierValues(0)

        If String.Equals(bez, OldName) Then
            bez = sName
        End If
    End Sub

    Public Function ShallowEquals(other As clsSchemaXAML) As OneOf.OneOf(Of [True], UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsSchemaXAML).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsSchemaXAML).GetDevOpsSaveType
        Return DevOpsSaveType.XAML
    End Function

    Public Property sName As String
        Get
            Return m_sName
        End Get
        Set(value As String)
            m_sName = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_sName As String

    <ShallowEqualProperty(True, True)>
    Public Property bXAML As String
        Get
            Return m_bXAML
        End Get
        Set(value As String)
            m_bXAML = value
            ' Clearing the built object here means no holder of this entry can go on using an
            ' object made from the old markup.
            myObjectBAML = Nothing
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_bXAML As String = ""

    <ShallowEqualProperty(True, False)>
    Public Property bez As String
        Get
            Return m_bez
        End Get
        Set(value As String)
            m_bez = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private m_bez As String = ""

    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public myObjectBAML As Object                            'das ist das eigentliche Objekt, das aber als Ressource eingebunden wird

    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public myCachedXAML As String

    ''' <summary>
    ''' Helper-Parameter für das Laden aus bXAML bzw. aus eigener Datei... Bekommt - wenn er aus der DB geladen wird - den Wert der ID-Nummer (immer positiv)...
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _isStatic As Integer
    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public Property isStatic As Integer
        Get
            Return _isStatic
        End Get
        Set(value As Integer)
            _isStatic = value
        End Set
    End Property

    Private _HasUnsavedChanges As Boolean
    <XmlIgnore()>
    <Newtonsoft.Json.JsonIgnore()>
    Public Property HasUnsavedChanges As Boolean Implements ISavable.HasUnsavedChanges
        Get
            Return _HasUnsavedChanges
        End Get
        Set(value As Boolean)
            _HasUnsavedChanges = value
            NotifyPropertyChanged(NameOf(HasUnsavedChanges))
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every field as it is, so the clone shares the myObjectBAML reference
    ''' and also the PropertyChanged subscriber list of the original.
    ''' </summary>
    Public Function Clone() As clsSchemaXAML
        Return DirectCast(Me.MemberwiseClone(), clsSchemaXAML)
    End Function

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class
