' Reads a whole file as JSON into clsIniOutput, then, when asked, walks by reflection each
' property marked IniOutputDataHolder and, inside it, each property whose IniOutput attribute
' allows decryption, replacing its text with the decrypted form in place. A non-empty Crypt value
' is then always decrypted into CryptPW, whatever the flag says.
Imports System.Reflection
Imports System.Security
Imports Newtonsoft.Json

Public Class IniJSONParser
    Inherits IniParserBase

    Public Overrides Function ParseIni(iniPath As String, decryptPasswords As Boolean) As clsIniOutput
        If Not IO.File.Exists(iniPath) Then Return New clsIniOutput
        Dim content = IO.File.ReadAllText(iniPath)
        Return ParseFromJSON(content, decryptPasswords)
    End Function

    Private Function ParseFromJSON(iniContent As String, decryptPasswords As Boolean) As clsIniOutput

        Dim ini = JsonConvert.DeserializeObject(Of clsIniOutput)(iniContent)


        'Decrypt if requested
        If decryptPasswords Then
            Dim iniObjectType = ini.GetType
            Dim inipropertiesInfos = iniObjectType.GetProperties()
            For Each iniProp In inipropertiesInfos
                ' Inner properties come from the declared property type, so GLOBAL's
                ' clsIniOutputData members are the ones visited.
                If Not Attribute.IsDefined(iniProp, GetType(IniOutputDataHolderAttribute)) Then Continue For
                'Has to be clsInidata

                Dim dataType = iniProp.PropertyType
                Dim dataRowPropertiesInfos = dataType.GetProperties()
                For Each pid In dataRowPropertiesInfos
                    If Not Attribute.IsDefined(pid, GetType(IniOutputAttribute)) Then Continue For
                    Dim info = pid.GetCustomAttribute(Of IniOutputAttribute)()
                    ' In clsIniOutputData only DBPassC, DBPassH and DBPassD pass this check.
                    If Not info.CouldBeDecrypted Then Continue For

                    Dim data = iniProp.GetValue(ini)
                    Dim value As String = CStr(pid.GetValue(data))

                    Dim decrypted = DecryptPasswordString(value)
                    ' Writes back into the same holder object, so ini is changed in place rather
                    ' than copied.
                    pid.SetValue(data, decrypted)
                Next
            Next
        End If

        ' An empty or missing Crypt keeps the default CryptPW that clsIniOutput sets on
        ' construction.
        If Not String.IsNullOrEmpty(ini.GLOBAL.Crypt) Then
            ini.CryptPW = SecureStrings.ConvertToSecureString(DecryptPasswordString(ini.GLOBAL.Crypt))
        End If

        Return ini
    End Function


End Class
