' Adds to the abstract observable clsCacheBase the catalogue of websocket message kinds exchanged
' with viewer, configuration and API clients. Each enum member carries a Description attribute
' whose text is the message string, while the member name is only the in-code handle; names and
' texts do not always agree.
Option Strict On
Option Explicit On
Option Infer Off
Imports Newtonsoft.Json
Imports SiMon.DesignerLib
Imports System.ComponentModel
Imports System.Net.WebSockets
Imports WebSocketsServer

Partial Public MustInherit Class clsCacheBase
    Inherits CommunityToolkit.Mvvm.ComponentModel.ObservableObject

#Region "Public WebsocketClasses"

    ''' <summary>
    ''' Members get implicit sequential values from 0 in declaration order, so inserting or
    ''' reordering members changes the number of every later member; appending at the end keeps
    ''' existing numbers stable.
    ''' </summary>
    Public Enum WebsocketMessageType
        <Description("requestdiagrammcomp")> viewerrequestdiagrammcomp
        <Description("requestexportbyname")> viewerrequestexportbyname
        <Description("requestexportcomp")> viewerrequestexportcomp
        <Description("exportrequestcomp")> viewerexportrequestcomp
        <Description("schreibemacrocomp")> viewerschreibemacrocomp
        <Description("requestvaluelistcomp")> viewerrequestvaluelistcomp
        <Description("requestviewerinicomp")> viewerrequestviewerinicomp
        <Description("requestdkscomp")> viewerrequestdkscomp
        <Description("postdk")> viewerpostdk
        <Description("pwchangelogin")> viewerpwchangelogin
        <Description("pwchange")> viewerpwchange
        <Description("requesthostversion")> viewerrequesthostversion
        <Description("requestxamlscomp")> viewerrequestxamlscomp
        <Description("requestimagebinaries")> viewerrequestimagebinaries

        ''' <summary>
        ''' Members prefixed config carry configuration actions, mostly one save_ message per data
        ''' area, plus deletealldata, reloadhost and dorestart.
        ''' </summary>
        <Description("requestinitconfigcomp")> configrequestinitconfigcomp
        <Description("save_xamlscomp")> configsave_xamlscomp
        <Description("save_htmlcomp")> configsave_htmlcomp
        <Description("save_bildercomp")> configsave_bildercomp
        <Description("save_cmiudpreadcomp")> configsave_cmiudpreadcomp
        <Description("save_cmiudpwritecomp")> configsave_cmiudpwritecomp
        <Description("save_cmicgidatacomp")> configsave_cmicgidatacomp
        <Description("save_cmicginetcomp")> configsave_cmicginetcomp
        <Description("save_usercomp")> configsave_usercomp
        <Description("save_xnsystemcomp")> configsave_xnsystemcomp
        <Description("save_xnsystemhistorycomp")> configsave_xnsystemHistorycomp
        <Description("save_regelncomp")> configsave_regelncomp
        ''' <summary>
        ''' Name and description diverge here: configsave_notification travels as save_meldungcomp,
        ''' so lookups must go by description rather than by name.
        ''' </summary>
        <Description("save_meldungcomp")> configsave_notification
        <Description("save_formelncomp")> configsave_formelncomp
        <Description("save_filterin")> configsave_filterin
        <Description("save_datakonfigscomp")> configsave_datakonfigscomp
        <Description("save_mailcomp")> configsave_mailcomp
        <Description("save_macrovorlagencomp")> configsave_macrovorlagencomp
        <Description("save_macroscomp")> configsave_macroscomp
        <Description("save_exportscomp")> configsave_exportscomp
        <Description("deletealldata")> configdeletealldata
        <Description("reloadhost")> configreloadhost
        <Description("dorestart")> configdorestart


        ' CONFIG VIEWER
        <Description("save_basicupdcomp")> configsave_basicupdcomp
        <Description("changedkname")> configchangedkname
        <Description("deleteimage")> configdeleteimage
        <Description("save_apiclassescomp")> configsave_apiclassescomp
        <Description("save_apimethodscomp")> configsave_apimethodscomp
        ''' <summary>
        ''' Another divergent pair: the description is createdk without a save_ prefix, and the next
        ''' member adds host to its name only.
        ''' </summary>
        <Description("createdk")> configsave_createdkscomp
        <Description("save_websocketconnectorscomp")> configsave_hostwebsocketconnectorscomp
        <Description("save_bacnetproperty")> configsave_bacnetproperty
        <Description("save_bacnetserverproperty")> configsave_bacnetserverproperty
        <Description("save_bacnettransport")> configsave_bacnettransport
        <Description("save_beckhoff")> configsave_beckhoff
        <Description("save_knxnet")> configsave_knxnet
        <Description("save_knxwrite")> configsave_knxwrite
        <Description("save_knxread")> configsave_knxread
        <Description("save_modbusmaster")> configsave_modbusmaster
        <Description("save_modbusslave")> configsave_modbusslave
        <Description("save_neuralNet")> configsave_neuralNet
        <Description("save_opcclient")> configsave_opcclient
        <Description("save_s7")> configsave_s7
        <Description("save_snmp")> configsave_snmp

        ''' <summary>
        ''' The remaining members have no viewer or config prefix in their names.
        ''' </summary>
        <Description("modifycacheitems")> modify_cacheitems
        <Description("setenvironmentvariable")> system_setenvironmentvariable
        <Description("requestapiinitcomp")> apirequest_initconfig_comp
        ''' <summary>
        ''' This description keeps mixed case, as save_neuralNet does, so a case-sensitive match
        ''' needs this exact spelling.
        ''' </summary>
        <Description("RequestHistoryValues_Comp_Async")> apirequest_history_compasync
        <Description("requestdebugtest")> requestdebugtest
        <Description("getnetworkinformation")> getnetworkinformation
        <Description("s7serviceinitalrequest")> s7service_initalrequest

    End Enum

#End Region

End Class
