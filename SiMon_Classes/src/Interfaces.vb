Imports OneOf
Imports OneOf.Types

''' <summary>
''' An item the DevOps tools can identify, rename and save.
''' </summary>
Public Interface IDevOpsChangeable
    Function GetIdentifier() As String
    Sub SetIdentifier(ParamArray identifierValues() As String)
    Function GetDevOpsSaveType() As DevOpsSaveType
End Interface

''' <summary>
''' Joins identification and saving with a shallow comparison against another item of type T.
''' </summary>
Public Interface IDevOpsChangeable(Of T)
    Inherits IDevOpsChangeable, IShallowEquatable(Of T)
End Interface

Public Interface IShallowEquatable(Of T)
    ''' <summary>
    ''' The result holds exactly one case, True or an UnequalPropertyValueInfo, so a caller must
    ''' match on which case is set rather than test a Boolean.
    ''' </summary>
    Function ShallowEquals(other As T) As OneOf(Of [True], UnequalPropertyValueInfo)
End Interface

''' <summary>
''' Marks the configurations of input/output drivers.
''' </summary>
Public Interface IInputOutput
End Interface

Public Interface ISavable
    Property HasUnsavedChanges As Boolean
End Interface

Public Interface ILogger
    Sub LogDebug(msg As String)
    Sub LogError(ex As Exception)
    Sub LogInfo(msg As String)
End Interface

Public Interface IParamName
    ''' <summary>
    ''' Both macro classes answer by reflection on paramNameNN, formatting the index to two digits:
    ''' 3 reads paramName03, while an index with no such property, such as 0 or 11, gives Nothing.
    ''' </summary>
    Function GetParamValue(index As Integer) As String
End Interface

Public Interface IMacroTriggerParserService
    Function HasTriggers(item As clsMacro) As Boolean
    Function HasTriggers(item As clsMacroVorlage) As Boolean
    Function GetTriggers(item As clsMacro) As List(Of String)
    Function GetTriggers(item As clsMacroVorlage) As List(Of String)
    Function GetTriggers(itemName As String, macroType As ManualMacroInvokeType) As List(Of String)
End Interface

Public Interface IWhitespaceNormaliseService
    Function HasNewLineCharactersToNormalise(input As String) As Boolean
    Function NormaliseNewLineCharacters(input As String) As String
End Interface

Public Interface IIniFileService
    ''' <summary>
    ''' Success is the Boolean result, and the parsed content comes back through the ByRef output.
    ''' </summary>
    Function ReadIniFile(filepath As String, ByRef output As clsIniOutput) As Boolean
    Function ReadDefaultIniFile(ByRef output As clsIniOutput) As Boolean
End Interface

Public Interface IXamlReplacer
    Function ReplaceUserTag(schemaString As String) As String
End Interface
