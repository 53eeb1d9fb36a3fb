''' <summary>
''' Reduces timestamps and interval kinds to fixed grid sizes. CutDate truncates a DateTime in place
''' to the start of its interval, so readings that fall inside the same period get one key.
''' GetTimespanDiff gives the length of one interval of a kind, for stepping from one truncated
''' timestamp to the next. Callers can pass overrides that replace the built-in lengths. The Month
''' and Year lengths depend on the current system clock, not on the value being stepped.
''' </summary>
Public Class DataKonfigTimeperiodHelpers

    ''' <summary>
    ''' Schneidet nach Timeperiod Werte auf Minuten, Sekunden, usw. ab: damit Sekunden raus sind
    ''' </summary>
    ''' <param name="timePeriod"></param>
    ''' <param name="_Datum"></param>
    Public Shared Sub CutDate(timePeriod As DataKonfigTimeperiod, ByRef _Datum As DateTime)

        ' Each branch builds a new DateTime from selected parts, so everything below the chosen
        ' unit is dropped, including milliseconds and ticks. The result's Kind is Unspecified,
        ' whatever Kind the input had.
        Select Case timePeriod
            Case DataKonfigTimeperiod.Minutes15
                ' The value is floored, never rounded up, so 14:29:59 becomes 14:15:00.
                Select Case _Datum.Minute
                    Case 0 To 14
                        _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, 0, 0)
                    Case 15 To 29
                        _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, 15, 0)
                    Case 30 To 44
                        _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, 30, 0)
                    Case 45 To 59
                        _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, 45, 0)
                End Select

            Case DataKonfigTimeperiod.Hour
                _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, 0, 0)
            Case DataKonfigTimeperiod.Day
                _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day)
            Case DataKonfigTimeperiod.Month
                _Datum = New DateTime(_Datum.Year, _Datum.Month, 1)
            Case DataKonfigTimeperiod.Year
                _Datum = New DateTime(_Datum.Year, 1, 1)
            Case DataKonfigTimeperiod.Minute
                _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, _Datum.Minute, 0)
            Case DataKonfigTimeperiod.Second
                ' Seconds are kept, so only the fraction of a second is removed.
                _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, _Datum.Minute, _Datum.Second)
            Case DataKonfigTimeperiod.Minutes5
                ' Integer division floors to a multiple of five, for example minute 37 gives 37 \
                ' 5 = 7, and 7 * 5 = 35.
                Dim roundedMinute As Integer = (_Datum.Minute \ 5) * 5
                _Datum = New DateTime(_Datum.Year, _Datum.Month, _Datum.Day, _Datum.Hour, roundedMinute, 0)
            ' Kinds not listed here, such as NoTimePeriod, leave the value unchanged.
            Case Else
                _Datum = _Datum
        End Select

    End Sub

    ''' <summary>
    ''' With no As clause, the TimeSpan is returned as Object, so callers must convert it back.
    ''' Unknown kinds throw, unless an override supplies a length for them.
    ''' </summary>
    Public Shared Function GetTimespanDiff(_timeperiod As DataKonfigTimeperiod, Optional _overrides As Dictionary(Of DataKonfigTimeperiod, TimeSpan) = Nothing)

        Dim myTimeSpan As TimeSpan = Nothing

        ' An override entry wins over every built-in case, including the kinds that would
        ' otherwise throw.
        If _overrides IsNot Nothing Then
            If _overrides.TryGetValue(_timeperiod, myTimeSpan) = True Then
                Return myTimeSpan
            End If
        End If

        Select Case _timeperiod
            Case DataKonfigTimeperiod.Day
                myTimeSpan = New TimeSpan(1, 0, 0, 0)
            Case DataKonfigTimeperiod.NoTimePeriod
                ' NoTimePeriod gets the same one-second step as Second.
                myTimeSpan = New TimeSpan(0, 0, 1)
            Case DataKonfigTimeperiod.Minutes15
                myTimeSpan = New TimeSpan(0, 15, 0)
            Case DataKonfigTimeperiod.Hour
                myTimeSpan = New TimeSpan(1, 0, 0)
            Case DataKonfigTimeperiod.Month
                ' The length of the current calendar month, for example 31 days in a 31-day month,
                ' regardless of which month is being stepped.
                Dim startDate As DateTime = New DateTime(System.DateTime.Now.Year, System.DateTime.Now.Month, 1)
                Dim endDate As DateTime = startDate.AddMonths(1)
                Dim difference As TimeSpan = (endDate - startDate)
                myTimeSpan = difference
            Case DataKonfigTimeperiod.Year
                ' 365 or 366 days, depending on whether the current year is a leap year.
                Dim startDate As DateTime = New DateTime(System.DateTime.Now.Year, 1, 1)
                Dim endDate As DateTime = startDate.AddYears(1)
                Dim difference As TimeSpan = (endDate - startDate)
                myTimeSpan = difference
            Case DataKonfigTimeperiod.Minute
                myTimeSpan = New TimeSpan(0, 1, 0)
            Case DataKonfigTimeperiod.Second
                myTimeSpan = New TimeSpan(0, 0, 1)
            Case DataKonfigTimeperiod.Minutes5
                myTimeSpan = New TimeSpan(0, 5, 0)
            Case Else
                Throw New NotImplementedException($"No Value of {NameOf(DataKonfigTimeperiod)} is set for {_timeperiod}")
        End Select

        Return myTimeSpan

    End Function

End Class
