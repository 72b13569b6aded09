''' <summary>
''' Searches through the page. Results fill the ResultS list, with the GetMore button kept as the
''' last item. Each tap on More appends the next page in front of that button. Failures end in
''' message boxes, which are found in the text captured after Mark.
''' </summary>
Public Class SearchTests

    <Fact>
    Public Sub ASearchListsTheRowsThenMore()
        Dim page = StartPage()
        Dim start = Mark()
        Search(page, "月")
        Dim rows = Find(Of ListBox)(page, "ResultS").Items
        Dim first As SearchItem = rows(0), second As SearchItem = rows(1)
        ' Thirty songs plus the GetMore button at index 30 make 31 items.
        Assert.Equal(31, rows.Count)
        Assert.Equal({"月光&星辰", "林北", "夜色"}, {first.MusicName, first.MusicAuthor, first.MusicVersion})
        Assert.Equal("http://mp3.baidu.com/song/0", CStr(first.Tag))
        Assert.NotNull(Find(Of Grid)(first, "LayoutRoot").Background)
        Assert.Null(Find(Of Grid)(second, "LayoutRoot").Background)
        Assert.Same(page.FindName("GetMore"), rows(30))
        Assert.Equal(Visibility.Visible, rows(30).Visibility)
        Dim now = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        ' The ct parameter in the captured request text must be a Unix-seconds time from the last
        ' ten seconds.
        Assert.InRange(Long.Parse(Regex.Match(Since(start), "ct%3d(\d+)").Groups(1).Value), now - 10, now)
    End Sub

    <Fact>
    Public Sub MoreAppendsTheNextPagesBeforeOneMore()
        Dim page = StartPage()
        Search(page, "月")
        Dim rows = Find(Of ListBox)(page, "ResultS").Items, more = Find(Of Button)(page, "GetMore")
        Dim start = Mark()
        Tap(more)
        ' 42 items means 30 songs, 11 more songs, and the button moved to the end at index 41.
        WaitFor(Function() rows.Count = 42)
        Assert.Equal("满月归舟", CType(rows(40), SearchItem).MusicName)
        Assert.Same(more, rows(41))
        Tap(more)
        ' A further page with nothing left shows the no-match box and leaves the list and the
        ' button's place unchanged.
        WaitFor(Function() Since(start).Contains("MessageBox: 没有找到合适的歌曲。请更换关键词或重试。"))
        Assert.Equal(42, rows.Count)
        Assert.Same(more, rows(41))
        ' Both requests must appear in order, pn 30 before pn 60, so each tap on More advances the
        ' offset by 30.
        Assert.Matches("(?s)pn%3d30&words=%25e6%259c%2588.*pn%3d60&", Since(start))
    End Sub

    <Fact>
    Public Sub ASearchTellsOfNoMatchAndOfAnUnreachableRelay()
        Dim page = StartPage()
        Dim start = Mark()
        Search(page, "无此歌曲")
        Assert.Contains("MessageBox: 没有找到合适的歌曲。请更换关键词或重试。", Since(start))
        Dim server = Proxy.Address
        ' Port 1 on loopback is used as an unreachable relay. Finally restores the address so
        ' later tests still reach the server.
        Proxy.Address = New Uri("http://127.0.0.1:1")
        Try
            start = Mark()
            Search(page, "月")
            Assert.Contains("MessageBox: 获取数据出错，请重试。", Since(start))
        Finally
            Proxy.Address = server
        End Try
    End Sub

End Class
