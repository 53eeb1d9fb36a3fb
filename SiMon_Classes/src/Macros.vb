Imports Newtonsoft.Json

''' <summary>
''' A macro: script text, an optional template it instantiates, and its parameters. paramName01-10
''' name the data points the macro works on.
''' </summary>
Public Class clsMacro
    Implements IParamName

    Public Property ID As Integer
    Public Property sName As String
    Public Property MacroText As String
    Public Property refMacroVorlage As String
    Public Property IntParam01 As Integer
    Public Property IntParam02 As Integer
    Public Property IntParam03 As Integer
    Public Property IntParam04 As Integer
    Public Property IntParam05 As Integer
    Public Property IntParam06 As Integer
    Public Property IntParam07 As Integer
    Public Property IntParam08 As Integer
    Public Property IntParam09 As Integer
    Public Property IntParam10 As Integer
    Public Property NumericParam01 As Double
    Public Property NumericParam02 As Double
    Public Property NumericParam03 As Double
    Public Property NumericParam04 As Double
    Public Property NumericParam05 As Double
    Public Property NumericParam06 As Double
    Public Property NumericParam07 As Double
    Public Property NumericParam08 As Double
    Public Property NumericParam09 As Double
    Public Property NumericParam10 As Double
    Public Property paramName01 As String
    Public Property paramName02 As String
    Public Property paramName03 As String
    Public Property paramName04 As String
    Public Property paramName05 As String
    Public Property paramName06 As String
    Public Property paramName07 As String
    Public Property paramName08 As String
    Public Property paramName09 As String
    Public Property paramName10 As String
    Public Property StringParam01 As String
    Public Property StringParam02 As String
    Public Property StringParam03 As String
    Public Property StringParam04 As String
    Public Property StringParam05 As String
    Public Property StringParam06 As String
    Public Property StringParam07 As String
    Public Property StringParam08 As String
    Public Property StringParam09 As String
    Public Property StringParam10 As String
    Public Property StringParam11 As String
    Public Property StringParam12 As String
    Public Property StringParam13 As String
    Public Property StringParam14 As String
    Public Property StringParam15 As String
    Public Property StringParam16 As String
    Public Property StringParam17 As String
    Public Property StringParam18 As String
    Public Property StringParam19 As String
    Public Property StringParam20 As String
    Public Property StringParam21 As String
    Public Property StringParam22 As String
    Public Property StringParam23 As String
    Public Property StringParam24 As String
    Public Property StringParam25 As String

    ''' <summary>
    ''' The data point name in paramName01 to paramName10 (index 1 to 10), else Nothing.
    ''' </summary>
    Public Function GetParamValue(index As Integer) As String Implements IParamName.GetParamValue
        Return CStr(GetType(clsMacro).GetProperty($"paramName{index:00}")?.GetValue(Me))
    End Function
End Class

''' <summary>
''' A macro template: script text and view that macros instantiate, with ten parameter names.
''' </summary>
Public Class clsMacroVorlage
    Implements IParamName

    Public Property ID As Integer
    Public Property sName As String
    Public Property MacroText As String
    Public Property MacroXAML As String
    Public Property paramName01 As String
    Public Property paramName02 As String
    Public Property paramName03 As String
    Public Property paramName04 As String
    Public Property paramName05 As String
    Public Property paramName06 As String
    Public Property paramName07 As String
    Public Property paramName08 As String
    Public Property paramName09 As String
    Public Property paramName10 As String

    Public Function GetParamValue(index As Integer) As String Implements IParamName.GetParamValue
        Return CStr(GetType(clsMacroVorlage).GetProperty($"paramName{index:00}")?.GetValue(Me))
    End Function
End Class

''' <summary>
''' Metadata of a macro: the template it instantiates, its own trigger data points and, for each
''' placeholder of the template, the data point that replaces it.
''' </summary>
Public Class clsMacroMetaData
    Public Property MacroTemplate As String
    Public Property MacroTriggerDKs As New List(Of String)
    Public Property Replaces As New Dictionary(Of String, clsMacroReplacesMetaData)
End Class

Public Class clsMacroReplacesMetaData
    Public Property InputType As ReplacesInputOutputType
    Public Property Value As String
End Class

''' <summary>
''' Metadata of a template: its input data points. A placeholder input (PName) is filled in by each
''' macro through its Replaces; any other input names its data point in SName.
''' </summary>
Public Class clsMacroTemplateMetaData
    Public Property InputDKs As New List(Of clsMacroTemplateIOMetaData)
End Class

Public Class clsMacroTemplateIOMetaData
    Public Property SName As String
    Public Property PName As String
    Public Property IsTrigger As Boolean
    Public Property IsPlaceholder As Boolean
End Class

''' <summary>
''' Reads metadata kept in the script text as one comment line: 'MetaData: followed by JSON.
''' </summary>
Public MustInherit Class clsMetaDataParserBase(Of T As Class)
    Public Const MetaDataLineStart As String = "'MetaData:"
    Private ReadOnly _Code As String
    Private ReadOnly _IgnoreErrors As Boolean

    Protected Sub New(code As String, ignoreErrors As Boolean)
        _Code = code
        _IgnoreErrors = ignoreErrors
    End Sub

    ''' <summary>
    ''' Nothing when the text has no metadata line, or (with ignoreErrors) when its JSON is invalid.
    ''' </summary>
    Public Function GetFullMetaData() As T
        If String.IsNullOrEmpty(_Code) Then Return Nothing
        Dim line As String = _Code.Split({vbCrLf, vbLf}, StringSplitOptions.None).Select(Function(x) x.Trim()).FirstOrDefault(Function(x) x.StartsWith(MetaDataLineStart))
        If line Is Nothing Then Return Nothing
        Try
            Return JsonConvert.DeserializeObject(Of T)(line.Substring(MetaDataLineStart.Length))
        Catch ex As JsonException When _IgnoreErrors
            LogError(ex)
            Return Nothing
        End Try
    End Function

    Public Function TryGetFullMetaData(ByRef metaData As T) As Boolean
        metaData = GetFullMetaData()
        Return metaData IsNot Nothing
    End Function
End Class

Public Class clsMacroMetaDataParser
    Inherits clsMetaDataParserBase(Of clsMacroMetaData)

    Public Sub New(item As clsMacro, ignoreErrors As Boolean)
        MyBase.New(item.MacroText, ignoreErrors)
    End Sub
End Class

Public Class clsMacroTemplateMetaDataParser
    Inherits clsMetaDataParserBase(Of clsMacroTemplateMetaData)

    Public Sub New(item As clsMacroVorlage, ignoreErrors As Boolean)
        MyBase.New(item.MacroText, ignoreErrors)
    End Sub
End Class
