''' <summary>
''' Records a diagram date parsed from an input string, together with its date range. The
''' constructor used decides which form is filled in. The first overload keeps only the input and
''' range. The second adds an absolute date and time. The third adds a relative starting point with
''' an offset unit and value, for example an offset value of 2.5 in some unit. The properties a
''' given overload does not receive keep their type defaults, such as 0 for OffsetValue and
''' Date.MinValue for AbsoluteDateTime.
''' </summary>
Public Class clsDiagramDate
    Public ReadOnly Property InputString As String
    Public ReadOnly Property DateRange As DateRange
    Public ReadOnly Property AbsoluteDateTime As Date
    Public ReadOnly Property RelativeStartingTime As RelativeStartingTime
    Public ReadOnly Property OffsetUnit As OffsetUnit
    Public ReadOnly Property OffsetValue As Double
    Public Sub New(inputString As String,
                     dateRange As DateRange)
        Me._InputString = inputString
        Me._DateRange = dateRange
    End Sub
    Public Sub New(inputString As String,
                     dateRange As DateRange,
                     absoluteDateTime As Date)
        Me._InputString = inputString
        Me._DateRange = dateRange
        Me._AbsoluteDateTime = absoluteDateTime
        Me._RelativeStartingTime = Me.RelativeStartingTime
        Me._OffsetUnit = Me.OffsetUnit
        Me._OffsetValue = Me.OffsetValue
    End Sub
    Public Sub New(inputString As String,
                     dateRange As DateRange,
                     relativeStartingTime As RelativeStartingTime,
                     offsetUnit As OffsetUnit,
                     offsetValue As Double)
        Me._InputString = inputString
        Me._DateRange = dateRange
        Me._AbsoluteDateTime = Me.AbsoluteDateTime
        Me._RelativeStartingTime = relativeStartingTime
        Me._OffsetUnit = offsetUnit
        Me._OffsetValue = offsetValue
    End Sub
End Class
