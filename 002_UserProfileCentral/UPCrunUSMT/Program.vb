' UPCrunUSMT: UserProfileCentral copies it beside the USMTRun.cmd it writes on a PC
' (c:\programdata\UPCentral\USMT_v10 for USMT, c:\programdata\UPCentral for Tranxition Migration
' Manager) and runs it there through PsExec, with the root of the profile store as its argument.
' It tells the step from USMTRun.cmd: scanstate is a backup, loadstate a restore, MigrationManager
' an extraction (/AUTOEXTRACT) or an injection (/AUTOINJECT). It writes Progress.log ("ScanState
' running", "LoadState running" or "MigrationManager running"), which UserProfileCentral's monitor
' reads, into <store root>\UPC-<COMPUTERNAME>\<yyyy-MM-dd>, for a restore or an injection into its
' subfolder restored. Then it runs USMTRun.cmd with cmd.exe, waits for it and returns its exit
' code. Where the script can't be started, the reason goes to Error.log in the same folder.
Module Program

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: UPCrunUSMT <store root>")
            Return 1
        End If
        ' UserProfileCentral quotes the store root, so it arrives as one argument.
        Dim store As String = String.Join(" ", args).TrimEnd("\"c)
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim script As String = Path.Combine(folder, "USMTRun.cmd")
        Dim commands As String = If(File.Exists(script), File.ReadAllText(script), "")

        Dim restore As Boolean = commands.IndexOf("loadstate", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
            commands.IndexOf("/AUTOINJECT", StringComparison.OrdinalIgnoreCase) >= 0
        Dim progress As String = If(restore, "LoadState running", "ScanState running")
        If commands.IndexOf("MigrationManager", StringComparison.OrdinalIgnoreCase) >= 0 Then progress = "MigrationManager running"
        Dim logFolder As String = store & "\UPC-" & Environment.GetEnvironmentVariable("COMPUTERNAME") & "\" & Now.ToString("yyyy-MM-dd") & If(restore, "\restored", "")
        Directory.CreateDirectory(logFolder)
        ' An Error.log left by an earlier run today would mark this one as failed.
        File.Delete(logFolder & "\Error.log")
        File.WriteAllText(logFolder & "\Progress.log", progress)

        Try
            If Not File.Exists(script) Then Throw New FileNotFoundException("USMTRun.cmd not found in " & folder)
            Dim start As New ProcessStartInfo("cmd.exe", "/c USMTRun.cmd")
            start.UseShellExecute = False
            start.CreateNoWindow = True
            start.WorkingDirectory = folder
            Using run As Process = Process.Start(start)
                run.WaitForExit()
                Return run.ExitCode
            End Using
        Catch ex As Exception
            File.WriteAllText(logFolder & "\Error.log", "USMTRun.cmd could not be started: " & ex.Message)
            Return 1
        End Try
    End Function

End Module
