' Helper routines for the main form: filling the list of migration XML files from the network
' store, hiding the progress display, probing folder access, resolving domain or host names,
' checking directory credentials and fetching a server-reported time. LoadTranxitionXMLs reads the
' form's text boxes and radio buttons, and wraps its file access in impersonation of the typed
' credentials. Several other functions catch their own exceptions and report failure through
' return values or message boxes.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Net
Imports System.Net.NetworkInformation
Imports Microsoft.Win32


Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    Public Sub LoadTranxitionXMLs()
        ' Set only when the listing holds Configuration.xml in any letter case; otherwise no item
        ' is preselected.
        Dim ConfigurationXMLfound As Boolean = False
        'handle validating login
        Dim impersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        ' Impersonation starts only for the second or third remote-credential option, and the
        ' identical check at the end decides whether to end it, so both conditions must stay in
        ' step.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then impersonator.BeginImpersonation()

        Try
            If Not My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text & "\MigrationManager\Configuration.xml") Then
                MsgBox(TextBoxUPCStoreFolder.Text & "\MigrationManager\Configuration.xml not found" _
                       & vbCrLf & vbCrLf & "To utilize Tranxition Migration Manager, please copy" _
                       & vbCrLf & "the complete Tranxition C:\MigrationManager install folder," _
                       & vbCrLf & "from a valid perpetually licensed installation," _
                       & vbCrLf & "over to the selected Network storage location:" _
                       & vbCrLf & vbCrLf & TextBoxUPCStoreFolder.Text & "\", MsgBoxStyle.Critical, "Tranxition MigrationManager missing")

            Else

                ' Trailing backslashes are trimmed so a store path typed with or without one
                ' yields a single separator.
                Dim dir As System.IO.DirectoryInfo _
                       = My.Computer.FileSystem.GetDirectoryInfo(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\MigrationManager\")
                ComboBoxTranxitionXMLs.Items.Clear()
                For Each fi As System.IO.FileInfo In dir.GetFiles("*.xml")
                    ComboBoxTranxitionXMLs.Items.Add(fi.Name)
                    If fi.Name.ToUpper = "CONFIGURATION.XML" Then ConfigurationXMLfound = True
                Next fi

                If ConfigurationXMLfound = True Then
                    ' Reads the last selected file name saved for the current user; FindString
                    ' matches by prefix, so the first entry starting with it is chosen, or -1
                    ' clears the selection.
                    Dim XMLdefault As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "XMLdefaultSelected", Nothing)
                    If XMLdefault.ToUpper.Contains(".XML") Then
                        ComboBoxTranxitionXMLs.SelectedIndex = ComboBoxTranxitionXMLs.FindString(XMLdefault)
                    Else
                        'use Configuration.xml
                        ComboBoxTranxitionXMLs.SelectedIndex = ComboBoxTranxitionXMLs.FindString("Configuration.xml")
                    End If

                End If

            End If

        Catch ex As Exception
            ' Any exception above, including a missing registry value whose ToUpper call fails,
            ' lands here and falls back to Configuration.xml.
            ComboBoxTranxitionXMLs.SelectedIndex = ComboBoxTranxitionXMLs.FindString("Configuration.xml")
        End Try

        ' Reached even after a failure because the Try block catches every exception.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then impersonator.EndImpersonation()
    End Sub


    ''' <summary>
    ''' Hides the status label and progress bar and stops the timer that drives them.
    ''' </summary>
    Public Sub UnloadProgressBar()
        LabelWhatIsRunning.Visible = False
        ProgressBar1.Visible = False
        TimerProgress.Stop()

    End Sub
    Function App_Path() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function
    ''' <summary>
    ''' Tests access by creating test.test, reopening it for reading and deleting it; any exception
    ''' along the way yields False.
    ''' </summary>
    Public Function GetFolderAccess(ByVal sDirectory As String) As Boolean
        Try
            'Open file
            Dim fStream As New System.IO.FileStream(sDirectory & "\test.test", IO.FileMode.Create, System.IO.FileAccess.Write)
            Dim sWriter As New System.IO.StreamWriter(fStream)
            ' Disposing the writer also closes its stream, releasing the file before it is
            ' reopened.
            sWriter.Dispose()

            Dim fStream2 As New System.IO.FileStream(sDirectory & "\test.test", IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim sReader As New System.IO.StreamReader(fStream2)
            sReader.Dispose()
            System.IO.File.Delete(sDirectory & "\test.test")

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Late-binds the AdSystemInfo COM object for the DNS domain name; if creation or the property
    ''' read throws, the local host name is returned instead.
    ''' </summary>
    Public Function GetDomainName() As String
        Try
            Dim adSystem As Object = CreateObject("AdSystemInfo")

            Return CStr(adSystem.DomainDNSName)
        Catch ex As Exception
            Return GetLocalHostName()
        End Try
    End Function
    Public Function GetLocalHostName() As String
        Return System.Net.Dns.GetHostName()
    End Function

    Private Function GetFileVersionInfo(filename As String) As String
        Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(filename)
        Return versionInfo.ToString()

    End Function

    ''' <summary>
    ''' Returns True when the directory accepts the credentials for a one-level search; any bind or
    ''' search exception is shown in a message box and returns False.
    ''' </summary>
    Private Function ValidateActiveDirectoryLogin(ByVal Domain As String, ByVal Username As String, ByVal Password As String) As Boolean
        'https://www.dotnetperls.com/adsisearcher
        'Then we create an adsisearcher object passing in the adspath and credentials.

        'Test credentials stored-- will throw error if bad.
        Dim Success As Boolean = False

        Dim entry As New DirectoryEntry("LDAP://" & Domain, Username, Password)
        Dim search As New DirectorySearcher(entry)
        search.SearchScope = SearchScope.OneLevel

        Try
            search.FindOne()
            Success = True
        Catch ex As Exception
            MsgBox(ex.Message)
            Success = False
        End Try

        Return Success
    End Function

    Public Shared Function GetDateTime() As DateTime
        ' Fallback returned unchanged when the request throws or the status is not OK.
        Dim RTD As DateTime = "2099.01.01"
        Try
            Dim request As HttpWebRequest = WebRequest.Create("http://www.microsoft.com")
            request.Method = "GET"
            request.Accept = "text/html, application/xhtml+xml, */*"
            request.UserAgent = "Mozilla/5.0 (compatible; MSIE 10.0; Windows NT 6.1; Trident/6.0)"
            request.ContentType = "application/x-www-form-urlencoded"
            ' Caching is disabled so the Date header comes from a fresh response.
            request.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
            Dim response As HttpWebResponse = request.GetResponse()
            If response.StatusCode = HttpStatusCode.OK Then
                ' AssumeUniversal treats the GMT header time as UTC, and the result is converted
                ' to local time.
                RTD = DateTime.ParseExact(response.Headers("date"), "ddd, dd MMM yyyy HH:mm:ss 'GMT'", System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.AssumeUniversal)
            End If
            Return RTD
        Catch ex As Exception
            Return RTD
        End Try

    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on explicit disposal, while Finally ensures the base
        ' form is disposed either way.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


End Class
