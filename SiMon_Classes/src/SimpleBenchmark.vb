''' <summary>
''' Meant for a Using block. Construction starts timing, and Dispose reports the elapsed time.
''' </summary>
Public Class SimpleBenchmark
    Implements IDisposable

    Private ReadOnly myStopWatch As New Stopwatch
    Private ReadOnly benchmarkName As String
    Private ReadOnly actionWhenStarted As Action(Of String)
    Private ReadOnly actionWhenFinished As Action(Of String, Long)

    ''' <summary>
    ''' Starts the benchmark with the given name. <br/>
    ''' If you supply an <paramref name="inputActionWhenStarted"/>, <br/>
    ''' it will be invoked when the benchmark starts with the benchmark name as input. <br/>
    ''' If <paramref name="inputActionWhenFinished"/> is supplied, <br/>
    ''' it will be invoked when the benchmark finishes, with the benchmark name as first input, <br/>
    ''' and the elapsed milliseconds as second input. <br/>
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="inputActionWhenStarted"></param>
    ''' <param name="inputActionWhenFinished"></param>
    Public Sub New(name As String, Optional inputActionWhenStarted As Action(Of String) = Nothing, Optional inputActionWhenFinished As Action(Of String, Long) = Nothing, Optional generateBaseOutputsWhenNothing As Boolean = False)

        benchmarkName = name
        actionWhenStarted = inputActionWhenStarted
        actionWhenFinished = inputActionWhenFinished

        ' Console defaults are used only when requested. Otherwise a missing action is simply
        ' skipped.
        If generateBaseOutputsWhenNothing = True Then

            If actionWhenStarted Is Nothing Then

                ' Default: Write to Console
                ' -------------------------
                actionWhenStarted = Sub(input As String) Console.WriteLine($"Starting {input}")

            End If

            If actionWhenFinished Is Nothing Then

                ' Default: Write to Console
                ' -------------------------
                actionWhenFinished = Sub(input As String, elapsed As Long) Console.WriteLine($"{input} elapsed after {elapsed}ms")

            End If

        End If

        ' The start action runs before the stopwatch starts, so its own time is not included in
        ' the result.
        actionWhenStarted?.Invoke(benchmarkName)

        myStopWatch.Start()

    End Sub

    ''' <summary>
    ''' Has no finalizer, so only an explicit Dispose reports a result. If Dispose is never called,
    ''' nothing is reported.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)

        If disposing = True Then

            myStopWatch.Stop()

            ' Each Dispose call invokes the finish action again, with the same elapsed time,
            ' because the stopwatch is already stopped.
            actionWhenFinished?.Invoke(benchmarkName, myStopWatch.ElapsedMilliseconds)

        End If

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

End Class
