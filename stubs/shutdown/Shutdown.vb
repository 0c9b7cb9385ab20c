' Stand-in for Windows' shutdown.exe: it only prints the request it was given, so that nothing is shut down here.
Module Shutdown
    Sub Main(args As String())
        Console.WriteLine("shutdown " & String.Join(" ", args))
    End Sub
End Module
