''' <summary>
''' A host's manager for requests it sends to its clients; IHostInstance names it, nothing here calls
''' into it yet.
''' </summary>
Public Interface IHostToClientRequestManager
End Interface
