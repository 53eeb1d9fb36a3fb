' Moves data between a JSON message and local collections: values are serialized, GZip-compressed
' and Base64-encoded with a four-byte length prefix, and the reverse path reads a key from a
' JObject, decodes it, decompresses it and deserializes it. The UpdateCollection methods sit on
' top of that path and copy the result into an ObservableCollection, replacing its contents, or
' into ConcurrentDictionary instances, adding only new keys. Compression and decompression
' failures become empty strings rather than exceptions. clsPushLogger pairs a local logger with a
' caller-supplied delegate that pushes timestamped, tagged lines to clients whenever a second
' delegate allows it.
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports Newtonsoft.Json.Linq
Imports SiMon_Logging
Public Module modWebsocket
#Region "Compress/Decompress"
    Public Function CompressString(ByVal text As String) As String
        Try
            Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(text)
            Dim ms As New System.IO.MemoryStream()
            ' leaveOpen is True so the MemoryStream stays readable after the GZipStream is
            ' disposed; disposing it is what flushes the final compressed block and trailer, so
            ' the stream is read only after this Using ends.
            Using zip As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, True)
                zip.Write(buffer, 0, buffer.Length)
            End Using
            ms.Position = 0
            ' VB array bounds are upper indexes, so Length - 1 gives exactly ms.Length bytes;
            ' likewise gzBuffer(compressed.Length + 3) below holds the compressed data plus four
            ' bytes.
            Dim compressed(CType(ms.Length - 1, System.Int32)) As Byte
            ms.Read(compressed, 0, compressed.Length)

            Dim gzBuffer(compressed.Length + 3) As Byte
            System.Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length)
            ' The first four bytes hold the uncompressed UTF-8 byte count in the platform byte
            ' order, for example "abc" gives 3 and, on a little-endian machine, the prefix 03 00
            ' 00 00 ahead of the GZip data.
            System.Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4)
            Return System.Convert.ToBase64String(gzBuffer)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function DecompressString(ByVal compressedText As String) As String
        Try
            ' Nothing and "" both return "" without any decoding.
            If compressedText Is Nothing = False Then
                If compressedText.Length > 0 Then
                    Dim gzBuffer() As Byte = System.Convert.FromBase64String(compressedText)
                    Using ms As New System.IO.MemoryStream()
                        ' The prefix is read here, but the returned text is sized by what the GZip
                        ' stream actually yields, because buffer is replaced by zip.ToArray below.
                        Dim msgLength As System.Int32 = System.BitConverter.ToInt32(gzBuffer, 0)
                        ' Only the bytes after the four-byte prefix are GZip data, so they are
                        ' copied alone and the stream is rewound before decompressing.
                        ms.Write(gzBuffer, 4, gzBuffer.Length - 4)

                        Dim buffer(msgLength - 1) As Byte
                        ms.Position = 0
                        Using zip As New System.IO.MemoryStream()

                            Using z = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress)
                                z.CopyTo(zip)
                                buffer = zip.ToArray
                            End Using
                            Return System.Text.Encoding.UTF8.GetString(buffer)
                        End Using
                    End Using
                Else
                    Return ""
                End If
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the token's text for the key, or "" when the key is missing; if reading throws, for
    ''' example because myData is Nothing, the exception is logged and "" is returned.
    ''' </summary>
    Public Function TryReadData(ByVal myData As JObject, ByVal valueToRead As String) As String
        Dim myString As String = ""
        Try
            Dim myToken As JToken = Nothing
            If myData.TryGetValue(valueToRead, myToken) = True Then
                myString = myToken.ToString
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try

        Return myString
    End Function

#End Region

