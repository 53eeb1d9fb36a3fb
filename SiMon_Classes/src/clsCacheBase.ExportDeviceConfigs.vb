' Writes each configuration and cache collection of the class to its own text file in a folder the
' caller names, with one public method per collection. Every method takes the same path. An
' XmlSerializer built for the collection's type turns the shared collection into XML text in
' memory. An optional CryptWithSalt instance swaps that text for its Encrypt result, and the
' result is written to a fixed file name, replacing any earlier content. The methods share only
' the collections and LogError from the rest of the partial class, need no call order among
' themselves, and log failures instead of throwing them.
Imports SiMon_Classes.CSharp

Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel
Imports Newtonsoft
Imports CryptoLib

Partial Public MustInherit Class clsCacheBase
    Inherits CommunityToolkit.Mvvm.ComponentModel.ObservableObject


#Region "Public Methods"
    ''' <summary>
    ''' Serializes ConfigNModBusMaster_Collect to ModBusMaster.txt under DirPfad. The file holds
    ''' plain XML when myEncrypter is Nothing and the Encrypt result otherwise. Every later Export
    ''' method repeats these steps with another collection and file name, so a change to the format
    ''' or to the file handling made here usually has to be made in each of them to keep the files
    ''' alike.
    ''' </summary>
    Public Sub ExportModBusMaster(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            ' Path.Combine joins the folder and the fixed name, so "Export" gives
            ' "Export\ModBusMaster.txt", which resolves against the current directory. A Nothing
            ' DirPfad makes it throw, and that exception ends in the Catch below. The folder is
            ' not created here, so it must already exist or the file calls fail.
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ModBusMaster.txt")

            Dim OutputString As String = ""

            ' The serializer is built for ObservableCollection(Of clsConfigNModBusMaster), so the
            ' object handed to Serialize must be of that type. XmlSerializer raises an exception
            ' when given an object of a type it was not built for.
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigNModBusMaster)))

            Using writer = New StringWriter()
                ' The whole XML text is built in memory before any file is touched, so an
                ' exception during serialization leaves an existing ModBusMaster.txt unchanged. If
                ' the collection is changed by other code while it is being enumerated, the
                ' serializer fails and the exception is logged. An empty collection still gives a
                ' root element with no item elements.
                serializer.Serialize(writer, ConfigNModBusMaster_Collect)
                ' With an encrypter, the full XML text goes to Encrypt and only the returned
                ' string is kept, so plain XML never reaches the file. The file carries no marker
                ' of which form it holds, so a reader must know whether the export was encrypted.
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' When the file is missing, File.Create makes an empty file and Dispose releases its
            ' handle at once. File.Create opens the file without sharing, so without the Dispose
            ' the StreamWriter opened next could not get the file.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                ' StreamWriter(path) opens an existing file for overwrite, so the old content is
                ' dropped at this point and the Write("") below adds no characters. Both branches
                ' therefore leave the file holding only OutputString.
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                ' WriteLine adds a line terminator after the text, and StreamWriter encodes it as
                ' UTF-8 by default. The XML declaration inside the text still names utf-16, the
                ' encoding StringWriter reports, so a reader should parse the decoded string
                ' rather than go by that declaration.
                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            ' Any exception from building the path, serializing, Encrypt or file access ends here
            ' and goes to LogError with True. Nothing is rethrown, so a caller cannot tell a
            ' failed export from a successful one by the call alone.
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as ExportModBusMaster for ConfigNModBusSlave_Collect, written to ModBusSlave.txt.
    ''' The element type is clsConfigNModbusSlave as spelled here, and the collection must be an
    ''' ObservableCollection of exactly that type for Serialize to succeed.
    ''' </summary>
    Public Sub ExportModBusSlave(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ModBusSlave.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigNModbusSlave)))

            Using writer = New StringWriter()
                ' An encrypter passed in is used for this file as well. When one caller runs
                ' several exports with the same myEncrypter, all files come out in the same form.
                serializer.Serialize(writer, ConfigNModBusSlave_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' Both branches close tw before the method returns, so the file is released and
            ' another export, or a reader, can open it right after the call.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes CachedImages to Bilder.txt. The XML text and, when encrypting, its encrypted copy
    ''' are both held in memory before anything is written, so memory use during the call grows with
    ''' the size of CachedImages.
    ''' </summary>
    Public Sub ExportBilder(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "Bilder.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsBilder)))

            Using writer = New StringWriter()
                ' CachedImages must be an ObservableCollection(Of clsBilder) instance to match the
                ' serializer built above. Only members XmlSerializer can serialize from clsBilder
                ' appear in the text.
                serializer.Serialize(writer, CachedImages)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' The only export that filters its entries and the only one built on a List. Its source is the
    ''' Values of NewDKCacheDictionary, so entries appear in the file in the dictionary's
    ''' enumeration order and not in any ID order.
    ''' </summary>
    Public Sub ExportDataKonfigs(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "DataKonfigs.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(List(Of clsDataKonfig)))

            Using writer = New StringWriter()
                ' Only entries with an ID of 0 or more whose sName does not start with "@" are
                ' written. For example, an entry with ID -1 or sName "@x" stays out of the
                ' file. Left returns "" for an empty or Nothing sName, so such an entry does
                ' not start with "@" and is written like any other. ToList yields the List
                ' the serializer above was built for.
                serializer.Serialize(writer, NewDKCacheDictionary.Values.Where(Function(x) x.ID >= 0 And Left(x.sName, 1) <> "@").ToList)
                ' The filter above uses And, not AndAlso, so Left(x.sName, 1) runs even for
                ' entries already ruled out by a negative ID. An entry that is Nothing inside the
                ' dictionary would throw there, and the exception would be logged.
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' If every entry is filtered out, the file still gets written, holding a root element
            ' with no items, so an existing DataKonfigs.txt is replaced by an empty list.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes CachedMailClients to Mailing.txt. The file name does not follow the method name,
    ''' so anyone looking for this output must use Mailing.txt.
    ''' </summary>
    Public Sub ExportMailClients(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "Mailing.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsMail)))

            Using writer = New StringWriter()
                ' The copy hands the serializer a fresh ObservableCollection(Of clsMail) built
                ' from the current items of CachedMailClients. The object serialized is then
                ' exactly the type the serializer was built for, and later changes to
                ' CachedMailClients do not touch it.
                serializer.Serialize(writer, New ObservableCollection(Of clsMail)(CachedMailClients))
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigCGIRead_Collect_Data to ConfigCMICGIDATA.txt. ExportConfigCMICGINET writes
    ''' ConfigCGIRead_Collect_Net to a separate file, so each of the two collections can be exported
    ''' on its own.
    ''' </summary>
    Public Sub ExportConfigCMICGIDATA(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigCMICGIDATA.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigCMICGIDATA)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigCGIRead_Collect_Data)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' A file of this name is replaced on every call, so two exports into the same folder
            ' keep only the later one.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigUDPCMIRead_Collect to ConfigUDPCMIRead.txt. ExportConfigUDPCMIWrite uses
    ''' the same element type, clsConfigUDPCMI, but a different collection and file, so the file
    ''' name alone tells which collection a file came from.
    ''' </summary>
    Public Sub ExportConfigUDPCMIRead(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigUDPCMIRead.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigUDPCMI)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigUDPCMIRead_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' An existing file is overwritten without any backup, as in every other export here.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' The write counterpart of ExportConfigUDPCMIRead, serializing ConfigUDPCMIWrite_Collect to
    ''' ConfigUDPCMIWrite.txt. Both files have the same XML shape, so swapping the two collections
    ''' or file names here would go unnoticed by the serializer.
    ''' </summary>
    Public Sub ExportConfigUDPCMIWrite(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigUDPCMIWrite.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigUDPCMI)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigUDPCMIWrite_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigCGIRead_Collect_Net, typed ObservableCollection(Of clsConfigCMICGINET), to
    ''' ConfigCMICGINET.txt, alongside the data collection written by ExportConfigCMICGIDATA.
    ''' </summary>
    Public Sub ExportConfigCMICGINET(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigCMICGINET.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigCMICGINET)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigCGIRead_Collect_Net)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigKNXNet_Collect to ConfigKNXNet.txt. The KNX data entries are written
    ''' separately by ExportConfigKNXr and ExportConfigKNXw.
    ''' </summary>
    Public Sub ExportConfigKNXNet(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigKNXNet.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigKNXNet)))

            Using writer = New StringWriter()
                ' A serialization failure here is logged and leaves any earlier ConfigKNXNet.txt
                ' as it was, because the file is only opened after the text is complete.
                serializer.Serialize(writer, ConfigKNXNet_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigBACnetTransport_Collect, typed ObservableCollection(Of clsBACnetTransport),
    ''' to ConfigBACnetT.txt.
    ''' </summary>
    Public Sub ExportConfigBACnetT(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigBACnetT.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsBACnetTransport)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigBACnetTransport_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigBACnetServerProperty_Collect to ConfigBACnetSP.txt. The file name does not
    ''' match the method name, so readers of the output must look for ConfigBACnetSP.txt.
    ''' </summary>
    Public Sub ExportConfigBacNetServer(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigBACnetSP.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsBACnetServerProperty)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigBACnetServerProperty_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' The branch chosen here depends only on whether the file exists at this moment, so a
            ' file removed after the text was built is simply created afresh.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigBeckhoff_Collect, typed ObservableCollection(Of clsConfigBeckhoffNet), to
    ''' ConfigBeckhoff.txt.
    ''' </summary>
    Public Sub ExportConfigBeckhoff(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigBeckhoff.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigBeckhoffNet)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigBeckhoff_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes ConfigOPCClient_Collect to ConfigOPC.txt, whose name is shorter than the method
    ''' name.
    ''' </summary>
    Public Sub ExportOPCClients(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigOPC.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigOPCClient)))

            Using writer = New StringWriter()
                ' If ConfigOPCClient_Collect is swapped elsewhere for an object of another
                ' collection type, Serialize fails, and the exception is only logged.
                serializer.Serialize(writer, ConfigOPCClient_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Serializes ConfigSNMPManager_Collect, typed ObservableCollection(Of clsConfigSNMPManager),
    ''' to ConfigSNMP.txt.
    ''' </summary>
    Public Sub ExportConfigSNMP(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigSNMP.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigSNMPManager)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigSNMPManager_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Serializes ConfigApiClass_Collect to ConfigAPIClasses.txt. The API methods go to their own
    ''' file through ExportConfigAPIMethods, so calling one of the two does not refresh the other
    ''' file.
    ''' </summary>
    Public Sub ExportConfigAPIClasses(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigAPIClasses.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigApiClass)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigApiClass_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Serializes ConfigApiMethod_Collect to ConfigAPIMethods.txt, independent of the classes file
    ''' written by ExportConfigAPIClasses.
    ''' </summary>
    Public Sub ExportConfigAPIMethods(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigAPIMethods.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigApiMethod)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigApiMethod_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            ' With encryption, the file holds the single string Encrypt returned, followed by the
            ' line terminator that WriteLine adds.
            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Serializes ConfigBACnetProperty_Collect to ConfigBACnetP.txt, separate from the server
    ''' properties in ConfigBACnetSP.txt and the transports in ConfigBACnetT.txt.
    ''' </summary>
    Public Sub ExportConfigBACnetP(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigBACnetP.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsBACnetProperty)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigBACnetProperty_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Serializes ConfigKNXDataR_Collect to ConfigKNXr.txt. ExportConfigKNXw uses the same element
    ''' type, clsConfigKNXData, so both files share one XML shape and differ only in the collection
    ''' they come from.
    ''' </summary>
    Public Sub ExportConfigKNXr(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigKNXr.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigKNXData)))

            Using writer = New StringWriter()
                ' The collection must be an ObservableCollection(Of clsConfigKNXData) instance for
                ' this serializer. Otherwise Serialize throws and the exception is only logged.
                serializer.Serialize(writer, ConfigKNXDataR_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' The write counterpart of ExportConfigKNXr, serializing ConfigKNXDataW_Collect to
    ''' ConfigKNXw.txt with the same serializer type.
    ''' </summary>
    Public Sub ExportConfigKNXw(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            Dim tmpFilePath As String = Path.Combine(DirPfad, "ConfigKNXw.txt")

            Dim OutputString As String = ""

            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of clsConfigKNXData)))

            Using writer = New StringWriter()
                serializer.Serialize(writer, ConfigKNXDataW_Collect)
                If myEncrypter Is Nothing Then
                    OutputString = writer.ToString()
                Else
                    OutputString = myEncrypter.Encrypt(writer.ToString())
                End If

            End Using


            If Not File.Exists(tmpFilePath) Then
                File.Create(tmpFilePath).Dispose()
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.WriteLine(OutputString)

                ' close the stream
                tw.Close()
            Else
                Dim tw As TextWriter = New StreamWriter(tmpFilePath)

                '' write a line of text to the file
                tw.Write("")

                tw.WriteLine(OutputString)


                '' close the stream
                tw.Close()
            End If
        Catch ex As Exception
            ' As in every export here, the exception stops at LogError, so an unwritten
            ' ConfigKNXw.txt shows up only in the log.
            LogError(ex, True)
        End Try
    End Sub

#End Region

End Class
