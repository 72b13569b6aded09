''' <summary>
''' Drives MainPage the way a finger and keyboard would, then checks what it shows. The first test
''' starts the app through PhoneHost.Start, so the manifest and the XAML loading decide the page.
''' The other two tests construct MainPage directly on the test thread. The empty-search test takes
''' a Mark before tapping, so Since returns only what that tap printed.
''' </summary>
Public Class PageTests

    <Fact>
    Public Sub ThePhoneStartsOnTheManifestsPage()
        Dim page = StartPage()
        Dim more = Find(Of Button)(page, "GetMore")
        Assert.Equal("请输入歌曲名称。", Find(Of TextBox)(page, "keyWords").Text)
        Assert.Contains(more, Find(Of ListBox)(page, "ResultS").Items)
        Assert.Equal(Visibility.Collapsed, more.Visibility)
    End Sub

    <Fact>
    Public Sub FocusClearsTheHintThenSelectsTheWords()
        Dim page As New MainPage()
        Dim box = Find(Of TextBox)(page, "keyWords")
        box.Focus()
        box.TypeText("月光")
        Assert.Equal("月光", box.Text)
        box.Focus()
        box.TypeText("星")
        Assert.Equal("星", box.Text)
    End Sub

    <Fact>
    Public Sub AnEmptySearchAsksForWordsAndSendsNothing()
        Dim page As New MainPage()
        Dim box = Find(Of TextBox)(page, "keyWords"), button = Find(Of Button)(page, "Button1")
        box.Focus()
        Dim start = Mark()
        button.PerformTap()
        Assert.Equal("MessageBox: 请输入歌曲名。", Since(start).Trim())
        Assert.True(button.IsEnabled)
        Assert.Equal(Visibility.Collapsed, Find(Of ProgressBar)(page, "Loading").Visibility)
    End Sub

End Class