#Region "clsAccountManagement"
    ''' <summary>
    ''' Die Funktion is für clsAccountManagement relevant
    ''' </summary>
    ''' <param name="dataItem"></param>
    ''' <param name="dataIdentifier"></param>
    ''' <returns></returns>
    Public Function TryReadDataDecompressAndDeserialize(Of TOut)(ByVal dataItem As JObject, ByVal dataIdentifier As String) As TOut
        ' A missing key, an empty value or whitespace all give Nothing, which for a value type
        ' TOut is its default, such as 0.
        Dim myString As String = TryReadData(dataItem, dataIdentifier)
        If String.IsNullOrWhiteSpace(myString) = True Then
            Return Nothing
        Else
            Dim myData As TOut = DecompressAndDeserialize(Of TOut)(myString)
            Return myData
        End If

    End Function

#End Region
    ''' <summary>
    ''' Die Funktion wird für REST und Websocket verwendet
    ''' </summary>
    ''' <typeparam name="TOut"></typeparam>
    ''' <param name="dataString"></param>
    ''' <returns></returns>
    Public Function DecompressAndDeserialize(Of TOut)(ByVal dataString As String) As TOut
        ' A value that fails to decompress reaches Deserialize as "", so what callers get for bad
        ' data depends on how Deserialize handles an empty string.
        Dim myData As String = DecompressString(dataString)
        Dim myOutput As TOut = Deserialize(Of TOut)(myData)
        Return myOutput
    End Function
    ''' <summary>
    '''
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>Funktioniert bei Enums. Deserialisierung gibt im Client passenden Enum-Wert</remarks>
    Public Function SerialiseAndCompress(Of T)(ByVal value As T) As String

        ' The inverse of DecompressAndDeserialize: the serialized text passed through
        ' CompressString, or "" if compression fails.
        Dim mySerialisedString As String = Serialize(value)
        Dim myCompressedString As String = CompressString(mySerialisedString)
        Return myCompressedString
    End Function
