''' <summary>
''' Classifies a progress report as either information or an error.
''' </summary>
Public Enum ProgressType
    Info
    [Error]
End Enum
