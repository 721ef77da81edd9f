' Stand-in for ScanState, USMT's backup tool (see ..\Usmt.vb): packs the profiles of the users
' that take part into <store>\USMT\USMT.MIG. /o overwrites a store that holds one already;
' /listfiles: names each file packed.
Partial Module Program

    Private Sub Migrate(migration As Migration)
        Dim archive As String = migration.Store & "\USMT\USMT.MIG"
        If File.Exists(archive) Then
            If Not migration.Has("o") Then Throw New IOException("The store " & migration.Store & " holds a migration already; /o overwrites it")
            File.Delete(archive)
        End If
        Dim profiles As New List(Of KeyValuePair(Of String, String))
        For Each found As String In Directory.GetDirectories(Environment.GetEnvironmentVariable("SystemDrive") & "\Users")
            Dim folder As String = found.Replace("/", "\")
            Dim hive As String = Path.Combine(folder, "NTUSER.DAT")
            If Not File.Exists(hive) Then Continue For
            ' Each profile is named by the domain of the account running this stub plus the
            ' folder's name, whereas ScanState names users by the accounts in the PC's own profile
            ' list.
            Dim user As String = Environment.UserDomainName & "\" & Path.GetFileName(folder)
            If migration.Detected(user, File.GetLastWriteTime(hive)) Then profiles.Add(New KeyValuePair(Of String, String)(user, folder))
        Next
        Directory.CreateDirectory(migration.Store & "\USMT")
        Using zip As ZipArchive = ZipFile.Open(archive, ZipArchiveMode.Create)
            For i As Integer = 0 To profiles.Count - 1
                Dim profile As KeyValuePair(Of String, String) = profiles(i)
                migration.Log("Collecting " & profile.Key & " from " & profile.Value)
                For Each file As String In Directory.GetFiles(profile.Value, "*", SearchOption.AllDirectories).Select(Function(f) f.Replace("/", "\"))
                    migration.Attempt("reading " & file,
                        Sub()
                            zip.CreateEntryFromFile(file, (profile.Key & file.Substring(profile.Value.Length)).Replace("\", "/"))
                            Migration.Append(migration.Values("listfiles"), file)
                        End Sub)
                Next
                migration.Progress("totalPercentageCompleted", CStr((i + 1) * 100 \ profiles.Count))
            Next
        End Using
    End Sub

End Module