#Region "MyCollection Updates - Für Subs wichtig"
    ''' <summary>
    ''' Does nothing when the identifier is blank or absent from dataObject; when the key exists but
    ''' yields no collection it only logs and leaves the target as it was, otherwise it replaces the
    ''' target's contents in place.
    ''' </summary>
    Public Sub UpdateCollectionIfKeyExists(Of T)(ByVal targetCollection As ObservableCollection(Of T), ByVal dataObject As JObject, ByVal dataIdentifier As String, Optional ByVal logger As ILogger = Nothing)
        If String.IsNullOrWhiteSpace(dataIdentifier) = True Then Return
        If dataObject.ContainsKey(dataIdentifier) = True Then
            Dim mySourceCollection As ObservableCollection(Of T) = TryReadDataDecompressAndDeserialize(Of ObservableCollection(Of T))(dataObject, dataIdentifier)
            If mySourceCollection Is Nothing Then
                If logger Is Nothing = False Then logger.LogInfo($"No data for identifier {dataIdentifier}")
                Return
            End If
            UpdateMyCollection(Of T)(targetCollection, mySourceCollection)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the ILogger overload, but the "no data" message goes to the given action, which
    ''' may be Nothing.
    ''' </summary>
    Sub UpdateCollectionIfKeyExists(Of T)(ByVal targetCollection As ObservableCollection(Of T), ByVal dataObject As JObject, ByVal dataIdentifier As String, ByVal loggingAction As Action(Of String))
        If String.IsNullOrWhiteSpace(dataIdentifier) = True Then Return
        If dataObject.ContainsKey(dataIdentifier) = True Then
            Dim mySourceCollection As ObservableCollection(Of T) = TryReadDataDecompressAndDeserialize(Of ObservableCollection(Of T))(dataObject, dataIdentifier)
            If mySourceCollection Is Nothing Then
                If loggingAction Is Nothing = False Then loggingAction($"No data for identifier {dataIdentifier}")
                Return
            End If
            UpdateMyCollection(Of T)(targetCollection, mySourceCollection)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the ObservableCollection overloads, the dictionary is not cleared: items are only
    ''' added; see UpdateMyCollection for how keys are chosen and duplicates handled.
    ''' </summary>
    Public Sub UpdateCollectionIfKeyExists(ByVal targetCollection As ConcurrentDictionary(Of String, clsDataKonfig), ByVal dataObject As JObject, ByVal dataIdentifier As String, Optional ByVal logger As ILogger = Nothing, Optional ByVal isSecondDictionary As Boolean = False)
        If String.IsNullOrWhiteSpace(dataIdentifier) = True Then Return
        If dataObject.ContainsKey(dataIdentifier) = True Then
            Dim mySourceCollection As ObservableCollection(Of clsDataKonfig) = TryReadDataDecompressAndDeserialize(Of ObservableCollection(Of clsDataKonfig))(dataObject, dataIdentifier)
            If mySourceCollection Is Nothing Then
                If logger Is Nothing = False Then logger.LogInfo($"No data for identifier {dataIdentifier}")
                Return
            End If
            UpdateMyCollection(targetCollection, mySourceCollection, isSecondDictionary)
        End If
    End Sub

    ''' <summary>
    ''' Reads and deserializes the payload once, then fills every dictionary in the list, each with
    ''' keys produced by its own function from the item's sName.
    ''' </summary>
    Public Sub UpdateCollectionsIfKeyExists(ByVal targetCollectionFuncTuples As List(Of (ConcurrentDictionary(Of String, clsDataKonfig), Func(Of String, String))), ByVal dataObject As JObject, ByVal dataIdentifier As String, Optional ByVal logger As ILogger = Nothing)
        If String.IsNullOrWhiteSpace(dataIdentifier) = True Then Return
        If dataObject.ContainsKey(dataIdentifier) = True Then
            Dim mySourceCollection As ObservableCollection(Of clsDataKonfig) = TryReadDataDecompressAndDeserialize(Of ObservableCollection(Of clsDataKonfig))(dataObject, dataIdentifier)
            If mySourceCollection Is Nothing Then
                If logger Is Nothing = False Then logger.LogInfo($"No data for identifier {dataIdentifier}")
                Return
            End If
            For Each tuple In targetCollectionFuncTuples
                Dim targetCollection = tuple.Item1
                Dim keyFunc = tuple.Item2
                UpdateMyCollection(targetCollection, mySourceCollection, keyFunc)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Same as the ILogger overload with isSecondDictionary False, so keys are the unmodified sName
    ''' values.
    ''' </summary>
    Public Sub UpdateCollectionIfKeyExists(ByVal targetCollection As ConcurrentDictionary(Of String, clsDataKonfig), ByVal dataObject As JObject, ByVal dataIdentifier As String, ByVal loggingAction As Action(Of String))
        If String.IsNullOrWhiteSpace(dataIdentifier) = True Then Return
        If dataObject.ContainsKey(dataIdentifier) = True Then
            Dim mySourceCollection As ObservableCollection(Of clsDataKonfig) = TryReadDataDecompressAndDeserialize(Of ObservableCollection(Of clsDataKonfig))(dataObject, dataIdentifier)
            If mySourceCollection Is Nothing Then
                If loggingAction Is Nothing = False Then loggingAction($"No data for identifier {dataIdentifier}")
                Return
            End If
            UpdateMyCollection(targetCollection, mySourceCollection, False)
        End If
    End Sub
    ''' <summary>
    ''' Für Macropad ist es wichtig der Collection nicht bloß eine neue Basis zuzuweisen. Die Velocity-App updatet sonst nicht
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="myTargetCollection"></param>
    ''' <param name="mySourceCollection"></param>
    ''' <remarks>Für Macropad relevant</remarks>
    Public Sub UpdateMyCollection(Of T)(ByVal myTargetCollection As ObservableCollection(Of T), ByVal mySourceCollection As ObservableCollection(Of T))
        Try
            ' Clearing and re-adding keeps the same collection instance, so anything bound to it
            ' receives change notifications; an exception part-way leaves the target holding only
            ' the items added so far.
            myTargetCollection.Clear()
            For Each item In mySourceCollection
                myTargetCollection.Add(item)
            Next
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Appends without removing anything already held; Add waits when a bounded collection is full
    ''' and throws once adding has been completed, which is caught and logged here and stops the
    ''' loop.
    ''' </summary>
    Public Sub UpdateMyCollection(Of T)(ByVal myTargetCollection As BlockingCollection(Of T), ByVal mySourceCollection As ObservableCollection(Of T))
        Try

            For Each item In mySourceCollection
                myTargetCollection.Add(item)
            Next
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    Public Sub UpdateMyCollection(ByVal myTargetCollection As ConcurrentDictionary(Of String, clsDataKonfig), ByVal mySourceCollection As ObservableCollection(Of clsDataKonfig), Optional ByVal isSecondDictionary As Boolean = False)
        Try
            If isSecondDictionary = True Then
                For Each item In mySourceCollection
                    ' Every "." in the key becomes "%", for example sName "Line1.Temp" becomes
                    ' "Line1%Temp"; without the flag the sName is used as is.
                    Dim myKey As String = item.sName.Replace(".", "%")
                    ' TryAdd keeps an existing entry, so an item whose key is already present is
                    ' skipped and the old object stays; an item with sName Nothing throws, which
                    ' ends the loop and leaves later items unadded.
                    myTargetCollection.TryAdd(myKey, item)
                Next
            Else
                For Each item In mySourceCollection
                    myTargetCollection.TryAdd(item.sName, item)
                Next
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    Public Sub UpdateMyCollection(ByVal myTargetCollection As ConcurrentDictionary(Of String, clsDataKonfig), ByVal mySourceCollection As ObservableCollection(Of clsDataKonfig), ByVal snameKeySelector As Func(Of String, String))
        Try
            For Each item In mySourceCollection
                ' Keys come from the caller's selector; the same TryAdd rule applies, so the first
                ' item to claim a key wins.
                Dim myKey As String = snameKeySelector(item.sName)
                myTargetCollection.TryAdd(myKey, item)
            Next

        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
