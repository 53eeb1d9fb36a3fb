' Restores the cache from a directory of exported text files. StartImport builds one
' clsImportSettings holding the directory, an optional decrypter and a synchronization context,
' and passes it to a table of per-section import functions, stopping at the first one that reports
' failure. Each import function here opens its own fixed file name and decrypts the stream when an
' encrypter is present. It then deserializes the file with XmlSerializer and either merges entries
' by name into the matching cached collection or replaces that collection outright. Additions and
' replacements that go through TrySync receive the caller's context, while in-place updates of
' existing entries run on the importing thread.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security
Imports System.Threading
Imports System.Xml.Serialization
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CryptoLib
Imports SiModul.Types.Behavior
Imports SiModul.Types.Runtime

Partial Public MustInherit Class clsCacheBase
    Inherits ObservableObject

#Region "ImportAll"
    ''' <summary>
    ''' Returns True only when every handler in the table returned True. Returns False when a
    ''' handler fails or when anything in setup throws, and the latter is logged. moduleWithError is
    ''' written only on failure, so a caller that reads it afterwards should give it a known value
    ''' before the call.
    ''' </summary>
    Public Function StartImport(ByVal DirPath As String, Optional ByVal skipEncryption As Boolean = False, Optional ByVal CryptPass As String = "", Optional threadContext As SynchronizationContext = Nothing, Optional ByRef moduleWithError As String = "", Optional progress As IProgress(Of clsDateString) = Nothing) As Boolean
        Try
            ' Stays Nothing when skipEncryption is True, which makes every handler read its file
            ' as plain text.
            Dim FileEncrypter As CryptWithSalt = Nothing

            If Not skipEncryption Then
                ' Only Nothing selects the shared xNetAES instance; any other CryptPass value is
                ' turned into a secure string and combined with AES_Salt in a fresh encrypter.
                If CryptPass Is Nothing Then
                    FileEncrypter = xNetAES
                Else
                    FileEncrypter = New CryptWithSalt(SecureStrings.ConvertToSecureString(CryptPass), AES_Salt)
                End If
            End If

            ' importFailed and aktVorgang carry the first failure from one loop iteration to the
            ' next.
            Dim importFailed As Boolean = False
            Dim aktVorgang As String = ""
            ' Maps a progress caption to its import function. Every handler receives the same
            ' settings object and reports success as a Boolean. For the handlers in this file a
            ' missing file counts as success, so an absent section is skipped rather than failing
            ' the run.
            Dim helpArray As New Dictionary(Of String, Func(Of clsImportSettings, Boolean)) From {
                    {"Schemas", AddressOf ImportSchemas},
                    {"XNSystem", AddressOf ImportXNSystem},
                    {"XNSystemHistory", AddressOf ImportXNSystemHistory},
                    {"Users", AddressOf ImportUsers},
                    {"DataKonfigs", AddressOf ImportDataKonfigs},
                    {"MailClients", AddressOf ImportMailClients},
                    {"CMICGINET", AddressOf ImportConfigCMICGINET},
                    {"Regeln", AddressOf ImportRegeln},
                    {"Formeln", AddressOf ImportFormeln},
                    {"Meldungen", AddressOf ImportMeldungen},
                    {"FilterIN", AddressOf ImportFilterIN},
                    {"Bilder", AddressOf ImportBilder},
                    {"UDPCMIWrite", AddressOf ImportConfigUDPCMIWrite},
                    {"UDPCMIRead", AddressOf ImportConfigUDPCMIRead},
                    {"UDPCGIDATA", AddressOf ImportConfigCMICGIDATA},
                    {"Macros", AddressOf ImportMacros},
                    {"MacroVorlagen", AddressOf ImportMacrovorlagen},
                    {"BasicUDP", AddressOf ImportBasicUDP},
                    {"KNXNet", AddressOf ImportConfigKNXNet},
                    {"KNXr", AddressOf ImportConfigKNXr},
                    {"KNXw", AddressOf ImportConfigKNXw},
                    {"APIClasses", AddressOf ImportConfigAPIClasses},
                    {"APIMethods", AddressOf ImportConfigAPIMethods},
                    {"BacNetProperty", AddressOf ImportConfigBacNetProperty},
                    {"BacNetTransport", AddressOf ImportConfigBacNetTransportProperty},
                    {"BacNetServerProperty", AddressOf ImportConfigBacNetServerProperty},
                    {"Beckhoff", AddressOf ImportConfigBeckhoff},
                    {"ModBusMaster", AddressOf ImportModBusMaster},
                    {"ModBusSlave", AddressOf ImportModBusSlave},
                    {"OPCClients", AddressOf ImportOPCClients},
                    {"SNMP", AddressOf ImportConfigSNMP},
                    {"Exports", AddressOf ImportExport},
                    {"NeuralNets", AddressOf ImportNeuralNets},
                    {"s7", AddressOf ImportS7},
                    {"HostWebsocketConnectors", AddressOf ImportHostWebsocketConnector}
            }
            ' A single settings instance is shared by all handlers, so they read from the same
            ' directory, use the same decrypter and pass the same context on.
            Dim settings As New clsImportSettings(DirPath, FileEncrypter, threadContext)
            For Each item As KeyValuePair(Of String, Func(Of clsImportSettings, Boolean)) In helpArray
                ' After the first failure every entry enumerated later is skipped. For example, if
                ' "Users" fails, no handler after it runs, but whatever earlier handlers put into
                ' the cache stays there because nothing is rolled back.
                If importFailed Then Continue For

                Dim caption = item.Key
                Dim handler = item.Value
                ' Each handler is called directly and has returned before the next one is called.
                Dim result = handler(settings)

                ' Progress is reported once per handler that actually ran, and the caption is the
                ' only thing identifying the section in the message.
                If result Then
                    If progress IsNot Nothing Then progress.Report(New clsDateString($"Importing {caption} has finished"))
                Else
                    If progress IsNot Nothing Then progress.Report(New clsDateString($"Importing {caption} had some issues"))
                    aktVorgang = caption
                    importFailed = True
                End If

                If importFailed Then
                    ' Set only once, because importFailed blocks every later handler from running.
                    moduleWithError = aktVorgang
                End If
            Next

            ' True here means the loop finished without any handler returning False.
            Return Not importFailed
        Catch ex As Exception
            ' Anything thrown while building the encrypter or the table, or by a handler that does
            ' not catch its own errors, ends the run here.
            LogError(ex, True)
        End Try

        Return False
    End Function

