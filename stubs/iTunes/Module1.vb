' Stand-in for the iTunes application, which can't be had here: a process named iTunes that runs until it is closed.
Module Module1

    Sub Main()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
