' Holds one stored class definition for the REST API configuration: a numeric ID, a name and the
' source body. The identifier is the ID as text, and comparison goes through ShallowCompareHelper
' on the attribute-marked ClassName and ClassBody. HasUnsavedChanges is kept out of XML.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Public Class clsConfigApiClass
    Implements ISavable
    Implements IDevOpsChangeable(Of clsConfigApiClass)
    Implements IInputOutput

    Public Property ID As Long
    <ShallowEqualProperty(True, False)>
    Public Property ClassName As String
    <ShallowEqualProperty(True, False)>
    Public Property ClassBody As String

    <XmlIgnore> Property HasUnsavedChanges As Boolean Implements ISavable.HasUnsavedChanges

    Public Function GetIdentifier() As String Implements IDevOpsChangeable(Of clsConfigApiClass).GetIdentifier
        ' ID 42 gives "42"; the empty SetIdentifier below never changes ID.
        Return ID.ToString()
    End Function

    Public Sub SetIdentifier(ParamArray identifierValues() As String) Implements IDevOpsChangeable(Of clsConfigApiClass).SetIdentifier

    End Sub

    Public Function ShallowEquals(other As clsConfigApiClass) As OneOf.OneOf(Of OneOf.Types.True, UnequalPropertyValueInfo) Implements IDevOpsChangeable(Of clsConfigApiClass).ShallowEquals
        Return ShallowCompareHelper.AreShallowEqual(Me, other)
    End Function

    Public Function GetDevOpsSaveType() As DevOpsSaveType Implements IDevOpsChangeable(Of clsConfigApiClass).GetDevOpsSaveType
        Return DevOpsSaveType.REST_API_Classes
    End Function
End Class
