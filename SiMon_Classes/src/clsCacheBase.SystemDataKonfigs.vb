' Writes the cached host websocket connector collection to a text file as XML, optionally passed
' through an encrypter, and declares the background-log entry points and a long list of
' clsDataKonfig slots for the abstract cache base. The export builds and encrypts the whole text
' in memory first, so the file is opened only after serialization and any encryption have
' succeeded. Any exception along the way is handed to LogError instead of propagating. The string
' overload of AddBackgroundLogMessage funnels into the overridable clsDateString overload, which,
' like ClearBackgroundLogMessage, does nothing here, so derived classes supply the real behaviour.
' The clsDataKonfig properties are plain field wrappers with no change notification.
Option Explicit On
Option Strict On

Imports SiMon.DBService
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Net.WebSockets
Imports System.Text.Json
Imports System.Xml.Serialization

Partial Public MustInherit Class clsCacheBase
    Inherits CommunityToolkit.Mvvm.ComponentModel.ObservableObject

    ''' <summary>
    ''' Exports CachedHostWebsocketConnectors to the fixed file name HostWebsocketConnector.txt
    ''' inside DirPfad, replacing any earlier export there. Without an encrypter the file holds the
    ''' XML text; with one it holds whatever Encrypt returns for that XML, so anything reading the
    ''' file back has to reverse that encryption. myEncrypter is declared ByRef but is only read
    ''' here. A missing directory or a Nothing DirPfad makes a later call throw, and the Catch logs
    ''' it.
    ''' </summary>
    Public Sub ExportHostWebsocketConnector(ByVal DirPfad As String, Optional ByRef myEncrypter As CryptWithSalt = Nothing)
        Try
            ' Path.Combine joins the parts with the platform separator, e.g. DirPfad "C:\Export"
            ' gives "C:\Export\HostWebsocketConnector.txt". An empty DirPfad yields just the file
            ' name, which is then resolved against the process's current directory.
            Dim exportFilePath As String = System.IO.Path.Combine(DirPfad, "HostWebsocketConnector.txt")
            ' Receives the final text while still inside the Using block, so the StringWriter is
            ' disposed before any file access starts.
            Dim myEncrString As String = ""

            Dim objStreamWriter As System.IO.TextWriter
            ' The serializer is built for ObservableCollection(Of clsHostWebsocketConnector), so
            ' the cached collection is written with that collection as the root element. Each
            ' connector's public read/write members become XML content.
            Dim x As New XmlSerializer(GetType(ObservableCollection(Of clsHostWebsocketConnector)))
            Using writer = New StringWriter()
                ' Serializing into a StringWriter keeps the whole document in memory. Because
                ' StringWriter reports UTF-16, the XML declaration names utf-16. The StreamWriter
                ' below writes the text with its default UTF-8 encoding.
                x.Serialize(writer, CachedHostWebsocketConnectors)

                ' Nothing means a plain export. The check comes after serialization, so Encrypt
                ' always receives the complete XML string.
                If myEncrypter Is Nothing Then
                    myEncrString = writer.ToString
                Else
                    ' If Encrypt throws, control jumps to the Catch before the file is touched, so
                    ' an existing export stays as it was.
                    myEncrString = myEncrypter.Encrypt(writer.ToString)
                End If
            End Using

            ' Both branches leave the file holding exactly myEncrString followed by a line break.
            ' Constructing StreamWriter with only a path opens it with append off, which truncates
            ' an existing file.
            If Not File.Exists(exportFilePath) Then
                ' File.Create returns an open FileStream. Disposing it immediately releases the
                ' handle, so the StreamWriter on the next line can open the same path.
                File.Create(exportFilePath).Dispose()

                objStreamWriter = New StreamWriter(exportFilePath)
                ' WriteLine appends Environment.NewLine, so the file content is the export text
                ' plus one trailing newline.
                objStreamWriter.WriteLine(myEncrString)
                Call objStreamWriter.Close()
            Else
                ' Opening without append truncates the existing file to zero length before
                ' anything is written.
                objStreamWriter = New StreamWriter(exportFilePath)
                ' An empty string adds no characters. The truncation has already happened when the
                ' writer was opened.
                objStreamWriter.Write("")
                objStreamWriter.WriteLine(myEncrString)
                ' Close flushes the writer's buffer to disk and releases the file.
                objStreamWriter.Close()
            End If


        Catch ex As Exception
            ' The error is logged rather than rethrown, so the caller gets no indication that the
            ' export failed. The True argument is passed to LogError unchanged.
            LogError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' This overload wraps the text and optional timestamp in a clsDateString with
    ''' MessagePriority.Default and forwards it to the overridable overload. A derived class
    ''' therefore only needs to override that one overload to receive both kinds of call. How a
    ''' missing timestamp is filled is left to clsDateString.
    ''' </summary>
    Public Sub AddBackgroundLogMessage(ByVal message As String,
                                       Optional timestamp As Date? = Nothing)
        AddBackgroundLogMessage(New clsDateString(message, timestamp, MessagePriority.Default))
    End Sub

    ''' <summary>
    ''' Empty in the base class, so messages are dropped unless a derived class overrides this
    ''' method.
    ''' </summary>
    Public Overridable Sub AddBackgroundLogMessage(ByVal message As clsDateString)
    End Sub

    ''' <summary>
    ''' Does nothing in the base class; a derived class that keeps background messages overrides
    ''' this to clear them.
    ''' </summary>
    Public Overridable Sub ClearBackgroundLogMessage()
    End Sub