#Region "import"
    ''' <summary>
    ''' Merges users from Benutzer.txt into CachedUser, matching on Benutzername. A known user has
    ''' its hash settings, password, rights and startup schema overwritten, and an unknown one is
    ''' added. Returns True when the file is absent or the merge completes, and False after logging
    ''' when opening, decrypting or deserializing throws.
    ''' </summary>
    Public Function ImportUsers(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "Benutzer.txt")

            If File.Exists(filePath) Then
                ' The raw file reader is opened first. When an encrypter is set, it is replaced by
                ' the reader that ForImportConvertAndDecrypt returns, and that replacement is the
                ' one closed later.
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsUser)))
                ' XmlSerializer throws if the file's root element does not match
                ' ObservableCollection(Of clsUser). The exception is caught below, this handler
                ' returns False, and the whole import stops.
                Dim cachedUsers As ObservableCollection(Of clsUser) = deserializer.Deserialize(reader)

                For Each it As clsUser In cachedUsers
                    ' The match uses only Benutzername, so an imported user with a known name
                    ' always updates that user, whatever its other fields contain.
                    If CachedUser.Select(Function(y) y.Benutzername).Contains(it.Benutzername) Then
                        Dim User = CachedUser.FirstOrDefault(Function(x) x.Benutzername = it.Benutzername)
                        ' Iterations and salt are copied onto the user before SetPassword is
                        ' called, so that call runs against the imported values.
                        User.HashIterations = it.HashIterations
                        User.HashSalt = it.HashSalt
                        ' A stored hash takes precedence. Only when the export carries no
                        ' PasswortHash is the plain Passwort passed to SetPassword.
                        If IsNothing(it.PasswortHash) Then
                            User.SetPassword(it.Passwort)
                        Else
                            User.SetPassword(it.PasswortHash)
                        End If
                        User.rightCalcView = it.rightCalcView
                        User.rightConfigView = it.rightConfigView
                        User.rightDKView = it.rightDKView
                        User.rightRegelView = it.rightRegelView
                        User.rightUserView = it.rightUserView
                        User.rightXAMLView = it.rightXAMLView
                        User.startupSchema = it.startupSchema
                    Else
                        ' Only additions change which users the collection contains, and only they
                        ' are routed through TrySync with the caller's context.
                        TrySync(Sub()
                                    CachedUser.Add(it)
                                End Sub, context)
                    End If
                Next

                ' The reader is closed only here and in the Catch. Clearing the locals afterwards
                ' just drops the references.
                reader.Close()
                cachedUsers = Nothing
                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            ' Depending on how far the Try got, reader is either the decrypting wrapper or still
            ' the raw file reader, and whichever is current is closed.
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Unlike the merging imports, this one replaces CachedFilterIN as a whole, and it assigns
    ''' directly rather than through TrySync.
    ''' </summary>
    Public Function ImportFilterIN(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "FilterIN.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsFilterIN)))
                Dim cached As ObservableCollection(Of clsFilterIN) = deserializer.Deserialize(reader)

                ' The collection assigned holds exactly the entries read from FilterIN.txt;
                ' nothing from the previous collection is merged into it.
                CachedFilterIN = cached

                reader.Close()
                cached = Nothing
                deserializer = Nothing

                reader = Nothing

            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Merges rules from Regeln.txt into CachedRegeln by sName. An existing rule gets every listed
    ''' field overwritten in place, and a new one is added through TrySync.
    ''' </summary>
    Public Function ImportRegeln(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "Regeln.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsRegel)))
                Dim cached As ObservableCollection(Of clsRegel) = deserializer.Deserialize(reader)

                For Each it As clsRegel In cached
                    ' sName is the merge key and is never overwritten. A rule whose sName changed
                    ' in the export is therefore added as a second rule instead of updating the
                    ' old one.
                    If CachedRegeln.Select(Function(y) y.sName).Contains(it.sName) Then
                        Dim User = CachedRegeln.FirstOrDefault(Function(x) x.sName = it.sName)
                        User.BOperator = it.BOperator
                        User.FTargetDataKonfig = it.FTargetDataKonfig
                        User.FTyp = it.FTyp
                        User.FValue = it.FValue
                        User.IstAktiv = it.IstAktiv
                        User.TriggerAlways = it.TriggerAlways
                        User.TTargetDataKonfig = it.TTargetDataKonfig
                        User.TTyp = it.TTyp
                        User.TValue = it.TValue
                        User.RegelDetails = it.RegelDetails
                        User.RegelErg = it.RegelErg
                    Else
                        TrySync(Sub()
                                    CachedRegeln.Add(it)

                                End Sub, context)
                    End If
                Next

                reader.Close()

                cached = Nothing
                deserializer = Nothing
                reader = Nothing

            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Follows the same merge as ImportRegeln, keyed on sName. For an existing entry it copies
    ''' Text1 to Text5, Typ and Ziel.
    ''' </summary>
    Public Function ImportMeldungen(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "Meldungen.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If

                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsMeldung)))

                Dim cachedMeldung As ObservableCollection(Of clsMeldung) = deserializer.Deserialize(reader)

                For Each it As clsMeldung In cachedMeldung
                    ' An empty collection in the file leaves CachedMeldungen untouched and still
                    ' returns True.
                    If CachedMeldungen.Select(Function(y) y.sName).Contains(it.sName) Then
                        Dim User = CachedMeldungen.FirstOrDefault(Function(x) x.sName = it.sName)
                        User.Text1 = it.Text1
                        User.Text2 = it.Text2
                        User.Text3 = it.Text3
                        User.Text4 = it.Text4
                        User.Text5 = it.Text5
                        User.Typ = it.Typ
                        User.Ziel = it.Ziel
                    Else
                        TrySync(Sub()
                                    CachedMeldungen.Add(it)

                                End Sub, context)
                    End If
                Next

                reader.Close()
                cachedMeldung = Nothing
                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Merges Formeln.txt into CachedFormeln by sName, copying bez, formel and IstAktiv onto a
    ''' match. The match already has the same sName, so assigning it leaves the key unchanged.
    ''' </summary>
    Public Function ImportFormeln(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "Formeln.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If

                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsFormel)))

                Dim importedFormeln As ObservableCollection(Of clsFormel) = deserializer.Deserialize(reader)

                For Each it As clsFormel In importedFormeln
                    If CachedFormeln.Select(Function(y) y.sName).Contains(it.sName) Then
                        Dim User = CachedFormeln.FirstOrDefault(Function(x) x.sName = it.sName)
                        User.bez = it.bez
                        User.sName = it.sName
                        User.formel = it.formel
                        User.IstAktiv = it.IstAktiv
                    Else
                        TrySync(Sub()
                                    CachedFormeln.Add(it)
                                End Sub, context)
                    End If
                Next

                reader.Close()

                importedFormeln = Nothing
                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads System.txt as a plain List and hands each entry to AddOrChangeXNSystem together with
    ''' the context, leaving the choice between create and update to that method.
    ''' </summary>
    Public Function ImportXNSystem(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "System.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(List(Of clsXNSystem)))

                Dim cachedXNSystem As List(Of clsXNSystem) = deserializer.Deserialize(reader)

                For Each it As clsXNSystem In cachedXNSystem
                    AddOrChangeXNSystem(it.BEZ, it.WERTTEXT, it.WERTNR, context)
                    ' The encrypted flag is set for a BEZ only after AddOrChangeXNSystem has been
                    ' called for that same BEZ.
                    XNSystemSwitchSetEncryptedFlag(it.BEZ, it.IsCrypted)
                Next

                reader.Close()

                cachedXNSystem = Nothing

                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Replaces the history instead of merging it. The List read from SystemHistory.txt becomes the
    ''' new CachedXNSystemHistory, so earlier history entries that are not in the file are not
    ''' carried into the new collection.
    ''' </summary>
    Public Function ImportXNSystemHistory(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "SystemHistory.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(List(Of clsXNSystemHistory)))
                Dim cached As List(Of clsXNSystemHistory) = deserializer.Deserialize(reader)

                ' Copying into a new ObservableCollection gives the cache a collection that raises
                ' change notifications, which the deserialized List does not.
                Dim cachedXNSystem As New ObservableCollection(Of clsXNSystemHistory)(cached)

                ' The assignment itself is routed through TrySync, unlike the direct assignment in
                ' ImportFilterIN.
                TrySync(Sub()
                            CachedXNSystemHistory = cachedXNSystem
                        End Sub, context)

                reader.Close()

                cached = Nothing
                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Merges Schemas.txt into CachedSchemaXAML by sName. A match receives only bXAML and bez, and
    ''' new schemas are added through TrySync.
    ''' </summary>
    Public Function ImportSchemas(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "Schemas.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)

                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsSchemaXAML)))
                Dim importedSchemas As ObservableCollection(Of clsSchemaXAML) = deserializer.Deserialize(reader)

                For Each it As clsSchemaXAML In importedSchemas
                    If CachedSchemaXAML.Select(Function(y) y.sName).Contains(it.sName) Then
                        Dim User = CachedSchemaXAML.FirstOrDefault(Function(x) x.sName = it.sName)
                        User.bXAML = it.bXAML
                        User.bez = it.bez
                    Else
                        TrySync(Sub()
                                    CachedSchemaXAML.Add(it)

                                End Sub, context)
                    End If
                Next

                reader.Close()
                importedSchemas = Nothing
                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Merges BasicUDP.txt into CachedBasicUDP by sName, copying Aktiv, Crypt, IP, Port and
    ''' refsName onto a match and adding unknown names through TrySync.
    ''' </summary>
    Public Function ImportBasicUDP(importSettings As clsImportSettings) As Boolean
        Dim reader As TextReader = Nothing
        Try
            Dim DirPath As String = importSettings.Path
            Dim FileEncrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext
            Dim filePath As String = Path.Combine(DirPath, "BasicUDP.txt")

            If File.Exists(filePath) Then
                reader = New StreamReader(filePath)
                Dim cacheBasicUDP As ObservableCollection(Of clsBasicUDP)
                If Not IsNothing(FileEncrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, FileEncrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsBasicUDP)))
                ' The deserialized value is assigned to the typed variable, so a file whose root
                ' does not match ObservableCollection(Of clsBasicUDP) fails in Deserialize and
                ' returns False through the Catch.
                cacheBasicUDP = deserializer.Deserialize(reader)

                For Each it As clsBasicUDP In cacheBasicUDP
                    If CachedBasicUDP.Select(Function(y) y.sName).Contains(it.sName) Then
                        Dim User = CachedBasicUDP.FirstOrDefault(Function(x) x.sName = it.sName)
                        User.Aktiv = it.Aktiv
                        User.Crypt = it.Crypt
                        User.IP = it.IP
                        User.Port = it.Port
                        User.refsName = it.refsName
                    Else
                        TrySync(Sub()
                                    CachedBasicUDP.Add(it)

                                End Sub, context)
                    End If
                Next

                reader.Close()
                cacheBasicUDP = Nothing
                deserializer = Nothing
                reader = Nothing
            End If
        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True
    End Function

#End Region

#End Region

End Class
