Imports System.Security.Cryptography

Public Class clsWinEncryption
    ''' <summary>
    ''' Encrypt and Decrypt must use the same bytes; changing them makes every stored value
    ''' unreadable.
    ''' </summary>
    Shared s_additionalEntropy As Byte() = {0, 0, 0, 0, 0}
    Public Shared Function Encrypt(input As String) As String
        'https://stackoverflow.com/questions/202011/encrypt-decrypt-string-in-net
        Dim sEncrypted As String = ""
        Try
            Dim result As String
            ' LocalMachine scope lets any account on this machine decrypt, and values do not
            ' decrypt on another machine. UTF-8 keeps non-ASCII characters, and ASCII-only
            ' values are stored with the same bytes as before.
            Dim encryptedData As Byte() = ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(input), s_additionalEntropy, DataProtectionScope.LocalMachine)
            result = Convert.ToBase64String(encryptedData)
            sEncrypted = result
        Catch ex As Exception
            LogError(ex, True)
        End Try
        ' Any failure, including a Nothing input, yields an empty string.
        Return sEncrypted
    End Function
    ''' <summary>
    ''' Empty input and any failure both return an empty string.
    ''' </summary>
    Public Shared Function Decrypt(input As String) As String
        Dim sDecrypted As String = ""
        Try
            If String.IsNullOrWhiteSpace(input) Then Return sDecrypted
            Dim result As String
            Dim decryptedData As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(input), s_additionalEntropy, DataProtectionScope.LocalMachine)
            result = System.Text.Encoding.UTF8.GetString(decryptedData)
            sDecrypted = result
        Catch ex As Exception
            LogError(ex, True)
        End Try
        Return sDecrypted
    End Function
End Class
