''' <summary>
''' Sends an init request and waits for its result, sync or async.
''' </summary>
Public Interface IInitRequest
    Function SendAndWaitForInitRequest() As clsInitRequestResultArgs
    Function SendAndWaitForInitRequestAsync() As Task(Of clsInitRequestResultArgs)
End Interface
