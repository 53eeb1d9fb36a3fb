''' <summary>
''' Holds the names of environment variables that supply the admin login.
''' </summary>
Public Module EnvironmentKeys

    Public Const AdminUsernameEnvironmentKey As String = "SIMON_ADMIN_USER"
    Public Const AdminPasswordEnvironmentKey As String = "SIMON_ADMIN_PASS"

End Module
