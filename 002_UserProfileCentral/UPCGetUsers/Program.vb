' UPCGetUsers: UserProfileCentral copies it to c:\programdata\UPCentral on a PC and runs it there
' through PsExec to learn which users have a profile on the PC.
' It writes RunStatus.log beside itself (started, then how many profiles were found), and then
' AllUsersList.log beside itself: one line DOMAIN\folder for each folder of %SystemDrive%\Users
' that holds NTUSER.DAT, but Default, Default User, Public and All Users. UserProfileCentral lists
' these lines for the backup, passes them to USMT as /ui:"DOMAIN\folder" and, on a restore, checks
' for the folder on the target PC. It waits for AllUsersList.log, so that file is written last and
' only when a profile was found; without it UserProfileCentral times out and shows RunStatus.log.
Module Program

    Function Main() As Integer
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim statusLog As String = Path.Combine(folder, "RunStatus.log")
        Dim usersFolder As String = Environment.GetEnvironmentVariable("SystemDrive") & "\Users"
        File.WriteAllText(statusLog, Now.ToString("yyyy/MM/dd HH:mm:ss") & " UPCGetUsers started on " & Environment.GetEnvironmentVariable("COMPUTERNAME") & vbCrLf)

        Dim users As New List(Of String)
        Try
            For Each profile As String In Directory.GetDirectories(usersFolder)
                Dim name As String = Path.GetFileName(profile)
                Select Case name.ToUpperInvariant()
                    Case "DEFAULT", "DEFAULT USER", "PUBLIC", "ALL USERS"
                    Case Else
                        ' The domain is that of the account PsExec runs this under.
                        If File.Exists(Path.Combine(profile, "NTUSER.DAT")) Then users.Add(Environment.UserDomainName & "\" & name)
                End Select
            Next
        Catch ex As Exception
            File.AppendAllText(statusLog, Now.ToString("yyyy/MM/dd HH:mm:ss") & " Reading " & usersFolder & " failed: " & ex.Message & vbCrLf)
            Return 1
        End Try
        users.Sort(StringComparer.OrdinalIgnoreCase)
        File.AppendAllText(statusLog, Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & users.Count & " user profiles found in " & usersFolder & vbCrLf)
        If users.Count > 0 Then File.WriteAllLines(Path.Combine(folder, "AllUsersList.log"), users)
        Return 0
    End Function

End Module
