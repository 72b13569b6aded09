' Stand-in for the phone's background audio player. It holds one track, opens it over HTTP (through
' the usual proxy setting) and reads its WAV header for the duration; nothing is heard.

Namespace Microsoft.Phone.BackgroundAudio

    Public Enum PlayState
        Stopped
        Paused
        Playing
        [Error]
    End Enum

    Public Enum EnabledPlayerControls
        All = 127
    End Enum

    Public Class AudioTrack
        Public ReadOnly Property Source As Uri
        Public ReadOnly Property Title As String
        Public ReadOnly Property Artist As String
        Public ReadOnly Property Album As String
        ' Known once the player has opened the track.
        Public Property Duration As TimeSpan

        Public Sub New(source As Uri, title As String, artist As String, album As String, albumArt As Uri, tag As String, enabledControls As EnabledPlayerControls)
            Me.Source = source
            Me.Title = title
            Me.Artist = artist
            Me.Album = album
        End Sub
    End Class

    Public NotInheritable Class BackgroundAudioPlayer
        Public Shared ReadOnly Property Instance As New BackgroundAudioPlayer()
        Private _track As AudioTrack
        ' The position when the clock last started; it runs only while Playing.
        Private _from As TimeSpan
        Private ReadOnly _clock As New Diagnostics.Stopwatch()
        Public ReadOnly Property PlayerState As PlayState
        Public Event PlayStateChanged As EventHandler

        Public Property Track As AudioTrack
            Get
                Return _track
            End Get
            Set(value As AudioTrack)
                ' The old track stops while the new one opens.
                _track = value
                _PlayerState = PlayState.Stopped
                Open(value)
            End Set
        End Property

        Public ReadOnly Property Position As TimeSpan
            Get
                Dim now = _from + If(_PlayerState = PlayState.Playing, _clock.Elapsed, TimeSpan.Zero)
                Return If(now > _track.Duration, _track.Duration, now)
            End Get
        End Property

        Private Async Sub Open(track As AudioTrack)
            Dim state = PlayState.Error
            Try
                Using client As New HttpClient(), stream = Await client.GetStreamAsync(track.Source)
                    Dim header(43) As Byte
                    Await stream.ReadExactlyAsync(header)
                    If Text.Encoding.ASCII.GetString(header, 0, 4) = "RIFF" AndAlso Text.Encoding.ASCII.GetString(header, 8, 4) = "WAVE" Then
                        track.Duration = TimeSpan.FromSeconds(BitConverter.ToUInt32(header, 40) / BitConverter.ToUInt32(header, 28))
                        state = PlayState.Playing
                    End If
                End Using
            Catch ex As Exception
            End Try
            If track Is _track Then Change(state, TimeSpan.Zero)
        End Sub

        Public Sub Play()
            If _PlayerState = PlayState.Paused Then Change(PlayState.Playing, Position)
        End Sub

        Public Sub Pause()
            If _PlayerState = PlayState.Playing Then Change(PlayState.Paused, Position)
        End Sub

        Public Sub SkipNext()
            If _PlayerState = PlayState.Playing OrElse _PlayerState = PlayState.Paused Then Change(PlayState.Playing, TimeSpan.Zero)
        End Sub

        Public Sub SkipPrevious()
            SkipNext()
        End Sub

        ' Raises PlayStateChanged after the caller's work, on the caller's (the UI) thread.
        Private Sub Change(state As PlayState, position As TimeSpan)
            _PlayerState = state
            _from = position
            _clock.Restart()
            Dim context = If(SynchronizationContext.Current, New SynchronizationContext())
            context.Post(Sub() RaiseEvent PlayStateChanged(Me, EventArgs.Empty), Nothing)
        End Sub
    End Class

End Namespace
