' Lets code report a plain message to a clsDateString progress sink in a single call.
Imports System.Runtime.CompilerServices

Public Module modProgressExtensions

    <Extension()>
    Public Sub Report(progress As IProgress(Of clsDateString), message As String, Optional priority As MessagePriority = MessagePriority.Default, Optional timestamp As DateTime = Nothing)

        If progress Is Nothing Then Return

        ' Nothing for a DateTime means MinValue, so an explicit MinValue is also replaced with the
        ' current time.
        If timestamp = Nothing Then timestamp = Date.Now

        Dim myDateString As clsDateString = New clsDateString(message, timestamp, priority)
        progress.Report(myDateString)

    End Sub

End Module
