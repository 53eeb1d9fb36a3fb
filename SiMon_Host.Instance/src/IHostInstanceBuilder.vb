Imports SiMon_Classes

''' <summary>
''' Collects database settings, startup settings and services, then produces an IHostInstance.
''' </summary>
Public Interface IHostInstanceBuilder

    Property LogStartUp As Boolean

    ''' <summary>
    ''' Reset returns a Task, so await it before reusing the builder.
    ''' </summary>
    Function Reset() As Task
    Sub InitDatabaseSettings(iniOutput As clsIniOutput)
    Sub InitHostStartupSettings(startupSettings As HostStartupSettings)
    Sub InitialiseServices()

    ''' <summary>
    ''' Builds the IHostInstance from the build parts if the builder can
    ''' </summary>
    Function BuildHostInstance() As IHostInstance

End Interface
