' Shared part of the stand-ins for ScanState and LoadState, the tools of Microsoft's User State
' Migration Tool (USMT) that UserProfileCentral starts on a PC through USMTRun.cmd:
'   scanstate <store> [options]   packs the profiles that take part into <store>\USMT\USMT.MIG
'   loadstate <store> [options]   unpacks them into the PC's %SystemDrive%\Users
' A profile is a folder of %SystemDrive%\Users that holds NTUSER.DAT, the user DOMAIN\folder; the
' store USMT.MIG is a zip archive with a folder DOMAIN/user for each profile, not encrypted. The
' migration XMLs named by /i: must be in the current folder but their rules are not applied.
' /ui:, /ue: (DOMAIN\user, with wildcards) and /uel:<days> choose the users; /c goes on past a
' file that can't be read or written. They write the progress log of /progress: (lines
' "date, time, COMPUTERNAME, detectedUser, DOMAIN\user, includedInMigration, Yes|No",
' "..., totalPercentageCompleted, n" and last "..., errorCode, n, numberOfIgnoredErrors, n,
' message, text") and the log of /l:, and return the error code (0, or 1 for a failed run).
Partial Module Program

    Function Main(args As String()) As Integer
        Dim migration As New Migration(args)
        Return migration.Run(Sub() Migrate(migration))
    End Function

End Module

Public Class Migration

    Private ReadOnly Arguments As String()
    Public ReadOnly Store As String
    Private IgnoredErrors As Integer

    Public Sub New(args As String())
        Arguments = args
        Store = args.FirstOrDefault(Function(a) Not a.StartsWith("/"))
    End Sub

    ''' <summary>The values of the option /name:value, in their order (the name in any case).</summary>
    Public Function Values(name As String) As List(Of String)
        Return Arguments.Where(Function(a) a.StartsWith("/" & name & ":", StringComparison.OrdinalIgnoreCase)).Select(Function(a) a.Substring(name.Length + 2)).ToList()
    End Function

    Public Function Has(name As String) As Boolean
        Return Arguments.Any(Function(a) a.Equals("/" & name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Writes the detectedUser line of DOMAIN\user and returns whether it takes part: /ui: includes
    ''' it, else /ue: or /uel: (by the time of its last logon) leaves it out.
    ''' </summary>
    Public Function Detected(user As String, lastLogon As Date) As Boolean
        Dim included As Boolean = Values("ui").Any(Function(pattern) user.ToUpperInvariant() Like pattern.ToUpperInvariant()) OrElse
            Not Values("ue").Any(Function(pattern) user.ToUpperInvariant() Like pattern.ToUpperInvariant()) AndAlso
            Not Values("uel").Any(Function(days) lastLogon < Now.AddDays(-CInt(days)))
        Progress("detectedUser", user, "includedInMigration", If(included, "Yes", "No"))
        Return included
    End Function

    Public Sub Progress(ParamArray fields As String())
        Append(Values("progress"), Now.ToString("dd MMM yyyy, HH:mm:ss") & ", " & Environment.GetEnvironmentVariable("COMPUTERNAME") & ", " & String.Join(", ", fields))
    End Sub

    Public Sub Log(text As String)
        Append(Values("l"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text)
    End Sub

    Public Shared Sub Append(files As List(Of String), line As String)
        For Each file As String In files
            IO.File.AppendAllText(file, line & vbCrLf)
        Next
    End Sub

    ''' <summary>Checks the store and the XMLs, runs the work and ends the progress log with its result.</summary>
    Public Function Run(work As Action) As Integer
        Log(Environment.CommandLine)
        Dim code As Integer = 0
        Dim message As String = "Successful run"
        Try
            If Store Is Nothing Then Throw New ArgumentException("No migration store was given")
            For Each xml As String In Values("i")
                If Not File.Exists(xml) Then Throw New FileNotFoundException("The migration XML " & xml & " was not found")
            Next
            work()
        Catch ex As Exception
            code = 1
            message = ex.Message
        End Try
        Log("Ended with error code " & code & ", " & IgnoredErrors & " errors ignored: " & message)
        Progress("errorCode", code.ToString(), "numberOfIgnoredErrors", IgnoredErrors.ToString(), "message", message)
        Return code
    End Function

    ''' <summary>Runs one file's step; where it fails, /c counts and logs the error, else the run ends.</summary>
    Public Sub Attempt(what As String, work As Action)
        Try
            work()
        Catch ex As Exception When Has("c")
            IgnoredErrors += 1
            Log("Error ignored " & what & ": " & ex.Message)
        End Try
    End Sub

End Class
