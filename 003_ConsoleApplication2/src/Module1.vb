' Plays one audio file through the iTunes COM interface and blocks until playback has started and
' then stopped. Main first kills any running iTunes process, builds the file path from its
' arguments, starts playback, then polls the shared started and ended flags once a second. The
' play event handler writes a start timestamp and the track details to files before setting
' started. The stop event handler kills iTunes, which writes an end timestamp, before setting
' ended. A file watcher on the working directory prints change types for one named file.
Imports iTunesLib
Imports System
Imports System.IO


Module Module1
    Private WithEvents fsw As New System.IO.FileSystemWatcher
    Private WithEvents ituned As iTunesLib.iTunesAppClass
    Private started As Boolean
    Private ended As Boolean
    Private setexit As Boolean

    Public Sub Main(ByVal sArgs() As String)
        ' Keeping setexit False here stops writeEnd from writing itunes_end.txt for an iTunes
        ' process killed at startup.
        setexit = False
        killItuneIfOn()
        setexit = True
        started = False
        ended = False


        fsw.Path = "."
        fsw.Filter = "Luke - H-B-C.mp3"
        ' Adds LastWrite to the watcher's existing notify flags rather than replacing them.
        fsw.NotifyFilter = fsw.NotifyFilter Or System.IO.NotifyFilters.LastWrite

        fsw.EnableRaisingEvents = True

        Dim sfile As String = "F:\m4p\" + "Copy (6) of 01 Intro.m4a"

        ' Two arguments are joined as folder and file name, so F:\music and a.m4a give
        ' F:\music\a.m4a; any other count, including none or three, keeps the default path.
        If sArgs.Length = 2 Then
            sfile = sArgs(0) + "\" + sArgs(1)
        End If


        If sArgs.Length = 1 Then
            sfile = sArgs(0)
        End If


        If sArgs.Length = 0 Then

            Console.WriteLine("nothing")
        End If

        ituned = New iTunesAppClass
        Threading.Thread.Sleep(500)
        ituned.PlayFile(sfile)

        Threading.Thread.Sleep(1000)
        ' Returns only once an iTunes process is listed, before the volume is set.
        waitItuneIfOn()

        ituned.SoundVolume = 75


        Threading.Thread.Sleep(4000)

        Console.WriteLine(ituned.CurrentTrack.Name)


        ' started and ended are set only by the play and stop event handlers, so these loops end
        ' only when iTunes raises those events.
        While True
            If started = True Then
                Exit While
            End If
            Threading.Thread.Sleep(1000)

        End While
        Console.WriteLine(ituned.CurrentTrack.Name)

        While True

            If ended = True Then Exit While

            Threading.Thread.Sleep(1000)


        End While


    End Sub

    Private Sub fsw_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw.Changed

        Console.WriteLine(e.ChangeType.ToString())

    End Sub
    Private Sub ituned_OnPlayerStopEvent(ByVal iTrack As Object) Handles ituned.OnPlayerStopEvent

        Console.WriteLine("stop " + DateTime.Now.ToString())
        killItuneIfOn()
        Console.WriteLine("stop out" + DateTime.Now.ToString())
        ended = True


    End Sub

    Private Sub killItuneIfOn()

        Dim processes() As Process
        Dim proc As Process


        processes = process.GetProcesses()
        Try
            For Each proc In processes
                ' Only the first process named iTunes is killed; any exception, including one from
                ' Kill, is swallowed and skips writeEnd.
                If (proc.ProcessName = "iTunes") Then

                    proc.Kill()
                    proc.WaitForExit()
                    writeEnd()
                    proc.Refresh()
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    Private Sub waitItuneIfOn()

        Dim processes() As Process
        Dim proc As Process
        While True


            processes = process.GetProcesses()
            Try
                For Each proc In processes

                    If (proc.ProcessName = "iTunes") Then

                        Exit Sub


                    End If


                Next
            Catch ex As Exception
            End Try

        End While

    End Sub

    Private Sub ituned_OnPlayerPlayEvent(ByVal iTrack As Object) Handles ituned.OnPlayerPlayEvent
        writestart()
        Console.WriteLine("play " + DateTime.Now.ToString())
        showfile()
        Console.WriteLine("play out" + DateTime.Now.ToString())
        started = True
    End Sub

    Public Sub showfile()
        Dim salbum As String

        Console.WriteLine("show " + DateTime.Now.ToString())

        Dim sArtist, sName, sYear, sTrackNumber As String
        ' Each property is read in its own Try, so one failure leaves only that variable Nothing,
        ' which WriteLine writes as an empty line.
        Try
            Try
                sArtist += ituned.CurrentTrack.Artist.ToString
            Catch ex As Exception
            End Try

            Try
                salbum = ituned.CurrentTrack.Album()
            Catch ex As Exception
            End Try

            Try
                sName = ituned.CurrentTrack.Name()
            Catch ex As Exception
            End Try
            Try
                sYear = ituned.CurrentTrack.Year.ToString()
            Catch ex As Exception
            End Try
            Try
                sTrackNumber = ituned.CurrentTrack.TrackNumber.ToString()
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        Try


            Dim ssw As StreamWriter
            ' Overwrites the file with five lines in a fixed order: artist, album, name, year,
            ' track number.
            ssw = File.CreateText("itunes_played.txt")
            ssw.WriteLine(sArtist)
            ssw.WriteLine(salbum)
            ssw.WriteLine(sName)
            ssw.WriteLine(sYear)
            ssw.WriteLine(sTrackNumber)
            ssw.Close()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Spins without sleeping until more than val seconds have passed since the call, so val 3
    ''' returns on the first check after three seconds.
    ''' </summary>
    Private Sub mydelay(ByVal val As Short)

        Dim dti As DateTime
        dti = Now
        While True
            If Now > dti.AddSeconds(val) Then Exit While
        End While
    End Sub

    Private Sub writeEnd()
        ' Overwrites itunes_end.txt with the current time, but only after Main has set setexit.
        If setexit = True Then
            Dim ssw As StreamWriter
            ssw = File.CreateText("itunes_end.txt")
            ssw.WriteLine(DateTime.Now.ToString())
            ssw.Close()

        End If

    End Sub
    Private Sub writestart()

        If setexit = True Then
            Dim ssw As StreamWriter

            ssw = File.CreateText("itunes_start.txt")
            ssw.WriteLine(DateTime.Now.ToString())
            ssw.Close()
        End If
    End Sub

End Module
