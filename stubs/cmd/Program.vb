' Stand-in for cmd.exe, Windows' command interpreter, for the scripts that UserProfileCentral
' writes (USMTRun.cmd). Usage: cmd /c <script or command line>.
' It runs a script's lines one after the other: commands joined by &, %NAME% from the
' environment (%errorlevel% the last exit code), cd, cd\ (the root of %SystemDrive%, the PC's
' drive c:), cd.., start [/min] [/wait] program [arguments], IF ERRORLEVEL n (...) else (...),
' echo text > file, net use X: "\\server\share" (X:\path then stands for \\server\share\path in
' later paths and arguments), and any other program, found in the current folder or on PATH, run
' with mono. A path on drive c: stands under %SystemDrive%. Returns the last exit code (ERRORLEVEL).
Module Program

    Private ErrorLevel As Integer
    Private Folder As String = Environment.CurrentDirectory
    ' The drive letters that net use mapped, e.g. "T:", with their shares.
    Private ReadOnly Drives As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Function Main(args As String()) As Integer
        Dim i As Integer = Array.FindIndex(args, Function(a) a.Equals("/c", StringComparison.OrdinalIgnoreCase))
        If i < 0 OrElse i + 1 >= args.Length Then
            Console.Error.WriteLine("Usage: cmd /c <script or command line>")
            Return 1
        End If
        RunLine(String.Join(" ", args.Skip(i + 1)))
        Return ErrorLevel
    End Function

    Private Sub RunLine(line As String)
        For Each name As String In Environment.GetEnvironmentVariables().Keys
            line = Replace(line, "%" & name & "%", Environment.GetEnvironmentVariable(name), Compare:=CompareMethod.Text)
        Next
        line = Replace(line, "%errorlevel%", ErrorLevel.ToString(), Compare:=CompareMethod.Text)
        For Each command As String In SplitOutside(line, "&"c)
            Run(command.Trim().TrimStart("@"c))
        Next
    End Sub

    Private Sub Run(command As String)
        Dim word As String = command.Split(" "c)(0).ToLowerInvariant()
        If command = "" Then Return
        If word = "cd" OrElse word.StartsWith("cd\") OrElse word.StartsWith("cd.") Then
            Dim target As String = Unquote(command.Substring(2).Trim())
            If target = "" Then
                Console.WriteLine(Folder)
                Return
            End If
            If target.StartsWith("\") AndAlso Not target.StartsWith("\\") Then
                target = Environment.GetEnvironmentVariable("SystemDrive") & target
            ElseIf target = ".." Then
                target = Folder.TrimEnd("\"c, "/"c)
                target = target.Substring(0, Math.Max(0, target.LastIndexOfAny({"\"c, "/"c})))
            Else
                target = Local(target)
            End If
            If Directory.Exists(target) Then
                Folder = target
                ErrorLevel = 0
            Else
                Console.Error.WriteLine("The system cannot find the path specified.")
                ErrorLevel = 1
            End If
        ElseIf word = "if" Then
            ' IF ERRORLEVEL n (commands) else (commands)
            Dim parts As String() = command.Split(New Char() {" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
            Dim branches As List(Of String) = SplitOutside(parts(3), " "c).Where(Function(p) p <> "").ToList()
            Dim chosen As String = If(ErrorLevel >= CInt(parts(2)), branches(0), If(branches.Count > 2, branches(2), ""))
            If chosen.StartsWith("(") Then chosen = chosen.Substring(1, chosen.Length - 2)
            RunLine(chosen)
        ElseIf word = "echo" Then
            Dim parts As List(Of String) = SplitOutside(command.Substring(4), ">"c)
            If parts.Count > 1 Then
                File.WriteAllText(Local(Unquote(parts(1).Trim())), parts(0).Substring(1) & vbCrLf)
            Else
                Console.WriteLine(parts(0).Trim())
            End If
            ErrorLevel = 0
        ElseIf word = "net" Then
            ' net use X: "\\server\share"
            Dim words As List(Of String) = SplitOutside(command, " "c).Where(Function(p) p <> "").ToList()
            Dim share As String = Unquote(words(3))
            If Directory.Exists(share) Then
                Drives(words(2)) = share
                ErrorLevel = 0
            Else
                Console.Error.WriteLine("System error 53 has occurred." & vbCrLf & "The network path was not found.")
                ErrorLevel = 2
            End If
        ElseIf word = "start" Then
            Dim words As List(Of String) = SplitOutside(command, " "c).Skip(1).Where(Function(p) p <> "").ToList()
            Dim wait As Boolean = False
            Do While words.Count > 0 AndAlso words(0).StartsWith("/")
                If words(0).Equals("/wait", StringComparison.OrdinalIgnoreCase) Then wait = True
                words.RemoveAt(0)
            Loop
            ' A quoted first word is the window's title.
            If words.Count > 1 AndAlso words(0).StartsWith("""") Then words.RemoveAt(0)
            Start(words, wait)
        Else
            Start(SplitOutside(command, " "c).Where(Function(p) p <> "").ToList(), True)
        End If
    End Sub

    ' Runs a program with mono in the current folder, waiting for it when wait is set.
    Private Sub Start(words As List(Of String), wait As Boolean)
        Dim name As String = Unquote(words(0))
        If Path.GetExtension(name) = "" Then name &= ".exe"
        ' A bare name is looked for in the current folder, then on PATH.
        Dim folders As IEnumerable(Of String) = If(name.Contains("\") OrElse name.Contains("/"), {""},
            {Folder}.Concat(Environment.GetEnvironmentVariable("PATH").Split(Path.PathSeparator)))
        Dim file As String = folders.Select(Function(f) If(f = "", Local(name), Path.Combine(f, name))).FirstOrDefault(AddressOf IO.File.Exists)
        If file Is Nothing Then
            Console.Error.WriteLine("'" & Unquote(words(0)) & "' is not recognized as an internal or external command," & vbCrLf & "operable program or batch file.")
            ErrorLevel = 9009
            Return
        End If
        If Path.GetExtension(file).Equals(".cmd", StringComparison.OrdinalIgnoreCase) Then
            For Each scriptLine As String In IO.File.ReadAllLines(file)
                RunLine(scriptLine)
            Next
            Return
        End If
        Dim start As New ProcessStartInfo("mono", String.Join(" ", {file}.Concat(words.Skip(1).Select(Function(w) Mapped(Unquote(w)))).Select(AddressOf Quote)))
        start.UseShellExecute = False
        start.WorkingDirectory = Folder
        Using program As Process = Process.Start(start)
            If wait Then program.WaitForExit()
            ErrorLevel = If(wait, program.ExitCode, 0)
        End Using
    End Sub

    ' Splits text at separator where it stands outside quotes and parentheses.
    Private Function SplitOutside(text As String, separator As Char) As List(Of String)
        Dim parts As New List(Of String)
        Dim quoted As Boolean = False
        Dim depth As Integer = 0
        Dim part As String = ""
        For Each c As Char In text
            If c = """"c Then quoted = Not quoted
            If Not quoted AndAlso c = "("c Then depth += 1
            If Not quoted AndAlso c = ")"c Then depth -= 1
            If c = separator AndAlso Not quoted AndAlso depth = 0 Then
                parts.Add(part)
                part = ""
            Else
                part &= c
            End If
        Next
        parts.Add(part)
        Return parts
    End Function

    ' An argument as a Windows program reads it: its quotes left out.
    Private Function Unquote(word As String) As String
        Return word.Replace("""", "")
    End Function

    ' A path on a drive that net use mapped stands under its share.
    Private Function Mapped(path As String) As String
        If path.Length > 1 AndAlso Drives.ContainsKey(path.Substring(0, 2)) Then Return Drives(path.Substring(0, 2)) & path.Substring(2)
        Return path
    End Function

    ' A path on drive c: stands under %SystemDrive%, one on a mapped drive under its share, and a
    ' relative one under the current folder.
    Private Function Local(path As String) As String
        path = Mapped(path)
        If path.StartsWith("c:", StringComparison.OrdinalIgnoreCase) Then Return Environment.GetEnvironmentVariable("SystemDrive") & path.Substring(2)
        If path.StartsWith("\") OrElse path.StartsWith("/") Then Return path
        Return Folder.TrimEnd("\"c, "/"c) & "\" & path
    End Function

End Module
