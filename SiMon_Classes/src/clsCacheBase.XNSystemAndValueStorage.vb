' Keeps the cache's system settings, macro error reports and a shared key/value store in step.
' FillXNSystemVariables reads CachedXNSystem rows into instance fields, and AddOrChangeXNSystem
' updates or appends those rows; appends can be marshalled onto a SynchronizationContext through
' TrySync. OrderCache replaces each cached collection with a name-sorted copy. The
' xNetValueStorage methods here touch that dictionary only while holding xNetValueStorageLock.
' Failures are logged through LogError and not rethrown, so callers get a default result instead
' of an exception.
Option Explicit On
Imports System.Net.Sockets
Imports CryptoLib
Imports System.Threading
Imports Newtonsoft.Json
Imports SiMon_Unsafe
Imports SiMon_Classes.CSharp
Imports System.Collections.ObjectModel
Imports System.Security.Cryptography
Imports CommunityToolkit.Mvvm.ComponentModel

Partial Public MustInherit Class clsCacheBase
    Inherits ObservableObject

    ''' <summary>
    ''' Describes where a macro failed by mapping the exception's stack-frame line to the text of
    ''' the last compiled macro. Returns an empty string if building the text throws, for example
    ''' when _macro is Nothing.
    ''' </summary>
    Public Function GetEnhancedMacroErrorLog(ex As Exception, _macro As clsMacro) As String
        Dim errorLineText As String = ""
        Try

            Dim errorLine As Integer = GetLineOfException(ex)
            Dim errorCodeLine As String = "No line found"

            If errorLine > 0 Then
                ' Takes for granted that the exception came from the compiled macro code; an index
                ' past the end throws, is logged, and leaves the result empty.
                errorCodeLine = LastCompiledMacroCodeLines(errorLine - 1)
            End If

            errorLineText = $"Macro: '{_macro.sName}' MacroV: '{_macro.refMacroVorlage}' Error Line: '{errorLine}' Error Code: '{errorCodeLine}'"

        Catch ex1 As Exception
            LogError(ex1, True)
        End Try

        Return errorLineText
    End Function
    ''' <summary>
    ''' Returns the source line of the frame closest to the throw point, 0 when no line info is
    ''' available, or -999 when the trace cannot be read.
    ''' </summary>
    Public Function GetLineOfException(ex As Exception) As Integer
        Dim lineNumber As Integer
        Try
            ' Passing True asks for file and line info, which exists only when debug symbols are
            ' present.
            Dim st As New StackTrace(ex, True)
            Dim sf As StackFrame = st.GetFrame(0)

            lineNumber = sf.GetFileLineNumber()
        Catch ex1 As Exception
            ' This sentinel differs from 0, so callers can tell a failed lookup from missing line
            ' info.
            lineNumber = -999
        End Try
        Return lineNumber
    End Function
    ''' <summary>
    ''' Copies known settings from CachedXNSystem into fields, matching BEZ without regard to case.
    ''' Unknown keys are ignored, and when a key appears twice the later entry wins.
    ''' </summary>
    Public Sub FillXNSystemVariables()
        Try

            For Each entry In CachedXNSystem 'XNSystem
                ' Each entry has its own try, so one bad row skips only itself. Examples are a
                ' Nothing BEZ, or fehlerprotokoll text that CBool rejects.
                Try
                    Select Case entry.BEZ.ToLower
                        Case "iname"
                            _InstName = entry.WERTTEXT
                        Case "tdb"
                            TDB = entry.WERTTEXT
                        Case "tudp"
                            CachedIPs = entry.WERTTEXT
                        Case "wetter_istaktiv"
                            WetterSammeln = entry.WERTTEXT
                        Case "wetter_interval"
                            WetterInterval = entry.WERTTEXT
                        Case "sms_user"
                            SMSUser = entry.WERTTEXT
                        Case "sms_custid"
                            SMSCustID = entry.WERTTEXT
                        Case "sms_pwd"
                            SMSPwd = entry.WERTTEXT
                        Case "fehlerprotokoll"
                            ' CBool accepts "True"/"False" and numeric strings, so "1" gives True
                            ' and "0" gives False.
                            fehlerprot = CBool(entry.WERTTEXT)
                        Case "vpl_visualisation"
                            vpl_visualisation = entry.WERTTEXT
                        Case "macrocode"
                            AllgMacro = entry.WERTTEXT
                    End Select

                Catch ex_1 As Exception
                    LogError(ex_1, True)
                End Try
            Next

        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sorts names through ToLower, so ordering ignores case. Each collection has its own try, so a
    ''' failure such as an item with a Nothing name leaves only that collection unsorted and logs
    ''' its name before the error.
    ''' </summary>
    Public Sub OrderCache()
        Try
            Try
            Catch ex As Exception
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedMeldungen) Then
                    ' Assigns a new collection instead of reordering in place, so code still
                    ' holding the old instance keeps the old order.
                    CachedMeldungen = New ObservableCollection(Of clsMeldung)(From x In CachedMeldungen Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedMeldungen", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedRegeln) Then
                    CachedRegeln = New ObservableCollection(Of clsRegel)(From x In CachedRegeln Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedRegeln", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedFormeln) Then
                    CachedFormeln = New ObservableCollection(Of clsFormel)(From x In CachedFormeln Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedFormeln", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedMailClients) Then
                    CachedMailClients = New ObservableCollection(Of clsMail)(From x In CachedMailClients Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedMailClients", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedMacros) Then
                    CachedMacros = New ObservableCollection(Of clsMacro)(From x In CachedMacros Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedMacros", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedMacroVorlagen) Then
                    CachedMacroVorlagen = New ObservableCollection(Of clsMacroVorlage)(From x In CachedMacroVorlagen Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedMacroVorlagen", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedFilterIN) Then
                    ' Input filters are ordered by sourceSimon, not by sName.
                    CachedFilterIN = New ObservableCollection(Of clsFilterIN)(From x In CachedFilterIN Order By x.sourceSimon.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedFilterIN", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedSchemaXAML) Then
                    For Each _schema In CachedSchemaXAML
                        ' A missing bez gets a default before sorting, although the sort key is
                        ' sName.
                        If IsNothing(_schema.bez) Then _schema.bez = "Neues Schema"
                    Next
                    CachedSchemaXAML = New ObservableCollection(Of clsSchemaXAML)(From x In CachedSchemaXAML Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedSchemaXAML", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedUser) Then
                    ' Users are ordered by Benutzername.
                    CachedUser = New ObservableCollection(Of clsUser)(From x In CachedUser Order By x.Benutzername.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedUser", True)
                LogError(ex, True)
            End Try

            Try
                If Not IsNothing(CachedExports) Then
                    CachedExports = New ObservableCollection(Of clsExport)(From x In CachedExports Order By x.sName.ToLower.ToString)
                End If
            Catch ex As Exception
                LogInfo("CachedExports", True)
                LogError(ex, True)
            End Try
        Catch ex As Exception
            LogError(ex, True)
        End Try

    End Sub

    Public Shared Sub SendUDP(senderName As String, ip As String, port As Integer, data As List(Of String), encryption As CryptWithSalt)
    End Sub
    Public Sub SendUDP(_feld1 As String, _feld2 As String, _feld3 As String, _feld4 As String, _feld5 As String, _feld6 As String,
                         Optional OnlyIP As String = "", Optional OptionalIName As String = "",
                         Optional OptionalITyp As clsSiMonInstanz.InstanzTyp = clsSiMonInstanz.InstanzTyp._Unknown)
    End Sub

    ''' <summary>
    ''' Updates WERTNR and WERTTEXT of the entry whose BEZ matches exactly, case-sensitively unlike
    ''' FillXNSystemVariables, or else appends a new entry. Both values are overwritten, so leaving
    ''' out _wert sets the text to an empty string. Only the append goes through TrySync; updates
    ''' run on the calling thread.
    ''' </summary>
    Public Sub AddOrChangeXNSystem(_bez As String, Optional _wert As String = "", Optional _nr As Long = 0,
                                   Optional threadContext As SynchronizationContext = Nothing)
        Try
            If CachedXNSystem.Select(Function(x) x.BEZ).Contains(_bez) Then
                Dim existingXNSystem = CachedXNSystem.FirstOrDefault(Function(x) x.BEZ = _bez)
                If Not IsNothing(existingXNSystem) Then
                    existingXNSystem.WERTNR = _nr
                    existingXNSystem.WERTTEXT = _wert
                End If
            Else
                Dim newID As Integer = 1
                If Not IsNothing(CachedXNSystem) Then
                    If CachedXNSystem.Count > 0 Then
                        ' The new ID is the highest existing ID plus one: IDs 1, 4 and 7 give 8.
                        ' Gaps are not reused, and an empty list gives 1.
                        newID = CachedXNSystem.Select(Function(x) x.ID).Max + 1
                    End If
                End If

                ' newID is computed before the add is marshalled, so it is fixed on the caller's
                ' thread.
                Dim addXNSystem = Sub()
                                      Dim _XNSystem = New clsXNSystem(newID) With {
                                          .BEZ = _bez,
                                          .WERTNR = _nr,
                                          .WERTTEXT = _wert
                                      }
                                      CachedXNSystem.Add(_XNSystem)
                                  End Sub
                ' With a context such as the UI thread's, the Add runs on that thread, which bound
                ' collections may require.
                TrySync(New Action(Sub() addXNSystem()), threadContext)
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when the cache is missing or empty or when no BEZ matches; the match is
    ''' case-sensitive.
    ''' </summary>
    Public Function GetXNSystemEntry(_bez As String) As clsXNSystem
        If CachedXNSystem Is Nothing OrElse CachedXNSystem.Count = 0 Then Return Nothing
        Return CachedXNSystem.FirstOrDefault(Function(x) x.BEZ = _bez)
    End Function
    ''' <summary>
    ''' Changes only the IsCrypted flag; an unknown BEZ creates no entry and has no effect.
    ''' </summary>
    Public Sub XNSystemSwitchSetEncryptedFlag(_bez As String, isEncrypted As Boolean)
        Try
            Dim existingXNSystem As clsXNSystem = CachedXNSystem.FirstOrDefault(Function(x) x.BEZ = _bez)
            If Not IsNothing(existingXNSystem) Then
                existingXNSystem.IsCrypted = isEncrypted
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    Public Overridable Sub ReloadIO(Optional IO As String = "*")
    End Sub

    ''' <summary>
    ''' Every store method takes xNetValueStorageLock, so threads cannot interleave reads and writes
    ''' on the dictionary.
    ''' </summary>
    Public Sub ClearXNetValueStorage()
        Try
            SyncLock xNetValueStorageLock
                xNetValueStorage.Clear()
            End SyncLock
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the value or overwrites an existing one. A Nothing key makes the dictionary throw,
    ''' which is logged.
    ''' </summary>
    Public Sub AddValueOrChangeToXNetValueStorage(key As String, value As Object)
        Try
            SyncLock xNetValueStorageLock
                If Not xNetValueStorage.ContainsKey(key) Then
                    xNetValueStorage.Add(key, value)
                Else
                    xNetValueStorage(key) = value
                End If
            End SyncLock
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' A missing key is silently ignored.
    ''' </summary>
    Public Sub RemoveValueFromXNetValueStorage(key As String)
        Try
            SyncLock xNetValueStorageLock
                If xNetValueStorage.ContainsKey(key) Then
                    xNetValueStorage.Remove(key)
                End If
            End SyncLock
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Insert-only: an existing value is kept, unlike AddValueOrChangeToXNetValueStorage, which
    ''' overwrites it.
    ''' </summary>
    Public Sub AddValueToXNetValueStorage(key As String, value As Object)
        Try
            SyncLock xNetValueStorageLock
                If Not xNetValueStorage.ContainsKey(key) Then
                    xNetValueStorage.Add(key, value)
                End If
            End SyncLock
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a snapshot copied under the lock, so callers can enumerate it without holding the
    ''' lock. Only the dictionary is new; its values are the same object references. If copying
    ''' fails, the entries copied so far are returned.
    ''' </summary>
    Public Function GetCopyOfXNetValueStorage() As Dictionary(Of String, Object)
        Dim _result As New Dictionary(Of String, Object)

        Try
            SyncLock xNetValueStorageLock
                For Each keyValuePair In xNetValueStorage
                    _result.Add(keyValuePair.Key, keyValuePair.Value)
                Next
            End SyncLock
        Catch ex As Exception
            LogError(ex, True)
        End Try

        Return _result
    End Function

    ''' <summary>
    ''' With no context, runs the action right away on the calling thread. Otherwise context.Send
    ''' runs it on that context and blocks until it finishes. Exceptions from the action reach the
    ''' caller, which is why AddOrChangeXNSystem wraps the call in its own try.
    ''' </summary>
    Protected Sub TrySync(callAction As Action, Optional context As SynchronizationContext = Nothing)
        If context Is Nothing Then
            callAction.Invoke()
        Else
            context.Send(Sub(state) callAction.Invoke(), Nothing)
        End If
    End Sub
End Class
