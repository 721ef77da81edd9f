Imports System.Reflection

''' <summary>
''' Starts UPCmain as the program does (My.Forms' default instance) in a fresh working folder, so
''' that c:\programdata\UPCentral is a folder of its own, with a clean UPcentral registry key.
''' Tests run inside the domain workstation of scripts/domain.sh (domain CORP).
''' </summary>
Public MustInherit Class UpcTestBase
    Implements IDisposable

    Public Const Key As String = "HKEY_CURRENT_USER\SOFTWARE\UPcentral"
    Protected ReadOnly WorkFolder As String = Path.Combine(Path.GetTempPath(), "upc-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Boxes As New MsgBoxCloser()
    Private ReadOnly StartFolder As String = Environment.CurrentDirectory

    Protected Sub New()
        Directory.CreateDirectory(WorkFolder)
        Environment.CurrentDirectory = WorkFolder
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\UPcentral", False)
    End Sub

    Protected ReadOnly Property Main As UserProfileCentral.UPCmain
        Get
            Return MyProject.Forms.UPCmain
        End Get
    End Property

    ''' <summary>The registry as FirstRun's Install leaves it, tools folder and all.</summary>
    Protected Sub SetInstalled(Optional toolsFolder As String = "c:\UPCtools")
        Registry.SetValue(Key, "NotFirstRun", 1)
        Registry.SetValue(Key, "UPCver", New UserProfileCentral.UPCmain().UPCver)
        Registry.SetValue(Key, "UPCtoolsPath", toolsFolder)
        Registry.SetValue(Key, "CheckedXMLfiles", "MIGAPP.XML MIGUSER.XML WIN10.XML EXCLUDESYSTEMFOLDERS.XML")
        Registry.SetValue(Key, "CheckBoxContinueOnErrors", "1")
        Registry.SetValue(Key, "CheckBoxIgnoreNetworkDrives", "1")
        Registry.SetValue(Key, "ComboBoxEncryptedfilesDefault", "/efs:decryptcopy")
        Registry.SetValue(Key, "LoadDomainPCs", "1")
    End Sub

    ''' <summary>Shows the main window and waits until its start timers have run.</summary>
    Protected Sub StartMain()
        Main.Show()
        Assert.True(MsgBoxCloser.WaitFor(Function() Not Main.TimerStartup2.Enabled AndAlso Not Main.TimerStartup.Enabled, 30000))
        Application.DoEvents()
    End Sub

    ''' <summary>Closes the main window and starts it again past the licence check, as a new start of the program.</summary>
    Protected Sub Restart()
        Main.Dispose()
        Application.DoEvents()
        Boxes.Texts.Clear()
        StartMain()
        PassLicence()
    End Sub

    ''' <summary>Sets the main window's state past the licence check, as a valid serial would.</summary>
    Protected Sub PassLicence()
        SetField(Main, "serialOK", -1)
        Main.GroupBoxSelectPC.Enabled = True
    End Sub

    Protected Shared Function GetField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(target)
    End Function

    Protected Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(target, value)
    End Sub

    ''' <summary>Calls a private method of the form, e.g. a handler with no control behind it.</summary>
    Protected Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
        Application.DoEvents()
        Boxes.Dispose()
        Environment.CurrentDirectory = StartFolder
        Directory.Delete(WorkFolder, True)
    End Sub
End Class
