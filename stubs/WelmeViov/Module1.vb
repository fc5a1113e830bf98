' Stand-in for WelmeViov.exe, the program that plays on the default playback device, which can't be had here.
' On start it reads the PlayBack value and prints the device it opens on.
Module Module1

    Sub Main()
        Console.WriteLine("WelmeViov opens on " & Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Multimedia\Sound Mapper", "PlayBack", ""))
    End Sub

End Module
