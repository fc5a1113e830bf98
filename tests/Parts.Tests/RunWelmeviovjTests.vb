''' <summary>
''' Runs RunWelmeviovj with the Sound Mapper key present and checks PlayBack and WelmeViov's output.
''' </summary>
Public Class RunWelmeviovjTests

    <Fact>
    Public Sub MainSetsWelmeVioAndStartsWelmeViovOnIt()
        Dim home As String = NewHome(True)
        Dim output As String = Finish(Start("RunWelmeviovj.exe", Bin, home))
        Assert.Equal("WelmeVio VSDJ", PlayBack(home))
        Assert.Contains("WelmeViov opens on WelmeVio VSDJ", output)
    End Sub

End Class
