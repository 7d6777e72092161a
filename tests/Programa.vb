' The test program: xunit's console runner, then a plain exit of the process. At its own shutdown Mono
' aborts the runner's background thread, and at times crashes doing so after every test has run.
Friend Module Programa
    Private Declare Sub _exit Lib "libc" (ByVal code As Integer)

    Function Main(ByVal args() As String) As Integer
        Dim resultado As Integer = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        Console.Out.Flush()
        _exit(resultado)
        Return resultado
    End Function
End Module
