' Builds random passwords from an allowed character set, using a cryptographically backed Random
' subclass unless a generator is passed in.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Security.Cryptography
Imports System.Text

Public Module modSiMonUserPassword

    Public Function GenerateRandomPassword(Optional passwordLength As Integer = 15,
                                           Optional allowedChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz1234567890!?&%$-_.",
                                           Optional ByVal RngObj As Random = Nothing,
                                           Optional RngLengthMinIfEmpty As Integer = 15,
                                           Optional RngLengthMaxIfEmpty As Integer = 20) As String

        Dim result As String = ""

        ' An empty character set yields an empty password, since no index could be drawn.
        If allowedChars.Length <= 0 Then
            Return result
        End If

        If IsNothing(RngObj) = True Then 'Value is 'Nothing'
            RngObj = New CryptoRandom()
        End If

        If RngLengthMinIfEmpty <= 0 Then
            RngLengthMinIfEmpty = 15
        End If
        If RngLengthMaxIfEmpty <= 0 Then
            RngLengthMaxIfEmpty = 20
        End If
        ' Random.Next excludes its upper bound, so the defaults 15 and 20 give lengths from 15 to
        ' 19.
        If passwordLength <= 0 Then
            passwordLength = RngObj.Next(RngLengthMinIfEmpty, RngLengthMaxIfEmpty)
        End If

        Dim chars As New StringBuilder()
        For i As Integer = 1 To passwordLength
            ' Each character is picked independently, so characters may repeat; Next(0, Length)
            ' returns an index from 0 to Length - 1.
            chars.Append(allowedChars(RngObj.Next(0, allowedChars.Length)))
        Next

        result = chars.ToString()

        Return result

    End Function

    ''' <summary>
    ''' Random source backed by a cryptographically secure generator.
    ''' </summary>
    Private NotInheritable Class CryptoRandom
        Inherits Random

        Private Shared ReadOnly generator As RandomNumberGenerator = RandomNumberGenerator.Create()

        Protected Overrides Function Sample() As Double
            Dim bytes(7) As Byte
            generator.GetBytes(bytes)
            ' Keeping the top 53 bits and dividing by 2^53 gives a Double in [0, 1), the range
            ' Random expects from Sample.
            Return (BitConverter.ToUInt64(bytes, 0) >> 11) / 9007199254740992.0
        End Function
    End Class

End Module
