''' <summary>
''' Locates and loads the SiMon settings file, either from a given path or from a default location,
''' trying the JSON format first and the key=value format second. The Read methods call the TryCheck
''' methods, which pick a file name and parser for each format and pass both to TryParseIniFile.
''' TryParseIniFile runs the parser, stamps the origin on the result and reports IsValidInit. The
''' constructor flag picks the default folder: the assembly directory, or a simon folder under the
''' common application data folder.
''' </summary>
Public Class IniFileService
    Implements IIniFileService

    Public Const StorageLocationDirectoryName = "simon"
    Public Const DefaultIniName = "simon.ini"
    Public Const DefaultJiniName = "simon.jini"

    Private ReadOnly _SearchForLocalIniFile As Boolean

    Public Sub New(Optional searchForLocalIniFile As Boolean = False)
        _SearchForLocalIniFile = searchForLocalIniFile
    End Sub

    Public Function ReadIniFile(filepath As String, ByRef output As clsIniOutput) As Boolean Implements IIniFileService.ReadIniFile
        ' Reset first so no stale object survives, though on False output may still hold the last
        ' parsed but invalid result, because TryParseIniFile assigns before it validates.
        output = Nothing
        ' A key=value file makes the JSON deserializer throw; TryParseIniFile catches and logs
        ' that, so control falls through to the regex parser on the same path.
        If TryCheckIniFile(filepath, IniType.json, output) AndAlso output IsNot Nothing Then
            Return True
        ElseIf TryCheckIniFile(filepath, IniType.ini, output) AndAlso output IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ReadDefaultIniFile(ByRef output As clsIniOutput) As Boolean Implements IIniFileService.ReadDefaultIniFile
        output = Nothing
        If TryCheckDefaultIniFile(IniType.json, output) AndAlso output IsNot Nothing Then
            Return True
        ElseIf TryCheckDefaultIniFile(IniType.ini, output) AndAlso output IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function TryCheckDefaultIniFile(checktype As IniType, ByRef result As clsIniOutput) As Boolean
        Dim parser As IniParserBase
        Dim filesearch As String

        Select Case checktype
            Case IniType.ini
                filesearch = DefaultIniName
                parser = New IniRegexParser
            Case IniType.json
                filesearch = DefaultJiniName
                parser = New IniJSONParser
            Case Else : Return False
        End Select

        Dim localFilename As String
        If _SearchForLocalIniFile Then
            ' Local mode looks next to the running assembly, for example <assembly
            ' folder>\simon.jini, and ignores the machine-wide folder entirely.
            localFilename = IO.Path.Combine(modFilePathHelper.AssemblyDirectory, filesearch)
        Else
            localFilename = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StorageLocationDirectoryName, filesearch)
        End If

        ' A missing file returns False silently, whereas a parse failure is logged by
        ' TryParseIniFile.
        If String.IsNullOrWhiteSpace(localFilename) OrElse Not IO.File.Exists(localFilename) Then Return False
        Return TryParseIniFile(localFilename, result, parser)
    End Function

    Friend Function TryCheckIniFile(filepath As String, checktype As IniType, ByRef result As clsIniOutput) As Boolean
        If Not IO.File.Exists(filepath) Then Return False

        Dim parser As IniParserBase
        Select Case checktype
            Case IniType.ini
                parser = New IniRegexParser
            Case IniType.json
                parser = New IniJSONParser
            Case Else : Return False
        End Select

        Return TryParseIniFile(filepath, result, parser)
    End Function

    Friend Function TryParseIniFile(inputPath As String, ByRef ini As clsIniOutput, ByRef parser As IniParserBase) As Boolean
        ini = Nothing

        Try
            ' The decrypt flag handed to the parser is the result of IsWindows(), so passwords
            ' stay as stored on other platforms.
            Dim onWindows As Boolean = IsWindows()
            Dim result = parser.ParseIni(inputPath, onWindows)

            result.OriginType = IniFileOrigin.File
            result.OriginFilePath = inputPath

            ini = result
            ' The object is handed out even when invalid; validity needs the C and H server, name,
            ' user and password plus a known DBType, while the D set is optional.
            Return result.IsValidInit()

        Catch ex As Exception
            ' Any file or parser error ends here with False, including a Nothing result from blank
            ' ini content, which fails on the origin assignment above.
            LogError(ex, True)
        End Try
        Return False
    End Function

End Class
