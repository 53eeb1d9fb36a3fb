' Keeps clsDataKonfig entries in two name-keyed concurrent dictionaries and holds the instance's
' settings, the scripting entry points and XML helpers. NewDKCacheDictionary is keyed by sName as
' given, and NewDKCacheDictionaryX by the same name with every '.' replaced by '%'.
' AddTempDataKonfig builds an entry and passes it to DKCacheAdd, and GetDKCacheDictionaries pairs
' each dictionary with the key transform that matches it. Methods marked with DBWFunction are
' found at run time through reflection by DBWGetAllDBWInfos. The settings properties raise
' PropertyChanged through ObservableObject, and Serialize and Deserialize round-trip objects as
' UTF-16 XML.
Option Explicit On

Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.Common
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Reflection
Imports System.Security
Imports System.Text
Imports System.Text.Json
Imports System.Xml
Imports System.Xml.Serialization
Imports CommunityToolkit.Mvvm.ComponentModel
Imports SiMon_Classes.ValueChangedAttributeExtensions


Partial Public MustInherit Class clsCacheBase
    Inherits ObservableObject
    ''' <summary>
    ''' Shared read-only values, converted once when the class is first initialised and shared by
    ''' every instance and subclass.
    ''' </summary>
    Public Shared ReadOnly AdminUser As SecureString = SecureStrings.ConvertToSecureString("ADMIN_USER_PLACEHOLDER")
    Public Shared ReadOnly AdminPass As SecureString = SecureStrings.ConvertToSecureString("ADMIN_PASSWORD_PLACEHOLDER")
    Public Shared ReadOnly AdminPassWON As SecureString = SecureStrings.ConvertToSecureString("ADMIN_PASSWORD_WON_PLACEHOLDER")

    Public Shared ReadOnly AES_Pass As SecureString = SecureStrings.ConvertToSecureString("AES_PASSWORD_PLACEHOLDER")
    Public Shared ReadOnly AES_Salt As SecureString = SecureStrings.ConvertToSecureString("AES_SALT_PLACEHOLDER")

    ''' <summary>
    ''' DK is passed ByRef so that, when an existing entry is updated in place, the caller's
    ''' variable ends up pointing at the cached instance instead of the object it passed in.
    ''' </summary>
    Public Sub DKCacheAdd(ByRef DK As clsDataKonfig, Optional addToSecondDictionary As Boolean = False)
        Try
            If DK Is Nothing Then Exit Sub
            Dim DKX As clsDataKonfig = Nothing
            If NewDKCacheDictionary.TryGetValue(DK.sName, DKX) Then
                ' Only an existing entry whose ID is SystemDKID is overwritten in place. For any
                ' other existing entry the call changes nothing, and the caller's DK stays out
                ' of the cache.
                If DKX.ID = clsDataKonfig.SystemDKID Then
                    ' The trigger flag is switched off while properties are copied one by one and
                    ' switched back on afterwards. Each property has its own Try, so a failing
                    ' property is only logged and the loop still reaches the line that re-enables
                    ' the flag.
                    DKX.LastValueTriggerEnabled = False
                    Dim DKProperties = DKX.GetType.GetProperties
                    For Each propInfo In DKProperties
                        Try
                            Dim IndexParams = propInfo.GetIndexParameters
                            ' Indexed properties such as lastvaluebool(...) would need index
                            ' arguments for GetValue, so they are skipped. This means the stored
                            ' last values are not copied by this loop.
                            If IndexParams.Any Then
                                Continue For
                            End If

                            If Not propInfo.CanWrite Then
                                Continue For
                            End If

                            ' The properties come from DKX's runtime type. If DK is of a type that
                            ' lacks one of them, GetValue throws for that property alone, and the
                            ' error is logged.
                            propInfo.SetValue(DKX, propInfo.GetValue(DK))
                        Catch ex As Exception
                            LogError(ex, True)
                        End Try
                    Next
                    DKX.LastValueTriggerEnabled = True
                    DK = DKX
                Else
                    Exit Sub
                End If
            Else
                Dim sName As String = DK.sName
                ' The same instance is stored in both dictionaries. For example, sName "Hall.Temp"
                ' goes in under "Hall.Temp" here and under "Hall%Temp" below, which matches the
                ' transforms that GetDKCacheDictionaries returns. TryAdd leaves an existing key
                ' unchanged, and its result is not checked.
                NewDKCacheDictionary.TryAdd(sName, DK)
                If addToSecondDictionary Then
                    NewDKCacheDictionaryX.TryAdd(sName.Replace("."c, "%"c), DK)
                End If
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the new entry, or Nothing if any value conversion throws. Because DKCacheAdd
    ''' receives DK ByRef, the caller gets back the cached instance when a system entry with this
    ''' sName already exists. When a non-system entry with that name exists, the caller gets a new
    ''' object that is not in the cache.
    ''' </summary>
    Public Function AddTempDataKonfig(Bez As String, sName As String, Value As String, maxValue As Double, minValue As Double, valueChangeRange As Long, valueChangeTimeRange As Long,
                                      Optional valtyp As clsDataKonfig.DataKonfigTyp = clsDataKonfig.DataKonfigTyp._nix,
                                      Optional einheit As String = "",
                                      Optional dezimalen As Integer = 0,
                                      Optional viewerDK As Boolean = False,
                                      Optional [readonly] As Boolean = False,
                                      Optional Revisionssicher As Integer = 0) As clsDataKonfig
        Dim DK As New clsDataKonfig
        Try
            DK.bez = Bez
            DK.ID = -1
            DK.sName = sName
            DK.ToRefresh = 0
            DK.history = 0
            DK.FilterOUT = 1
            DK.maxValue = maxValue
            DK.minValue = minValue
            DK.valueChangeRange = valueChangeRange
            DK.valueChangeTimeRange = valueChangeTimeRange
            DK.Einheit = einheit
            DK.Dezimalen = dezimalen
            DK.ViewerVariable = viewerDK
            DK.ReadOnly = [readonly]
            DK.Revisionssicher = Revisionssicher
            ' For _Bool, _Integer, _nix and _Numeric, an empty Value is first replaced by 0, which
            ' becomes "0" and then converts to zero. _nix is stored as text and its type becomes
            ' _String. _String and _XAML keep the text unchanged, including "". _DateTime has no
            ' empty check, so CDate("") throws and the function returns Nothing.
            Select Case valtyp
                Case clsDataKonfig.DataKonfigTyp._Bool
                    If Value = "" Then Value = 0
                    DK.lastvaluebool(True, 1) = CInt(Value)
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._Bool
                Case clsDataKonfig.DataKonfigTyp._Integer
                    If Value = "" Then Value = 0
                    DK.lastvalueint(True, 1) = CLng(Value)
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._Integer
                Case clsDataKonfig.DataKonfigTyp._nix
                    If Value = "" Then Value = 0
                    DK.lastvaluetext(True, 1) = Value
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._String
                Case clsDataKonfig.DataKonfigTyp._Numeric
                    If Value = "" Then Value = 0
                    DK.lastvaluenumeric(True, 1) = CDec(Value)
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._Numeric
                Case clsDataKonfig.DataKonfigTyp._String
                    DK.lastvaluetext(True, 1) = Value
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._String
                Case clsDataKonfig.DataKonfigTyp._XAML
                    DK.lastvaluetext(True, 1) = Value
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._XAML
                Case clsDataKonfig.DataKonfigTyp._DateTime
                    DK.lastvaluedatetime(True, 1) = CDate(Value)
                    DK.valuetyp = clsDataKonfig.DataKonfigTyp._DateTime
            End Select
            DKCacheAdd(DK)
        Catch ex As Exception
            DK = Nothing
        End Try
        Return DK
    End Function

    ''' <summary>
    ''' Copies every public, readable, writable, non-indexed property from newDKInfo onto inputDK.
    ''' Properties marked XmlIgnore and properties that SkipValueCopyDuringReflection flags are left
    ''' alone. Unlike DKCacheAdd, it does not touch LastValueTriggerEnabled. If either argument is
    ''' Nothing, the call does nothing.
    ''' </summary>
    Public Sub OverrideDKProperties(inputDK As clsDataKonfig, newDKInfo As clsDataKonfig)
        Try
            If Not PortingFromFramework.IsNothing(inputDK) Then
                If Not PortingFromFramework.IsNothing(newDKInfo) Then
                    Dim DKProperties = inputDK.GetType.GetProperties
                    For Each propInfo In DKProperties

                        Try
                            Dim IndexParams = propInfo.GetIndexParameters
                            If Not propInfo.GetCustomAttribute(GetType(XmlIgnoreAttribute)) Is Nothing Then
                                Continue For
                            End If

                            If IndexParams.Count > 0 Then
                                Continue For
                            End If

                            If Not propInfo.CanWrite Then
                                Continue For
                            End If

                            If Not propInfo.CanRead Then
                                Continue For
                            End If

                            If SkipValueCopyDuringReflectionAttributeExtensions.ShouldSkipDuringReflection(propInfo) Then
                                Continue For
                            End If

                            ' A failure on one property is logged and the loop moves on, so
                            ' inputDK can end up partly updated.
                            propInfo.SetValue(inputDK, propInfo.GetValue(newDKInfo))
                        Catch ex As Exception
                            LogError(ex, True)
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets callers look up or store a name in every cache using the key form each one uses. For
    ''' example, "A.B" maps to "A.B" in the first dictionary and "A%B" in the second.
    ''' </summary>
    Public Function GetDKCacheDictionaries() As List(Of (ConcurrentDictionary(Of String, clsDataKonfig),
            Func(Of String, String)))

        Dim result As New List(Of (ConcurrentDictionary(Of String, clsDataKonfig),
            Func(Of String, String)))

        result.Add((NewDKCacheDictionary, Function(sname) sname)) 'Original Behaviour for datakonfig
        result.Add((NewDKCacheDictionaryX, Function(sname) sname.Replace("."c, "%"c))) 'SQL-Structure

        Return result
    End Function

    <DBWFunction("DBWReleaseDBObjects", CodeSample:="SI.DBWReleaseDBObjects(dbconnection, dbcommand, dbreader)", Description:="Releases the given DB-Objects")>
    Public Sub DBWReleaseDBObjects(ByRef someConnection As DbConnection, ByRef someCommand As DbCommand, ByRef someReader As DbDataReader)
        Try
            ' The objects are released in the order connection, command, reader, and any that are
            ' Nothing are skipped. All three share one Try, so if releasing one throws, the ones
            ' after it are not released. The ByRef variables are not set to Nothing here.
            If someConnection IsNot Nothing Then DBWReleaseDBObject(someConnection)
            If someCommand IsNot Nothing Then DBWReleaseDBObject(someCommand)
            If someReader IsNot Nothing Then DBWReleaseDBObject(someReader)
        Catch ex As Exception
            LogError(ex, True)
        End Try
    End Sub

    <DBWFunction("DBWDKSetProperty", CodeSample:="Dim result as Integer = SI.DBWDKSetProperty(dkname, ChangeDict)", Description:="Changes the dk found by name based on the ChangeDictionary")>
    Public Function DBWDKSetProperty(ByRef sName As String, ByRef ChangeDict As Dictionary(Of clsDataKonfig.enumDKProperties, Object)) As Integer
        Try
            Dim DK As clsDataKonfig = Nothing
            ' The lookup uses only NewDKCacheDictionary with the name exactly as given, so a
            ' '%'-form name is not found. An unknown name or an exception returns -1. Otherwise
            ' the result comes from the overload that takes the object.
            If NewDKCacheDictionary.TryGetValue(sName, DK) Then
                Return DBWDKSetProperty(DK, ChangeDict)
            End If
        Catch ex As Exception
            LogError(ex, True)
            Return -1
        End Try
        Return -1
    End Function

    <DBWFunction("DBWDKSetProperty", CodeSample:="Dim result as Integer = SI.DBWDKSetProperty(dkname, changeobjname, changevalue)", Description:="Changes the dk found by name based on the given changevalues")>
    Public Function DBWDKSetProperty(ByRef sName As String, ByRef ChangeObjName As clsDataKonfig.enumDKProperties, ByRef ChangeObjValue As Object) As Integer
        Try
            ' Wraps a single property change in a one-entry dictionary and hands it to the
            ' name-based overload, so its return codes are the same as that overload's.
            Return DBWDKSetProperty(sName, New Dictionary(Of clsDataKonfig.enumDKProperties, Object) From {{ChangeObjName, ChangeObjValue}})
        Catch ex As Exception
            LogError(ex, True)
            Return -1
        End Try
    End Function

    <DBWFunction("DBWDKSetProperty", CodeSample:="Dim result as Integer = SI.DBWDKSetProperty(dkname, changeobjname, changevalue)", Description:="Changes the dkobj based on the given changevalues")>
    Public Function DBWDKSetProperty(ByRef dkobj As clsDataKonfig, ByRef ChangeObjName As clsDataKonfig.enumDKProperties, ByRef ChangeObjValue As Object) As Integer
        Try
            ' Same one-entry wrapping, but it goes straight to the object overload and does no
            ' cache lookup.
            Return Me.DBWDKSetProperty(dkobj, New Dictionary(Of clsDataKonfig.enumDKProperties, Object) From {{ChangeObjName, ChangeObjValue}})
        Catch ex As Exception
            LogError(ex, True)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Scans the public methods of clsCacheBase for DBWFunctionAttribute. With none, every marked
    ''' method is returned; otherwise only those whose attribute Type matches. Overloads are listed
    ''' separately, so the three DBWDKSetProperty methods here give three entries.
    ''' </summary>
    Public Shared Function DBWGetAllDBWInfos(Optional searchByDBWType As DBWFunctionType = DBWFunctionType.none) As List(Of (MemberInfo, DBWFunctionAttribute))
        Return GetType(clsCacheBase).GetMethods.
            Where(Function(x) x.GetCustomAttribute(GetType(DBWFunctionAttribute)) IsNot Nothing).
            Where(Function(x) If(searchByDBWType = DBWFunctionType.none, True, CType(x.GetCustomAttribute(GetType(DBWFunctionAttribute)), DBWFunctionAttribute).Type = searchByDBWType)).
            Select(Function(x)
                       Return (CType(x, MemberInfo), CType(x.GetCustomAttribute(GetType(DBWFunctionAttribute)), DBWFunctionAttribute))
                   End Function).ToList
    End Function

    Public Property LastCompiledMacroCode As String
        Get
            Return _LastCompiledMacroCode
        End Get
        Set(value As String)
            ' The line list is cleared in place and then replaced with a new list. A reference
            ' fetched earlier from LastCompiledMacroCodeLines is therefore left empty and never
            ' refilled. A blank value leaves the list empty.
            _LastCompiledMacroCode = value
            _LastCompiledMacroCodeLines.Clear()
            If String.IsNullOrWhiteSpace(value) Then Return
            ' At each position the separators are tried in array order, and vbCrLf comes before
            ' vbLf. So "a" & vbCrLf & "b" & vbLf & "c" gives three lines, and a trailing newline
            ' adds a final empty line. A lone carriage return does not split.
            _LastCompiledMacroCodeLines = _LastCompiledMacroCode.Split({Environment.NewLine, vbCrLf, vbLf, vbCrLf}, StringSplitOptions.None).ToList
        End Set
    End Property

    Public ReadOnly Property LastCompiledMacroCodeLines As List(Of String)
        Get
            Return _LastCompiledMacroCodeLines
        End Get
    End Property

    ''' <summary>
    ''' Auto-property that raises no change notification, unlike most of the settings below.
    ''' </summary>
    Public Property udplisten As String

    Public Property LabelColor As String
        Get
            Return m_LabelColor
        End Get
        Set(value As String)
            ' Each setter stores the value and raises PropertyChanged with the literal name,
            ' without checking for equality. Every assignment notifies, even when the value is the
            ' same.
            m_LabelColor = value
            OnPropertyChanged("LabelColor")
        End Set
    End Property

    Public Property WetterInterval As String
        Get
            Return m_WetterInterval
        End Get
        Set(value As String)
            m_WetterInterval = value
            OnPropertyChanged("WetterInterval")
        End Set
    End Property

    Public Property fehlerprot As Boolean
        Get
            Return m_fehlerprot
        End Get
        Set(value As Boolean)
            m_fehlerprot = value
            OnPropertyChanged("fehlerprot")
        End Set
    End Property

    Public Property vpl_visualisation As String
        Get
            Return m_vpl_visualisation
        End Get
        Set(value As String)
            m_vpl_visualisation = value
            OnPropertyChanged("vpl_visualisation")
        End Set
    End Property

    Public Property WetterSammeln As String
        Get
            Return m_WetterSammeln
        End Get
        Set(value As String)
            m_WetterSammeln = value
            OnPropertyChanged("WetterSammeln")
        End Set
    End Property

    Public Property SMSUser As String
        Get
            Return m_SMSUser
        End Get
        Set(value As String)
            m_SMSUser = value
            OnPropertyChanged("SMSUser")
        End Set
    End Property

    Public Property SystemUsageCPUUsageInterval As Long
        Get
            Return m_SystemUsageCPUUsageInterval
        End Get
        Set(value As Long)
            m_SystemUsageCPUUsageInterval = value
            OnPropertyChanged("SystemUsageCPUUsageInterval")
        End Set
    End Property

    Public Property SMSPwd As String
        Get
            Return m_SMSPwd
        End Get
        Set(value As String)
            m_SMSPwd = value
            OnPropertyChanged("SMSPwd")
        End Set
    End Property

    Public Property SMSCustID As String
        Get
            Return m_SMSCustID
        End Get
        Set(value As String)
            m_SMSCustID = value
            OnPropertyChanged("SMSCustID")
        End Set
    End Property

    Public Property email_host As String
        Get
            Return m_email_host
        End Get
        Set(value As String)
            m_email_host = value
            OnPropertyChanged("email_host")
        End Set
    End Property

    Public Property email_user As String
        Get
            Return m_email_user
        End Get
        Set(value As String)
            m_email_user = value
            OnPropertyChanged("email_user")
        End Set
    End Property

    Public Property email_pass As String
        Get
            Return m_email_pass
        End Get
        Set(value As String)
            m_email_pass = value
            OnPropertyChanged("email_pass")
        End Set
    End Property

    Public Property email_box As String
        Get
            Return m_email_box
        End Get
        Set(value As String)
            m_email_box = value
            OnPropertyChanged("email_box")
        End Set
    End Property

    Public Property email_port As String
        Get
            Return m_email_port
        End Get
        Set(value As String)
            m_email_port = value
            OnPropertyChanged("email_port")
        End Set
    End Property

    Public Property email_ssl As String
        Get
            Return m_email_ssl
        End Get
        Set(value As String)
            m_email_ssl = value
            OnPropertyChanged("email_ssl")
        End Set
    End Property

    Public Property TDB As String
        Get
            Return m_TDB
        End Get
        Set(value As String)
            m_TDB = value
            OnPropertyChanged("TDB")
        End Set
    End Property

    Public Property CachedIPs As String
        Get
            Return m_CachedIPs
        End Get
        Set(value As String)
            m_CachedIPs = value
            OnPropertyChanged("CachedIPs")
        End Set
    End Property

    Public Property _InstName As String
        Get
            Return m_InstName
        End Get
        Set(value As String)
            ' The backing field is m_InstName, but the notification uses the property name
            ' "_InstName".
            m_InstName = value
            OnPropertyChanged("_InstName")
        End Set
    End Property

    Public Property AllgMacro As String
        Get
            Return m_AllgMacro
        End Get
        Set(value As String)
            m_AllgMacro = value
            OnPropertyChanged("AllgMacro")
        End Set
    End Property

    Public Property TargetDB As String
        Get
            Return m_TargetDB
        End Get
        Set(value As String)
            ' This setter raises no PropertyChanged, so bound listeners do not see changes to
            ' TargetDB.
            m_TargetDB = value
        End Set
    End Property

    Public Property dbstack_GroupData As Boolean
        Get
            Return m_dbstack_GroupData
        End Get
        Set(value As Boolean)
            m_dbstack_GroupData = value
            OnPropertyChanged("dbstack_GroupData")
        End Set
    End Property

    Public Property dbstack_WaitingForCancelDelayMS As Integer
        Get
            Return m_dbstack_WaitingForCancelDelayMS
        End Get
        Set(value As Integer)
            m_dbstack_WaitingForCancelDelayMS = value
            OnPropertyChanged("dbstack_WaitingForCancelDelayMS")
        End Set
    End Property

    Public Property dbstack_ConsumeLoopDelayMS As Integer
        Get
            Return m_dbstack_ConsumeLoopDelayMS
        End Get
        Set(value As Integer)
            m_dbstack_ConsumeLoopDelayMS = value
            OnPropertyChanged("dbstack_ConsumeLoopDelayMS")
        End Set
    End Property

    ''' <summary>
    ''' Auto-property that raises no change notification.
    ''' </summary>
    Public Property dbstack_UseExecuteBlocks As Boolean

    ''' <summary>
    ''' Returns an empty string both for Nothing and when serialization fails, and failures are
    ''' logged. Because the writer targets a StringWriter, the XML declaration names UTF-16
    ''' encoding, which is what Deserialize expects.
    ''' </summary>
    Public Function Serialize(Of T)(value As T) As String
        Dim result As String = ""
        If value Is Nothing Then
            Return String.Empty
        Else
            Try
                Dim serializer As New XmlSerializer(GetType(T))
                Dim stringWriter As New StringWriter()
                Using writer As XmlWriter = XmlWriter.Create(stringWriter)
                    serializer.Serialize(writer, value)
                    serializer = Nothing
                    Return stringWriter.ToString()
                End Using
            Catch ex As Exception
                LogError(ex, True)
            End Try
            Return result
        End If
    End Function

    ''' <summary>
    ''' Returns the default of T (Nothing for reference types) if the text cannot be read as T. The
    ''' error is logged, not thrown.
    ''' </summary>
    Public Function Deserialize(Of T)(value As String) As T
        Dim result As T = Nothing
        Try
            Dim serializer As New XmlSerializer(GetType(T))
            ' If GenerateStreamFromString returns Nothing, XmlReader.Create throws, and that
            ' exception is caught below like any other failure.
            Using reader As XmlReader = XmlReader.Create(GenerateStreamFromString(value))
                result = CType(serializer.Deserialize(reader), T)
            End Using
            serializer = Nothing
        Catch ex As Exception
            LogError(ex, True)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Writes s as UTF-16 with a byte-order mark, so XmlReader detects the same encoding that
    ''' Serialize declares. Returns Nothing on failure.
    ''' </summary>
    Public Function GenerateStreamFromString(s As String) As Stream
        Try
            Dim stream As New MemoryStream()
            Dim writer As New StreamWriter(stream, Encoding.Unicode)
            writer.Write(s)
            writer.Flush()
            ' The position is rewound so that a reader starts at the first byte and not at the end
            ' of the written data.
            stream.Position = 0
            ' The StreamWriter is not disposed, because disposing it would also close the
            ' MemoryStream the caller is about to read.
            writer = Nothing
            Return stream
        Catch ex As Exception
            LogError(ex, True)
        End Try
        Return Nothing
    End Function


End Class