#End Region

End Module

Public Class clsPushLogger
    ''' <summary>
    ''' Fallbacks used when a constructor delegate is missing: pushing discards the text and CanPush
    ''' always answers False.
    ''' </summary>
    Public Shared ReadOnly DefaultEmptyPushAction As Action(Of String) = Sub(x)

                                                                         End Sub
    Public Shared ReadOnly DefaultEmptyCanPushFunction As Func(Of Boolean) = Function() As Boolean
                                                                                 Return False
                                                                             End Function


    Private ReadOnly _Logger As clsMainLogger
    Private ReadOnly _PushAction As Action(Of String)
    Private ReadOnly _CanPushFunction As Func(Of Boolean)

    Public Sub New(ByVal loggingSystem As String, ByVal pushAction As Action(Of String), ByVal canPushFunc As Func(Of Boolean), Optional ByVal logConsole As Boolean = True, Optional ByVal logFile As Boolean = True, Optional ByVal WriteStartMessage As Boolean = False)
        _Logger = New clsMainLogger(logConsole, logFile, loggingSystem, clsMainLogger.LoggerPlatform.Serversystem, WriteStartMessage, Nothing)

        ' Both delegates are replaced together when either is Nothing, so a push action given
        ' without a check function is discarded, and forced pushes then go to the empty action
        ' too.
        If pushAction Is Nothing OrElse canPushFunc Is Nothing Then
            _PushAction = DefaultEmptyPushAction
            _CanPushFunction = DefaultEmptyCanPushFunction
        Else
            _PushAction = pushAction
            _CanPushFunction = canPushFunc
        End If
    End Sub
