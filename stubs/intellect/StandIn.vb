' Stand-in for a program of an Intellect install (intellect.exe and its emulator), which these
' machines lack. Its only duty is to exist with the version information that the Emulator Manager
' reads; run, it prints its name and arguments and ends.
Module StandIn

    Sub Main(ByVal args() As String)
        Console.WriteLine(AppDomain.CurrentDomain.FriendlyName & " (stand-in) " & String.Join(" ", args))
    End Sub

End Module
