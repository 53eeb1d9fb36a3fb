' Encrypts or decrypts, in place, the WERTTEXT of system entries whose BEZ appears in
' XNSystemToCrypt, using CryptPW from the passed settings. Encryption skips blank text and entries
' flagged IsCrypted; decryption skips only blank text. The two directions treat failures
' differently. Encryption logs the error and rethrows, which stops the loop after the earlier
' items have already been changed. Decryption logs a failing item and continues with the next one.
Imports System.Collections.ObjectModel

Public Module modHostCrypt

    ''' <summary>
    ''' List.Contains compares strings by ordinal equality, so BEZ must match these names exactly,
    ''' including case.
    ''' </summary>
    Public ReadOnly XNSystemToCrypt As List(Of String) = New List(Of String) From {
        "email_pass", "sms_pwd", "macrocode"
    }

    Public ReadOnly XNSystemToDecryptBeforeSendToClient As List(Of String) = New List(Of String) From {
        "macrocode"
    }

    ''' <summary>
    ''' Failures, including those of a single item in EncryptXNSystemValue, are logged here and passed
    ''' on to the caller.
    ''' </summary>
    Public Sub CryptSpecifiedXNSystemValues(ByRef input As ObservableCollection(Of clsXNSystem), initInfo As clsIniOutput)
        Try
            For Each item In input
                EncryptXNSystemValue(item, initInfo)
            Next

        Catch ex As Exception
            LogError(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Nothing escapes from this path: errors are logged, and the caller gets no signal that any
    ''' item failed.
    ''' </summary>
    Public Sub DecryptSpecifiedXNSystemValues(ByRef input As ObservableCollection(Of clsXNSystem), initInfo As clsIniOutput)
        Try
            For Each item In input
                DecryptXNSystemValue(item, initInfo)
            Next

        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub EncryptXNSystemValue(item As clsXNSystem, initInfo As clsIniOutput)

        If Not XNSystemToCrypt.Contains(item.BEZ) Then
            Return
        End If

        If String.IsNullOrWhiteSpace(item.WERTTEXT) Then
            Return
        End If

        If item.IsCrypted Then
            Return
        End If

        item.WERTTEXT = BasicSiMonCrypt.EncryptWithParameters(item.WERTTEXT, initInfo.CryptPW, Nothing)
    End Sub

    Private Sub DecryptXNSystemValue(item As clsXNSystem, initInfo As clsIniOutput)

        If Not XNSystemToCrypt.Contains(item.BEZ) Then
            Return
        End If

        If String.IsNullOrWhiteSpace(item.WERTTEXT) Then
            Return
        End If

        Try
            ' If decryption throws, the assignment never happens, so this item keeps its stored
            ' text and the loop moves on.
            item.WERTTEXT = BasicSiMonCrypt.DecryptWithParameters(item.WERTTEXT, initInfo.CryptPW, Nothing)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub
End Module
