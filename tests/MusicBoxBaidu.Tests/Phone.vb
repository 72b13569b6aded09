' Runs the app as the phone host does, with the stand-in server on a free port as the phone's proxy.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Phone
    Private ReadOnly Printed As New IO.StringWriter()
    Private ReadOnly Output As IO.TextWriter = IO.TextWriter.Synchronized(Printed)
    Public ReadOnly Proxy As WebProxy

    Sub New()
        Console.SetOut(Output)
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        BaiduServer.Start(port, IO.Path.Combine(AppContext.BaseDirectory, "songs.txt"))
        Proxy = New WebProxy($"http://127.0.0.1:{port}")
        Http.HttpClient.DefaultProxy = Proxy
    End Sub

    ''' <summary>What the program has printed (message boxes, the server's requests) since the mark.</summary>
    Public Function Since(mark As Integer) As String
        SyncLock Output
            Return Printed.ToString().Substring(mark)
        End SyncLock
    End Function

    Public Function Mark() As Integer
        Return Since(0).Length
    End Function

    Public Function StartPage() As MainPage
        Dim page As MainPage = Nothing
        UIThread.Invoke(Sub() page = PhoneHost.Start().RootFrame.Content)
        Return page
    End Function

    Public Function Find(Of T)(page As FrameworkElement, name As String) As T
        Return DirectCast(page.FindName(name), T)
    End Function

    ''' <summary>Taps on the UI thread, then lets what the tap queued run.</summary>
    Public Sub Tap(element As UIElement)
        UIThread.Invoke(AddressOf element.PerformTap)
        UIThread.Settle()
    End Sub

    Public Sub WaitFor(condition As Func(Of Boolean))
        For i = 1 To 200
            Dim met = False
            UIThread.Invoke(Sub() met = condition())
            If met Then Return
            Threading.Thread.Sleep(50)
        Next
        Assert.Fail("timed out")
    End Sub

    ''' <summary>Types the words into the box as a finger does, taps 搜索 and waits for the reply.</summary>
    Public Sub Search(page As MainPage, words As String)
        Dim box = Find(Of TextBox)(page, "keyWords"), button = Find(Of Button)(page, "Button1")
        UIThread.Invoke(Sub()
                            box.Focus()
                            box.TypeText(words)
                            button.PerformTap()
                        End Sub)
        WaitFor(Function() button.IsEnabled)
    End Sub

    ''' <summary>Taps that row of a search for 月 and waits until the player plays it.</summary>
    Public Function Play(page As MainPage, row As Integer) As SearchItem
        Search(page, "月")
        Dim list = Find(Of ListBox)(page, "ResultS"), before = BackgroundAudioPlayer.Instance.Track
        list.SelectedIndex = row
        Tap(list)
        WaitFor(Function() BackgroundAudioPlayer.Instance.Track IsNot before AndAlso BackgroundAudioPlayer.Instance.PlayerState = PlayState.Playing)
        UIThread.Settle()
        Return list.Items(row)
    End Function
End Module
