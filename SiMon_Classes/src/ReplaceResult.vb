''' <summary>
''' Read-only replacement text with an integer MayBeStatic value and a set of include names. The
''' constructor copies any given includes into its own new set, so passing Nothing yields an empty
''' set and later changes to the caller's set do not reach the result.
''' </summary>
Public Structure ReplaceResult
    Public Shared ReadOnly Empty As New ReplaceResult("", 0)

    Public ReadOnly Replacement As String
    Public ReadOnly MayBeStatic As Integer
    Public ReadOnly Includes As HashSet(Of String)

    Sub New(replacement As String, mayBeStatic As Integer, Optional includes As HashSet(Of String) = Nothing)
        Me.Replacement = replacement
        Me.MayBeStatic = mayBeStatic
        Me.Includes = New HashSet(Of String)
        If includes IsNot Nothing Then
            For Each includeEntry In includes
                Me.Includes.Add(includeEntry)
            Next
        End If
    End Sub
End Structure
