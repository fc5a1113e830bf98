' Saves the current per-user default playback device name to a text file and can write a saved or
' given name back to the registry. Main reads the PlayBack value of the Sound Mapper key through
' MgrSoundCard and writes it as one line to orgdefaultsound.txt. selectorgDefaultSound reads that
' line back and passes it to SelectSoundCardF, so it relies on Main having created the file. Every
' registry method asserts read and write permission on the same key before opening it.
Imports System.IO

Module Module1

    Sub Main()

        Try
            Dim SoundCardMgr As New MgrSoundCard
            Dim DefaultSoundCard As String

            ' Any registry failure comes back as an empty string rather than an exception, so the
            ' file may then hold just an empty line.
            DefaultSoundCard = SoundCardMgr.ReadSoundCardF
            ' CreateText replaces any existing file, and the relative path resolves against the
            ' current working directory.
            Dim sw As StreamWriter = File.CreateText("orgdefaultsound.txt")
            sw.WriteLine(DefaultSoundCard)
            sw.Close()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            ' A nonzero exit code lets a calling script detect that the file could not be written.
            Environment.ExitCode = 1
        End Try

    End Sub

    Public Class MgrSoundCard
        ''' <summary>
        ''' Set only by ReadSoundCard_Click.
        ''' </summary>
        Dim CurSoundCard As String

        Private Sub ReadSoundCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            CurSoundCard = ReadSoundCardF()
        End Sub


        Public Function ReadSoundCardF() As String
            ' Open item for reading.
            Dim rPERM As Security.Permissions.RegistryPermission = _
            New Security.Permissions.RegistryPermission(Security.Permissions.RegistryPermissionAccess.Read Or _
                              Security.Permissions.RegistryPermissionAccess.Write, _
                              "HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper\")

            ' The assertion holds until this method returns, covering the registry calls below.
            rPERM.Assert()

            Dim regKey As Microsoft.Win32.RegistryKey
            Dim regPlayBack As Object
            Dim strVal As String

            Try
                ' If the key is absent, OpenSubKey returns Nothing and GetValue throws. If
                ' PlayBack is absent, ToString throws. The Catch turns both cases into "".
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Multimedia\Sound Mapper", True)
                regPlayBack = regKey.GetValue("PlayBack")
                regKey.Close()
                strVal = regPlayBack.ToString()

            Catch
                strVal = ""
            End Try
            Return (strVal)

        End Function

        Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            SelectSoundCardF("WelmeVio VSDK")
        End Sub

        Public Sub selectorgDefaultSound()

            ' OpenText is outside the Try, so a missing file raises FileNotFoundException to the
            ' caller instead of being caught below.
            Dim sr As StreamReader = File.OpenText("orgdefaultsound.txt")
            Try
                Dim s As String = sr.ReadLine()

                ' ReadLine gives Nothing for an empty file. For example, a zero-byte file leads to
                ' PlayBack being set to "".
                If s Is Nothing Then
                    s = ""
                End If
                SelectSoundCardF(s)
            Catch ex As Exception

            Finally
                sr.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Same steps as SelectSoundCardF, but Shared, so it needs no MgrSoundCard instance.
        ''' </summary>
        Public Shared Function sSelectSoundCardF(ByVal strSoundcard As String) As String
            Dim rPERM As Security.Permissions.RegistryPermission = _
                        New Security.Permissions.RegistryPermission(Security.Permissions.RegistryPermissionAccess.Read Or _
                                          Security.Permissions.RegistryPermissionAccess.Write, _
                                          "HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper\")

            rPERM.Assert()

            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                Dim regPlayBack As Object
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Multimedia\Sound Mapper", True)
                regPlayBack = regKey.GetValue("PlayBack")
                regKey.SetValue("PlayBack", strSoundcard)
                ' Flush pushes the new value to storage before the key is closed.
                regKey.Flush()
                regKey.Close()
                Microsoft.Win32.Registry.CurrentUser.Close()
                Microsoft.Win32.Registry.CurrentConfig.Close()
                Microsoft.Win32.Registry.LocalMachine.Close()
            Catch ex As Exception
            Finally

            End Try
            ' The argument is returned whether or not the write succeeded, so callers cannot tell
            ' success from the result.
            Return (strSoundcard)

        End Function


        Public Function SelectSoundCardF(ByVal strSoundcard As String) As String
            Dim rPERM As Security.Permissions.RegistryPermission = _
             New Security.Permissions.RegistryPermission(Security.Permissions.RegistryPermissionAccess.Read Or _
                               Security.Permissions.RegistryPermissionAccess.Write, _
                               "HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper\")

            rPERM.Assert()

            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                Dim regPlayBack As Object
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Multimedia\Sound Mapper", True)
                regPlayBack = regKey.GetValue("PlayBack")
                regKey.SetValue("PlayBack", strSoundcard)
                regKey.Flush()
                regKey.Close()
                Microsoft.Win32.Registry.CurrentUser.Close()
                Microsoft.Win32.Registry.CurrentConfig.Close()
                Microsoft.Win32.Registry.LocalMachine.Close()
            Catch ex As Exception
            Finally

            End Try
            ' As in the Shared version, the input string is returned even when the Catch absorbed
            ' a failure.
            Return (strSoundcard)

        End Function


        ''' <summary>
        ''' Passes a fixed device name straight to SelectSoundCardF.
        ''' </summary>
        Private Sub SelectAnalogSoundCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            SelectSoundCardF("SoundMAX HD Audio")
        End Sub


    End Class

End Module
