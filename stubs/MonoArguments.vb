' Shared by the stand-ins that start a program with mono (psexec, cmd).
Module MonoArguments

    ' Quotes an argument for Mono's command line, which is split like a POSIX shell's.
    Public Function Quote(arg As String) As String
        Return """" & arg.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

End Module
