' Loads a cache object from a JSON object sent by the server, and writes single cached collections
' to text files in a chosen folder. FillCacheFromWebsocket reads the "datenpunkte" section into
' the datapoint dictionaries first and then reads the start-up entry from them. It then loads each
' other collection from its own JSON key and ends with the S7 configuration, whose parent links
' are set only after it is loaded. Most Export methods follow one path: serialize an
' ObservableCollection to XML in memory, pass the whole text through the optional CryptWithSalt,
' then replace a fixed-name file with the result. Every Export method catches its own exceptions
' and hands them to LogError, so a failed export returns normally and may leave no file.
' ExportBaseInformation instead writes a short plain-text info file with the server version and
' the export time.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml.Serialization
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Newtonsoft.Json.Linq

Partial Public MustInherit Class clsCacheBase
    Inherits ObservableObject

    ''' <summary>
    ''' Befüllt die lokalen Listen aus dem vom Server gelieferten WebsocketJObject
    ''' </summary>
    Public Shared Sub FillCacheFromWebsocket(cache As clsCacheBase, data As JObject)
        ' GetDKCacheDictionaries supplies the datapoint dictionaries, and the single "datenpunkte"
        ' section is applied to all of them in one call. This call has to run first, because the
        ' start-up lookup just below reads from NewDKCacheDictionary, and the API configs further
        ' down use the datapoints as parents. Every update in this method passes no logger.
        Dim collections = cache.GetDKCacheDictionaries()
        '********************************************************************************************
        UpdateCollectionsIfKeyExists(collections, data, "datenpunkte", Nothing)
        ' This runs only after the datapoint update, because it reads the entry the update just
        ' placed in NewDKCacheDictionary. TryGetValue writes its out value into xNetDKOnStartUp.
        ' As with standard dictionaries, when "@OnStartUp" is missing the target is set to Nothing
        ' rather than keeping a value from an earlier fill. The Boolean result is discarded, so a
        ' missing entry causes no error.
        cache.NewDKCacheDictionary.TryGetValue("@OnStartUp", cache.xNetDKOnStartUp)

        'SchemaXAML
        UpdateCollectionIfKeyExists(cache.CachedSchemaXAML, data, "schemaxaml", logger:=Nothing)

        'Bilder
        UpdateCollectionIfKeyExists(cache.CachedImages, data, "bilder", logger:=Nothing)

        'regeln
        UpdateCollectionIfKeyExists(cache.CachedRegeln, data, "regeln", logger:=Nothing)

        'meldungen
        UpdateCollectionIfKeyExists(cache.CachedMeldungen, data, "meldungen", logger:=Nothing)

        'Formeln
        UpdateCollectionIfKeyExists(cache.CachedFormeln, data, "formeln", logger:=Nothing)

        'Benutzer
        UpdateCollectionIfKeyExists(cache.CachedUser, data, "benutzer", logger:=Nothing)

        'Exports
        UpdateCollectionIfKeyExists(cache.CachedExports, data, "exports", logger:=Nothing)

        'Macros
        UpdateCollectionIfKeyExists(cache.CachedMacros, data, "macros", logger:=Nothing)

        'Macro-Vorlagen
        UpdateCollectionIfKeyExists(cache.CachedMacroVorlagen, data, "macrovorlagen", logger:=Nothing)


        'Mailclients
        UpdateCollectionIfKeyExists(cache.CachedMailClients, data, "email", logger:=Nothing)

        'Filter
        UpdateCollectionIfKeyExists(cache.CachedFilterIN, data, "eingangsfilter", logger:=Nothing)

        'systems
        UpdateCollectionIfKeyExists(cache.CachedXNSystem, data, "ini", logger:=Nothing)
        ' Each call ties one JSON key to one cached collection, and the collections are filled in
        ' this fixed order. For example, the system settings come under "ini" and their history
        ' under "systemhistory". A new server section therefore needs its own call with the exact
        ' key string.
        UpdateCollectionIfKeyExists(cache.CachedXNSystemHistory, data, "systemhistory", logger:=Nothing)

        'basicudp
        UpdateCollectionIfKeyExists(cache.CachedBasicUDP, data, "basicudp", logger:=Nothing)

        'host-connector
        UpdateCollectionIfKeyExists(cache.CachedHostWebsocketConnectors, data, "websocketconnectors", logger:=Nothing)

        'ConfigCGIRead_Collect_Data
        UpdateCollectionIfKeyExists(Of clsConfigCMICGIDATA)(
        cache.ConfigCGIRead_Collect_Data,
        data,
        "configcgidata",
        logger:=Nothing)

        'ConfigCGIRead_Collect_Net
        UpdateCollectionIfKeyExists(Of clsConfigCMICGINET)(
        cache.ConfigCGIRead_Collect_Net,
        data,
        "configcginet",
        logger:=Nothing)

        'ConfigUDPCMIRead_Collect
        UpdateCollectionIfKeyExists(Of clsConfigUDPCMI)(
        cache.ConfigUDPCMIRead_Collect,
        data,
        "configudpread",
        logger:=Nothing)

        'ConfigUDPCMIWrite_Collect
        UpdateCollectionIfKeyExists(Of clsConfigUDPCMI)(
        cache.ConfigUDPCMIWrite_Collect,
        data,
        "configudpwrite",
        logger:=Nothing)

        'KNXNet_Collect
        UpdateCollectionIfKeyExists(Of clsConfigKNXNet)(
        cache.ConfigKNXNet_Collect,
        data,
        "configknxnet",
        logger:=Nothing)

        'KNXDataR_Collect
        UpdateCollectionIfKeyExists(Of clsConfigKNXData)(
        cache.ConfigKNXDataR_Collect,
        data,
        "configknxr",
        logger:=Nothing)

        'KNXDataW_Collect
        UpdateCollectionIfKeyExists(Of clsConfigKNXData)(
        cache.ConfigKNXDataW_Collect,
        data,
        "configknxw",
        logger:=Nothing)

        'BACnetTransport_Collect
        UpdateCollectionIfKeyExists(Of clsBACnetTransport)(
        cache.ConfigBACnetTransport_Collect,
        data,
        "configbacnett",
        logger:=Nothing)

        'BACnetProperty_Collect
        UpdateCollectionIfKeyExists(Of clsBACnetProperty)(
        cache.ConfigBACnetProperty_Collect,
        data,
        "configbacnetp",
        logger:=Nothing)

        'BACnetServerProperty_Collect
        UpdateCollectionIfKeyExists(Of clsBACnetServerProperty)(
        cache.ConfigBACnetServerProperty_Collect,
        data,
        "configbacnetserverp",
        logger:=Nothing)

        'BECKHOFF
        UpdateCollectionIfKeyExists(Of clsConfigBeckhoffNet)(
        cache.ConfigBeckhoff_Collect,
        data,
        "configbeckhoff",
        logger:=Nothing)

        'ConfigNModBusMaster_Collect
        UpdateCollectionIfKeyExists(Of clsConfigNModBusMaster)(
        cache.ConfigNModBusMaster_Collect,
        data,
        "configmodbusm",
        logger:=Nothing)

        'ConfigNModBusSlave_Collect
        UpdateCollectionIfKeyExists(Of clsConfigNModbusSlave)(
        cache.ConfigNModBusSlave_Collect,
        data,
        "configmodbuss",
        logger:=Nothing)

        'KNNS
        UpdateCollectionIfKeyExists(Of clsConfigNeuralNet)(
        cache.CachedNeuralNetConfig,
        data,
        "neuralnets",
        logger:=Nothing)

        'OPC
        UpdateCollectionIfKeyExists(Of clsConfigOPCClient)(
        cache.ConfigOPCClient_Collect,
        data,
        "opcclients",
        logger:=Nothing)

        '********************************************************************************************
        'Die ConfigAPICollection kann nur klappen, wenn die Datenpunkte + Regeln + Schemas geladen wurden
        'da diese als Parents für die Configs Klassen gesetzt werden

        'ConfigApiClass_Collect
        UpdateCollectionIfKeyExists(Of clsConfigApiClass)(cache.ConfigApiClass_Collect,
        data,
        "configapiclasses",
        logger:=Nothing)

        'ConfigApiMethod_Collect
        UpdateCollectionIfKeyExists(Of clsConfigApiMethod)(
        cache.ConfigApiMethod_Collect,
        data,
        "configapimethods",
        logger:=Nothing)

        'ConfigSNMPManager_Collect
        UpdateCollectionIfKeyExists(Of clsConfigSNMPManager)(
        cache.ConfigSNMPManager_Collect,
        data,
        "configsnmp",
        logger:=Nothing)

        'S7Collection Parents auslesen
        UpdateCollectionIfKeyExists(Of clsConfigS7Base)(
        cache.CachedS7Config,
        data,
        "s7config",
        logger:=Nothing)

        ' This has to follow the "s7config" update above, because SetS7Parents works on whatever
        ' CachedS7Config holds at that moment. Calling it earlier would link parents for the
        ' previous contents.
        SetS7Parents(cache)

    End Sub

    ''' <summary>
    ''' Passes only the cache's CachedS7Config to the static clsConfigS7Base.SetS7ConfigParents, so
    ''' the fill routine does not need to know how S7 parents are linked.
    ''' </summary>
    Private Shared Sub SetS7Parents(cache As clsCacheBase)
        clsConfigS7Base.SetS7ConfigParents(cache.CachedS7Config)
    End Sub


    ''' <summary>
    ''' Writes CachedUser as XML to Benutzer.txt in DirPfad, encrypted when myEncrypter is given.
    ''' The other collection exports below repeat these same steps and change only the element type,
    ''' the source collection and the file name.
    ''' </summary>
    Public Sub ExportUsers(DirPfad As String,
                           Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            ' The target folder must already exist, because neither File.Create nor StreamWriter
            ' creates directories. A missing folder raises DirectoryNotFoundException, which ends
            ' up in the Catch and is only logged.
            Dim ExportFilename As String = Path.Combine(DirPfad, "Benutzer.txt")

            Dim ExportString = ""
            ' The serializer is built for the list type ObservableCollection(Of clsUser), so the
            ' XML root stands for the whole list and each user is a child element. A member the
            ' serializer cannot handle makes construction or Serialize throw before any file is
            ' touched.
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsUser)))

            ' The whole XML document is kept in memory, so it can be encrypted as one string and
            ' no file is written if serialization fails. The file is created or overwritten only
            ' after this block succeeds.
            Using writer As New StringWriter()
                x.Serialize(writer, CachedUser)

                ' Without an encrypter the plain XML text goes into the file. With one, the whole
                ' document is replaced by the string that Encrypt returns. A reader must then
                ' decrypt with a matching CryptWithSalt before it can deserialize.
                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                ' Both branches leave the same result: a StreamWriter opened on a path without
                ' append either creates the file or truncates it. The file therefore holds
                ' ExportString followed by one Environment.NewLine, for example the XML text plus
                ' CRLF on Windows.
                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                ' Opening the StreamWriter on the existing file empties it, and that is what
                ' removes the previous export. Close flushes the text; an exception before Close
                ' would leave the writer undisposed until collection.
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            ' After logging, the method returns as if it had succeeded, so callers cannot tell
            ' from the call whether Benutzer.txt was written.
            LogError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Writes Simon.info in plain text, with no encryption option. It holds two lines: the server
    ''' version and the local time of the export. File.WriteAllText creates the file or overwrites
    ''' it completely.
    ''' </summary>
    Public Sub ExportBaseInformation(DirPfad As String)
        Try
            ' Kombinierter Pfad und Dateiname
            Dim ExportFilename As String = Path.Combine(DirPfad, "Simon.info")

            ' StringBuilder für effiziente Textverarbeitung
            Dim textBuilder As New System.Text.StringBuilder()

            ' The ?. operator gives Nothing both when xNetDKHostAssemblyVersion itself is Nothing
            ' and when its LastValue is Nothing, and both cases lead to the fallback text below.
            Dim SimonServerVersion = xNetDKHostAssemblyVersion?.LastValue
            If SimonServerVersion Is Nothing Then
                SimonServerVersion = "< 3.6.0.0"
            End If
            ' Text hinzufügen
            textBuilder.Append("Simon-Version: ").AppendLine(SimonServerVersion)

            ' Aktuelle Zeit hinzufügen
            textBuilder.Append("Timestamp: ").AppendLine(DateTime.Now.ToString())

            ' Text in die Datei schreiben
            File.WriteAllText(ExportFilename, textBuilder.ToString())

        Catch ex As Exception
            ' Errors such as a missing folder or denied access are only logged here, exactly as in
            ' the collection exports.
            LogError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Same serialize, optionally encrypt, then write sequence as ExportUsers, applied to
    ''' CachedFilterIN and written to FilterIN.txt. That collection is the one filled from the
    ''' "eingangsfilter" key.
    ''' </summary>
    Public Sub ExportFilterIN(DirPfad As String,
                              Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "FilterIN.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsFilterIN)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedFilterIN)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedMeldungen and written to Meldungen.txt. The
    ''' serializer type must stay ObservableCollection(Of clsMeldung) to match the collection being
    ''' serialized.
    ''' </summary>
    Public Sub ExportMeldungen(DirPfad As String,
                               Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Meldungen.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsMeldung)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedMeldungen)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub


    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedBasicUDP, which is filled from the "basicudp"
    ''' key. The result goes to BasicUDP.txt.
    ''' </summary>
    Public Sub ExportBasicUDP(DirPfad As String,
                                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "BasicUDP.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsBasicUDP)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedBasicUDP)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedFormeln, which is loaded from the "formeln"
    ''' key. The result goes to Formeln.txt.
    ''' </summary>
    Public Sub ExportFormeln(DirPfad As String,
                             Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Formeln.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsFormel)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedFormeln)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedRegeln and written to Regeln.txt. It replaces
    ''' any earlier Regeln.txt in the same folder.
    ''' </summary>
    Public Sub ExportRegeln(DirPfad As String,
                            Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Regeln.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsRegel)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedRegeln)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedNeuralNetConfig, which comes from the
    ''' "neuralnets" key. The file name is NeuralNet.txt in the singular.
    ''' </summary>
    Public Sub ExportNeuralNets(DirPfad As String,
                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "NeuralNet.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsConfigNeuralNet)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedNeuralNetConfig)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Writes CachedS7Config to s7.txt. The serializer is typed to the base class clsConfigS7Base,
    ''' so items of derived types can be written only if XmlSerializer knows those types, for
    ''' example through XmlInclude on the base. Otherwise Serialize throws and the error is only
    ''' logged.
    ''' </summary>
    Public Sub ExportS7(DirPfad As String,
                               Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "s7.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsConfigS7Base)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedS7Config)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub


    ''' <summary>
    ''' Exports either all of CachedSchemaXAML or only the given selection to Schemas.txt. With
    ''' onlyselected left False, SelectedItems is not read at all.
    ''' </summary>
    Public Sub ExportSchemas(DirPfad As String,
                     Optional onlyselected As Boolean = False,
                     Optional ByRef myEncrypter As CryptWithSalt = Nothing,
                     Optional ByVal SelectedItems As System.Collections.IEnumerable = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Schemas.txt")


            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsSchemaXAML)))

            If onlyselected = False Then
                'Alle exportieren
                Using writer As New StringWriter()
                    x.Serialize(writer, CachedSchemaXAML)

                    If myEncrypter Is Nothing Then
                        ExportString = writer.ToString
                    Else
                        ExportString = myEncrypter.Encrypt(writer.ToString)

                    End If

                End Using
            Else
                'nur ausgewählte durchlassen
                Dim templist As New ObservableCollection(Of clsSchemaXAML)

                ' When onlyselected is True, every selected item must be a clsSchemaXAML, or
                ' DirectCast throws InvalidCastException. A Nothing SelectedItems throws when it
                ' is enumerated. Either way the exception is logged and no file is written,
                ' because writing comes later. An empty selection gives an XML document with an
                ' empty list.
                For Each itm As Object In SelectedItems
                    templist.Add(DirectCast(itm, clsSchemaXAML))
                Next

                ' The selection is copied into a list of the same collection type, so a partial
                ' export has the same root element as a full one and can be read the same way.
                Using writer As New StringWriter()
                    x.Serialize(writer, templist)

                    If myEncrypter Is Nothing Then
                        ExportString = writer.ToString
                    Else
                        ExportString = myEncrypter.Encrypt(writer.ToString)

                    End If

                End Using

                templist = Nothing
            End If


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedXNSystem, the collection filled from the
    ''' "ini" key, and written to System.txt.
    ''' </summary>
    Public Sub ExportXNSYSTEM(DirPfad As String,
                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "System.txt")

            Dim ExportString = ""

            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsXNSystem)))

            Using writer As New StringWriter()

                ' Serialize names CachedXNSystem in full, so the result is the same as a plain
                ' Serialize call outside the With block.
                With CachedXNSystem
                    x.Serialize(writer, CachedXNSystem)

                    If myEncrypter Is Nothing Then
                        ExportString = writer.ToString
                    Else
                        ExportString = myEncrypter.Encrypt(writer.ToString)

                    End If

                End With

            End Using 'writer

            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If

        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub


    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedXNSystemHistory, which is filled from
    ''' "systemhistory". The result goes to SystemHistory.txt, kept separate from System.txt so the
    ''' two can be exported independently.
    ''' </summary>
    Public Sub ExportXNSYSTEMHistory(DirPfad As String,
                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "SystemHistory.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsXNSystemHistory)))

            Using writer As New StringWriter()

                With CachedXNSystemHistory
                    x.Serialize(writer, CachedXNSystemHistory)

                    If myEncrypter Is Nothing Then
                        ExportString = writer.ToString
                    Else
                        ExportString = myEncrypter.Encrypt(writer.ToString)

                    End If

                End With

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedMacros and written to Macros.txt. The macro
    ''' templates go to a separate file through ExportMacroVorlagen.
    ''' </summary>
    Public Sub ExportMacros(DirPfad As String,
                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Macros.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsMacro)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedMacros)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Works like ExportSchemas, but for clsMacroVorlage items and the file Macrovorlagen.txt. The
    ''' parameter order is onlySelected, myEncrypter, SelectedItems, so a caller passing a selection
    ''' without an encrypter must skip the third argument or name the parameters.
    ''' </summary>
    Public Sub ExportMacroVorlagen(DirPfad As String,
                    Optional onlySelected As Boolean = False,
                     Optional ByRef myEncrypter As CryptWithSalt = Nothing,
                     Optional ByVal SelectedItems As System.Collections.IEnumerable = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Macrovorlagen.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsMacroVorlage)))

            If onlySelected = False Then
                Using writer As New StringWriter()
                    x.Serialize(writer, CachedMacroVorlagen)

                    If myEncrypter Is Nothing Then
                        ExportString = writer.ToString
                    Else
                        ExportString = myEncrypter.Encrypt(writer.ToString)

                    End If

                End Using
            Else
                'nur ausgewählte durchlassen
                Dim templist As New ObservableCollection(Of clsMacroVorlage)

                ' Any selected object that is not a clsMacroVorlage makes DirectCast throw. The
                ' exception is logged and the existing Macrovorlagen.txt stays unchanged.
                For Each itm As Object In SelectedItems
                    templist.Add(DirectCast(itm, clsMacroVorlage))
                Next

                Using writer As New StringWriter()
                    x.Serialize(writer, templist)

                    If myEncrypter Is Nothing Then
                        ExportString = writer.ToString
                    Else
                        ExportString = myEncrypter.Encrypt(writer.ToString)

                    End If

                End Using

                templist = Nothing

            End If


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Same sequence as ExportUsers, applied to CachedExports, which comes from the "exports" key.
    ''' The result goes to Exports.txt.
    ''' </summary>
    Public Sub ExportExport(DirPfad As String,
                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
            Dim ExportFilename As String = Path.Combine(DirPfad, "Exports.txt")

            Dim ExportString = ""
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsExport)))

            Using writer As New StringWriter()
                x.Serialize(writer, CachedExports)

                If myEncrypter Is Nothing Then
                    ExportString = writer.ToString
                Else
                    ExportString = myEncrypter.Encrypt(writer.ToString)

                End If

            End Using


            'Datei löschen und neu anlegen
            If Not File.Exists(ExportFilename) Then

                File.Create(ExportFilename).Dispose()
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            Else
                Dim textWriter As TextWriter = New StreamWriter(ExportFilename)
                textWriter.Write("")
                textWriter.WriteLine(ExportString)
                textWriter.Close()
            End If


        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub

    Public Sub ExportModBus(DirPfad As String,
                       Optional ByRef myEncrypter As CryptWithSalt = Nothing)

        Try
        Catch ex As Exception
            LogError(ex, True)
        End Try


    End Sub


End Class ' clsCacheBase
