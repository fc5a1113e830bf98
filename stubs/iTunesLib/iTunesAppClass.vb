' Stand-in for iTunes's COM type library (iTunesLib), which can't be had here: only the members that ConsoleApplication2 calls.
' Creating the class starts the application stand-in, the program named iTunes on PATH; PlayFile reads the file's tags
' and length, raises OnPlayerPlayEvent from another thread and OnPlayerStopEvent once the length has passed.
Public Class iTunesAppClass

    Public Event OnPlayerPlayEvent(ByVal iTrack As Object)
    Public Event OnPlayerStopEvent(ByVal iTrack As Object)

    Private playing As iTunesTrack

    Public Property SoundVolume As Integer

    Public ReadOnly Property CurrentTrack As iTunesTrack
        Get
            Return playing
        End Get
    End Property

    Public Sub New()
        Process.Start("iTunes")
    End Sub

    Public Sub PlayFile(ByVal filePath As String)
        ' A file that can't be opened or read throws here, as the player's call fails.
        Dim media As TagLib.File = TagLib.File.Create(filePath)
        playing = New iTunesTrack(media.Tag)
        Dim length As TimeSpan = media.Properties.Duration
        Dim player As New Threading.Thread(
            Sub()
                RaiseEvent OnPlayerPlayEvent(playing)
                Threading.Thread.Sleep(length)
                RaiseEvent OnPlayerStopEvent(playing)
            End Sub)
        player.Start()
    End Sub

End Class
