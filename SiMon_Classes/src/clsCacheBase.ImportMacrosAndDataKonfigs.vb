' Merges configuration collections from XML text files in an import folder into the live cache,
' one function per file. Each function opens a fixed file name under importSettings.Path. When
' importSettings.Encrypter is set, the function passes its reader through
' ForImportConvertAndDecrypt. It then deserializes the whole file with XmlSerializer and merges
' the result into the matching cache collection: entries already present, by name or for images by
' binary content, are overwritten field by field, and new ones are added through TrySync with
' importSettings.ThreadContext. Some collections are appended wholesale with AddRange and no
' duplicate check. A missing file returns True unchanged, and any exception is logged, the reader
' closed and False returned.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports CommunityToolkit.Mvvm.ComponentModel

Partial Public MustInherit Class clsCacheBase
    Inherits ObservableObject

    ''' <summary>
    ''' Merges Macros.txt into CachedMacros, keyed by sName. A macro whose name already exists has
    ''' all its numbered parameters, parameter names, text and template reference overwritten in
    ''' place. Any other macro is appended. The function returns True both after a merge and when
    ''' the file does not exist.
    ''' </summary>
    Public Function ImportMacros(importSettings As clsImportSettings) As Boolean

        ' Declared outside the Try so the Catch can still close it when opening, decrypting or
        ' deserializing throws.
        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            ' The file name is fixed, so a Path of D:\Import reads D:\Import\Macros.txt.
            Dim myFilepath As String = Path.Combine(datapath, "Macros" & ".txt")

            ' If the file is absent, nothing is read and the function falls through to Return
            ' True, so callers cannot tell "nothing to import" from a successful merge.
            If IO.File.Exists(myFilepath) Then
                ' Opened with StreamReader's default encoding detection. The reader variable may
                ' be replaced on the next lines, and every later Close acts on whichever reader it
                ' holds then.
                reader = New StreamReader(myFilepath)
                If Not PortingFromFramework.IsNothing(encrypter) Then
                    ' The returned reader replaces the file reader, so deserialization reads the
                    ' converted text instead of the raw file.
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                ' The file's XML must match the serialized shape of ObservableCollection(Of
                ' clsMacro). Otherwise Deserialize throws InvalidOperationException, which the
                ' Catch turns into False before any cache entry is touched.
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsMacro)))
                ' This local has the same name as the cache property, which is why the cache is
                ' addressed as Me.CachedMacros throughout the loop.
                Dim CachedMacros As ObservableCollection(Of clsMacro) = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsMacro))

                For Each Macro As clsMacro In CachedMacros
                    ' Each incoming macro scans the cache twice, once here and once in
                    ' FirstOrDefault, so the cost grows with cache size times file size.
                    If Me.CachedMacros.Select(Function(y) y.sName).Contains(Macro.sName) Then
                        ' FirstOrDefault returns the first name match, so if the cache holds two
                        ' macros with the same sName, only the first is updated.
                        Dim item2update = Me.CachedMacros.FirstOrDefault(Function(x) x.sName = Macro.sName)

                        ' Values are copied into the existing instance rather than replacing it,
                        ' so anything already holding a reference to this macro sees the new
                        ' values. sName, the key, is not copied, and properties not listed here
                        ' keep their cached values.
                        item2update.IntParam01 = Macro.IntParam01
                        item2update.IntParam02 = Macro.IntParam02
                        item2update.IntParam03 = Macro.IntParam03
                        item2update.IntParam04 = Macro.IntParam04
                        item2update.IntParam05 = Macro.IntParam05
                        item2update.IntParam06 = Macro.IntParam06
                        item2update.IntParam07 = Macro.IntParam07
                        item2update.IntParam08 = Macro.IntParam08
                        item2update.IntParam09 = Macro.IntParam09
                        item2update.IntParam10 = Macro.IntParam10
                        item2update.NumericParam01 = Macro.NumericParam01
                        item2update.NumericParam02 = Macro.NumericParam02
                        item2update.NumericParam03 = Macro.NumericParam03
                        item2update.NumericParam04 = Macro.NumericParam04
                        item2update.NumericParam05 = Macro.NumericParam05
                        item2update.NumericParam06 = Macro.NumericParam06
                        item2update.NumericParam07 = Macro.NumericParam07
                        item2update.NumericParam08 = Macro.NumericParam08
                        item2update.NumericParam09 = Macro.NumericParam09
                        item2update.NumericParam10 = Macro.NumericParam10
                        item2update.paramName01 = Macro.paramName01
                        item2update.paramName02 = Macro.paramName02
                        item2update.paramName03 = Macro.paramName03
                        item2update.paramName04 = Macro.paramName04
                        item2update.paramName05 = Macro.paramName05
                        item2update.paramName06 = Macro.paramName06
                        item2update.paramName07 = Macro.paramName07
                        item2update.paramName08 = Macro.paramName08
                        item2update.paramName09 = Macro.paramName09
                        item2update.paramName10 = Macro.paramName10
                        item2update.StringParam01 = Macro.StringParam01
                        item2update.StringParam02 = Macro.StringParam02
                        item2update.StringParam03 = Macro.StringParam03
                        item2update.StringParam04 = Macro.StringParam04
                        item2update.StringParam05 = Macro.StringParam05
                        item2update.StringParam06 = Macro.StringParam06
                        item2update.StringParam07 = Macro.StringParam07
                        item2update.StringParam08 = Macro.StringParam08
                        item2update.StringParam09 = Macro.StringParam09
                        item2update.StringParam10 = Macro.StringParam10
                        item2update.StringParam11 = Macro.StringParam11
                        item2update.StringParam12 = Macro.StringParam12
                        item2update.StringParam13 = Macro.StringParam13
                        item2update.StringParam14 = Macro.StringParam14
                        item2update.StringParam15 = Macro.StringParam15
                        item2update.StringParam16 = Macro.StringParam16
                        item2update.StringParam17 = Macro.StringParam17
                        item2update.StringParam18 = Macro.StringParam18
                        item2update.StringParam19 = Macro.StringParam19
                        item2update.StringParam20 = Macro.StringParam20
                        item2update.StringParam21 = Macro.StringParam21
                        item2update.StringParam22 = Macro.StringParam22
                        item2update.StringParam23 = Macro.StringParam23
                        item2update.StringParam24 = Macro.StringParam24
                        item2update.StringParam25 = Macro.StringParam25

                        ' The macro text and the template reference are overwritten together with
                        ' the parameters, so an updated macro follows the file completely for
                        ' these members.
                        item2update.MacroText = Macro.MacroText
                        item2update.refMacroVorlage = Macro.refMacroVorlage

                    Else
                        ' Only additions go through TrySync with the import's synchronization
                        ' context. The in-place updates above run directly on the calling thread.
                        TrySync(Sub() Me.CachedMacros.Add(Macro), context)
                    End If
                Next

                ' Closed here on the success path. It is then set to Nothing, so the Catch's null
                ' check will not close it a second time.
                reader.Close()
                CachedMacros = Nothing
                deserializer = Nothing
                reader = Nothing
            End If

        Catch ex As Exception
            ' Because deserialization finishes before the loop, an exception raised inside the
            ' loop leaves the items merged before it in place; nothing is rolled back.
            LogError(ex, True)
            ' Reached only when the failure happened before the success path nulled the reader,
            ' for example a malformed file.
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Merges Macrovorlagen.txt into CachedMacroVorlagen, keyed by sName. Existing templates get
    ''' their text, XAML and ten parameter names replaced, and unknown templates are appended. The
    ''' flow and failure handling match ImportMacros.
    ''' </summary>
    Public Function ImportMacrovorlagen(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            ' For a Path of D:\Import this reads D:\Import\Macrovorlagen.txt.
            Dim myFilepath As String = Path.Combine(datapath, "Macrovorlagen" & ".txt")

            If IO.File.Exists(myFilepath) Then
                reader = New StreamReader(myFilepath)
                If Not PortingFromFramework.IsNothing(encrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsMacroVorlage)))
                Dim CachedMacroVorlagen As ObservableCollection(Of clsMacroVorlage) = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsMacroVorlage))

                For Each MacroVorlage As clsMacroVorlage In CachedMacroVorlagen
                    ' The match is by name only. A template with a new name is added even if its
                    ' content equals an existing one.
                    If Me.CachedMacroVorlagen.Select(Function(y) y.sName).Contains(MacroVorlage.sName) Then
                        ' With duplicate names in the cache, only the first matching template is
                        ' updated.
                        Dim item2update = Me.CachedMacroVorlagen.FirstOrDefault(Function(x) x.sName = MacroVorlage.sName)

                        ' Only text, XAML and the parameter names are transferred. Every other
                        ' property of the cached template keeps its current value.
                        item2update.MacroText = MacroVorlage.MacroText
                        item2update.MacroXAML = MacroVorlage.MacroXAML
                        item2update.paramName01 = MacroVorlage.paramName01
                        item2update.paramName02 = MacroVorlage.paramName02
                        item2update.paramName03 = MacroVorlage.paramName03
                        item2update.paramName04 = MacroVorlage.paramName04
                        item2update.paramName05 = MacroVorlage.paramName05
                        item2update.paramName06 = MacroVorlage.paramName06
                        item2update.paramName07 = MacroVorlage.paramName07
                        item2update.paramName08 = MacroVorlage.paramName08
                        item2update.paramName09 = MacroVorlage.paramName09
                        item2update.paramName10 = MacroVorlage.paramName10

                    Else
                        ' New templates are added through TrySync using the context from the
                        ' import settings.
                        TrySync(Sub() Me.CachedMacroVorlagen.Add(MacroVorlage), context)
                    End If
                Next

                reader.Close()
                CachedMacroVorlagen = Nothing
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
    ''' Merges Exports.txt into CachedExports, keyed by sName. Existing export definitions get their
    ''' range, file name, folder, single-file flag and target list replaced, and others are
    ''' appended.
    ''' </summary>
    Public Function ImportExport(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            ' The file is named Exports.txt, plural, although the method is ImportExport.
            Dim myFilepath As String = Path.Combine(datapath, "Exports" & ".txt")

            If IO.File.Exists(myFilepath) Then
                reader = New StreamReader(myFilepath)
                If Not PortingFromFramework.IsNothing(encrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsExport)))
                Dim CachedExports As ObservableCollection(Of clsExport) = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsExport))

                For Each Export As clsExport In CachedExports
                    ' As in the other name-keyed imports, the cache is scanned linearly twice for
                    ' every incoming export.
                    If Me.CachedExports.Select(Function(y) y.sName).Contains(Export.sName) Then
                        Dim item2update = Me.CachedExports.FirstOrDefault(Function(x) x.sName = Export.sName)

                        ' The von and bis pair is copied with the rest, so an updated export takes
                        ' both range bounds from the file.
                        item2update.bis = Export.bis
                        item2update.filename = Export.filename
                        item2update.pfad = Export.pfad
                        item2update.singleFile = Export.singleFile
                        item2update.von = Export.von
                        ' The target list is assigned from the deserialized export as a whole, not
                        ' merged entry by entry with the cached list.
                        item2update.TargetDataKonfigs = Export.TargetDataKonfigs

                    Else
                        ' Exports with unknown names are appended through TrySync with the import
                        ' context.
                        TrySync(Sub() Me.CachedExports.Add(Export), context)
                    End If
                Next

                reader.Close()
                CachedExports = Nothing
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
    ''' Merges s7.txt into CachedS7Config, keyed by sName. Existing connections take connection,
    ''' timing, activity, identity and read/write configuration values from the file, and others are
    ''' appended.
    ''' </summary>
    Public Function ImportS7(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            ' The file name is lowercase s7.txt. On a case-sensitive file system the name must
            ' match exactly.
            Dim myFilepath As String = Path.Combine(datapath, "s7" & ".txt")

            If IO.File.Exists(myFilepath) Then
                reader = New StreamReader(myFilepath)
                If Not PortingFromFramework.IsNothing(encrypter) Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsConfigS7Base)))
                Dim CachedS7Config As ObservableCollection(Of clsConfigS7Base) = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsConfigS7Base))

                For Each S7Conf As clsConfigS7Base In CachedS7Config
                    If Me.CachedS7Config.Select(Function(y) y.sName).Contains(S7Conf.sName) Then
                        Dim item2update = Me.CachedS7Config.FirstOrDefault(Function(x) x.sName = S7Conf.sName)

                        ' MyGuid and ID are overwritten too, so a matched connection takes its
                        ' identity from the file, not from the cache entry it was matched with.
                        item2update.MyGuid = S7Conf.MyGuid
                        item2update.IP = S7Conf.IP
                        item2update.Rack = S7Conf.Rack
                        item2update.Slot = S7Conf.Slot
                        ' ReadInterval and istAktiv are copied as well, so importing can change
                        ' how often and whether a connection is read.
                        item2update.ReadInterval = S7Conf.ReadInterval
                        item2update.istAktiv = S7Conf.istAktiv
                        item2update.ID = S7Conf.ID
                        item2update.sName = S7Conf.sName
                        ' ReadConfigs and WriteConfigs are assigned as whole values from the
                        ' deserialized object, replacing the cached ones.
                        item2update.ReadConfigs = S7Conf.ReadConfigs
                        item2update.WriteConfigs = S7Conf.WriteConfigs

                    Else
                        ' Connections with unknown names are appended through TrySync with the
                        ' import context.
                        TrySync(Sub() Me.CachedS7Config.Add(S7Conf), context)
                    End If
                Next

                reader.Close()
                CachedS7Config = Nothing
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
    ''' Merges Bilder.txt into CachedImages. Unlike the other imports, an image is matched by the
    ''' exact bytes of Binary rather than by a name. A matching image only gets its original name
    ''' and path updated, and an image with new content is appended.
    ''' </summary>
    Public Function ImportBilder(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            Dim myFilepath As String = Path.Combine(datapath, "Bilder" & ".txt")

            If IO.File.Exists(myFilepath) Then
                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsBilder)))
                Dim CachedImages As ObservableCollection(Of clsBilder) = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsBilder))

                ' found and index carry the result of the inner search to the update-or-add
                ' decision below.
                Dim found As Boolean = False
                Dim index As Integer = -1

                For Each Bild As clsBilder In CachedImages
                    ' Reset for each incoming image, so a match from the previous image cannot
                    ' carry over.
                    found = False
                    index = -1
                    For Each cachBild As clsBilder In Me.CachedImages
                        ' SequenceEqual compares the byte content element by element. If either
                        ' Binary is Nothing, it throws ArgumentNullException, and the Catch turns
                        ' the whole import into False.
                        If Bild.Binary.SequenceEqual(cachBild.Binary) _
                        Then
                            found = True
                            ' IndexOf searches the collection again for the element just found.
                            ' Exit For then stops at the first content match, so with duplicate
                            ' content only the first cached image is updated.
                            index = Me.CachedImages.IndexOf(cachBild)
                            Exit For
                        End If
                    Next

                    If found Then
                        ' The index is used only when found is True, so the initial value of -1 is
                        ' never used as an index.
                        Dim item2update = Me.CachedImages(index)

                        ' Only Orgname and pfad are updated. Binary already equals the file's
                        ' bytes by construction, and other properties keep their cached values.
                        item2update.Orgname = Bild.Orgname
                        item2update.pfad = Bild.pfad

                    Else
                        ' Images whose content is not in the cache are appended through TrySync
                        ' with the import context.
                        TrySync(Sub() Me.CachedImages.Add(Bild), context)
                    End If
                Next

                reader.Close()
                CachedImages = Nothing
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
    ''' Appends every entry of ConfigCMICGINET.txt to ConfigCGIRead_Collect_Net with no check
    ''' against existing entries. Importing the same file twice therefore doubles its entries.
    ''' </summary>
    Public Function ImportConfigCMICGINET(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            Dim myFilepath As String = Path.Combine(datapath, "ConfigCMICGINET" & ".txt")

            If IO.File.Exists(myFilepath) Then
                ' Declared before the reader is opened and assigned only after deserialization
                ' succeeds.
                Dim CachedCMICGINET As ObservableCollection(Of clsConfigCMICGINET)

                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsConfigCMICGINET)))
                CachedCMICGINET = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsConfigCMICGINET))

                ' All entries are handed to AddRange in one TrySync call with the import context,
                ' not one call per item.
                TrySync(Sub() Me.ConfigCGIRead_Collect_Net.AddRange(CachedCMICGINET), context)

                reader.Close()
                CachedCMICGINET = Nothing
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
    ''' Appends every entry of NeuralNet.txt to CachedNeuralNetConfig in one AddRange call, with no
    ''' duplicate check, so repeated imports repeat the entries.
    ''' </summary>
    Public Function ImportNeuralNets(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            ' The file is named NeuralNet.txt, singular.
            Dim myFilepath As String = Path.Combine(datapath, "NeuralNet" & ".txt")

            If IO.File.Exists(myFilepath) Then
                Dim CachedNeuralNets As ObservableCollection(Of clsConfigNeuralNet)

                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsConfigNeuralNet)))
                CachedNeuralNets = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsConfigNeuralNet))

                ' As with the CGI configurations, the whole deserialized collection goes through
                ' one TrySync call.
                TrySync(Sub() Me.CachedNeuralNetConfig.AddRange(CachedNeuralNets), context)

                reader.Close()
                CachedNeuralNets = Nothing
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
    ''' Merges DataKonfigs.txt into the data configuration cache, keyed by sName through
    ''' NewDKCacheDictionary. Existing configurations get their settings and last value replaced,
    ''' and new ones are added through DKCacheAdd with ID reset to 0. Derived classes may override
    ''' this merge.
    ''' </summary>
    Public Overridable Function ImportDataKonfigs(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            Dim myFilepath As String = Path.Combine(datapath, "DataKonfigs" & ".txt")

            If IO.File.Exists(myFilepath) Then
                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                ' This file is a serialized List(Of clsDataKonfig), not an ObservableCollection
                ' like the other import files. The two formats are not interchangeable.
                Dim deserializer As New XmlSerializer(GetType(List(Of clsDataKonfig)))
                Dim CachedDataKonfigs As List(Of clsDataKonfig) = DirectCast(deserializer.Deserialize(reader), List(Of clsDataKonfig))

                For Each DK_LastValue As clsDataKonfig In CachedDataKonfigs
                    'lastvalueupdate-Wert korrigieren, falls dessen Datum ungültig ist
                    If DK_LastValue.lastvalueupdate() <= CDate("01.01.1999") Then
                        DK_LastValue.lastvalueupdate() = CDate("01.01.1999")
                    End If
                    Dim existDK As clsDataKonfig = Nothing

                    ' A dictionary lookup by sName replaces the linear double scan used by the
                    ' other imports. existDK receives the cached instance, which is then updated
                    ' in place.
                    If NewDKCacheDictionary.TryGetValue(DK_LastValue.sName, existDK) Then
                        ' The settings are copied onto the cached instance so that existing
                        ' references to it stay valid. sName and ID of the cached configuration
                        ' are left unchanged.
                        existDK.bez = DK_LastValue.bez
                        existDK.backup = DK_LastValue.backup
                        existDK.Dezimalen = DK_LastValue.Dezimalen
                        existDK.Einheit = DK_LastValue.Einheit
                        existDK.FilterOUT = DK_LastValue.FilterOUT
                        existDK.history = DK_LastValue.history

                        ' IgnoreValuesString is overwritten only when the file supplies one. A
                        ' file entry without it keeps the cached value, unlike every other member
                        ' here.
                        If Not PortingFromFramework.IsNothing(DK_LastValue.IgnoreValuesString) Then
                            existDK.IgnoreValuesString = DK_LastValue.IgnoreValuesString
                        End If

                        ' The date copied here has already passed the clamp above, so it is never
                        ' earlier than 01.01.1999.
                        existDK.lastvalueupdate() = DK_LastValue.lastvalueupdate()

                        existDK.maxValue = DK_LastValue.maxValue
                        existDK.minValue = DK_LastValue.minValue
                        existDK.onlyOnChange = DK_LastValue.onlyOnChange
                        existDK.onlyOnChangeLevel = DK_LastValue.onlyOnChangeLevel
                        existDK.time2change = DK_LastValue.time2change
                        existDK.timePeriod = DK_LastValue.timePeriod
                        existDK.valueChangeRange = DK_LastValue.valueChangeRange
                        existDK.valueChangeTimeRange = DK_LastValue.valueChangeTimeRange
                        existDK.valuetyp = DK_LastValue.valuetyp
                        ' The serialized last value is transferred too, so the cached
                        ' configuration resumes from the file's last value.
                        existDK.SerialisationLastValue = DK_LastValue.SerialisationLastValue

                    Else
                        ' The ID from the file is discarded, and new configurations reach
                        ' DKCacheAdd with ID 0.
                        DK_LastValue.ID = 0
                        ' Only additions are marshalled through TrySync with the import context.
                        ' Updates to existing configurations happen directly on the calling
                        ' thread.
                        TrySync(Sub() DKCacheAdd(DK_LastValue), context)

                    End If
                Next

                reader.Close()
                CachedDataKonfigs = Nothing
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
    ''' Merges Mailing.txt into CachedMailClients, keyed by sName. Existing mail clients get their
    ''' server, port, SSL, user and password data replaced, and unknown ones are appended.
    ''' </summary>
    Public Function ImportMailClients(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            ' The file is named Mailing.txt, although the cache is CachedMailClients.
            Dim myFilepath As String = Path.Combine(datapath, "Mailing" & ".txt")

            If IO.File.Exists(myFilepath) Then
                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsMail)))
                Dim CachedMails As ObservableCollection(Of clsMail) = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsMail))

                For Each Mail As clsMail In CachedMails
                    ' Matching is by sName with two linear scans of CachedMailClients per incoming
                    ' entry.
                    If Me.CachedMailClients.Select(Function(y) y.sName).Contains(Mail.sName) Then
                        Dim item2update = Me.CachedMailClients.FirstOrDefault(Function(x) x.sName = Mail.sName)

                        ' Passwort and PwIsCrypted are both taken from the file, so the flag keeps
                        ' describing the password value it arrived with.
                        item2update.Passwort = Mail.Passwort
                        item2update.Port = Mail.Port
                        item2update.Server = Mail.Server
                        item2update.SSL = Mail.SSL
                        item2update.Username = Mail.Username
                        item2update.PwIsCrypted = Mail.PwIsCrypted

                    Else
                        ' Mail clients with unknown names are appended through TrySync with the
                        ' import context.
                        TrySync(Sub() Me.CachedMailClients.Add(Mail), context)
                    End If
                Next

                reader.Close()
                CachedMails = Nothing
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
    ''' Appends every entry of ConfigAPIClasses.txt to ConfigApiClass_Collect in one AddRange call
    ''' with no duplicate check, so each repeated import adds the entries again.
    ''' </summary>
    Public Function ImportConfigAPIClasses(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            Dim myFilepath As String = Path.Combine(datapath, "ConfigAPIClasses" & ".txt")

            If IO.File.Exists(myFilepath) Then
                ' Declared before the reader is opened and assigned only once deserialization
                ' succeeds.
                Dim CachedConfigAPIClasses As ObservableCollection(Of clsConfigApiClass)

                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsConfigApiClass)))
                CachedConfigAPIClasses = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsConfigApiClass))

                ' All deserialized API class configurations go through a single TrySync call.
                TrySync(Sub() Me.ConfigApiClass_Collect.AddRange(CachedConfigAPIClasses), context)

                reader.Close()
                CachedConfigAPIClasses = Nothing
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
    ''' Appends every entry of ConfigAPIMethods.txt to ConfigApiMethod_Collect in one AddRange call
    ''' with no duplicate check, so each repeated import adds the entries again.
    ''' </summary>
    Public Function ImportConfigAPIMethods(importSettings As clsImportSettings) As Boolean

        Dim reader As TextReader = Nothing
        Try
            Dim datapath As String = importSettings.Path
            Dim encrypter As CryptWithSalt = importSettings.Encrypter
            Dim context As SynchronizationContext = importSettings.ThreadContext

            Dim myFilepath As String = Path.Combine(datapath, "ConfigAPIMethods" & ".txt")

            If IO.File.Exists(myFilepath) Then
                ' Declared before the reader is opened and assigned only once deserialization
                ' succeeds.
                Dim CachedConfigAPIMethods As ObservableCollection(Of clsConfigApiMethod)

                reader = New StreamReader(myFilepath)
                If PortingFromFramework.IsNothing(encrypter) = False Then
                    reader = ForImportConvertAndDecrypt(reader, encrypter)
                End If
                Dim deserializer As New XmlSerializer(GetType(ObservableCollection(Of clsConfigApiMethod)))
                CachedConfigAPIMethods = DirectCast(deserializer.Deserialize(reader), ObservableCollection(Of clsConfigApiMethod))

                ' All deserialized API method configurations go through a single TrySync call.
                TrySync(Sub() Me.ConfigApiMethod_Collect.AddRange(CachedConfigAPIMethods), context)

                reader.Close()
                CachedConfigAPIMethods = Nothing
                deserializer = Nothing
                reader = Nothing
            End If

        Catch ex As Exception
            LogError(ex, True)
            If reader IsNot Nothing Then reader.Close()
            Return False
        End Try

        ' Returns True both after a successful append and when ConfigAPIMethods.txt is absent.
        Return True

    End Function

End Class
