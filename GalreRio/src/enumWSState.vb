''' <summary>
''' Connection states; unknown is 0, the default for unset values.
''' </summary>
Public Enum enumWSState
    unknown

    firstinit

    reinitlocal

    reconnectlocal
End Enum
