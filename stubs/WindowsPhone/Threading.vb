' Stand-in for the phone's UI thread and its DispatcherTimer. UIThread runs all of the app's work
' in order on one thread, as the phone does; the phone host and the tests hand their taps to it.

Namespace System.Windows.Threading

    Public Class DispatcherTimer
        Private _clock As Global.System.Threading.Timer
        Private _running As Boolean
        Public Property Interval As TimeSpan
        Public Event Tick As EventHandler

        ''' <summary>Raises Tick every Interval on the thread that started the timer, until stopped.</summary>
        Public Sub Start()
            Dim context = SynchronizationContext.Current
            _running = True
            _clock?.Dispose()
            _clock = New Global.System.Threading.Timer(Sub() context.Post(Sub() If _running Then RaiseEvent Tick(Me, EventArgs.Empty), Nothing), Nothing, Interval, Interval)
        End Sub

        Public Sub [Stop]()
            _running = False
            _clock?.Dispose()
        End Sub
    End Class

    Public NotInheritable Class UIThread
        Inherits SynchronizationContext
        Private Shared ReadOnly Work As New BlockingCollection(Of Action)

        Shared Sub New()
            Dim thread As New Thread(
                Sub()
                    SetSynchronizationContext(New UIThread())
                    For Each item In Work.GetConsumingEnumerable()
                        item()
                    Next
                End Sub) With {.IsBackground = True}
            thread.Start()
        End Sub

        ''' <summary>Queues the work; an exception that the app doesn't catch ends the program, as on a phone.</summary>
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            Work.Add(Sub()
                         Try
                             d(state)
                         Catch ex As Exception
                             Console.WriteLine(ex)
                             Environment.Exit(1)
                         End Try
                     End Sub)
        End Sub

        ''' <summary>Runs the work on the UI thread after what is already queued, and waits for it.</summary>
        Public Shared Sub Invoke(action As Action)
            Dim done As New TaskCompletionSource()
            Work.Add(Sub()
                         Try
                             action()
                             done.SetResult()
                         Catch ex As Exception
                             done.SetException(ex)
                         End Try
                     End Sub)
            done.Task.GetAwaiter().GetResult()
        End Sub

        ''' <summary>Lets the work already queued run.</summary>
        Public Shared Sub Settle()
            Invoke(Sub()
                   End Sub)
        End Sub
    End Class

End Namespace
