Imports System.Runtime.CompilerServices
Imports System.ComponentModel

''' <summary>
''' Contains the Extension method Raise() which correctly handles the invoke pattern; thereby raising events in a thread-safe way
''' </summary>
''' <remarks></remarks>
Module EventExtensions
    ''' <summary>
    ''' Raises the event (invokes the delegate). You do not invoke the delegate yourself
    ''' </summary>
    ''' <param name="multicastDelegate">The event to raise (invoke)</param>
    ''' <param name="sender">The sender of the event</param>
    ''' <param name="e">The event arguments for the event</param>
    ''' <returns>The last value returned by an event handler that was invoked or null if no handlers were invoked</returns>
    ''' <remarks>This method is extended off of System.MulticastDelegate meaning it is available to all events in the framework</remarks>
    <Extension()> _
    Public Function Raise(
      multicastDelegate As MulticastDelegate,
      sender As Object,
      e As EventArgs
    ) As Object
        ' Each handler overwrites this value, so return values from earlier handlers are dropped.
        Dim result As Object = Nothing

        ' Obtain the local value (for thread safety) 
        Dim handler = multicastDelegate

        ' Is the event null (nobody attached)? 
        If handler IsNot Nothing Then

            ' Obtain the list of delegates (handlers) 
            For Each handlerDelegate In handler.GetInvocationList()
                ' Does the target (function handler) support 
                ' ISynchronizeInvoke (WinForms, WPF controls)               
                Dim syncTarget = TryCast(handlerDelegate.Target,
                                             ISynchronizeInvoke)
                ' EndInvoke blocks until the handler has run on the owning thread, so Raise
                ' returns only after every handler has finished.
                If (syncTarget IsNot Nothing) AndAlso
                   (syncTarget.InvokeRequired) Then

                    ' Marshal (invoke) the call 
                    ' to the required thread (WinForms, WPF controls) 
                    result = syncTarget.EndInvoke(
                                 syncTarget.BeginInvoke(
                                 handlerDelegate,
                                 New Object() {sender, e}))

                Else

                    ' The function can be directly invoked 
                    result = handlerDelegate.DynamicInvoke(
               New Object() {sender, e})

                End If
            Next
        End If

        Return result
    End Function
End Module
