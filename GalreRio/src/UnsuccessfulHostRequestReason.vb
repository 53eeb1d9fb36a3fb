''' <summary>
''' Specifies the reason for an unsuccessful request to the hoster/host
''' </summary>
Public Enum UnsuccessfulHostRequestReason

    ''' <summary>
    ''' As the first member this has value 0, the default for any unset field of this type.
    ''' </summary>
    Unknown

    ''' <summary>
    ''' The profile was unknown, so we could not log in
    ''' </summary>
    ProfileNotFound

    ''' <summary>
    ''' The password was invalid, so we could not log in
    ''' </summary>
    InvalidPassword

    ''' <summary>
    ''' The websocket was of value nothing
    ''' </summary>
    SocketWasNull

    ''' <summary>
    ''' The websocket could not be connected
    ''' </summary>
    CouldNotConnectSocket

    ''' <summary>
    ''' We could not log in (some error in the data?)
    ''' </summary>
    CouldNotLogin

    ''' <summary>
    ''' We did not receive a payload
    ''' </summary>
    NoPayload

    ''' <summary>
    ''' Values are implicit, so inserting a member above this one renumbers it and every member
    ''' after it.
    ''' </summary>
    Timeout

    Cancelled
End Enum
