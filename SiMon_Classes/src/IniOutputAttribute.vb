Imports System.Security

Friend Class IniOutputAttribute
    Inherits Attribute

    ''' <summary>
    ''' Read only by IniJSONParser to choose which values to decrypt.
    ''' </summary>
    Public ReadOnly Property CouldBeDecrypted As Boolean

    ''' <param name="couldBeDecrypted">Flag signaling property is a password to be decrypted</param>
    ''' <remarks></remarks>
    Public Sub New(Optional couldBeDecrypted As Boolean = False)
        Me.CouldBeDecrypted = couldBeDecrypted
    End Sub

End Class

''' <summary>
''' Marks a property whose object IniJSONParser scans for encrypted values.
''' </summary>
Public Class IniOutputDataHolderAttribute : Inherits Attribute
    ' Holds a property
End Class
