' Times consecutive sections of the Xaml parser, with one stopwatch for the current section and a
' second for the whole run. Calls must go BeginTracking, then any number of AdvanceTracking, then
' EndTracking. Calls made out of that order are silently ignored, and PrintResults writes nothing
' until EndTracking has run.
Imports System.Diagnostics
Imports System.Text
Imports SiMon_Languages

''' <summary>
''' Stopwatch to track runtime of Xaml parser
''' </summary>
Public Class XamlParserStopwatch
    Private ReadOnly _StopWatch As New Stopwatch
    Private ReadOnly _StopWatchTotal As New Stopwatch
    Private ReadOnly _TrackedTimes As New Dictionary(Of String, Long)
    Private _TrackingHasBegun As Boolean
    Private _TrackingHasEnded As Boolean

    Public Sub BeginTracking()
        _StopWatchTotal.Start()
        _StopWatch.Start()
        _TrackingHasBegun = True
    End Sub

    ''' <summary>
    ''' Track the time for a specific part of the xaml parser
    ''' </summary>
    ''' <param name="trackSectionKey">Section which completed (e.g. Partial Page)</param>
    Public Sub AdvanceTracking(ByVal trackSectionKey As String)
        If Not _TrackingHasBegun Then Exit Sub
        If _TrackingHasEnded Then Exit Sub

        _StopWatch.Stop()
        ' Each section key can be used only once per run, because Dictionary.Add throws on a
        ' repeated key.
        _TrackedTimes.Add(trackSectionKey, _StopWatch.ElapsedMilliseconds)

        Trace.TraceInformation($"Runtime info: {_StopWatch.ElapsedMilliseconds} ms ({trackSectionKey})")

        ' Restart zeroes the section timer so each key gets only its own elapsed time. For
        ' example, sections of 40 and 25 ms are stored separately while the total reads about 65
        ' ms.
        _StopWatch.Restart()
    End Sub

    Public Sub EndTracking(ByVal trackSectionKey As String)
        If Not _TrackingHasBegun Then Exit Sub
        If _TrackingHasEnded Then Exit Sub

        _StopWatch.Stop()
        _StopWatchTotal.Stop()
        _TrackedTimes.Add(trackSectionKey, _StopWatch.ElapsedMilliseconds)

        Trace.TraceInformation($"Runtime info: {_StopWatch.ElapsedMilliseconds} ms ({trackSectionKey})")

        _TrackingHasEnded = True
    End Sub

    Public Sub PrintResults()
        If Not _TrackingHasEnded Then Exit Sub
        Dim totalTime = _StopWatchTotal.ElapsedMilliseconds
        Dim timingDetail As New StringBuilder
        timingDetail.AppendLine()
        For Each item In _TrackedTimes
            timingDetail.AppendLine($"-> {item.Value} ms ({item.Key})")
        Next
        ' The localized format receives the total milliseconds as argument 0 and the per-section
        ' lines as argument 1.
        Dim totalDetailFormat As String = SiMon_Languages.Resources.total_detail
        Dim debugMessage As String = String.Format(totalDetailFormat, totalTime, timingDetail.ToString)
        Debug.WriteLine(debugMessage)
    End Sub
End Class
