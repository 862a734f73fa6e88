' Runs async delegates to completion from synchronous code by starting them on the thread pool and
' blocking until the unwrapped task finishes.
Imports System.Threading
Imports System.Threading.Tasks

Public Module AsyncUtil
    ''' <summary>
    ''' The default scheduler keeps awaits inside the delegate off the blocked caller's
    ''' synchronization context.
    ''' </summary>
    Private ReadOnly _taskFactory As New TaskFactory(CancellationToken.None, TaskCreationOptions.None,
        TaskContinuationOptions.None, TaskScheduler.Default)

    Public Sub RunSync(task As Func(Of Task))
        ' GetResult rethrows the task's own exception rather than an AggregateException.
        _taskFactory.StartNew(task).Unwrap().GetAwaiter().GetResult()
    End Sub

    Public Function RunSync(Of TResult)(task As Func(Of Task(Of TResult))) As TResult
        Return _taskFactory.StartNew(task).Unwrap().GetAwaiter().GetResult()
    End Function
End Module
