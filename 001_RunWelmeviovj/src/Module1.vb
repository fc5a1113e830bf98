''' <summary>
''' Sets the current user's default playback device, held as the PlayBack value under the Windows
''' Sound Mapper registry key, to "WelmeVio VSDJ" and then starts WelmeViov.exe. MgrSoundCard holds
''' the registry read and write routines, and the device is written before the program is launched.
''' </summary>
Module Module1

    Sub Main() ' main procedure - this procusure does everything
        Dim SoundCardMgr As New MgrSoundCard
        ' Registry errors are swallowed inside SelectSoundCardF, so the launch below runs even
        ' when the device was not changed.
        SoundCardMgr.SelectSoundCardF("WelmeVio VSDJ")
        System.Diagnostics.Process.Start("WelmeViov.exe")
    End Sub

    Public Class MgrSoundCard
        ''' <summary>
        ''' Only ReadSoundCard_Click assigns this, and no shown member reads it.
        ''' </summary>
        Dim CurSoundCard As String

        Private Sub ReadSoundCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            CurSoundCard = ReadSoundCardF()
        End Sub
        ''' <summary>
        ''' Returns PlayBack as text, or "" when the key or value is absent, because GetValue then
        ''' gives Nothing and ToString throws into the Catch.
        ''' </summary>
        Function ReadSoundCardF() As String
            Dim key As Microsoft.Win32.RegistryKey
            Dim MyRP As New System.Security.Permissions.RegistryPermission(System.Security.Permissions.RegistryPermissionAccess.Read Or _
                    System.Security.Permissions.RegistryPermissionAccess.Write, "HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper\")
            ' Assert lets this code read and write the Sound Mapper key under code access security
            ' even when its callers lack that permission.
            MyRP.Assert()
            Try
                key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                    "Software\Microsoft\Multimedia\Sound Mapper", True)
                Dim regPlayBack As Object
                regPlayBack = key.GetValue("PlayBack")
                Return ((regPlayBack.ToString))
            Catch ex As Exception
                Return ("")
            End Try
        End Function
        Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            SelectSoundCardF("WelmeVio VSDJ")
        End Sub
        ''' <summary>
        ''' Writes back the device name found on the first line of orgdefaultsound.txt; an empty
        ''' file gives Nothing, which is mapped to "".
        ''' </summary>
        Sub selectorgDefaultSound()
            Dim f As System.IO.StreamReader
            ' The open sits outside the Try, so a missing file throws out of this method; later
            ' errors are swallowed, and the Finally still closes the reader.
            f = System.IO.File.OpenText("orgdefaultsound.txt")
            Try
                Dim strSoundcard As String
                strSoundcard = f.ReadLine
                If strSoundcard Is Nothing Then strSoundcard = ""
                SelectSoundCardF(strSoundcard)
            Catch ex As Exception
            Finally
                f.Close()
            End Try
        End Sub
        ''' <summary>
        ''' Shared copy of SelectSoundCardF, so the value can be written without an MgrSoundCard
        ''' instance.
        ''' </summary>
        Shared Function sSelectSoundCardF(ByVal strSoundcard As String) As String
            Dim key As Microsoft.Win32.RegistryKey
            Dim MyRP As New System.Security.Permissions.RegistryPermission(System.Security.Permissions.RegistryPermissionAccess.Read Or _
                System.Security.Permissions.RegistryPermissionAccess.Write, "HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper\")
            MyRP.Assert()
            Try
                key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                    "Software\Microsoft\Multimedia\Sound Mapper", True)
                Dim regPlayBack As Object
                regPlayBack = key.GetValue("PlayBack")
                key.SetValue("PlayBack", strSoundcard)
                key.Flush()
                key.Close()
                Microsoft.Win32.Registry.CurrentUser.Close()
                Microsoft.Win32.Registry.CurrentConfig.Close()
                Microsoft.Win32.Registry.LocalMachine.Close()
            Catch ex As Exception
            Finally
            End Try
            Return strSoundcard
        End Function
        ''' <summary>
        ''' Returns strSoundcard unchanged whether or not the write worked, since every exception is
        ''' caught and ignored.
        ''' </summary>
        Function SelectSoundCardF(ByVal strSoundcard As String) As String
            Dim key As Microsoft.Win32.RegistryKey
            Dim MyRP As New System.Security.Permissions.RegistryPermission(System.Security.Permissions.RegistryPermissionAccess.Read Or _
                System.Security.Permissions.RegistryPermissionAccess.Write, "HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper\")
            MyRP.Assert()
            Try
                ' True opens the key writable, as SetValue needs; an absent key yields Nothing,
                ' and the next call throws into the empty Catch.
                key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                    "Software\Microsoft\Multimedia\Sound Mapper", True)
                Dim regPlayBack As Object
                regPlayBack = key.GetValue("PlayBack")
                key.SetValue("PlayBack", strSoundcard)
                ' Flush commits the new value to the registry before the handle closes.
                key.Flush()
                key.Close()
                Microsoft.Win32.Registry.CurrentUser.Close()
                Microsoft.Win32.Registry.CurrentConfig.Close()
                Microsoft.Win32.Registry.LocalMachine.Close()
            Catch ex As Exception
            Finally
            End Try
            Return strSoundcard
        End Function
        Private Sub SelectAnalogSoundCard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            SelectSoundCardF("SoundMAX HD Audio")
        End Sub
    End Class

End Module
