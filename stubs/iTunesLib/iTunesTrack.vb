' Stand-in for a track of iTunes's type library: the tags that ConsoleApplication2 reads.
Public Class iTunesTrack

    Public ReadOnly Property Name As String
    Public ReadOnly Property Artist As String
    Public ReadOnly Property Album As String
    Public ReadOnly Property Year As Integer
    Public ReadOnly Property TrackNumber As Integer

    Friend Sub New(ByVal tag As TagLib.Tag)
        Name = tag.Title
        Artist = tag.FirstPerformer
        Album = tag.Album
        Year = CInt(tag.Year)
        TrackNumber = CInt(tag.Track)
    End Sub

End Class
