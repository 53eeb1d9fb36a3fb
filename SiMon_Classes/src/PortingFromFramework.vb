Option Explicit On
Option Infer Off
Option Strict On


''' <summary>
''' Functions carrying the names of Visual Basic runtime helpers; their behaviour differs where
''' noted below.
''' </summary>
Public Module PortingFromFramework

    Public Enum DateInterval
        Second = 0
        Minute = 1
        Hour = 2
        Day = 3
        Month = 4
        Year = 5
    End Enum

    ''' <summary>
    ''' Second to Day keep the sign, negative when EndDate is before StartDate. Month and Year are
    ''' always non-negative.
    ''' </summary>
    Public Function DateDiff(Interval As DateInterval, StartDate As Date, EndDate As Date) As Long

        'TimeSpan represents a period of time. It is relative. It is not tied to a calendar; it is not attached to any specific DateTime. It just represents a certain span of time, e.g. “5 days” or “20 minutes and 16.1 seconds”.
        'If you subtract one DateTime value from another, you get a TimeSpan value: e.g. "How much time lies between two dates?"
        'TimeSpan values begin to get more complicated once you start dealing with larger scales of time, like months or years-these are not consistent time spans. What is “1 month”? It doesn't have a single fixed length; it depends on which month it is and it might depend on your calendar as well. It just doesn't make sense to have a “TimeSpan.FromMonths(1)”. But what if you're just trying to add a month (or more) to a given DateTime? This is where you should look to the “Addition” methods of DateTime: DateTime.AddYears(), DateTime.AddMonths(), DateTime.AddDays() etc.

        Dim tSpan As TimeSpan = EndDate.Subtract(StartDate)

        Select Case Interval

            Case DateInterval.Second
                ' CType rounds half to even rather than truncating. 90 s gives 1.5 min, which
                ' becomes 2, while 150 s gives 2.5, which also becomes 2.
                Return CType(tSpan.TotalSeconds, Long)

            Case DateInterval.Minute
                Return CType(tSpan.TotalMinutes, Long)

            Case DateInterval.Hour
                Return CType(tSpan.TotalHours, Long)

            Case DateInterval.Day
                Return CType(tSpan.TotalDays, Long)

            ' Day and time are ignored: Jan 31 to Feb 1 counts as 1 month, and Feb 1 to Jan 31
            ' also gives 1.
            Case DateInterval.Month
                'tSpan does not deliver the correct information
                Dim dateDiffInMonth As Long = System.Math.Abs((EndDate.Year - StartDate.Year) * 12 + (EndDate.Month - StartDate.Month))
                Return dateDiffInMonth

            ' Only the year numbers are compared: Dec 31 2020 to Jan 1 2021 gives 1.
            Case DateInterval.Year
                Dim dateDiffInYears As Long = Math.Abs(EndDate.Year - StartDate.Year)
                Return dateDiffInYears

            Case Else
                'Should not happen
                Return 0

        End Select

    End Function

    ''' <summary>
    ''' Returns a Date value containing a date and time value to which a specified time interval has been added.
    ''' </summary>
    Public Function DateAdd(Interval As DateInterval, Count As Integer, StartDate As DateTime) As DateTime


        Select Case Interval

            Case DateInterval.Second
                Return StartDate.AddSeconds(Count)

            Case DateInterval.Minute
                Return StartDate.AddMinutes(Count)

            Case DateInterval.Hour
                Return StartDate.AddHours(Count)

            Case DateInterval.Day
                Return StartDate.AddDays(Count)

            ' AddMonths clamps to the last day of the target month, e.g. Jan 31 plus 1 month gives
            ' Feb 28 or 29.
            Case DateInterval.Month
                Return StartDate.AddMonths(Count)

            Case DateInterval.Year
                Return StartDate.AddYears(Count)
            ' An interval outside the enum returns StartDate unchanged.
            Case Else
                Return StartDate

        End Select

    End Function

    ''' <summary>
    ''' Indicates whether a specified reference is Nothing.
    ''' </summary>
    Public Function IsNothing(sender As Object) As Boolean

        Dim result As Boolean
        result = (sender Is Nothing)

        Return result

    End Function

    ''' <summary>
    ''' Indicates whether a specified object is a System.DBNull value.
    ''' </summary>
    Public Function IsDBNull(sender As Object) As Boolean

        Dim result As Boolean
        ' Nothing is not a DBNull value.
        result = (sender IsNot Nothing) AndAlso sender.Equals(System.DBNull.Value)

        Return result

    End Function

    ''' <summary>
    ''' Determines whether a string is a valid representation of an instance of the specified primitive type.
    ''' Note:    This can be used to determine whether the string representation of a value of the specified primitive type can be parsed successfully.
    '''          The Byte.Parse(String), SByte.Parse(String), Decimal.Parse(String), Double.Parse(String), Single.Parse(String), Int16.Parse(String), Int32.Parse(String), Int64.Parse(String), UInt16.Parse(String), UInt32.Parse(String), and UInt64.Parse(String) methods enable an attempt to parse to succeed.
    ''' </summary>
    Public Function IsNumeric(value As String) As Boolean

        'Be aware that the old embedded statement "IsNumeric" of Visual Basic also will detect values as a number when the value starts with '+', '-' char or is enclosed with brakets. This default behavior will NOT be reproduced. 
        Dim valueDecimal As New Double
        ' With default styles this accepts surrounding whitespace, a leading sign, an exponent and
        ' current-culture thousands and decimal separators. Nothing or empty gives False.
        If Double.TryParse(value, valueDecimal) = True Then
            Return True
        Else
            Return False
        End If

    End Function

End Module
