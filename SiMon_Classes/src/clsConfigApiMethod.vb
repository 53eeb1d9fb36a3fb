' Holds one stored REST API method definition: its name, return type, body, an active flag and a
' minimum and maximum version. Like the class record, it is identified by its numeric ID as text
' and compared through ShallowCompareHelper on the attribute-marked fields. It reports
' REST_API_Methods as its save type, so each kind of record is stored separately.
' HasUnsavedChanges is kept out of XML.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Public Class clsConfigApiMethod
    Implements ISavable
    Implements IDevOpsChangeable(Of clsConfigApiMethod)
    Implements IInputOutput

    Public Property ID As Long
    <ShallowEqualProperty(True, False)>
    Public Property MethodName As String
    <ShallowEqualProperty(True, False)>
    Public Property ReturnValueType As String
    <ShallowEqualProperty(True, False)>
    Public Property MethodBody As String
    ''' <summary>
    ''' Stored as an Integer rather than a Boolean.
    ''' </summary>
    <ShallowEqualProperty(True, False)>
    Public Property IsActive As Integer
    <ShallowEqualProperty(True, False)>
    Public Property MinVersion As Integer
    <ShallowEqualProperty(True, False)>
    Public Property MaxVersion As Integer

    <XmlIgnore> Property HasUnsavedChanges As Boolean Implements ISavable.HasUnsavedChanges

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsConfigApiMethod).GetIdentifier
        ' The ID alone identifies the method; calling SetIdentifier has no effect because its body
        ' is empty.
        Return ID.ToString()
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsConfigApiMethod).SetIdentifier

    End Sub

    Public Function ShallowEquals(other As clsConfigApiMethod) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigApiMethod).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsConfigApiMethod).GetDevOpsSaveType
        Return DevOpsSaveType.REST_API_Methods
    End Function
End Class
