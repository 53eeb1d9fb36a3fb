''' <summary>
''' Empty type with no members, so only its type identity can carry information.
''' </summary>
Public Class IncreaseImportCountMessage

End Class
