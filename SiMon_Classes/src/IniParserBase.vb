' Base for both parsers: each turns a path into clsIniOutput and shares one password-decryption
' helper.
Imports System.Security

Public MustInherit Class IniParserBase

    Public MustOverride Function ParseIni(iniPath As String, decryptPasswords As Boolean) As clsIniOutput

    Friend Function DecryptPasswordString(passwordString As String) As String
        Return clsWinEncryption.Decrypt(passwordString)
    End Function

End Class
