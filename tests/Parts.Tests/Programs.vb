' Starts the parts' programs as the README does: under Mono, from a folder, each with a HOME of its own.
Module Programs

    Public ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly ITunesFolder As String = Path.GetFullPath(Path.Combine(Bin, "..", "..", "..", "..", "..", "stubs", "iTunes", "bin"))
    Const SoundMapper As String = "registry/CurrentUser/software/microsoft/multimedia/sound mapper"

    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' A fresh HOME whose Mono registry holds the Sound Mapper key from stubs/ when withKey is set.
    Function NewHome(ByVal withKey As Boolean) As String
        Dim home As String = NewFolder()
        If withKey Then
            Directory.CreateDirectory(Path.Combine(home, ".mono", SoundMapper))
            File.Copy(Path.Combine(Bin, SoundMapper, "values.xml"), Path.Combine(home, ".mono", SoundMapper, "values.xml"))
        End If
        Return home
    End Function

    Function PlayBack(ByVal home As String) As String
        Return XElement.Load(Path.Combine(home, ".mono", SoundMapper, "values.xml")).Element("value").Value
    End Function

    Function Start(ByVal program As String, ByVal folder As String, ByVal home As String, ByVal ParamArray args() As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & String.Join(""" """, {Path.Combine(Bin, program)}.Concat(args)) & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.WorkingDirectory = folder
        info.EnvironmentVariables("HOME") = home
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("PATH") = ITunesFolder & Path.PathSeparator & info.EnvironmentVariables("PATH")
        Return Process.Start(info)
    End Function

    ' What the program printed, once it and what it started have closed their output.
    Function Finish(ByVal program As Process) As String
        Assert.True(program.WaitForExit(60000), "the program did not exit")
        Return program.StandardOutput.ReadToEnd()
    End Function

End Module
