' Loads saved device configuration lists back into the cache. Each import method looks for one
' fixed file under the path carried by clsImportSettings, deserializes it as an XML
' ObservableCollection of one element type, and replaces the matching cache collection with the
' result. When the settings carry an encrypter, ForImportConvertAndDecrypt first reads the whole
' file, closes it and returns an in-memory reader over the decrypted text. The assignment is
' handed to TrySync with the settings' SynchronizationContext, except in the path-based
' ImportHostWebsocketConnector overload, which assigns directly. A missing file counts as success
' and leaves the cache untouched, while any exception is logged and turns the result to False.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Collections.ObjectModel
Imports System.Threading

Partial Public MustInherit Class clsCacheBase
  Inherits CommunityToolkit.Mvvm.ComponentModel.ObservableObject

#Region "Importmethodes"
  ''' <summary>
  ''' Restores ConfigBACnetProperty_Collect from ConfigBACnetP.txt. Returns True both when the file
  ''' was imported and when it does not exist. Returns False only if reading, decrypting or
  ''' deserializing throws, and then the collection keeps its previous value because the assignment
  ''' is never reached.
  ''' </summary>
  Public Function ImportConfigBacNetProperty(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    ' Declared outside the Try so the Catch can close whichever reader is current: the file
    ' reader, or after decryption the in-memory reader that replaced it.
    Dim myFileReader As IO.TextReader = Nothing
    Try
      ' importSettings is dereferenced inside the Try, so a Nothing argument ends in the Catch and
      ' a False result instead of propagating to the caller.
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      ' Joins the settings folder and the fixed file name, e.g. a path of Data gives
      ' Data\ConfigBACnetP.txt.
      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigBACnetP.txt")
      ' No file means nothing to import: the block is skipped and the method still returns True.
      If IO.File.Exists(fileName) Then
        ' Without an encrypter this reader feeds the XML serializer directly, so the file must
        ' then hold plain XML text.
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          ' The variable now points to the reader returned by ForImportConvertAndDecrypt; that
          ' helper has already closed the file reader, so only the returned reader still needs
          ' closing.
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        ' The serializer type must match the root the file was written with. Malformed XML or a
        ' different root makes Deserialize throw, which lands in the Catch before the cache is
        ' touched.
        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsBACnetProperty)))
        Dim coll As ObservableCollection(Of clsBACnetProperty) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsBACnetProperty))

        ' The whole ConfigBACnetProperty_Collect list is replaced by the file contents through TrySync.
        ' Entries added since the last save are lost.
        TrySync(Sub() ConfigBACnetProperty_Collect = coll, threadContext)

        ' Closing happens here after the hand-over, and in the Catch on failure.
        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      ' The exception is logged, whichever reader is current is closed, and False lets the caller
      ' tell a failed import from a missing or imported file.
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Same sequence as ImportConfigBacNetProperty, but for ConfigBACnetSP.txt with
  ''' clsBACnetServerProperty items. Each import method stands alone, so a failure here does not
  ''' undo collections already replaced by earlier calls.
  ''' </summary>
  Public Function ImportConfigBacNetServerProperty(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigBACnetSP.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        ' Element type and target property change together: a file written for another collection
        ' type fails here rather than filling the wrong list.
        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsBACnetServerProperty)))
        Dim coll As ObservableCollection(Of clsBACnetServerProperty) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsBACnetServerProperty))

        ' Replaces the whole reference instead of merging into the existing collection.
        TrySync(Sub() ConfigBACnetServerProperty_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Reads ConfigBACnetT.txt as clsBACnetTransport items into ConfigBACnetTransport_Collect,
  ''' following the same open, optional decrypt, deserialize and hand-over order.
  ''' </summary>
  Public Function ImportConfigBacNetTransportProperty(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigBACnetT.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsBACnetTransport)))
        Dim coll As ObservableCollection(Of clsBACnetTransport) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsBACnetTransport))

        TrySync(Sub() ConfigBACnetTransport_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Follows the same sequence as the methods above with its own file, element type and collection.
  ''' The serializer type and the property set in TrySync must be changed together, or a valid file
  ''' will still fail to deserialize or land in the wrong list.
  ''' </summary>
  Public Function ImportConfigBeckhoff(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigBeckhoff.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigBeckhoffNet)))
        Dim coll As ObservableCollection(Of clsConfigBeckhoffNet) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigBeckhoffNet))

        TrySync(Sub() ConfigBeckhoff_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Imports ModBusMaster.txt, a file name without the Config prefix most other imports use, as
  ''' clsConfigNModBusMaster items into ConfigNModBusMaster_Collect.
  ''' </summary>
  Public Function ImportModBusMaster(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ModBusMaster.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigNModBusMaster)))
        Dim coll As ObservableCollection(Of clsConfigNModBusMaster) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigNModBusMaster))

        TrySync(Sub() ConfigNModBusMaster_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Imports ModBusSlave.txt into ConfigNModBusSlave_Collect. The element class is spelled
  ''' clsConfigNModbusSlave, and the serializer needs that exact type to read the file.
  ''' </summary>
  Public Function ImportModBusSlave(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ModBusSlave.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigNModbusSlave)))
        Dim coll As ObservableCollection(Of clsConfigNModbusSlave) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigNModbusSlave))
        TrySync(Sub() ConfigNModBusSlave_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Generic form of the fixed-type imports: the caller supplies the bare file name and a callback
  ''' that stores the result. For example, ImportGeneric(Of clsConfigSNMPManager)(settings,
  ''' "ConfigSNMP.txt", Sub(c) ConfigSNMPManager_Collect = c) goes through the same steps as
  ''' ImportConfigSNMP.
  ''' </summary>
  Public Function ImportGeneric(Of T)(importSettings As clsImportSettings, fileName As String, cacheCollectionAction As Action(Of ObservableCollection(Of T))) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      ' The parameter is overwritten with the full path; it is passed ByVal, so the caller's
      ' string is unchanged.
      fileName = IO.Path.Combine(sPfad, fileName)
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If
        ' Built for the closed generic type at run time, so T must be a type XmlSerializer can
        ' handle, such as a public class with a parameterless constructor. Otherwise construction
        ' throws and the method returns False.
        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of T)))

        Dim coll As ObservableCollection(Of T) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of T))
        ' The callback is not invoked directly; it is wrapped in the lambda passed to TrySync with
        ' threadContext, exactly like the fixed-type assignments.
        TrySync(Sub() cacheCollectionAction(coll), threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Imports ConfigSNMP.txt as clsConfigSNMPManager items into ConfigSNMPManager_Collect.
  ''' </summary>
  Public Function ImportConfigSNMP(importSettings As clsImportSettings) As Boolean

#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigSNMP.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigSNMPManager)))
        Dim coll As ObservableCollection(Of clsConfigSNMPManager) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigSNMPManager))
        TrySync(Sub() ConfigSNMPManager_Collect = coll, threadContext)
        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Imports ConfigOPC.txt as clsConfigOPCClient items into ConfigOPCClient_Collect. The file name
  ''' and collection name differ, so renaming one does not imply the other.
  ''' </summary>
  Public Function ImportOPCClients(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigOPC.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigOPCClient)))
        Dim coll As ObservableCollection(Of clsConfigOPCClient) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigOPCClient))
        TrySync(Sub() ConfigOPCClient_Collect = coll, threadContext)
        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Imports ConfigKNXNet.txt as clsConfigKNXNet items into ConfigKNXNet_Collect.
  ''' </summary>
  Public Function ImportConfigKNXNet(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigKNXNet.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigKNXNet)))
        Dim coll As ObservableCollection(Of clsConfigKNXNet) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigKNXNet))
        TrySync(Sub() ConfigKNXNet_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Imports ConfigKNXr.txt into ConfigKNXDataR_Collect. It shares the clsConfigKNXData element
  ''' type with ImportConfigKNXw, so the serializer cannot tell the two files apart, and swapped
  ''' files would deserialize without error into each other's collections.
  ''' </summary>
  Public Function ImportConfigKNXr(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigKNXr.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        ' Must stay the same type as in ImportConfigKNXw as long as both files are written from
        ' clsConfigKNXData lists.
        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigKNXData)))
        Dim coll As ObservableCollection(Of clsConfigKNXData) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigKNXData))

        TrySync(Sub() ConfigKNXDataR_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Imports ConfigKNXw.txt into ConfigKNXDataW_Collect. It is independent of ImportConfigKNXr, so
  ''' either list can be restored while the other file is absent.
  ''' </summary>
  Public Function ImportConfigKNXw(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigKNXw.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        ' Same element type as ConfigKNXr.txt, but it fills ConfigKNXDataW_Collect.
        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigKNXData)))
        Dim coll As ObservableCollection(Of clsConfigKNXData) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigKNXData))

        TrySync(Sub() ConfigKNXDataW_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function
  ''' <summary>
  ''' Imports ConfigCMICGIDATA.txt as clsConfigCMICGIDATA items. The target property is
  ''' ConfigCGIRead_Collect_Data, not a name built from the file name.
  ''' </summary>
  Public Function ImportConfigCMICGIDATA(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigCMICGIDATA.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigCMICGIDATA)))
        Dim coll As ObservableCollection(Of clsConfigCMICGIDATA) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigCMICGIDATA))

        TrySync(Sub() ConfigCGIRead_Collect_Data = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Imports ConfigUDPCMIRead.txt into ConfigUDPCMIRead_Collect. It shares the clsConfigUDPCMI
  ''' element type with ImportConfigUDPCMIWrite.
  ''' </summary>
  Public Function ImportConfigUDPCMIRead(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigUDPCMIRead.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigUDPCMI)))
        Dim coll As ObservableCollection(Of clsConfigUDPCMI) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigUDPCMI))

        TrySync(Sub() ConfigUDPCMIRead_Collect = coll, threadContext)

        myFileReader.Close()
        coll = Nothing
        mySerializer = Nothing
        myFileReader = Nothing
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Imports ConfigUDPCMIWrite.txt into ConfigUDPCMIWrite_Collect, with an extra check on the
  ''' reader before deserializing.
  ''' </summary>
  Public Function ImportConfigUDPCMIWrite(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "ConfigUDPCMIWrite.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        ' ForImportConvertAndDecrypt returns Nothing when reading the file text throws inside it.
        ' In that case nothing is deserialized, the collection is left as it was, and the method
        ' still returns True.
        If Not myFileReader Is Nothing Then
          ' Same element type as ConfigUDPCMIRead.txt, but it fills ConfigUDPCMIWrite_Collect.
          Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsConfigUDPCMI)))
          Dim coll As ObservableCollection(Of clsConfigUDPCMI) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsConfigUDPCMI))
          TrySync(Sub() ConfigUDPCMIWrite_Collect = coll, threadContext)
          myFileReader.Close()
          coll = Nothing
          mySerializer = Nothing
          myFileReader = Nothing
        End If

      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Imports HostWebsocketConnector.txt as clsHostWebsocketConnector items into
  ''' CachedHostWebsocketConnectors, using the same reader check as ImportConfigUDPCMIWrite.
  ''' </summary>
  Public Function ImportHostWebsocketConnector(importSettings As clsImportSettings) As Boolean
#Enable Warning BC42016 ' Implizite Konvertierung von "Object" in "String".
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = importSettings.Path
      Dim myEncrypterF As CryptWithSalt = importSettings.Encrypter
      Dim threadContext As SynchronizationContext = importSettings.ThreadContext

      Dim fileName As String = IO.Path.Combine(sPfad, "HostWebsocketConnector.txt")
      If IO.File.Exists(fileName) Then
        myFileReader = New IO.StreamReader(fileName)
        If Not IsNothing(myEncrypterF) Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, myEncrypterF)
        End If

        If Not myFileReader Is Nothing Then
          Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsHostWebsocketConnector)))
          Dim coll As ObservableCollection(Of clsHostWebsocketConnector) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsHostWebsocketConnector))
          TrySync(Sub() CachedHostWebsocketConnectors = coll, threadContext)
          myFileReader.Close()
          coll = Nothing
          mySerializer = Nothing
          myFileReader = Nothing
        End If

      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Path-based overload: takes the folder and encrypter directly instead of clsImportSettings and
  ''' accepts the file with or without the .txt extension. The result is assigned to
  ''' CachedHostWebsocketConnectors directly rather than through TrySync.
  ''' </summary>
  Public Function ImportHostWebsocketConnector(DirPfad As String, ByRef _mEncrypter As CryptWithSalt, Optional threadContext As SynchronizationContext = Nothing) As Boolean
    Dim myFileReader As IO.TextReader = Nothing
    Try
      Dim sPfad As String = IO.Path.Combine(DirPfad, "HostWebsocketConnector.txt")
      ' Fallback: if the .txt file is missing, the extensionless name is tried. For example, a
      ' folder Data holding only Data\HostWebsocketConnector is still imported.
      If IO.File.Exists(sPfad) = False Then
        sPfad = IO.Path.Combine(DirPfad, "HostWebsocketConnector")
      End If
      If IO.File.Exists(sPfad) Then
        myFileReader = New IO.StreamReader(sPfad)
        ' Only read here; the ByRef encrypter is never reassigned by this method.
        If Not _mEncrypter Is Nothing Then
          myFileReader = ForImportConvertAndDecrypt(myFileReader, _mEncrypter)
        End If

        If Not myFileReader Is Nothing Then
          Dim mySerializer = New Xml.Serialization.XmlSerializer(GetType(ObservableCollection(Of clsHostWebsocketConnector)))
          Dim coll As ObservableCollection(Of clsHostWebsocketConnector) = DirectCast(mySerializer.Deserialize(myFileReader), ObservableCollection(Of clsHostWebsocketConnector))
          ' Assigned on whatever thread called this overload, in contrast to the TrySync hand-over
          ' used by the settings-based version.
          CachedHostWebsocketConnectors = coll
          myFileReader.Close()
          coll = Nothing
          mySerializer = Nothing
          myFileReader = Nothing
        End If
      Else
        ' Neither file exists: treated as success with the cache untouched, the same outcome as
        ' the fixed-name methods.
        Return True
      End If
    Catch ex As Exception
      LogError(ex, True)
      If myFileReader IsNot Nothing Then myFileReader.Close()
      Return False
    End Try

    Return True
  End Function

#End Region

  ''' <summary>
  ''' Turns an open file reader into a reader over plain text. It reads everything, closes the
  ''' source, decrypts the string and wraps the result in a UTF-8 MemoryStream, so XmlSerializer can
  ''' read it like a file. The passed reader is closed here and must not be used by the caller
  ''' afterwards.
  ''' </summary>
  Protected Function ForImportConvertAndDecrypt(myFileReader As IO.TextReader, myEncrypterF As CryptWithSalt) As IO.TextReader

    ' Starts as Nothing, so a failure while reading the source leaves the caller with Nothing;
    ' callers that test for Nothing then skip deserialization.
    ForImportConvertAndDecrypt = Nothing
    Try
      ' The whole file is held in memory as one string, and decryption works on the full text, not
      ' line by line.
      Dim sContent As String = myFileReader.ReadToEnd()
      myFileReader.Close()
      ' A reader over the undecrypted text is assigned before Decrypt runs, so if Decrypt throws,
      ' this reader is what the function returns to the caller.
      ForImportConvertAndDecrypt = New IO.StreamReader(New IO.MemoryStream(New System.Text.UTF8Encoding().GetBytes(sContent)))
      sContent = myEncrypterF.Decrypt(sContent)
      ' Re-encodes the decrypted string as UTF-8 bytes. For example, 10 ASCII characters become a
      ' 10-byte stream, while each non-ASCII character takes two to four bytes.
      ForImportConvertAndDecrypt = New IO.StreamReader(New IO.MemoryStream(New System.Text.UTF8Encoding().GetBytes(sContent)))

    Catch ex As Exception
      ' Exceptions with this HResult are passed over without logging, and all others are logged.
      ' Either way no exception leaves the helper, and the result is whatever was last assigned to
      ' the function name.
      If ex.HResult = -2146233033 Then
      Else
        LogError(ex, True)
      End If
    End Try

  End Function

End Class
