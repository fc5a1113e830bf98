''' <summary>
''' Checks that setdefaultscfile saves PlayBack to orgdefaultsound.txt or fails when it can't, and
''' that MgrSoundCard sets PlayBack by name or from that file.
''' </summary>
Public Class SetDefaultSoundCardTests

    ''' <summary>
    ''' With no Sound Mapper key in the fresh HOME, the saved file is expected to hold one empty
    ''' line.
    ''' </summary>
    <Theory>
    <InlineData(True, "Speakers")>
    <InlineData(False, "")>
    Public Sub MainSavesThePlayBackValueOrAnEmptyLine(ByVal withKey As Boolean, ByVal saved As String)
        Dim folder As String = NewFolder()
        Finish(Start("setdefaultscfile.exe", folder, NewHome(withKey)))
        Assert.Equal({saved}, File.ReadAllLines(Path.Combine(folder, "orgdefaultsound.txt")))
    End Sub

    <Fact>
    Public Sub MainFailsWhenTheFileCannotBeWritten()
        Dim folder As String = NewFolder()
        ' A folder under the file's name makes the write fail, so a nonzero exit is expected.
        Directory.CreateDirectory(Path.Combine(folder, "orgdefaultsound.txt"))
        Dim program As Process = Start("setdefaultscfile.exe", folder, NewHome(True))
        Finish(program)
        Assert.NotEqual(0, program.ExitCode)
    End Sub

    ' MgrSoundCard works on this test run's own registry; what PlayBack held before is put back.
    <Fact>
    Public Sub MgrSoundCardSetsPlayBackByNameAndFromTheSavedFile()
        Const SoundMapper As String = "Software\Microsoft\Multimedia\Sound Mapper"
        Dim existed As Boolean = Registry.CurrentUser.OpenSubKey(SoundMapper) IsNot Nothing
        ' CreateSubKey opens the key, creating it if missing, so before is Nothing whether the key
        ' or only the value was absent; existed tells these apart for the cleanup.
        Dim before As Object = Registry.CurrentUser.CreateSubKey(SoundMapper).GetValue("PlayBack")
        Try
            setdefaultscfile.MgrSoundCard.sSelectSoundCardF("Headphones")
            Assert.Equal("Headphones", Registry.CurrentUser.OpenSubKey(SoundMapper).GetValue("PlayBack"))

            ' Only the first line should be used; the second checks that the rest is ignored.
            File.WriteAllLines("orgdefaultsound.txt", {"Speakers", "not read"})
            Call New setdefaultscfile.MgrSoundCard().selectorgDefaultSound()
            Assert.Equal("Speakers", Registry.CurrentUser.OpenSubKey(SoundMapper).GetValue("PlayBack"))
        Finally
            File.Delete("orgdefaultsound.txt")
            If before IsNot Nothing Then
                Registry.CurrentUser.OpenSubKey(SoundMapper, True).SetValue("PlayBack", before)
            ElseIf existed Then
                Registry.CurrentUser.OpenSubKey(SoundMapper, True).DeleteValue("PlayBack")
            Else
                Registry.CurrentUser.DeleteSubKeyTree(SoundMapper)
            End If
        End Try
    End Sub

End Class
