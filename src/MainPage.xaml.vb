' A Windows Phone page that searches an online music listing through a relay API, scrapes the
' returned HTML into result rows, and plays a chosen song with the background audio player. One
' WebClient field carries every download, and ResultType tells its single completion handler how
' to treat the reply: 0 rebuilds the list, 2 appends the next page, and 1 parses a song page and
' hands a track to the player. Each row's Tag holds the song page link found while parsing, and
' the "more" button, taken from the page at load, is moved behind the newest rows. Player state
' changes and a half-second timer keep the buttons, progress bar and time labels in step.
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Phone.Controls
Imports System.Windows.Threading
Imports Microsoft.Phone.BackgroundAudio


Partial Public Class MainPage
    Inherits PhoneApplicationPage
    ''' <summary>
    ''' WithEvents means assigning a new WebClient here moves the DownloadStringCompleted handler to
    ''' the new instance, so a download still running on the old one no longer reaches it.
    ''' </summary>
    Private WithEvents WebRequest As New WebClient
    Dim MoreMusic As Button = Nothing
    ''' <summary>
    ''' 0 = new search, 1 = song page, 2 = next result page. The completion handler reads it when a
    ''' reply arrives, not when the request starts, so the last value set decides how any reply is
    ''' parsed.
    ''' </summary>
    Dim ResultType As Byte = 0
    Dim SearchName As String = ""
    ''' <summary>
    ''' Result pages fetched beyond the first; reset to 0 by each new search and advanced by
    ''' GetMore_Tap.
    ''' </summary>
    Dim NowPage As Integer = 0
    Private _timer As DispatcherTimer
    ''' <summary>
    ''' Relay endpoint; the target address is URL-encoded and appended as its url parameter.
    ''' </summary>
    Dim APIUrl As String = "http://api.example:8080/api1.php?url="
    ' 构造函数
    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub keyWords_TextChanged(sender As Object, e As TextChangedEventArgs) Handles keyWords.TextChanged

    End Sub

    Private Sub keyWords_GotFocus(sender As Object, e As RoutedEventArgs) Handles keyWords.GotFocus
        ' The placeholder prompt is cleared on focus; typed text is selected instead so a new term
        ' replaces it.
        If keyWords.Text = "请输入歌曲名称。" Then
            keyWords.Text = ""
        Else
            keyWords.SelectAll()
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Dim SearchKey As String = keyWords.Text
        If SearchKey = "" Then
            MessageBox.Show("请输入歌曲名。")
        Else
            ResultType = 0
            Loading.Visibility = Windows.Visibility.Visible
            Button1.IsEnabled = False
            ' Kept unencoded so GetMore_Tap repeats the same term even if the text box has changed
            ' since.
            SearchName = keyWords.Text
            ' Encoded twice, so one layer of decoding still leaves a percent-encoded value: &
            ' becomes %26, then %2526.
            SearchKey = HttpUtility.UrlEncode(SearchKey)
            SearchKey = HttpUtility.UrlEncode(SearchKey)
            ' The first request leaves rn and pn empty; the current time goes through
            ' Kernel.time2unixTime into ct.
            Dim SearchUrl As String = APIUrl & HttpUtility.UrlEncode("http://mp3.baidu.com/m?f=ms&rf=idx&tn=baidump3&ct=" & Kernel.time2unixTime(DateTime.Now).ToString() & "&lf=&rn=&lm=0") & "&words=" & SearchKey
            WebRequest.DownloadStringAsync(New Uri(SearchUrl))
        End If
    End Sub
    Private Sub WebRequest_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs) Handles WebRequest.DownloadStringCompleted
        ' Both search modes share this parser; only mode 0 clears the list first.
        If ResultType = 0 Or ResultType = 2 Then
            ' The busy state is undone before parsing, so it is cleared even when parsing fails
            ' below.
            Loading.Visibility = Windows.Visibility.Collapsed
            Button1.IsEnabled = True
            Dim ResultFound As Boolean = False
            Try
                Dim CheckStartClass As String = "<td class='first'>".Replace("'", Chr(34))
                ' Removing highlight tags and collapsing space runs (repeated, since one pass
                ' turns four spaces into two) lets the fixed tag strings below match.
                Dim ResultData As String = e.Result.Replace("<em>", "").Replace("</em>", "").Replace("<span>", "")
                While ResultData.IndexOf("  ") > -1
                    ResultData = ResultData.Replace("  ", " ")
                End While
                Dim SearchIndex, EndIndex As Integer
                ' Each result row begins at a first-class cell; the loop ends when no further one
                ' follows EndIndex.
                Dim SearchItemIndex As Integer = ResultData.IndexOf(CheckStartClass)
                Dim MusicHref, MusicName, MusicAuthor, MusicAlbum As String
                Dim MusicNameClassCheckStr As String = "<td class='second'>".Replace("'", Chr(34))
                Dim MusicAuthorClassCheckStr As String = "<td class='third'>".Replace("'", Chr(34))
                Dim MusicAlbumClassCheckStr As String = "<td class='fourth'>".Replace("'", Chr(34))
                MusicHref = ""
                If ResultType = 0 Then
                    ResultS.Items.Clear()
                    NowPage = 0
                End If
                While SearchItemIndex > -1
                    If ResultFound = False Then
                        ResultFound = True
                    End If
                    SearchIndex = -1
                    EndIndex = -1
                    MusicHref = ""
                    MusicName = ""
                    MusicAuthor = ""
                    MusicAlbum = ""
                    ' A row without a second-class cell ends the scan. Each field is the text from
                    ' the cell's '>' to the next </a>, then cut after its first '>': <td
                    ' class="second"><a href="x">Song</a> gives Song.
                    SearchIndex = ResultData.IndexOf(MusicNameClassCheckStr, SearchItemIndex)
                    If SearchIndex > -1 Then
                        SearchIndex = ResultData.IndexOf(">", SearchIndex + 1)
                        EndIndex = ResultData.IndexOf("</a>", SearchIndex)
                        MusicName = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                        MusicName = MusicName.Substring(MusicName.IndexOf(">") + 1)
                        If MusicName.IndexOf("</td>") = 0 Then
                            MusicName = "未知"
                        End If
                    Else
                        Exit While
                    End If
                    ' Author and album are optional; when a cell is missing the field stays empty
                    ' and EndIndex stays put, so the next search starts after the last cell found.
                    SearchIndex = ResultData.IndexOf(MusicAuthorClassCheckStr, EndIndex)
                    If SearchIndex > -1 Then
                        SearchIndex = ResultData.IndexOf(">", SearchIndex + 1)
                        EndIndex = ResultData.IndexOf("</a>", SearchIndex)
                        MusicAuthor = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                        MusicAuthor = MusicAuthor.Substring(MusicAuthor.IndexOf(">") + 1)
                    End If
                    ' A value beginning with a closing cell tag had no text of its own and gets
                    ' the unknown label; an empty value stays empty.
                    If MusicAuthor.IndexOf("</td>") = 0 Then
                        MusicAuthor = "未知"
                    End If
                    SearchIndex = ResultData.IndexOf(MusicAlbumClassCheckStr, EndIndex)
                    If SearchIndex > -1 Then
                        SearchIndex = ResultData.IndexOf(">", SearchIndex + 1)
                        EndIndex = ResultData.IndexOf("</a>", SearchIndex)
                        MusicAlbum = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                        MusicAlbum = MusicAlbum.Substring(MusicAlbum.IndexOf(">") + 1)
                    End If
                    If MusicAlbum.IndexOf("</td>") = 0 Then
                        MusicAlbum = "未知"
                    End If
                    ' The link follows the first '=' after the marker and ends before a quote
                    ' followed by a space; leftover quotes are removed, so ="abc" leaves abc.
                    SearchIndex = ResultData.IndexOf("btn_replace st", EndIndex)
                    If SearchIndex > -1 Then
                        SearchIndex = ResultData.IndexOf("=", SearchIndex + 1)
                        EndIndex = ResultData.IndexOf("""" & " ", SearchIndex)
                        MusicHref = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                        MusicHref = MusicHref.Replace("""", "")
                    End If
                    MusicName = HttpUtility.HtmlDecode(MusicName)
                    MusicAuthor = HttpUtility.HtmlDecode(MusicAuthor)
                    MusicAlbum = HttpUtility.HtmlDecode(MusicAlbum)
                    Dim tempItem As New SearchItem(MusicName, MusicAuthor, MusicAlbum, Nothing, 0L, Nothing)
                    ' Rows added at even counts (0, 2, 4...) get a faint white background for
                    ' striping; when appending, the count includes the more button still in the
                    ' list.
                    If ResultS.Items.Count Mod 2 = 0 Then
                        tempItem.LayoutRoot.Background = New SolidColorBrush(Color.FromArgb(10, 255, 255, 255))
                    End If
                    ' ResultS_Tap reads this link to fetch the song page.
                    tempItem.Tag = MusicHref
                    ResultS.Items.Add(tempItem)
                    ' Searching from just past the last match keeps the scan moving forward so no
                    ' row is read twice.
                    SearchItemIndex = ResultData.IndexOf(CheckStartClass, EndIndex + 1)
                End While
            Catch ex As Exception
                ' A failed download (reading e.Result throws) or a marker missing mid-row lands
                ' here; rows already added stay and the more button is not re-added.
                ResultFound = False
                MessageBox.Show("获取数据出错，请重试。")
                Exit Sub
            End Try
            If ResultFound = False Then
                MessageBox.Show("没有找到合适的歌曲。请更换关键词或重试。")
            Else
                ' Remove then Add moves the more button behind the newly added rows.
                ResultS.Items.Remove(MoreMusic)
                ResultS.Items.Add(MoreMusic)
                MoreMusic.Visibility = Windows.Visibility.Visible
            End If
        ElseIf ResultType = 1 Then
            Try
                Dim ResultData As String = e.Result
                Dim SongHex As String = ""
                ' Each value is the first double-quoted string after its marker: the encoded link
                ' after var mU, the numeric key after sT, then title and artist.
                Dim SearchIndex As Integer = ResultData.IndexOf("var mU")
                Dim SongKey As String = ""
                Dim EndIndex As Integer
                SearchIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                EndIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                SongHex = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                SearchIndex = ResultData.IndexOf("sT ", EndIndex)
                SearchIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                EndIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                SongKey = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                Dim SongTitleHex As String = ""
                SearchIndex = ResultData.IndexOf("Tit ", EndIndex)
                SearchIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                EndIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                SongTitleHex = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                Dim SongArtist As String = ""
                SearchIndex = ResultData.IndexOf("an ", EndIndex)
                SearchIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                EndIndex = ResultData.IndexOf(""""c, SearchIndex + 1)
                SongArtist = ResultData.Substring(SearchIndex + 1, EndIndex - SearchIndex - 1)
                ' Long.Parse throws on a non-numeric key, which the Catch below reports like any
                ' other parse error.
                SongHex = KillBaidu.DecryptUrl(SongHex, Long.Parse(SongKey))
                Dim SelectedSong As SearchItem
                ' Metadata comes from whichever row is selected when the reply arrives, not from
                ' the page just parsed.
                SelectedSong = CType(ResultS.SelectedItem, SearchItem)
                Dim track As New AudioTrack(New Uri(SongHex), SelectedSong.MusicName, SelectedSong.MusicAuthor, SelectedSong.MusicVersion, Nothing, Nothing, EnabledPlayerControls.All)
                BackgroundAudioPlayer.Instance.Track = track
            Catch ex As Exception
                MessageBox.Show("发生错误:" & ex.Message)
            End Try
        End If
    End Sub

    Private Sub ResultS_Tap(sender As Object, e As Input.GestureEventArgs) Handles ResultS.Tap
        If ResultS.SelectedIndex > -1 Then
            ResultType = 1
            Dim MusicSecPage As String = CType(ResultS.SelectedItem, SearchItem).Tag.ToString
            ' A WebClient runs one download at a time, so a fresh one lets this request start even
            ' while another is running; the WithEvents field rewires the completion handler to it.
            WebRequest = New WebClient()
            WebRequest.DownloadStringAsync(New Uri(MusicSecPage))
        End If
    End Sub

    Private Sub GetMore_Tap(sender As Object, e As Input.GestureEventArgs) Handles GetMore.Tap
        Try
            Dim SearchKey As String = SearchName
            ResultType = 2
            Loading.Visibility = Windows.Visibility.Visible
            Button1.IsEnabled = False

            SearchKey = HttpUtility.UrlEncode(SearchKey)
            SearchKey = HttpUtility.UrlEncode(SearchKey)

            ' Pages hold 30 rows: the first tap asks for pn=30, the second for pn=60.
            NowPage += 1
            Dim SearchUrl As String = APIUrl & HttpUtility.UrlEncode("http://mp3.baidu.com/m?f=ms&rf=idx&tn=baidump3&ct=" & Kernel.time2unixTime(DateTime.Now).ToString() & "&lf=&rn=30&lm=0&pn=" & (NowPage * 30).ToString()) & "&words=" & SearchKey
            WebRequest = New WebClient()
            WebRequest.DownloadStringAsync(New Uri(SearchUrl))
        Catch ex As Exception
            MessageBox.Show("发生错误:" & ex.Message)
        End Try
    End Sub
#Region "Music"

    Private Sub MainPage_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' 实例化一个定时器，用来限制更新的频率
        ' A page that loads again stops its old timer first.
        If _timer IsNot Nothing Then _timer.Stop()
        ' Ticks every half second while playing; started and stopped by the play-state handler.
        _timer = New DispatcherTimer()
        _timer.Interval = TimeSpan.FromSeconds(0.5)
        AddHandler _timer.Tick, AddressOf UpdateState

        ' 订阅播放器状态的变更
        ' Once only: a page that loads again drops its old subscription first.
        RemoveHandler BackgroundAudioPlayer.Instance.PlayStateChanged, AddressOf Instance_PlayStateChanged
        AddHandler BackgroundAudioPlayer.Instance.PlayStateChanged, AddressOf Instance_PlayStateChanged
        ' When the page loads while music already plays, the display is brought up to date here
        ' instead of waiting for the next state change.
        If BackgroundAudioPlayer.Instance.PlayerState = PlayState.Playing Then
            positionIndicator.IsIndeterminate = False
            positionIndicator.Maximum = BackgroundAudioPlayer.Instance.Track.Duration.TotalSeconds
            ' 更新控制信息和播放状态信息
            UpdateButtons(True, False, True, True)
            UpdateState(Nothing, Nothing)
            _timer.Start()
        End If
        ' Captured here so the parser can move the button to the end of the list; it is Nothing
        ' until the page has loaded.
        MoreMusic = GetMore
    End Sub

    ''' <summary>
    ''' States other than Playing and Paused leave the display and timer unchanged.
    ''' </summary>
    Private Sub Instance_PlayStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' 获取背景播放器当前的状态，并做出相应的更新动作
        Select Case BackgroundAudioPlayer.Instance.PlayerState
            Case PlayState.Playing
                positionIndicator.IsIndeterminate = False
                ' The bar's range is the track length in seconds, matching the Position seconds
                ' written by UpdateState.
                positionIndicator.Maximum = BackgroundAudioPlayer.Instance.Track.Duration.TotalSeconds
                UpdateButtons(True, False, True, True)
                UpdateState(Nothing, Nothing)
                _timer.Start()
            Case PlayState.Paused
                UpdateButtons(True, True, False, True)
                UpdateState(Nothing, Nothing)
                _timer.Stop()
        End Select
    End Sub

    ''' <summary>
    ''' Parameters run previous, play, pause, next; while playing only play is disabled, while
    ''' paused only pause.
    ''' </summary>
    Private Sub UpdateButtons(ByVal prevBtnEnabled As Boolean, ByVal playBtnEnabled As Boolean, ByVal pauseBtnEnabled As Boolean, ByVal nextBtnEnabled As Boolean)
        Me.play.IsEnabled = playBtnEnabled
        Me.[next].IsEnabled = nextBtnEnabled
        Me.previous.IsEnabled = prevBtnEnabled
        Me.pause.IsEnabled = pauseBtnEnabled
    End Sub

    ''' <summary>
    ''' Also the timer's Tick handler, hence the sender and event-args signature; direct calls pass
    ''' Nothing.
    ''' </summary>
    Private Sub UpdateState(ByVal sender As Object, ByVal e As System.EventArgs)
        ' 显示播放器状态
        Me.txtState.Text = String.Format("状态: {0}", BackgroundAudioPlayer.Instance.PlayerState)

        ' 显示当前播放音乐的信息
        If BackgroundAudioPlayer.Instance.Track IsNot Nothing Then
            Me.txtTrack.Text = String.Format("乐曲: {0}", BackgroundAudioPlayer.Instance.Track.Title)

            ' 更新进度条
            Me.positionIndicator.Value = BackgroundAudioPlayer.Instance.Position.TotalSeconds

            ' 获取并显示播放点和剩余时间信息
            Dim position As TimeSpan = BackgroundAudioPlayer.Instance.Position
            ' Only the Hours, Minutes and Seconds parts are shown, so 75 s reads 00:01:15 and, on
            ' a 200 s track, the remaining 125 s reads -00:02:05.
            textPosition.Text = String.Format("{0:d2}:{1:d2}:{2:d2}", position.Hours, position.Minutes, position.Seconds)
            Dim remains As TimeSpan = BackgroundAudioPlayer.Instance.Track.Duration - position
            textRemaining.Text = String.Format("-{0:d2}:{1:d2}:{2:d2}", remains.Hours, remains.Minutes, remains.Seconds)
        End If
    End Sub

    ''' <summary>
    ''' Starts or resumes the player's current track; nothing here chooses a track.
    ''' </summary>
    Private Sub play_Tap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs) Handles play.Tap
        ' 开始播放所选歌曲
        BackgroundAudioPlayer.Instance.Play()
    End Sub

    Private Sub pause_Tap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs) Handles pause.Tap
        ' 暂停播放
        BackgroundAudioPlayer.Instance.Pause()
    End Sub

    Private Sub previous_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles previous.Click
        ' 播放上一曲
        Me.positionIndicator.IsIndeterminate = True
        ' Stays disabled until the next Playing or Paused state re-enables it through
        ' UpdateButtons.
        Me.previous.IsEnabled = False
        BackgroundAudioPlayer.Instance.SkipPrevious()
    End Sub

    Private Sub next_Tap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs) Handles [next].Tap
        ' 播放下一曲
        Me.positionIndicator.IsIndeterminate = True
        ' The bar spins until the Playing state sets a fixed range again; the button comes back
        ' with the next Playing or Paused state.
        Me.[next].IsEnabled = False
        BackgroundAudioPlayer.Instance.SkipNext()
    End Sub
#End Region
End Class