#Region "Logging"
    ''' <summary>
    ''' Diese schreibt nur in die Standard-logDatei
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="pushToClients"></param>
    Public Sub LogInfo(ByVal info As String, Optional ByVal pushToClients As Boolean = False)
        _Logger.LogInfo(info)
        ' The push goes through PushLogInfo without forcePush, so it is dropped when CanPush
        ' returns False; the local log is written either way.
        If pushToClients = True Then
            PushLogInfo(info, True)
        End If
    End Sub
    Public Sub LogInfoAndPush(ByVal info As String)
        LogInfo(info, True) ' (4.11.23) Zum überschreiben, falls es wen stört
    End Sub
    ''' <summary>
    ''' Schickt die Message lediglich über Socket
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="prependDateString"></param>
    Public Sub PushLogInfo(ByVal info As String, Optional ByVal prependDateString As Boolean = True, Optional ByVal forcePush As Boolean = False)
        ' Logik: Nur nach socket senden, wenn forcePush = true ODER die CanPush-Func überein-stimmt
        If forcePush = False AndAlso CanPush() = False Then Return
        Dim toSend As String = $"{"[INF]"} {info}"

        ' With the date prepended the pushed line looks like "[14:03:07.250]: [INF] started",
        ' otherwise just "[INF] started".
        If prependDateString = True Then toSend = $"{GetFormattedTime()}: {toSend}"
        _PushAction.Invoke(toSend)
    End Sub

    ''' <summary>
    ''' Schreibt nur in die Std-Errorlogdatei
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <param name="pushToClients"></param>
    Public Sub LogError(ByVal ex As Exception, Optional ByVal pushToClients As Boolean = False)
        _Logger.LogError(ex)
        If pushToClients = True Then
            PushLogError(ex, True)
        End If
    End Sub
    Public Sub LogError(ByVal info As String, Optional ByVal pushToClients As Boolean = False)
        _Logger.LogError(info)
        If pushToClients = True Then
            PushLogError(info, True)
        End If
    End Sub
    Public Sub LogErrorAndPush(ByVal ex As Exception)
        LogError(ex, True)
    End Sub

    Public Sub PushLogError(ByVal ex As Exception, Optional ByVal prependDateString As Boolean = True, Optional ByVal forcePush As Boolean = False)
        If forcePush = False AndAlso CanPush() = False Then Return
        ' The Exception is interpolated through its ToString, so the pushed text carries the
        ' exception type, message and stack trace, not only the message.
        Dim toSend As String = $"{"[ERR]"} {ex}"
        If prependDateString = True Then toSend = $"{GetFormattedTime()}: " & toSend
        _PushAction.Invoke(toSend)
    End Sub
    Public Sub PushLogError(ByVal info As String, Optional ByVal prependDateString As Boolean = True, Optional ByVal forcePush As Boolean = False)
        If forcePush = False AndAlso CanPush() = False Then Return
        Dim toSend As String = $"{"[ERR]"} {info}"
        If prependDateString = True Then toSend = $"{GetFormattedTime()}: " & toSend
        _PushAction.Invoke(toSend)
    End Sub
    Public Sub PushLogCustom(ByVal info As String, Optional ByVal prependDateString As Boolean = True, Optional ByVal forcePush As Boolean = False, Optional ByVal messageIdentifier As String = "[???]")
        If forcePush = False AndAlso CanPush() = False Then Return
        ' A Nothing identifier becomes "", which leaves the message with a leading space, such as
        ' " text".
        If messageIdentifier Is Nothing Then messageIdentifier = ""
        Dim toSend As String = $"{messageIdentifier} {info}"
        If prependDateString = True Then toSend = $"{GetFormattedTime()}: " & toSend
        _PushAction.Invoke(toSend)
    End Sub
    Private Function CanPush() As Boolean

        ' Evaluated on every push call, so the answer can change between messages.
        Return _CanPushFunction.Invoke()
    End Function

    Private Function GetFormattedTime() As String
        ' Uses local time on a 24-hour clock with milliseconds; the brackets and dot are literal,
        ' while each colon is the current culture's time separator.
        Return Date.Now.ToString("[HH:mm:ss.fff]")
    End Function
    Public Sub LogEventLog(ByVal input As String)
        ' Forwards to the wrapped logger only; nothing is pushed to clients.
        _Logger.LogEventLog(input)
    End Sub
#End Region

End Class
