''' <summary>
''' A result record with chainable setters: each one assigns a single field and returns a copy of
''' the structure, so a result can be built in one expression.
''' </summary>
Public Structure strctDBWResult

    Public Result As Boolean
    Public AdditionalInfo As String
    Public Reason As String

    Public Function SetReasonAndReturn(input As String) As strctDBWResult
        Me.Reason = input
        Return Me
    End Function

    Public Function SetResultAndReturn(input As Boolean) As strctDBWResult
        Me.Result = input
        Return Me
    End Function

    Public Function SetAdditionalInfoAndReturn(input As String) As strctDBWResult
        Me.AdditionalInfo = input
        Return Me
    End Function

End Structure
