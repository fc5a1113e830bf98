''' <summary>
''' Runs ConsoleApplication2 on a folder holding a copied tagged MP3, with iTunes already running or
''' not, and checks its output and the itunes_*.txt files it leaves.
''' </summary>
Public Class ConsoleApplication2Tests

    ' Plays a tagged MP3, named as the file that the program watches, given as a folder and a file name.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PlaysTheFileToItsEndAndClosesITunes(ByVal alreadyRunning As Boolean)
        Dim running As Process = Nothing
        If alreadyRunning Then running = Process.Start(Path.Combine(ITunesFolder, "iTunes"))
        Dim folder As String = NewFolder()
        Dim song As String = Path.Combine(folder, "Luke - H-B-C.mp3")
        File.Copy(Path.Combine(Bin, "tagged.mp3"), song)

        Dim program As Process = Start("ConsoleApplication2.exe", folder, NewHome(False), folder, "Luke - H-B-C.mp3")
        Dim waited As Integer = 0
        ' Polls every 100 ms for up to 20 seconds so that the rewrite below comes after the start
        ' file exists; on timeout the asserts report the failure.
        While Not File.Exists(Path.Combine(folder, "itunes_start.txt")) AndAlso waited < 20000
            Threading.Thread.Sleep(100)
            waited += 100
        End While
        ' Writing the song's own bytes back leaves its content unchanged but touches the file,
        ' which the program is expected to report as Changed.
        File.WriteAllBytes(song, File.ReadAllBytes(song))
        Dim output As String = Finish(program)

        Assert.Contains("H-B-C", output)
        Assert.Contains("Changed", output)
        Assert.Equal({"Luke", "Live", "H-B-C", "2008", "3"}, File.ReadAllLines(Path.Combine(folder, "itunes_played.txt")))
        Assert.True(File.Exists(Path.Combine(folder, "itunes_start.txt")))
        Assert.True(File.Exists(Path.Combine(folder, "itunes_end.txt")))
        If alreadyRunning Then Assert.True(running.HasExited)
    End Sub

End Class
