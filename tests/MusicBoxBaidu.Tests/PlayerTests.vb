''' <summary>
''' Drives the player page through its controls: each test opens a page, plays a row or searches
''' through shared helpers, then checks the background audio track, the status texts and the
''' buttons. Playback lives in BackgroundAudioPlayer.Instance rather than in a page, so a second
''' page can be opened while the first page's song is still playing and must show that song.
''' </summary>
Public Class PlayerTests

    <Fact>
    Public Sub TappingARowPlaysItsSong()
        Dim page = StartPage()
        ' Play returns the row it tapped, so that row's name, author and version can be compared
        ' with the track's title, artist and album.
        Dim item = Play(page, 2)
        Dim track = BackgroundAudioPlayer.Instance.Track
        ' Tapping row 2 must give a track whose source is file 2.wav.
        Assert.Equal(New Uri("http://mp3.baidu.com/file/2.wav"), track.Source)
        Assert.Equal({item.MusicName, item.MusicAuthor, item.MusicVersion}, {track.Title, track.Artist, track.Album})
        Assert.Equal("乐曲: " & item.MusicName, Find(Of TextBlock)(page, "txtTrack").Text)
        Assert.Equal("状态: Playing", Find(Of TextBlock)(page, "txtState").Text)
    End Sub

    <Fact>
    Public Sub TheButtonsFollowThePlayer()
        Dim page = StartPage()
        Play(page, 3)
        Dim state = Find(Of TextBlock)(page, "txtState"), indicator = Find(Of ProgressBar)(page, "positionIndicator")
        Dim playButton = Find(Of Button)(page, "play"), pauseButton = Find(Of Button)(page, "pause")
        ' Pause must swap which of the two buttons is enabled, and Play must swap them back.
        Tap(pauseButton)
        Assert.Equal("状态: Paused", state.Text)
        Assert.True(playButton.IsEnabled)
        Assert.False(pauseButton.IsEnabled)
        Tap(playButton)
        Assert.Equal("状态: Playing", state.Text)
        Assert.False(playButton.IsEnabled)
        For Each skip In {Find(Of Button)(page, "next"), Find(Of Button)(page, "previous")}
            Dim offAtOnce = False
            ' The tap and the check run in one UI-thread call, so the disabled button and the
            ' indeterminate indicator are seen before queued work can finish. Settle then lets
            ' that work finish, after which both must be back to normal.
            UIThread.Invoke(Sub()
                                skip.PerformTap()
                                offAtOnce = Not skip.IsEnabled AndAlso indicator.IsIndeterminate
                            End Sub)
            Assert.True(offAtOnce)
            UIThread.Settle()
            Assert.True(skip.IsEnabled)
            Assert.False(indicator.IsIndeterminate)
        Next
    End Sub

    <Fact>
    Public Sub APageOpenedWhileThePlayerPlaysShowsIt()
        Dim item = Play(StartPage(), 4)
        Dim page = StartPage()
        Assert.Equal("乐曲: " & item.MusicName, Find(Of TextBlock)(page, "txtTrack").Text)
        Assert.Equal("状态: Playing", Find(Of TextBlock)(page, "txtState").Text)
        Assert.False(Find(Of Button)(page, "play").IsEnabled)
    End Sub

    <Fact>
    Public Sub ASongPageThatCantBeReadShowsTheError()
        Dim page = StartPage()
        Search(page, "月")
        Dim list = Find(Of ListBox)(page, "ResultS")
        ' The first row's tag is pointed at a song page that cannot be read, so tapping the row
        ' must end in the error message box rather than in playback.
        list.Items(0).Tag = "http://mp3.baidu.com/song/999"
        list.SelectedIndex = 0
        Dim start = Mark()
        Tap(list)
        WaitFor(Function() Since(start).Contains("MessageBox: 发生错误:"))
    End Sub

End Class
