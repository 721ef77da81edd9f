Imports System.Reflection

''' <summary>Remote credentials: typed, validated against the domain, stored per option, read at start.</summary>
Public Class CredentialTests
    Inherits UpcTestBase

    ''' <summary>
    ''' Each of the three options is entered in turn, checked in the registry, then read back by
    ''' switching options. The logged-in user's account has to be in the domain's accounts data for
    ''' option 1 to validate.
    ''' </summary>
    <Fact>
    Public Sub PasswordsTheDomainAcceptsAreStoredProtectedPerOptionAndComeBack()
        ' Appends "current user:password" to accounts.txt. Dispose puts the saved text back when
        ' the Using block ends, so later tests see the original file.
        Using New AdFile("accounts.txt", Environment.UserName & ":password")
            SetInstalled()
            Start()
            ' With nothing stored, start asks for the credentials. It enables the connection group
            ' and keeps Backup disabled until a password validates.
            Assert.Contains("Please reenter 'Remote credentials'", Boxes.Texts)
            Assert.True(Main.GroupBoxRemoteCon.Enabled)
            Assert.False(Main.RadioButtonBackup.Enabled)

            ' Option 1 takes the logged-in account name and locks the box, so EnterCredentials
            ' gets Nothing as the user and only types the password.
            Main.RadioRemoteCred1.Checked = True
            Assert.Equal(Environment.UserName, Main.TextBoxUsername.Text)
            Assert.False(Main.TextBoxUsername.Enabled)
            EnterCredentials(Main, Nothing, "password")
            Main.RadioRemoteCred2.Checked = True
            EnterCredentials(Main, "admin", "Secret1")
            Main.RadioRemoteCred3.Checked = True
            EnterCredentials(Main, "tech", "Passw0rd!")

            ' All three user and password pairs are in the accounts data, so no validation failure
            ' box may appear.
            Assert.DoesNotContain(Boxes.Texts, Function(t) t.StartsWith("Password did not validate"))
            Assert.Equal("admin", Registry.GetValue(Key, "DomainLocalUsername", Nothing))
            Assert.Equal("tech", Registry.GetValue(Key, "RemoteLocalUsername", Nothing))
            ' Each entry is "registry value name:plain password", for example
            ' "DomainLocalPassword:Secret1". Split(":"c)(0) gives the value name and (1) the
            ' password. The stored text must be non-empty and hold neither the plain nor the
            ' reversed password, so the older reversed layout is not what gets written.
            For Each slot In {"LoggedInUsersPassword:password", "DomainLocalPassword:Secret1", "RemoteLocalPassword:Passw0rd!"}
                Dim stored = CStr(Registry.GetValue(Key, slot.Split(":"c)(0), ""))
                Assert.NotEmpty(stored)
                Assert.DoesNotContain(slot.Split(":"c)(1), stored)
                Assert.DoesNotContain(StrReverse(slot.Split(":"c)(1)), stored)
            Next

            ' Switching options reloads that option's stored user and password into the boxes. The
            ' last chosen option is kept under Radiobutton, here "3".
            Main.RadioRemoteCred1.Checked = True
            Assert.Equal("password", Main.TextBoxPassword.Text)
            Main.RadioRemoteCred2.Checked = True
            Assert.Equal({"admin", "Secret1"}, {Main.TextBoxUsername.Text, Main.TextBoxPassword.Text})
            Main.RadioRemoteCred3.Checked = True
            Assert.Equal({"tech", "Passw0rd!"}, {Main.TextBoxUsername.Text, Main.TextBoxPassword.Text})
            Assert.Equal("3", Registry.GetValue(Key, "Radiobutton", Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefusedClearedAndNotStored()
        SetInstalled()
        Start()
        ' admin's password in the accounts data is Secret1, so "Secret2" fails validation. The box
        ' is cleared and DomainLocalPassword stays absent.
        Main.RadioRemoteCred2.Checked = True
        EnterCredentials(Main, "admin", "Secret2")
        Assert.Contains("Password did not validate with user 'admin'", Boxes.Texts)
        Assert.Equal("", Main.TextBoxPassword.Text)
        Assert.Null(Registry.GetValue(Key, "DomainLocalPassword", Nothing))

        ' An empty password box is left without a check and stores nothing.
        Dim shown = Boxes.Texts.Count
        ' A whitespace-only password counts as empty. The message box count is compared before and
        ' after, so any new box fails the test.
        EnterCredentials(Main, "admin", "  ")
        Assert.Equal(shown, Boxes.Texts.Count)
        Assert.Null(Registry.GetValue(Key, "DomainLocalPassword", Nothing))
    End Sub

    <Fact>
    Public Sub StoredCredentialsAreValidatedAtStart()
        SetInstalled()
        Start()
        Main.RadioRemoteCred2.Checked = True
        EnterCredentials(Main, "admin", "Secret1")

        ' Restart reads the stored option, user and protected password and validates them before
        ' enabling Backup and Restore. The connection group is then disabled.
        Restart()
        Assert.DoesNotContain("Please reenter 'Remote credentials'", Boxes.Texts)
        Assert.True(Main.RadioRemoteCred2.Checked)
        Assert.Equal({"admin", "Secret1"}, {Main.TextBoxUsername.Text, Main.TextBoxPassword.Text})
        Assert.True(Main.RadioButtonBackup.Enabled AndAlso Main.RadioButtonRestore.Enabled)
        Assert.False(Main.GroupBoxRemoteCon.Enabled)

        ' replace:=True leaves accounts.txt holding only admin with another password, so the
        ' stored Secret1 no longer validates. Restart runs inside the Using block, so it reads the
        ' changed file before Dispose restores it.
        Using New AdFile("accounts.txt", "admin:Changed1", replace:=True)
            Restart()
        End Using
        ' Both messages arrive in one box, separated by a blank line made of two CR/LF pairs.
        Assert.Contains("Password did not validate with user 'admin'" & vbCrLf & vbCrLf & "Please reenter 'Remote credentials'", Boxes.Texts)
        Assert.Equal("", Main.TextBoxPassword.Text)
        Assert.True(Main.GroupBoxRemoteCon.Enabled)
        Assert.False(Main.RadioButtonBackup.Enabled)
    End Sub

    <Fact>
    Public Sub AStoredPasswordWithoutUserNameAsksToReenter()
        SetInstalled()
        ' Option 3 is stored with a protected password but no RemoteLocalUsername value.
        StoreCredentials("3", Nothing, "Passw0rd!")
        Start()
        Assert.Contains("Please reenter 'Remote credentials'", Boxes.Texts)
        ' The password still loads into the box. Without a user name, start asks again and leaves
        ' the connection group open.
        Assert.Equal("Passw0rd!", Main.TextBoxPassword.Text)
        Assert.True(Main.GroupBoxRemoteCon.Enabled)
        Assert.False(Main.RadioButtonBackup.Enabled)
    End Sub

    <Fact>
    Public Sub AnOlderReversedAndMarkedPasswordIsStillRead()
        SetInstalled()
        ' The older layout is written by hand: the reversed password between a fixed prefix and
        ' suffix. Start must strip both and reverse the rest to get Secret1, which then validates.
        Registry.SetValue(Key, "Radiobutton", "2")
        Registry.SetValue(Key, "DomainLocalUsername", "admin")
        Registry.SetValue(Key, "DomainLocalPassword", "P%&457" & StrReverse("Secret1") & "@045%3")
        Start()
        Assert.Equal("Secret1", Main.TextBoxPassword.Text)
        Assert.True(Main.RadioButtonBackup.Enabled)
        Assert.False(Main.GroupBoxRemoteCon.Enabled)
    End Sub

    ''' <summary>
    ''' Shows the main form, then gets past the licence prompt, in that order; both helpers come
    ''' from UpcTestBase.
    ''' </summary>
    Private Sub Start()
        StartMain()
        PassLicence()
    End Sub
End Class

''' <summary>What the credential and domain PC tests share.</summary>
Friend Module Credentials
    ''' <summary>Types into the boxes and leaves each as a user does, by moving the focus on.</summary>
    Sub EnterCredentials(main As UserProfileCentral.UPCmain, user As String, password As String)
        ' A Nothing user skips the user box, which option 1 locks.
        If user IsNot Nothing Then
            main.TextBoxUsername.Focus()
            ' DoEvents lets the focus change take effect before the text is set, as between a
            ' user's click and typing.
            Application.DoEvents()
            main.TextBoxUsername.Text = user
        End If
        ' The password box gets the focus before its text is set, so moving the focus away
        ' afterwards is a real leave of that box.
        main.TextBoxPassword.Focus()
        Application.DoEvents()
        main.TextBoxPassword.Text = password
        ' The focus moves to the radio button of the stored option, searched recursively by name.
        ' For example, a Radiobutton value of "2" gives "RadioRemoteCred2", and a missing value
        ' gives "1". Leaving the password box this way is what the form reacts to.
        main.Controls.Find("RadioRemoteCred" & Registry.GetValue(UpcTestBase.Key, "Radiobutton", "1"), True)(0).Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>Stores credentials for an option as the password box does after validation.</summary>
    Sub StoreCredentials(radioButton As String, user As String, password As String)
        Registry.SetValue(UpcTestBase.Key, "Radiobutton", radioButton)
        ' Maps the option number to the value name prefix. For example, "2" gives "DomainLocal",
        ' so DomainLocalUsername and DomainLocalPassword are written. Index 0 is unused, and a
        ' number outside 0 to 3 throws.
        Dim slot = {"", "LoggedInUsers", "DomainLocal", "RemoteLocal"}(CInt(radioButton))
        If user IsNot Nothing Then Registry.SetValue(UpcTestBase.Key, slot & "Username", user)
        ' ProtectPassword is a private Shared method of UPCmain, called by reflection, so the
        ' stored text has the same form the program writes.
        Dim protect = GetType(UserProfileCentral.UPCmain).GetMethod("ProtectPassword", BindingFlags.Static Or BindingFlags.NonPublic)
        Registry.SetValue(UpcTestBase.Key, slot & "Password", protect.Invoke(Nothing, {password}))
    End Sub
End Module

''' <summary>Adds a line to (or replaces) a file of the AD stand-in's data for a test, restored after.</summary>
Friend Class AdFile
    Implements IDisposable
    ''' <summary>
    ''' Full path of the data file inside the folder named by the AD_DATA environment variable.
    ''' </summary>
    Private ReadOnly File As String
    ''' <summary>
    ''' The file's whole text before the change; Dispose writes it back unchanged.
    ''' </summary>
    Private ReadOnly Saved As String

    Sub New(name As String, line As String, Optional replace As Boolean = False)
        File = Path.Combine(Environment.GetEnvironmentVariable("AD_DATA"), name)
        Saved = IO.File.ReadAllText(File)
        ' Without replace, the saved text loses its trailing whitespace and gains one line feed
        ' before the new line. For example, "a:b\n\n" plus "c:d" gives "a:b\nc:d\n". With replace,
        ' the file holds only the new line. An empty line argument with replace leaves a file of
        ' just a line feed.
        IO.File.WriteAllText(File, If(replace, "", Saved.TrimEnd() & vbLf) & line & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.WriteAllText(File, Saved)
    End Sub
End Class