#Region "DataKonfig"
    ''' <summary>
    ''' Every property in this region follows the same pattern: a private field plus a public
    ''' property whose getter returns it and whose setter stores whatever is assigned, including
    ''' Nothing, without validation. Nothing in this class initialises these fields, so each slot
    ''' reads as Nothing until something assigns it, and readers must allow for that.
    ''' </summary>
    Private _xNetDKDateTime As clsDataKonfig
    Public Property xNetDKDateTime() As clsDataKonfig
        Get
            Return _xNetDKDateTime
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDateTime = Value
        End Set
    End Property

    Private _xNetDKToggleWebsocketPush As clsDataKonfig
    Public Property xNetDKToggleWebsocketPush() As clsDataKonfig
        Get
            Return _xNetDKToggleWebsocketPush
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKToggleWebsocketPush = Value
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter take no lock; each is a single field read or write, and a reader sees
    ''' whichever value was stored last.
    ''' </summary>
    Private _xNetDKJahr As clsDataKonfig
    Public Property xNetDKJahr() As clsDataKonfig
        Get
            Return _xNetDKJahr
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKJahr = Value
        End Set
    End Property

    Private _xNetDKMonat As clsDataKonfig
    Public Property xNetDKMonat() As clsDataKonfig
        Get
            Return _xNetDKMonat
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKMonat = Value
        End Set
    End Property

    Private _xNetDKTag As clsDataKonfig
    Public Property xNetDKTag() As clsDataKonfig
        Get
            Return _xNetDKTag
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKTag = Value
        End Set
    End Property

    Private _xNetDKStunde As clsDataKonfig
    Public Property xNetDKStunde() As clsDataKonfig
        Get
            Return _xNetDKStunde
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKStunde = Value
        End Set
    End Property

    Private _xNetDKMinute As clsDataKonfig
    Public Property xNetDKMinute() As clsDataKonfig
        Get
            Return _xNetDKMinute
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKMinute = Value
        End Set
    End Property

    Private _xNetDKSekunde As clsDataKonfig
    Public Property xNetDKSekunde() As clsDataKonfig
        Get
            Return _xNetDKSekunde
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKSekunde = Value
        End Set
    End Property
    Private _xNetDK100Ms As clsDataKonfig
    Public Property xNetDK100Ms() As clsDataKonfig
        Get
            Return _xNetDK100Ms
        End Get
        Set(Value As clsDataKonfig)
            _xNetDK100Ms = Value
        End Set
    End Property
    Private _xNetDKPushIds As clsDataKonfig
    Public Property xNetDKPushIds() As clsDataKonfig
        Get
            Return _xNetDKPushIds
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKPushIds = Value
        End Set
    End Property
    Private _xNetDKDatum As clsDataKonfig
    Public Property xNetDKDatum() As clsDataKonfig
        Get
            Return _xNetDKDatum
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDatum = Value
        End Set
    End Property

    Private _xNetDKUhrzeitSekunde As clsDataKonfig
    Public Property xNetDKUhrzeitSekunde() As clsDataKonfig
        Get
            Return _xNetDKUhrzeitSekunde
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKUhrzeitSekunde = Value
        End Set
    End Property

    Private _xNetDKUhrzeitMinute As clsDataKonfig
    Public Property xNetDKUhrzeitMinute() As clsDataKonfig
        Get
            Return _xNetDKUhrzeitMinute
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKUhrzeitMinute = Value
        End Set
    End Property

    Private _xNetDKTicks As clsDataKonfig
    Public Property xNetDKTicks() As clsDataKonfig
        Get
            Return _xNetDKTicks
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKTicks = Value
        End Set
    End Property

    Private _xNetDKTicksMinuten As clsDataKonfig
    Public Property xNetDKTicksMinuten() As clsDataKonfig
        Get
            Return _xNetDKTicksMinuten
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKTicksMinuten = Value
        End Set
    End Property

    ''' <summary>
    ''' Because the setter raises no notification, a binding to one of these properties keeps the
    ''' old clsDataKonfig after it is replaced. Changes made inside the existing instance are a
    ''' matter for clsDataKonfig itself.
    ''' </summary>
    Private _xNetDKBWCountFormeln As clsDataKonfig
    Public Property xNetDKBWCountFormeln() As clsDataKonfig
        Get
            Return _xNetDKBWCountFormeln
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKBWCountFormeln = Value
        End Set
    End Property

    Private _xNetDKBWCountMacros As clsDataKonfig
    Public Property xNetDKBWCountMacros() As clsDataKonfig
        Get
            Return _xNetDKBWCountMacros
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKBWCountMacros = Value
        End Set
    End Property

    Private _xNetDKBWCountRegeln As clsDataKonfig
    Public Property xNetDKBWCountRegeln() As clsDataKonfig
        Get
            Return _xNetDKBWCountRegeln
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKBWCountRegeln = Value
        End Set
    End Property

    Private _xNetDKUDPListCount As clsDataKonfig
    Public Property xNetDKUDPListCount() As clsDataKonfig
        Get
            Return _xNetDKUDPListCount
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKUDPListCount = Value
        End Set
    End Property

    Private _xNetDKDBStackCount As clsDataKonfig
    Public Property xNetDKDBStackCount() As clsDataKonfig
        Get
            Return _xNetDKDBStackCount
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDBStackCount = Value
        End Set
    End Property

    Private _xNetDKRegelFehler As clsDataKonfig
    Public Property xNetDKRegelFehler() As clsDataKonfig
        Get
            Return _xNetDKRegelFehler
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKRegelFehler = Value
        End Set
    End Property

    Private _xNetDKMacroFehler As clsDataKonfig
    Public Property xNetDKMacroFehler() As clsDataKonfig
        Get
            Return _xNetDKMacroFehler
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKMacroFehler = Value
        End Set
    End Property

    Private _xNetDKFormelFehler As clsDataKonfig
    Public Property xNetDKFormelFehler() As clsDataKonfig
        Get
            Return _xNetDKFormelFehler
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKFormelFehler = Value
        End Set
    End Property

    ''' <summary>
    ''' xNetDKOnStartUp and the numbered variants after it are independent slots. This class neither
    ''' links them nor requires them to be assigned in any particular order.
    ''' </summary>
    Private _xNetDKOnStartUp As clsDataKonfig
    Public Property xNetDKOnStartUp() As clsDataKonfig
        Get
            Return _xNetDKOnStartUp
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKOnStartUp = Value
        End Set
    End Property

    Private _xNetDKOnStartUp10 As clsDataKonfig
    Public Property xNetDKOnStartUp10() As clsDataKonfig
        Get
            Return _xNetDKOnStartUp10
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKOnStartUp10 = Value
        End Set
    End Property

    Private _xNetDKOnStartUp30 As clsDataKonfig
    Public Property xNetDKOnStartUp30() As clsDataKonfig
        Get
            Return _xNetDKOnStartUp30
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKOnStartUp30 = Value
        End Set
    End Property

    Private _xNetDKOnStartUp60 As clsDataKonfig
    Public Property xNetDKOnStartUp60() As clsDataKonfig
        Get
            Return _xNetDKOnStartUp60
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKOnStartUp60 = Value
        End Set
    End Property

    Private _xNetDKOnStartUp300 As clsDataKonfig
    Public Property xNetDKOnStartUp300() As clsDataKonfig
        Get
            Return _xNetDKOnStartUp300
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKOnStartUp300 = Value
        End Set
    End Property

    ''' <summary>
    ''' No member of this class reads any of these slots, so their meaning lies entirely in the code
    ''' that assigns and consumes them.
    ''' </summary>
    Private _xNetDKAllowIOs As clsDataKonfig
    Public Property xNetDKAllowIOs() As clsDataKonfig
        Get
            Return _xNetDKAllowIOs
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKAllowIOs = Value
        End Set
    End Property

    Private _xNetDKWetterLong As clsDataKonfig
    Public Property xNetDKWetterLong() As clsDataKonfig
        Get
            Return _xNetDKWetterLong
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWetterLong = Value
        End Set
    End Property

    Private _xNetDKWetterLat As clsDataKonfig
    Public Property xNetDKWetterLat() As clsDataKonfig
        Get
            Return _xNetDKWetterLat
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWetterLat = Value
        End Set
    End Property

    Private _xNetDKPush As clsDataKonfig
    Public Property xNetDKPush() As clsDataKonfig
        Get
            Return _xNetDKPush
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKPush = Value
        End Set
    End Property

    Private _xNetDKWartungAll As clsDataKonfig
    Public Property xNetDKWartungAll() As clsDataKonfig
        Get
            Return _xNetDKWartungAll
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWartungAll = Value
        End Set
    End Property

    Private _xNetDKWartungRegeln As clsDataKonfig
    Public Property xNetDKWartungRegeln() As clsDataKonfig
        Get
            Return _xNetDKWartungRegeln
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWartungRegeln = Value
        End Set
    End Property

    Private _xNetDKWartungMacros As clsDataKonfig
    Public Property xNetDKWartungMacros() As clsDataKonfig
        Get
            Return _xNetDKWartungMacros
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWartungMacros = Value
        End Set
    End Property

    Private _xNetDKWartungFormeln As clsDataKonfig
    Public Property xNetDKWartungFormeln() As clsDataKonfig
        Get
            Return _xNetDKWartungFormeln
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWartungFormeln = Value
        End Set
    End Property

    Private _xNetCGIReadxNetSiMon As clsDataKonfig
    Public Property xNetCGIReadxNetSiMon() As clsDataKonfig
        Get
            Return _xNetCGIReadxNetSiMon
        End Get
        Set(Value As clsDataKonfig)
            _xNetCGIReadxNetSiMon = Value
        End Set
    End Property

    Private _xNetDKHostStatus As clsDataKonfig
    Public Property xNetDKHostStatus() As clsDataKonfig
        Get
            Return _xNetDKHostStatus
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKHostStatus = Value
        End Set
    End Property

    Private _xNetDKUserPropertyChanged As clsDataKonfig
    Public Property xNetDKUserPropertyChanged() As clsDataKonfig
        Get
            Return _xNetDKUserPropertyChanged
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKUserPropertyChanged = Value
        End Set
    End Property

    Private _xNetDKUserName As clsDataKonfig
    Public Property xNetDKUserName() As clsDataKonfig
        Get
            Return _xNetDKUserName
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKUserName = Value
        End Set
    End Property

    Private _xNetDKHostAssemblyVersion As clsDataKonfig
    Public Property xNetDKHostAssemblyVersion() As clsDataKonfig
        Get
            Return _xNetDKHostAssemblyVersion
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKHostAssemblyVersion = Value
        End Set
    End Property

    Private _xNetDKActivityLog As clsDataKonfig
    Public Property xNetDKActivityLog() As clsDataKonfig
        Get
            Return _xNetDKActivityLog
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKActivityLog = Value
        End Set
    End Property

    Private _xNetDKCPUUsage As clsDataKonfig
    Public Property xNetDKCPUUsage() As clsDataKonfig
        Get
            Return _xNetDKCPUUsage
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKCPUUsage = Value
        End Set
    End Property

    Private _xNetDKLoggingViewer As clsDataKonfig
    Public Property xNetDKLoggingViewer() As clsDataKonfig
        Get
            Return _xNetDKLoggingViewer
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKLoggingViewer = Value
        End Set
    End Property

    Private _xNetDKLoggingViewerAktiv As clsDataKonfig
    Public Property xNetDKLoggingViewerAktiv() As clsDataKonfig
        Get
            Return _xNetDKLoggingViewerAktiv
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKLoggingViewerAktiv = Value
        End Set
    End Property

    Private _xNetDKLoggingConfig As clsDataKonfig
    Public Property xNetDKLoggingConfig() As clsDataKonfig
        Get
            Return _xNetDKLoggingConfig
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKLoggingConfig = Value
        End Set
    End Property

    Private _xNetDKLoggingConfigAktiv As clsDataKonfig
    Public Property xNetDKLoggingConfigAktiv() As clsDataKonfig
        Get
            Return _xNetDKLoggingConfigAktiv
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKLoggingConfigAktiv = Value
        End Set
    End Property

#Region "Debugger"

    ''' <summary>
    ''' The Debugger region only groups declarations. #Region has no effect on compilation, so these
    ''' slots behave exactly like the rest.
    ''' </summary>
    Private _xNetDKDebuggerVersion As clsDataKonfig
    Public Property xNetDKDebuggerVersion() As clsDataKonfig
        Get
            Return _xNetDKDebuggerVersion
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDebuggerVersion = Value
        End Set
    End Property

    Private _xNetDKDebuggerShowMacros As clsDataKonfig
    Public Property xNetDKDebuggerShowMacros() As clsDataKonfig
        Get
            Return _xNetDKDebuggerShowMacros
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDebuggerShowMacros = Value
        End Set
    End Property

    Private _xNetDKDebuggerTA As clsDataKonfig
    Public Property xNetDKDebuggerTA() As clsDataKonfig
        Get
            Return _xNetDKDebuggerTA
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDebuggerTA = Value
        End Set
    End Property

    Private _xNetDKDebuggerKNX As clsDataKonfig
    Public Property xNetDKDebuggerKNX() As clsDataKonfig
        Get
            Return _xNetDKDebuggerKNX
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDebuggerKNX = Value
        End Set
    End Property

    Private _xNetDKDebuggerModBus As clsDataKonfig
    Public Property xNetDKDebuggerModBus() As clsDataKonfig
        Get
            Return _xNetDKDebuggerModBus
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDebuggerModBus = Value
        End Set
    End Property

    Private _xNetDKDebuggerDBStack As clsDataKonfig
    Public Property xNetDKDebuggerDBStack() As clsDataKonfig
        Get
            Return _xNetDKDebuggerDBStack
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDebuggerDBStack = Value
        End Set
    End Property

    Private _xNetDKWSConnectionInformation As clsDataKonfig
    'nur zu sammenfassung
    Public Property xNetDKWSConnectionInformation() As clsDataKonfig
        Get
            Return _xNetDKWSConnectionInformation
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKWSConnectionInformation = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Declared after the Debugger region closes but still inside the DataKonfig region, with the
    ''' same plain field-and-property shape.
    ''' </summary>
    Private _xNetDKCompilerFlags As clsDataKonfig
    Public Property xNetDKCompilerFlags() As clsDataKonfig
        Get
            Return _xNetDKCompilerFlags
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKCompilerFlags = Value
        End Set
    End Property

    Private _xNetDKCancelMacros As clsDataKonfig
    Public Property xNetDKCancelMacros() As clsDataKonfig
        Get
            Return _xNetDKCancelMacros
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKCancelMacros = Value
        End Set
    End Property

    Private _xNetDKCancelSingleMacro As clsDataKonfig
    Public Property xNetDKCancelSingleMacro() As clsDataKonfig
        Get
            Return _xNetDKCancelSingleMacro
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKCancelSingleMacro = Value
        End Set
    End Property

    Private _xNetDKReloadMacros As clsDataKonfig
    Public Property xNetDKReloadMacros() As clsDataKonfig
        Get
            Return _xNetDKReloadMacros
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKReloadMacros = Value
        End Set
    End Property

    Private _xNetDKViewerDkNotFound As clsDataKonfig
    Public Property xNetDKViewerDkNotFound() As clsDataKonfig
        Get
            Return _xNetDKViewerDkNotFound
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKViewerDkNotFound = Value
        End Set
    End Property

    Private _xNetTimerDateRun As clsDataKonfig
    Public Property xNetTimerDateRun() As clsDataKonfig
        Get
            Return _xNetTimerDateRun
        End Get
        Set(Value As clsDataKonfig)
            _xNetTimerDateRun = Value
        End Set
    End Property

    Private _xNetDKRedundanzIsMaster As clsDataKonfig
    Public Property xNetDKRedundanzIsMaster() As clsDataKonfig
        Get
            Return _xNetDKRedundanzIsMaster
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKRedundanzIsMaster = Value
        End Set
    End Property

    Private _xNetStartUpLog As clsDataKonfig
    Public Property xNetStartUpLog() As clsDataKonfig
        Get
            Return _xNetStartUpLog
        End Get
        Set(Value As clsDataKonfig)
            _xNetStartUpLog = Value
        End Set
    End Property

    Private _xNetPushHostLogs As clsDataKonfig
    Public Property xNetPushHostLogs() As clsDataKonfig
        Get
            Return _xNetPushHostLogs
        End Get
        Set(Value As clsDataKonfig)
            _xNetPushHostLogs = Value
        End Set
    End Property


    ''' <summary>
    ''' These properties are Public, so any holder of a clsCacheBase reference, not only derived
    ''' classes, can replace a slot.
    ''' </summary>
    Private _xSmartGrid As clsDataKonfig
    Public Property xSmartGrid() As clsDataKonfig
        Get
            Return _xSmartGrid
        End Get
        Set(Value As clsDataKonfig)
            _xSmartGrid = Value
        End Set
    End Property

    Private _xNetMacroEditorConfig As clsDataKonfig
    Public Property xNetMacroEditorConfig() As clsDataKonfig
        Get
            Return _xNetMacroEditorConfig
        End Get
        Set(Value As clsDataKonfig)
            _xNetMacroEditorConfig = Value
        End Set
    End Property
    Private _xNetMacroEditorPages As clsDataKonfig
    Public Property xNetMacroEditorPages() As clsDataKonfig
        Get
            Return _xNetMacroEditorPages
        End Get
        Set(Value As clsDataKonfig)
            _xNetMacroEditorPages = Value
        End Set
    End Property

    Private _xNetPackageManagerConfig As clsDataKonfig
    Public Property xNetPackageManagerConfig() As clsDataKonfig
        Get
            Return _xNetPackageManagerConfig
        End Get
        Set(Value As clsDataKonfig)
            _xNetPackageManagerConfig = Value
        End Set
    End Property


    Private _xNetDKManualMacroInvoke As clsDataKonfig
    Public Property xNetDKManualMacroInvoke() As clsDataKonfig
        Get
            Return _xNetDKManualMacroInvoke
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKManualMacroInvoke = Value
        End Set
    End Property

    Private _xNetDKDBStackExecute As clsDataKonfig
    Public Property xNetDKDBStackExecute() As clsDataKonfig
        Get
            Return _xNetDKDBStackExecute
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKDBStackExecute = Value
        End Set
    End Property


    Private _xNetDKMacroImports As clsDataKonfig
    Public Property xNetDKMacroImports() As clsDataKonfig
        Get
            Return _xNetDKMacroImports
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKMacroImports = Value
        End Set
    End Property

    Private _xNetDebugLevel As clsDataKonfig
    Public Property xNetDebugLevel() As clsDataKonfig
        Get
            Return _xNetDebugLevel
        End Get
        Set(Value As clsDataKonfig)
            _xNetDebugLevel = Value
        End Set
    End Property

    Private _xNetSystemInfoMessage As clsDataKonfig
    Public Property xNetSystemInfoMessage() As clsDataKonfig
        Get
            Return _xNetSystemInfoMessage
        End Get
        Set(Value As clsDataKonfig)
            _xNetSystemInfoMessage = Value
        End Set
    End Property

    Private _xNetSystemErrorMessage As clsDataKonfig
    Public Property xNetSystemErrorMessage() As clsDataKonfig
        Get
            Return _xNetSystemErrorMessage
        End Get
        Set(Value As clsDataKonfig)
            _xNetSystemErrorMessage = Value
        End Set
    End Property


    ''' <summary>
    ''' Last slot of the region. A new slot follows the same field-plus-property shape. If a slot
    ''' should notify bindings, its setter has to call SetProperty or OnPropertyChanged from the
    ''' ObservableObject base, as none here do.
    ''' </summary>
    Private _xNetDKSiMonAlert As clsDataKonfig
    Public Property xNetDKSiMonAlert() As clsDataKonfig
        Get
            Return _xNetDKSiMonAlert
        End Get
        Set(Value As clsDataKonfig)
            _xNetDKSiMonAlert = Value
        End Set
    End Property

#End Region

End Class
