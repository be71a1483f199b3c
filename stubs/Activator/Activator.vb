' Stand-in for the Micro Focus activator (Activator.exe), which grants Micro Focus licences and is
' not on this machine. It always refuses: whatever product code and key it gets, it writes no
' licence and exits with a non-zero code.
Module Activator

    Function Main(ByVal p_args() As String) As Integer
        Console.Error.WriteLine("Activator stand-in: licence refused (" & String.Join(" ", p_args) & ")")
        Return 1
    End Function

End Module
