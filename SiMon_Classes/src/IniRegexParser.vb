' Reads a key=value settings file using one precompiled, case-insensitive regex per key, and
' assembles a clsIniOutput from the captured values. ParseIniContent calls one Get method per key.
' Each getter takes the first match anywhere in the text and trims it; when the key is absent it
' falls back to an empty string, or to unknown for the database type. A key preceded by '#' counts
' as commented out. Passwords are decrypted only when the caller asks, while a non-empty Crypt
' value is always decrypted into a SecureString.
Imports System.Text.RegularExpressions
Imports System.Security

Public Class IniRegexParser
    Inherits IniParserBase

    ''' <summary>
    ''' Fallback for each absent string key, so every GLOBAL string field this parser fills is
    ''' non-Nothing.
    ''' </summary>
    Private Const _StringDefaultValue = ""

    ''' <summary>
    ''' The negative lookbehind skips a key whose preceding text ends in '#' plus optional
    ''' whitespace, and that whitespace may include line breaks. Only a single 1 or 2 is captured:
    ''' 'DBTYPE=12' captures 1, and 'DBTYPE=3' does not match.
    ''' </summary>
    Private Shared ReadOnly _DBTypeRegex As New Regex("(?<!\s*#\s*)DBTYPE=([12]{1})", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' '.' stops at a line feed but not at a carriage return, so on CRLF files the capture ends in
    ''' '\r', which the Trim in each getter removes.
    ''' </summary>
    Private Shared ReadOnly _DBSubTypeRegex As New Regex("(?<!\s*#\s*)DBSUBTYPE=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBServerCRegex As New Regex("(?<!\s*#\s*)DBSERVERC=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBServerHRegex As New Regex("(?<!\s*#\s*)DBSERVERH=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBServerDRegex As New Regex("(?<!\s*#\s*)DBSERVERD=(.*)", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' DBC=, DBH= and DBD= carry database names; none of them appears inside the longer DBSERVER,
    ''' DBUser or DBPass keys.
    ''' </summary>
    Private Shared ReadOnly _DBCRegex As New Regex("(?<!\s*#\s*)DBC=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBHRegex As New Regex("(?<!\s*#\s*)DBH=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBDRegex As New Regex("(?<!\s*#\s*)DBD=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBUserCRegex As New Regex("(?<!\s*#\s*)DBUserC=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBUserHRegex As New Regex("(?<!\s*#\s*)DBUserH=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBUserDRegex As New Regex("(?<!\s*#\s*)DBUserD=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBPassCRegex As New Regex("(?<!\s*#\s*)DBPassC=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBPassHRegex As New Regex("(?<!\s*#\s*)DBPassH=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _DBPassDRegex As New Regex("(?<!\s*#\s*)DBPassD=(.*)", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Its value feeds GetCrypt and ends up in CryptPW, not in a GLOBAL field.
    ''' </summary>
    Private Shared ReadOnly _DBCryptRegex As New Regex("(?<!\s*#\s*)Crypt=(.*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly _LoggingLocationRegex As New Regex("(?<!\s*#\s*)LoggingDirectory=(.*)", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' A missing path gives an empty clsIniOutput whose string fields are Nothing, so its
    ''' IsValidInit is False.
    ''' </summary>
    Public Overrides Function ParseIni(iniPath As String, decryptPasswords As Boolean) As clsIniOutput
        If Not IO.File.Exists(iniPath) Then Return New clsIniOutput()
        Dim content = IO.File.ReadAllText(iniPath)
        Return ParseIniContent(content, decryptPasswords)
    End Function

    Friend Function ParseIniContent(iniContent As String, decryptPasswords As Boolean) As clsIniOutput
        ' Blank content returns Nothing rather than an empty object, which callers must handle.
        If String.IsNullOrWhiteSpace(iniContent) Then Return Nothing

        'Two letter input
        Dim dbtype = GetDBType(iniContent)
        Dim dbsubtype = GetDBSubType(iniContent)

        'Three servers
        Dim dbserverC = GetDBServerC(iniContent)
        Dim dbserverH = GetDBServerH(iniContent)
        Dim dbserverD = GetDBServerD(iniContent)

        'Three names
        Dim dbnameC = GetDBNameC(iniContent)
        Dim dbnameH = GetDBNameH(iniContent)
        Dim dbnameD = GetDBNameD(iniContent)

        'Three users
        Dim dbuserC = GetDBUserC(iniContent)
        Dim dbuserH = GetDBUserH(iniContent)
        Dim dbuserD = GetDBUserD(iniContent)

        'Three pws
        Dim dbpassC = GetDBPassC(iniContent, decryptPasswords)
        Dim dbpassH = GetDBPassH(iniContent, decryptPasswords)
        Dim dbpassD = GetDBPassD(iniContent, decryptPasswords)

        ' Crypt is read here but GLOBAL.Crypt is never set by this parser; the value only reaches
        ' CryptPW below.
        Dim crypt = GetCrypt(iniContent)
        Dim logging = GetLoggingDirectory(iniContent)


        'Assemble output
        Dim data = New clsIniOutput() With {
            .GLOBAL = New clsIniOutputData() With {
                        .DBType = dbtype,
                        .DBSubType = dbsubtype,
                        .DBServerC = dbserverC,
                        .DBServerH = dbserverH,
                        .DBServerD = dbserverD,
                        .DBUserC = dbuserC,
                        .DBUserH = dbuserH,
                        .DBUserD = dbuserD,
                        .DBPassC = dbpassC,
                        .DBPassH = dbpassH,
                        .DBPassD = dbpassD,
                        .DBNameC = dbnameC,
                        .DBNameH = dbnameH,
                        .DBNameD = dbnameD,
                        .LoggingDirectory = logging
                        }
        }

        'Add crypt, if given
        If crypt IsNot Nothing Then
            ' When the Crypt key is absent or empty, the class default CryptPW is kept.
            data.CryptPW = crypt
        End If

        ' Origin fields stay at their defaults; TryParseIniFile fills them after this returns.
        Return data
    End Function

    Friend Function GetDBType(iniContent As String) As enumDBType
        GetDBType = enumDBType.unknown

        Dim masterDBTypeMatcher = _DBTypeRegex.Match(iniContent)
        If Not masterDBTypeMatcher.Success OrElse masterDBTypeMatcher.Groups.Count <= 1 Then Return enumDBType.unknown

        Dim masterDBType = masterDBTypeMatcher.Groups(1).Value
        ' Example: 'dbtype=2' matches despite the case, captures "2" and gives sqlserver; a lone
        ' '# DBTYPE=1' is skipped and gives unknown.
        Select Case masterDBType
            Case "1" : GetDBType = enumDBType.firebird
            Case "2" : GetDBType = enumDBType.sqlserver
        End Select
    End Function

    Friend Function GetDBSubType(iniContent As String) As String
        GetDBSubType = _StringDefaultValue

        Dim masterSubTypeMatcher = _DBSubTypeRegex.Match(iniContent)
        If Not masterSubTypeMatcher.Success OrElse masterSubTypeMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterSubTypeValue = masterSubTypeMatcher.Groups(1).Value
        ' Whitespace is tested before trimming, which yields the same empty string the other
        ' getters reach by trimming.
        If String.IsNullOrWhiteSpace(masterSubTypeValue) Then Return _StringDefaultValue

        Return masterSubTypeValue.Trim()
    End Function

    Friend Function GetDBServerC(iniContent As String) As String
        GetDBServerC = _StringDefaultValue

        Dim masterServerMatcher = _DBServerCRegex.Match(iniContent)
        If Not masterServerMatcher.Success OrElse masterServerMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterServerValue = masterServerMatcher.Groups(1).Value
        ' Example: 'DBSERVERC=  db01 ' gives "db01"; a second DBSERVERC line further down is
        ' ignored because Match returns the first hit.
        Return masterServerValue.Trim()
    End Function

    Friend Function GetDBServerH(iniContent As String) As String
        GetDBServerH = _StringDefaultValue

        Dim masterServerMatcher = _DBServerHRegex.Match(iniContent)
        If Not masterServerMatcher.Success OrElse masterServerMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterServerValue = masterServerMatcher.Groups(1).Value
        Return masterServerValue.Trim()
    End Function

    Friend Function GetDBServerD(iniContent As String) As String
        GetDBServerD = _StringDefaultValue

        Dim masterServerMatcher = _DBServerDRegex.Match(iniContent)
        If Not masterServerMatcher.Success OrElse masterServerMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterServerValue = masterServerMatcher.Groups(1).Value
        Return masterServerValue.Trim()
    End Function

    Friend Function GetDBNameC(iniContent As String) As String
        GetDBNameC = _StringDefaultValue

        ' Name getters follow the server pattern exactly, so the C, H and D variants must be kept
        ' in step when one changes.
        Dim masterNameMatcher = _DBCRegex.Match(iniContent)
        If Not masterNameMatcher.Success OrElse masterNameMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterNameValue = masterNameMatcher.Groups(1).Value
        Return masterNameValue.Trim()
    End Function

    Friend Function GetDBNameH(iniContent As String) As String
        GetDBNameH = _StringDefaultValue

        Dim masterNameMatcher = _DBHRegex.Match(iniContent)
        If Not masterNameMatcher.Success OrElse masterNameMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterNameValue = masterNameMatcher.Groups(1).Value
        Return masterNameValue.Trim()
    End Function

    Friend Function GetDBNameD(iniContent As String) As String
        GetDBNameD = _StringDefaultValue

        Dim masterNameMatcher = _DBDRegex.Match(iniContent)
        If Not masterNameMatcher.Success OrElse masterNameMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterNameValue = masterNameMatcher.Groups(1).Value
        Return masterNameValue.Trim()
    End Function

    Friend Function GetDBUserC(iniContent As String) As String
        GetDBUserC = _StringDefaultValue

        ' A key present with nothing after '=' still matches and returns an empty string, the same
        ' as an absent key.
        Dim masterUserMatcher = _DBUserCRegex.Match(iniContent)
        If Not masterUserMatcher.Success OrElse masterUserMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterUserValue = masterUserMatcher.Groups(1).Value
        Return masterUserValue.Trim()
    End Function

    Friend Function GetDBUserH(iniContent As String) As String
        GetDBUserH = _StringDefaultValue

        Dim masterUserMatcher = _DBUserHRegex.Match(iniContent)
        If Not masterUserMatcher.Success OrElse masterUserMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterUserValue = masterUserMatcher.Groups(1).Value
        Return masterUserValue.Trim()
    End Function

    Friend Function GetDBUserD(iniContent As String) As String
        GetDBUserD = _StringDefaultValue

        Dim masterUserMatcher = _DBUserDRegex.Match(iniContent)
        If Not masterUserMatcher.Success OrElse masterUserMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterUserValue = masterUserMatcher.Groups(1).Value
        Return masterUserValue.Trim()
    End Function

    Friend Function GetDBPassC(iniContent As String, decryptPassword As Boolean) As String
        GetDBPassC = _StringDefaultValue

        Dim masterPasswordMatcher = _DBPassCRegex.Match(iniContent)
        If Not masterPasswordMatcher.Success OrElse masterPasswordMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterPasswordValue = masterPasswordMatcher.Groups(1).Value
        ' Example: 'DBPassC= abc ' becomes "abc", returned as is, or passed through
        ' DecryptPasswordString when decryptPassword is True. A present but empty value is also
        ' passed to decryption.
        Dim masterPasswordValueCut = masterPasswordValue.Trim()

        'Decrypt
        If decryptPassword Then
            Return DecryptPasswordString(masterPasswordValueCut)
        End If
        Return masterPasswordValueCut
    End Function

    Friend Function GetDBPassH(iniContent As String, decryptPassword As Boolean) As String
        ' Same steps as GetDBPassC with the H key; only the regex differs.
        GetDBPassH = _StringDefaultValue

        Dim masterPasswordMatcher = _DBPassHRegex.Match(iniContent)
        If Not masterPasswordMatcher.Success OrElse masterPasswordMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterPasswordValue = masterPasswordMatcher.Groups(1).Value
        Dim masterPasswordValueCut = masterPasswordValue.Trim()

        'Decrypt
        If decryptPassword Then
            Return DecryptPasswordString(masterPasswordValueCut)
        End If
        Return masterPasswordValueCut
    End Function

    Friend Function GetDBPassD(iniContent As String, decryptPassword As Boolean) As String
        ' Same steps as GetDBPassC with the D key.
        GetDBPassD = _StringDefaultValue

        Dim masterPasswordMatcher = _DBPassDRegex.Match(iniContent)
        If Not masterPasswordMatcher.Success OrElse masterPasswordMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterPasswordValue = masterPasswordMatcher.Groups(1).Value
        Dim masterPasswordValueCut = masterPasswordValue.Trim()

        'Decrypt
        If decryptPassword Then
            Return DecryptPasswordString(masterPasswordValueCut)
        End If
        Return masterPasswordValueCut
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is absent or empty, so the caller keeps the default CryptPW. A
    ''' present value is always decrypted.
    ''' </summary>
    Friend Function GetCrypt(iniContent As String) As SecureString
        GetCrypt = Nothing

        Dim masterCryptMatcher = _DBCryptRegex.Match(iniContent)
        If Not masterCryptMatcher.Success OrElse masterCryptMatcher.Groups.Count <= 1 Then Return Nothing

        Dim masterCryptString = masterCryptMatcher.Groups(1).Value
        Dim masterCryptStringTrimmed = masterCryptString.Trim()
        ' Checked after Trim, so 'Crypt=   ' counts as empty and the default CryptPW is kept.
        If String.IsNullOrEmpty(masterCryptStringTrimmed) Then Return Nothing

        'Decrypt
        Dim decryptedValue = DecryptPasswordString(masterCryptStringTrimmed)

        ' The decrypted text exists as an ordinary String until it is converted here.
        Return SecureStrings.ConvertToSecureString(decryptedValue)
    End Function

    Friend Function GetLoggingDirectory(iniContent As String) As String
        GetLoggingDirectory = _StringDefaultValue

        Dim masterLoggingMatcher = _LoggingLocationRegex.Match(iniContent)
        If Not masterLoggingMatcher.Success OrElse masterLoggingMatcher.Groups.Count <= 1 Then Return _StringDefaultValue

        Dim masterLoggingDirectory = masterLoggingMatcher.Groups(1).Value
        ' The directory is returned as written; its existence is not checked at this point.
        Return masterLoggingDirectory.Trim()
    End Function

End Class
