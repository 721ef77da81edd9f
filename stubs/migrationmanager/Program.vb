' Stand-in for Tranxition Migration Manager (MigrationManager.exe), the licensed tool that the user
' copies into <store>\MigrationManager and UserProfileCentral starts on a PC through USMTRun.cmd.
' Usage: MigrationManager /AUTOEXTRACT|/AUTOINJECT /config <file> /DATASTORE <folder>
'        (/INCLUDEUSER DOMAIN\user ... | /AllUsers [/ExcludeDomain D] [/ExcludeLocal]
'        [/ExcludeNotLoggedIn days]) [/Domain OLD:NEW]
' A profile is a folder of %SystemDrive%\Users that holds NTUSER.DAT, the user DOMAIN\folder.
' Extraction copies the profiles of the users that take part to <DATASTORE>\<COMPUTERNAME>_Ext\
' DOMAIN_user and writes its log <COMPUTERNAME>_<time>_Ext.log there. Injection copies the users
' of the extraction <DATASTORE>\<PC>_Ext that take part into %SystemDrive%\Users\<user> (/Domain
' moves those of OLD into NEW) and writes its log <COMPUTERNAME>_<time>_Inj.log into that
' extraction. The configuration file must exist; it is not read. A path on drive c: stands under
' %SystemDrive%. Returns 0, or 1 when the run failed.
Module Program

    Function Main(args As String()) As Integer
        Dim inject As Boolean = Has(args, "/AUTOINJECT")
        Dim computer As String = Environment.GetEnvironmentVariable("COMPUTERNAME")
        Dim usersFolder As String = Environment.GetEnvironmentVariable("SystemDrive") & "\Users"
        Dim log As New List(Of String) From {Now & " " & Environment.CommandLine}
        Dim logFile As String = Nothing
        Try
            If Not inject AndAlso Not Has(args, "/AUTOEXTRACT") Then Throw New ArgumentException("/AUTOEXTRACT or /AUTOINJECT is needed")
            Dim config As String = Value(args, "/config")
            If config.StartsWith("c:", StringComparison.OrdinalIgnoreCase) Then config = Environment.GetEnvironmentVariable("SystemDrive") & config.Substring(2)
            If Not File.Exists(config) Then Throw New FileNotFoundException("The configuration " & config & " was not found")
            Dim store As String = Value(args, "/DATASTORE")
            Dim stamp As String = computer & "_" & Now.ToString("yyyyMMdd_HHmmss")
            If inject Then
                Dim extraction As String = Directory.GetDirectories(store, "*_Ext").FirstOrDefault()
                If extraction Is Nothing Then Throw New DirectoryNotFoundException("No extraction was found in " & store)
                logFile = extraction & "\" & stamp & "_Inj.log"
                For Each folder As String In Directory.GetDirectories(extraction)
                    Dim user As String = Path.GetFileName(folder).Replace("_", "\")
                    If Not user.Contains("\") OrElse Not Included(args, user, File.GetLastWriteTime(Path.Combine(folder, "NTUSER.DAT"))) Then Continue For
                    Dim domain As String = user.Substring(0, user.IndexOf("\"))
                    Dim moved As String = Value(args, "/Domain")
                    If moved IsNot Nothing AndAlso moved.Split(":"c)(0).Equals(domain, StringComparison.OrdinalIgnoreCase) Then domain = moved.Split(":"c)(1)
                    FileIO.FileSystem.CopyDirectory(folder, usersFolder & "\" & user.Substring(user.IndexOf("\") + 1), True)
                    log.Add(Now & " Injected " & user & " as " & domain & user.Substring(user.IndexOf("\")))
                Next
            Else
                Dim extraction As String = store & "\" & computer & "_Ext"
                Directory.CreateDirectory(extraction)
                logFile = extraction & "\" & stamp & "_Ext.log"
                For Each folder As String In Directory.GetDirectories(usersFolder)
                    Dim user As String = Environment.UserDomainName & "\" & Path.GetFileName(folder)
                    Dim hive As String = Path.Combine(folder, "NTUSER.DAT")
                    If Not File.Exists(hive) OrElse Not Included(args, user, File.GetLastWriteTime(hive)) Then Continue For
                    FileIO.FileSystem.CopyDirectory(folder, extraction & "\" & user.Replace("\", "_"), True)
                    log.Add(Now & " Extracted " & user)
                Next
            End If
            log.Add(Now & If(inject, " Injection", " Extraction") & " completed")
            Return 0
        Catch ex As Exception
            log.Add(Now & " Error: " & ex.Message)
            Console.Error.WriteLine(ex.Message)
            Return 1
        Finally
            If logFile IsNot Nothing Then File.WriteAllLines(logFile, log)
        End Try
    End Function

    ''' <summary>Whether DOMAIN\user takes part: named after /INCLUDEUSER, or else under /AllUsers and not excluded.</summary>
    Private Function Included(args As String(), user As String, lastLogon As Date) As Boolean
        Dim named As Integer = Array.FindIndex(args, Function(a) a.Equals("/INCLUDEUSER", StringComparison.OrdinalIgnoreCase))
        If named >= 0 Then Return args.Skip(named + 1).TakeWhile(Function(a) Not a.StartsWith("/")).Contains(user, StringComparer.OrdinalIgnoreCase)
        If Not Has(args, "/AllUsers") Then Return False
        Dim domain As String = user.Substring(0, user.IndexOf("\"))
        If domain.Equals(Value(args, "/ExcludeDomain"), StringComparison.OrdinalIgnoreCase) Then Return False
        If Has(args, "/ExcludeLocal") AndAlso domain.Equals(Environment.GetEnvironmentVariable("COMPUTERNAME"), StringComparison.OrdinalIgnoreCase) Then Return False
        Dim days As String = Value(args, "/ExcludeNotLoggedIn")
        Return days Is Nothing OrElse lastLogon >= Now.AddDays(-CInt(days))
    End Function

    Private Function Has(args As String(), name As String) As Boolean
        Return args.Contains(name, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>The argument after name, or Nothing.</summary>
    Private Function Value(args As String(), name As String) As String
        Dim i As Integer = Array.FindIndex(args, Function(a) a.Equals(name, StringComparison.OrdinalIgnoreCase))
        Return If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), Nothing)
    End Function

End Module
