' Stand-in for PsExec, the Sysinternals tool that runs a program on another Windows machine.
' Here the machine NAME is the folder /NAME and its admin share \\NAME\c$ the folder /NAME/c$.
'
' Usage: psexec \\NAME [-h] [-e] [-u user] [-p password] <path on NAME> [arguments]
' It runs <path on NAME> from NAME's share with mono, in that program's folder, with
' COMPUTERNAME=NAME and SystemDrive=\\NAME\c$ in its environment, waits for it and returns its
' exit code. The account of -u and -p is not checked; -h and -e change nothing.
'
' Mono splits a command line like a POSIX shell and drops each backslash outside quotes, so
' c:\programdata\x.exe arrives as c:programdatax.exe and \\srv\share\x as \srvsharex. The program
' is therefore looked up under /NAME/c$, and an argument that starts with a backslash under /, by
' matching the names of files and folders one after the other, without regard to case; such an
' argument is passed on in its UNC form (\\srv\share\x).
Module Program

    Function Main(args As String()) As Integer
        Dim i As Integer = 1
        Do While i < args.Length AndAlso args(i).StartsWith("-")
            If args(i) = "-u" OrElse args(i) = "-p" Then i += 1
            i += 1
        Loop
        If args.Length = 0 OrElse Not args(0).StartsWith("\") OrElse i >= args.Length Then
            Console.Error.WriteLine("Usage: psexec \\computer [-h] [-e] [-u user] [-p password] program [arguments]")
            Return 1
        End If

        Dim computer As String = args(0).TrimStart("\"c)
        Dim program As String = args(i)
        Dim share As String = "c$"
        If program.Length > 1 AndAlso program(1) = ":" Then
            share = program(0) & "$"
            program = program.Substring(2)
        End If
        Dim root As String = Find("/", computer & share)
        If root Is Nothing Then
            Console.Error.WriteLine("Couldn't access " & computer & ": The network path was not found.")
            Return 53
        End If
        Dim file As String = Find(root, program)
        If file Is Nothing Then
            Console.Error.WriteLine("PsExec could not start " & args(i) & " on " & computer & ": The system cannot find the file specified.")
            Return 2
        End If

        Dim commandLine As String = Quote(file)
        For Each arg As String In args.Skip(i + 1)
            If arg.StartsWith("\") Then
                Dim found As String = Find("/", arg)
                If found IsNot Nothing Then arg = "\" & found.Replace("/", "\")
            End If
            commandLine &= " " & Quote(arg)
        Next
        Dim start As New ProcessStartInfo("mono", commandLine)
        start.UseShellExecute = False
        start.WorkingDirectory = Path.GetDirectoryName(file)
        start.Environment("COMPUTERNAME") = computer.ToUpperInvariant()
        start.Environment("SystemDrive") = "\\" & computer & "\c$"
        Using remote As Process = Process.Start(start)
            remote.WaitForExit()
            Return remote.ExitCode
        End Using
    End Function

    ' Returns the file or folder under folder whose path below it, with its separators left out,
    ' is path with its separators left out (compared without regard to case), or Nothing.
    Private Function Find(folder As String, path As String) As String
        Dim rest As String = path.Replace("\", "").Replace("/", "")
        For Each entry As String In Directory.GetFileSystemEntries(folder)
            Dim name As String = IO.Path.GetFileName(entry)
            If rest.StartsWith(name, StringComparison.OrdinalIgnoreCase) Then
                If rest.Length = name.Length Then Return entry
                If Directory.Exists(entry) Then
                    Dim found As String = Find(entry, rest.Substring(name.Length))
                    If found IsNot Nothing Then Return found
                End If
            End If
        Next
        Return Nothing
    End Function

End Module
