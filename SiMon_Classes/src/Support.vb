Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading

''' <summary>
''' What each import step gets: the folder, the decrypter (Nothing for plain files) and the context
''' new entries are added on.
''' </summary>
Public Class clsImportSettings
    Public Property Path As String
    Public Property Encrypter As CryptWithSalt
    Public Property ThreadContext As SynchronizationContext

    Public Sub New(path As String, encrypter As CryptWithSalt, threadContext As SynchronizationContext)
        Me.Path = path
        Me.Encrypter = encrypter
        Me.ThreadContext = threadContext
    End Sub
End Class

''' <summary>
''' A message with its time (now when none is given) and priority.
''' </summary>
Public Class clsDateString
    Public Property Message As String
    Public Property Timestamp As DateTime
    Public Property Priority As MessagePriority

    Public Sub New(message As String, Optional timestamp As DateTime? = Nothing, Optional priority As MessagePriority = MessagePriority.Default)
        Me.Message = message
        Me.Timestamp = If(timestamp, DateTime.Now)
        Me.Priority = priority
    End Sub
End Class

''' <summary>
''' Describes a cache function scripts can call (listed by clsCacheBase.DBWGetAllDBWInfos).
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class DBWFunctionAttribute
    Inherits Attribute

    Public ReadOnly Property Name As String
    Public Property Description As String
    Public Property CodeSample As String
    Public Property Type As DBWFunctionType

    Public Sub New(name As String)
        Me.Name = name
    End Sub
End Class

''' <summary>
''' Marks a property that copying one data point onto another by reflection leaves alone.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class SkipValueCopyDuringReflectionAttribute
    Inherits Attribute

    Public ReadOnly Property Skip As Boolean

    Public Sub New(skip As Boolean)
        Me.Skip = skip
    End Sub
End Class

Public Module SkipValueCopyDuringReflectionAttributeExtensions
    Public Function ShouldSkipDuringReflection(propInfo As PropertyInfo) As Boolean
        Dim attribute As SkipValueCopyDuringReflectionAttribute = propInfo.GetCustomAttribute(Of SkipValueCopyDuringReflectionAttribute)()
        Return attribute IsNot Nothing AndAlso attribute.Skip
    End Function
End Module

''' <summary>
''' PropertyChanging with the value about to be set.
''' </summary>
Public Class PropertyChangingWithValueEventArgs
    Inherits PropertyChangingEventArgs

    Public ReadOnly Property Value As Object

    Public Sub New(propertyName As String, value As Object)
        MyBase.New(propertyName)
        Me.Value = value
    End Sub
End Class

Public Class clsObservableConcurrentDictionary(Of TKey, TValue)
    Inherits ConcurrentDictionary(Of TKey, TValue)
End Class

''' <summary>
''' The written forms of each compare operator in a version tag; the first is the one shown.
''' </summary>
Public Module VersionCompareOperatorStringExtension
    Private ReadOnly _OperatorStrings As New Dictionary(Of VersionCompareOperator, String()) From {
        {VersionCompareOperator.Equal, {"==", "="}},
        {VersionCompareOperator.NotEqual, {"!=", "!"}},
        {VersionCompareOperator.Greater, {">"}},
        {VersionCompareOperator.GreaterOrEqual, {">="}},
        {VersionCompareOperator.Less, {"<"}},
        {VersionCompareOperator.LessOrEqual, {"<="}}
    }

    Public Function GetVersionOperator(op As VersionCompareOperator) As String()
        Return _OperatorStrings(op)
    End Function

    ''' <summary>
    ''' Nothing when the text is no known operator.
    ''' </summary>
    Public Function GetVersionCompareOperator(text As String) As VersionCompareOperator?
        For Each pair In _OperatorStrings
            If pair.Value.Contains(text) Then Return pair.Key
        Next
        Return Nothing
    End Function
End Module

''' <summary>
''' Compares versions on their first significantParts parts (major, minor, build, revision); a
''' missing part counts as 0.
''' </summary>
Public Module VersionExtensions
    Private Function CompareParts(v1 As Version, v2 As Version, significantParts As Integer) As Integer
        Dim parts1 As Integer() = {v1.Major, v1.Minor, Math.Max(v1.Build, 0), Math.Max(v1.Revision, 0)}
        Dim parts2 As Integer() = {v2.Major, v2.Minor, Math.Max(v2.Build, 0), Math.Max(v2.Revision, 0)}
        For i As Integer = 0 To Math.Min(significantParts, 4) - 1
            If parts1(i) <> parts2(i) Then Return parts1(i).CompareTo(parts2(i))
        Next
        Return 0
    End Function

    <Extension>
    Public Function IsEqualTo(v1 As Version, v2 As Version, significantParts As Integer) As Boolean
        Return CompareParts(v1, v2, significantParts) = 0
    End Function

    <Extension>
    Public Function IsNotEqualTo(v1 As Version, v2 As Version, significantParts As Integer) As Boolean
        Return CompareParts(v1, v2, significantParts) <> 0
    End Function

    <Extension>
    Public Function IsGreaterThan(v1 As Version, v2 As Version, significantParts As Integer) As Boolean
        Return CompareParts(v1, v2, significantParts) > 0
    End Function

    <Extension>
    Public Function IsGreaterOrEqualThan(v1 As Version, v2 As Version, significantParts As Integer) As Boolean
        Return CompareParts(v1, v2, significantParts) >= 0
    End Function

    <Extension>
    Public Function IsLessThan(v1 As Version, v2 As Version, significantParts As Integer) As Boolean
        Return CompareParts(v1, v2, significantParts) < 0
    End Function

    <Extension>
    Public Function IsLessOrEqualThan(v1 As Version, v2 As Version, significantParts As Integer) As Boolean
        Return CompareParts(v1, v2, significantParts) <= 0
    End Function
End Module

Partial Public MustInherit Class XamlReplacer
    ''' <summary>
    ''' Resolves simonInclude tags; the last step of ReplaceAll.
    ''' </summary>
    Protected MustOverride Function ReplaceIncludes(inputS As String, maybeStatic As Integer, Optional replaceTagArray() As String = Nothing) As ReplaceResult
End Class

''' <summary>
''' A module connected to the host over a websocket, found by its id or its name.
''' </summary>
Public Class ModuleConnectionData
    Public Property ID As Guid
    Public Property ModuleName As String
End Class
