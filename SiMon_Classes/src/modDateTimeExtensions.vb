Public Module modDateTimeExtensions

    ''' <summary>
    ''' Checks whether an event with a given starting date, timespan has an end date timestamp before a given up condition timestamp.
    ''' (whether up condition time is after event end time)
    ''' </summary>
    ''' <param name="startingTime">Starting date of event.</param>
    ''' <param name="time">Timespan of event.</param>
    ''' <param name="upConditionDate">Date to compare starting date + timespan with.</param>
    ''' <returns>A boolean indicating if the starting date + timespan is earlier than the up condition timestamp.</returns>
    <Runtime.CompilerServices.Extension()>
    Function TimeIsUp(startingTime As Date, time As TimeSpan, upConditionDate As Date) As Boolean

        ' Adding past DateTime.MaxValue throws ArgumentOutOfRangeException.
        Dim sumTime As Date = startingTime + time

        ' The comparison is strict. With a 10:00 start plus 30 minutes against 10:30, the result
        ' is False, and it only becomes True after 10:30.
        Return sumTime < upConditionDate

    End Function

End Module
