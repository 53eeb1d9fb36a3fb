Public Class WebsocketDKParser

    ''' <summary>
    ''' Returns False without touching the outputs when there is no cache or the cache is empty.
    ''' </summary>
    Public Shared Function ParseRealTimeDK(input As String, cacheobj As clsCacheBase, ByRef outputDK As clsDataKonfig, ByRef outputValue As String, ByRef outputDate As DateTime, ByRef outputSplittedData As String()) As Boolean

        If cacheobj Is Nothing Then Return False
        If cacheobj.NewDKCacheDictionary.IsEmpty = True Then Return False

        Return ParseRealTimeDK(input, cacheobj.NewDKCacheDictionary, outputDK, outputValue, outputDate, outputSplittedData)

    End Function

    Public Shared Function ParseRealTimeDK(input As String, mydict As clsObservableConcurrentDictionary(Of String, clsDataKonfig), ByRef outputDK As clsDataKonfig, ByRef outputValue As String, ByRef outputDate As DateTime, ByRef outputSplittedData As String()) As Boolean

        If String.IsNullOrEmpty(input) = True Then Return False

        ' Expected format is name|value[|...][|date]. outputSplittedData is set even when a later
        ' step returns False.
        outputSplittedData = input.Split(New String() {"|"}, StringSplitOptions.None)
        If outputSplittedData.Length < 2 Then Return False

        ' DK über Name finden
        ' -------------------
        If mydict.TryGetValue(outputSplittedData(0), outputDK) = False Then Return False

        ' When no trailing date is found, the timestamp falls back to the time of parsing.
        outputDate = System.DateTime.Now
        outputValue = outputSplittedData(1)

        If outputSplittedData.Length < 3 Then

        Else

            Dim temp As String = outputSplittedData(outputSplittedData.Length - 1)
            Dim i As Integer = outputSplittedData.Length - 1
            Dim parsedDate As DateTime

            ' Read in the websocket culture the date was written in. A value whose last segment
            ' happens to look like a date is taken as the timestamp.
            If DateTime.TryParse(temp, _WebsocketCulture, Globalization.DateTimeStyles.None, parsedDate) Then
                i -= 1
                outputDate = parsedDate
            End If

            ' Alle anderen Einzelteile die nicht Name, Value und DateTime sind zu normalen Value mergen:
            outputValue = String.Join("|", outputSplittedData, 1, i)

        End If


        Return True

    End Function

    Public Shared Function ParseRealTimeDKValue(input As String, ByRef outputValue As String, ByRef outputDateFound As Boolean, ByRef outputDate As DateTime)

        Throw New NotImplementedException()

    End Function

End Class
