' Stand-in for LoadState, USMT's restore tool (see ..\Usmt.vb): unpacks the profiles of the users
' that take part from <store>\USMT\USMT.MIG into %SystemDrive%\Users\<user>, over what is there.
' /mu:DOMAIN\old:DOMAIN\new restores a user under another account, /md:old:new (old may be *)
' into another domain; the account itself is not made (/lac and /lae change nothing).
Partial Module Program

    Private Sub Migrate(migration As Migration)
        Using zip As ZipArchive = ZipFile.OpenRead(migration.Store & "\USMT\USMT.MIG")
            Dim profiles = zip.Entries.GroupBy(Function(entry) String.Join("\", entry.FullName.Split("/"c).Take(2))).ToList()
            For i As Integer = 0 To profiles.Count - 1
                Dim user As String = profiles(i).Key
                Dim hive As ZipArchiveEntry = profiles(i).FirstOrDefault(Function(entry) entry.FullName.Equals(user.Replace("\", "/") & "/NTUSER.DAT", StringComparison.OrdinalIgnoreCase))
                If Not migration.Detected(user, If(hive Is Nothing, Date.MinValue, hive.LastWriteTime.DateTime)) Then Continue For
                Dim restoredAs As String = Account(migration, user)
                Dim folder As String = Environment.GetEnvironmentVariable("SystemDrive") & "\Users\" & restoredAs.Substring(restoredAs.IndexOf("\") + 1)
                migration.Log("Restoring " & user & " as " & restoredAs & " into " & folder)
                For Each entry As ZipArchiveEntry In profiles(i)
                    migration.Attempt("writing " & entry.FullName,
                        Sub()
                            Dim names As String() = entry.FullName.Split("/"c).Skip(2).ToArray()
                            Dim subfolder As String = String.Join("\", {folder}.Concat(names.Take(names.Length - 1)))
                            Directory.CreateDirectory(subfolder)
                            entry.ExtractToFile(subfolder & "\" & names.Last(), True)
                        End Sub)
                Next
                migration.Progress("totalPercentageCompleted", CStr((i + 1) * 100 \ profiles.Count))
            Next
        End Using
    End Sub

    ''' <summary>The account DOMAIN\user is restored as, by /mu: and /md:.</summary>
    Private Function Account(migration As Migration, user As String) As String
        For Each mapping As String In migration.Values("mu")
            Dim names As String() = mapping.Split(":"c)
            If names(0).Equals(user, StringComparison.OrdinalIgnoreCase) Then Return names(1)
        Next
        Dim domain As String = user.Substring(0, user.IndexOf("\"))
        For Each mapping As String In migration.Values("md")
            Dim names As String() = mapping.Split(":"c)
            If domain.ToUpperInvariant() Like names(0).ToUpperInvariant() Then Return names(1) & user.Substring(domain.Length)
        Next
        Return user
    End Function

End Module
