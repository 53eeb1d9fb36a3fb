' Declares the sending contract over one IWebsocket, covering fire-and-forget requests, calls that
' send and then wait for an answer, and posting of clsDataKonfig values. Every waiting call takes
' a CancellationToken plus a waiting limit, with defaults from 10 to 120, and several report
' progress through an optional IProgress.
Imports SiMon_Classes
Imports WebSockets.Common

Public Interface IWebsocketSender
    ReadOnly Property Socket As IWebsocket

    ''' <summary>
    ''' The enum overload returns nothing, while the string-method overload returns a String; both
    ''' share the same optional value, callback ID, value-name and parameter defaults.
    ''' </summary>
    Sub SendWebsocketRequest(ByVal request As clsCacheBase.WebsocketMessageType,
                             Optional ByVal value As String = "",
                             Optional ByVal callBackID As String = "",
                             Optional ByVal nameForValue As String = "value",
                             Optional ByVal paramKeyValues As Dictionary(Of String, String) = Nothing)

    Function SendWebsocketRequest(ByVal method As String,
                             Optional ByVal value As String = "",
                             Optional ByVal callbackid As String = "",
                             Optional ByVal nameforvalue As String = "value",
                             Optional ByVal paramKeyValues As Dictionary(Of String, String) = Nothing) As String

    ''' <summary>
    ''' Carries clsWebsocketRequestArgs, apart from the Boolean returned by
    ''' SendInitRequestAndWaitForAnswerAsync.
    ''' </summary>
    Event InitRequestDone As EventHandler(Of clsWebsocketRequestArgs)

    ''' <summary>
    ''' This is the only asynchronous wait and the only one whose unit, seconds, is named,
    ''' defaulting to 100; it reports ProgressArgs rather than plain strings.
    ''' </summary>
    Function SendInitRequestAndWaitForAnswerAsync(token As Threading.CancellationToken,
                                                  Optional waitingTimeInSeconds As Integer = 100,
                                                  Optional progress As IProgress(Of ProgressArgs) = Nothing) As Task(Of Boolean)

    ''' <summary>
    ''' valueIdentifier defaults to "value", the same as the nameForValue default of
    ''' SendWebsocketRequest.
    ''' </summary>
    Function SendSaveRequestAndWaitForAnswer(messageType As clsCacheBase.WebsocketMessageType,
                                             data As String,
                                             token As Threading.CancellationToken,
                                             Optional waitingInterval As Integer = 10,
                                             Optional progress As IProgress(Of String) = Nothing,
                                             Optional valueIdentifier As String = "value") As Boolean

    ''' <summary>
    ''' Accepts the password only as a String, unlike ILogin and IHostLogin, which also take a
    ''' SecureString.
    ''' </summary>
    Function CheckLoginDataAndWaitForAnswer(ByVal username As String,
                                            ByVal password As String,
                                            token As Threading.CancellationToken,
                                            Optional ByVal waitingInterval As Integer = 10) As Boolean

    ''' <summary>
    ''' Image and DK requests share the longest default wait, 120.
    ''' </summary>
    Function RequestImageBinariesAndWaitForAnswer(images As List(Of clsBilder),
                                                  token As Threading.CancellationToken,
                                                  Optional waitingInterval As Integer = 120,
                                                  Optional progress As IProgress(Of String) = Nothing) As Boolean

    Function RequestDKsAndWaitForAnswer(ByVal token As Threading.CancellationToken,
                                        Optional ByVal waitingInterval As Integer = 120,
                                        Optional progress As IProgress(Of String) = Nothing) As Boolean

    ''' <summary>
    ''' Four overloads combine datakonfigSname or a clsDataKonfig with a Double or a String value;
    ''' timestamp defaults to an empty string.
    ''' </summary>
    Sub PostDKToWebsocket(ByVal datakonfigSname As String,
                          ByVal value As Double,
                          Optional ByVal timestamp As String = "")

    Sub PostDKToWebsocket(ByVal datakonfigSname As String,
                          ByVal value As String,
                          Optional ByVal timestamp As String = "")

    Sub PostDKToWebsocket(ByVal datakonfig As clsDataKonfig,
                          ByVal value As Double,
                          Optional ByVal timestamp As String = "")

    Sub PostDKToWebsocket(ByVal datakonfig As clsDataKonfig,
                          ByVal value As String,
                          Optional ByVal timestamp As String = "")

    ''' <summary>
    ''' The only waiting call that returns data: a List of clsValueDate for seriesDK and the two
    ''' given dates, with a Double waiting interval defaulting to 60.
    ''' </summary>
    Function RequestDiagramDataAndWaitForResult(ByVal seriesDK As String,
                                                ByVal usedVonDate As Date,
                                                ByVal usedBisDate As Date,
                                                ByVal token As Threading.CancellationToken,
                                                Optional ByVal waitingInterval As Double = 60) As List(Of clsValueDate)

End Interface
