Partial Class UPCmain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxGroupMigrationDefaults = New System.Windows.Forms.GroupBox()
        Me.GroupMigrationXMLdefault = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxXMLdefault = New System.Windows.Forms.CheckedListBox()
        Me.CheckBoxMigAppDefault = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMigUserDefault = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMigDocsDefault = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCustomDefault = New System.Windows.Forms.CheckBox()
        Me.CheckBoxConfigDefault = New System.Windows.Forms.CheckBox()
        Me.GroupboxEncryptedFilesDefault = New System.Windows.Forms.GroupBox()
        Me.ComboBoxEncryptedfilesDefault = New System.Windows.Forms.ComboBox()
        Me.GroupBoxVHDbackupDefault = New System.Windows.Forms.GroupBox()
        Me.CheckBoxFullVHDdefault = New System.Windows.Forms.CheckBox()
        Me.GroupBoxIgnoreNetworkDrives = New System.Windows.Forms.GroupBox()
        Me.CheckBoxIgnoreNetworkDrives = New System.Windows.Forms.CheckBox()
        Me.GroupBoxContinueOnerrorDefault = New System.Windows.Forms.GroupBox()
        Me.CheckBoxContinueOnErrors = New System.Windows.Forms.CheckBox()
        Me.GroupEncryption = New System.Windows.Forms.GroupBox()
        Me.CheckBoxEncrypt = New System.Windows.Forms.CheckBox()
        Me.TextBoxEncryptPassword = New System.Windows.Forms.TextBox()
        Me.ButtonSaveUPCUSMTsettings = New System.Windows.Forms.Button()
        Me.ButtonUPCfactoryDefaults = New System.Windows.Forms.Button()
        Me.ButtonReloadXMLfiles = New System.Windows.Forms.Button()
        Me.ButtonUSMTdefaultCancel = New System.Windows.Forms.Button()
        Me.GroupboxMigrationrestoreXMLfiles = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxRestoreXML = New System.Windows.Forms.CheckedListBox()
        Me.ButtonCloseMigrationRestoreXMLs = New System.Windows.Forms.Button()
        Me.GroupBoxPCtoRestoreTo = New System.Windows.Forms.GroupBox()
        Me.ComboBoxPcToRestoreTo = New System.Windows.Forms.ComboBox()
        Me.ButtonCheckTargetPC = New System.Windows.Forms.Button()
        Me.LabelCheckingTargetPC = New System.Windows.Forms.Label()
        Me.GroupboxMD = New System.Windows.Forms.GroupBox()
        Me.CheckBoxMD = New System.Windows.Forms.CheckBox()
        Me.TextBoxMD = New System.Windows.Forms.TextBox()
        Me.GroupboxCU = New System.Windows.Forms.GroupBox()
        Me.CheckBoxCU = New System.Windows.Forms.CheckBox()
        Me.TextBoxCU = New System.Windows.Forms.TextBox()
        Me.GroupBoxRestoredLocalUsers = New System.Windows.Forms.GroupBox()
        Me.CheckBoxCreateUserAccount = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEnableUserAccount = New System.Windows.Forms.CheckBox()
        Me.ButtonShowRestoreXMLs = New System.Windows.Forms.Button()
        Me.ButtonStartRestore = New System.Windows.Forms.Button()
        Me.GroupConfigurationXmls = New System.Windows.Forms.GroupBox()
        Me.ComboBoxTranxitionXMLs = New System.Windows.Forms.ComboBox()
        Me.GroupMigrationXML = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxXML = New System.Windows.Forms.CheckedListBox()
        Me.CheckBoxMigApp = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMigUser = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMigDocs = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCustom = New System.Windows.Forms.CheckBox()
        Me.CheckBoxConfig = New System.Windows.Forms.CheckBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditRemoteCredentialsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditFileLocationSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnableToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditAdvancedUSMTSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USMTCommandlineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AtStartupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadDomainPCsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DoNOTLoadDomainPCsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackupLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearCachedBackupHistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearCachedRestoreHistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USMTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBoxRemoteCon = New System.Windows.Forms.GroupBox()
        Me.RadioRemoteCred1 = New System.Windows.Forms.RadioButton()
        Me.RadioRemoteCred2 = New System.Windows.Forms.RadioButton()
        Me.RadioRemoteCred3 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxUsername = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.LabelRemoteAdminINFO = New System.Windows.Forms.Label()
        Me.GroupBoxFileLocations = New System.Windows.Forms.GroupBox()
        Me.LabelUPCToolsFolder = New System.Windows.Forms.Label()
        Me.TextboxUPCToolsFolder = New System.Windows.Forms.TextBox()
        Me.ButtonToolsPathChange = New System.Windows.Forms.Button()
        Me.LabelUPCStoreFolder = New System.Windows.Forms.Label()
        Me.TextBoxUPCStoreFolder = New System.Windows.Forms.TextBox()
        Me.ButtonUserProfilePathChange = New System.Windows.Forms.Button()
        Me.ComboBoxUPCStoreFolder = New System.Windows.Forms.ComboBox()
        Me.ButtonRemoveStoragelocation = New System.Windows.Forms.Button()
        Me.LabelFileLocationINFO = New System.Windows.Forms.Label()
        Me.GroupBoxSelectPC = New System.Windows.Forms.GroupBox()
        Me.RadioButtonBackup = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRestore = New System.Windows.Forms.RadioButton()
        Me.GroupBoxBackupPC = New System.Windows.Forms.GroupBox()
        Me.ComboBoxPCs = New System.Windows.Forms.ComboBox()
        Me.ComboBoxBackedUpPCs = New System.Windows.Forms.ComboBox()
        Me.ButtonCheckBackupPCavailability = New System.Windows.Forms.Button()
        Me.LabelBackupSet = New System.Windows.Forms.Label()
        Me.ComboBoxBackupSet = New System.Windows.Forms.ComboBox()
        Me.ButtonListUsers = New System.Windows.Forms.Button()
        Me.GroupBoxUsers = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxUsers = New System.Windows.Forms.CheckedListBox()
        Me.ButtonSelectedUserDefaults = New System.Windows.Forms.Button()
        Me.GroupboxEncryptedFiles = New System.Windows.Forms.GroupBox()
        Me.ComboBoxEncryptedfiles = New System.Windows.Forms.ComboBox()
        Me.GroupBoxVHDbackup = New System.Windows.Forms.GroupBox()
        Me.CheckBoxVHDbackup = New System.Windows.Forms.CheckBox()
        Me.ButtonStartBackup = New System.Windows.Forms.Button()
        Me.GroupBoxMonitor = New System.Windows.Forms.GroupBox()
        Me.LabelBackups = New System.Windows.Forms.Label()
        Me.LabelCheckRunning = New System.Windows.Forms.Label()
        Me.ListBoxBackups = New System.Windows.Forms.ListBox()
        Me.ListBoxBackupStatus = New System.Windows.Forms.ListBox()
        Me.LabelRestores = New System.Windows.Forms.Label()
        Me.ListBoxRestores = New System.Windows.Forms.ListBox()
        Me.ListBoxRestoreStatus = New System.Windows.Forms.ListBox()
        Me.ButtonClearFailed = New System.Windows.Forms.Button()
        Me.ButtonClearSuccess = New System.Windows.Forms.Button()
        Me.LabelWhatIsRunning = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.LabelDegraded = New System.Windows.Forms.Label()
        Me.PictureBoxTranxition = New System.Windows.Forms.PictureBox()
        Me.LabelTranxition = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxUSMTCommandLine = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerStartup = New System.Windows.Forms.Timer(Me.components)
        Me.TimerStartup2 = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWaitForGetUsers = New System.Windows.Forms.Timer(Me.components)
        Me.TimerProgress = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWaitForStartBackup = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWaitForStartRestore = New System.Windows.Forms.Timer(Me.components)
        Me.TimerMonitorRunning = New System.Windows.Forms.Timer(Me.components)
        Me.TimerMonitorBlink = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.BackgroundWorkerGetUsers = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorkerStartBackup = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorkerRestore = New System.ComponentModel.BackgroundWorker()
        Me.GroupBoxGroupMigrationDefaults.SuspendLayout()
        Me.GroupMigrationXMLdefault.SuspendLayout()
        Me.GroupboxEncryptedFilesDefault.SuspendLayout()
        Me.GroupBoxVHDbackupDefault.SuspendLayout()
        Me.GroupBoxIgnoreNetworkDrives.SuspendLayout()
        Me.GroupBoxContinueOnerrorDefault.SuspendLayout()
        Me.GroupEncryption.SuspendLayout()
        Me.GroupboxMigrationrestoreXMLfiles.SuspendLayout()
        Me.GroupBoxPCtoRestoreTo.SuspendLayout()
        Me.GroupboxMD.SuspendLayout()
        Me.GroupboxCU.SuspendLayout()
        Me.GroupBoxRestoredLocalUsers.SuspendLayout()
        Me.GroupConfigurationXmls.SuspendLayout()
        Me.GroupMigrationXML.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBoxRemoteCon.SuspendLayout()
        Me.GroupBoxFileLocations.SuspendLayout()
        Me.GroupBoxSelectPC.SuspendLayout()
        Me.GroupBoxBackupPC.SuspendLayout()
        Me.GroupBoxUsers.SuspendLayout()
        Me.GroupboxEncryptedFiles.SuspendLayout()
        Me.GroupBoxVHDbackup.SuspendLayout()
        Me.GroupBoxMonitor.SuspendLayout()
        CType(Me.PictureBoxTranxition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxGroupMigrationDefaults
        '
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.GroupMigrationXMLdefault)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.GroupboxEncryptedFilesDefault)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.GroupBoxVHDbackupDefault)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.GroupBoxIgnoreNetworkDrives)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.GroupBoxContinueOnerrorDefault)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.GroupEncryption)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.ButtonSaveUPCUSMTsettings)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.ButtonUPCfactoryDefaults)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.ButtonReloadXMLfiles)
        Me.GroupBoxGroupMigrationDefaults.Controls.Add(Me.ButtonUSMTdefaultCancel)
        Me.GroupBoxGroupMigrationDefaults.Location = New System.Drawing.Point(332, 80)
        Me.GroupBoxGroupMigrationDefaults.Name = "GroupBoxGroupMigrationDefaults"
        Me.GroupBoxGroupMigrationDefaults.Size = New System.Drawing.Size(340, 500)
        Me.GroupBoxGroupMigrationDefaults.TabIndex = 11
        Me.GroupBoxGroupMigrationDefaults.TabStop = False
        Me.GroupBoxGroupMigrationDefaults.Text = "Advanced USMT settings"
        Me.GroupBoxGroupMigrationDefaults.Visible = False
        '
        'GroupMigrationXMLdefault
        '
        Me.GroupMigrationXMLdefault.Controls.Add(Me.CheckedListBoxXMLdefault)
        Me.GroupMigrationXMLdefault.Controls.Add(Me.CheckBoxMigAppDefault)
        Me.GroupMigrationXMLdefault.Controls.Add(Me.CheckBoxMigUserDefault)
        Me.GroupMigrationXMLdefault.Controls.Add(Me.CheckBoxMigDocsDefault)
        Me.GroupMigrationXMLdefault.Controls.Add(Me.CheckBoxCustomDefault)
        Me.GroupMigrationXMLdefault.Controls.Add(Me.CheckBoxConfigDefault)
        Me.GroupMigrationXMLdefault.Location = New System.Drawing.Point(6, 19)
        Me.GroupMigrationXMLdefault.Name = "GroupMigrationXMLdefault"
        Me.GroupMigrationXMLdefault.Size = New System.Drawing.Size(328, 270)
        Me.GroupMigrationXMLdefault.TabIndex = 0
        Me.GroupMigrationXMLdefault.TabStop = False
        Me.GroupMigrationXMLdefault.Text = "Default migration XML files"
        '
        'CheckedListBoxXMLdefault
        '
        Me.CheckedListBoxXMLdefault.CheckOnClick = True
        Me.CheckedListBoxXMLdefault.FormattingEnabled = True
        Me.CheckedListBoxXMLdefault.Location = New System.Drawing.Point(6, 19)
        Me.CheckedListBoxXMLdefault.Name = "CheckedListBoxXMLdefault"
        Me.CheckedListBoxXMLdefault.Size = New System.Drawing.Size(316, 244)
        Me.CheckedListBoxXMLdefault.TabIndex = 0
        '
        'CheckBoxMigAppDefault
        '
        Me.CheckBoxMigAppDefault.AutoSize = True
        Me.CheckBoxMigAppDefault.Location = New System.Drawing.Point(12, 22)
        Me.CheckBoxMigAppDefault.Name = "CheckBoxMigAppDefault"
        Me.CheckBoxMigAppDefault.Size = New System.Drawing.Size(80, 17)
        Me.CheckBoxMigAppDefault.TabIndex = 1
        Me.CheckBoxMigAppDefault.Text = "MigApp.xml"
        Me.CheckBoxMigAppDefault.UseVisualStyleBackColor = True
        Me.CheckBoxMigAppDefault.Visible = False
        '
        'CheckBoxMigUserDefault
        '
        Me.CheckBoxMigUserDefault.AutoSize = True
        Me.CheckBoxMigUserDefault.Location = New System.Drawing.Point(12, 45)
        Me.CheckBoxMigUserDefault.Name = "CheckBoxMigUserDefault"
        Me.CheckBoxMigUserDefault.Size = New System.Drawing.Size(82, 17)
        Me.CheckBoxMigUserDefault.TabIndex = 2
        Me.CheckBoxMigUserDefault.Text = "MigUser.xml"
        Me.CheckBoxMigUserDefault.UseVisualStyleBackColor = True
        Me.CheckBoxMigUserDefault.Visible = False
        '
        'CheckBoxMigDocsDefault
        '
        Me.CheckBoxMigDocsDefault.AutoSize = True
        Me.CheckBoxMigDocsDefault.Location = New System.Drawing.Point(12, 68)
        Me.CheckBoxMigDocsDefault.Name = "CheckBoxMigDocsDefault"
        Me.CheckBoxMigDocsDefault.Size = New System.Drawing.Size(84, 17)
        Me.CheckBoxMigDocsDefault.TabIndex = 3
        Me.CheckBoxMigDocsDefault.Text = "MigDocs.xml"
        Me.CheckBoxMigDocsDefault.UseVisualStyleBackColor = True
        Me.CheckBoxMigDocsDefault.Visible = False
        '
        'CheckBoxCustomDefault
        '
        Me.CheckBoxCustomDefault.AutoSize = True
        Me.CheckBoxCustomDefault.Location = New System.Drawing.Point(12, 91)
        Me.CheckBoxCustomDefault.Name = "CheckBoxCustomDefault"
        Me.CheckBoxCustomDefault.Size = New System.Drawing.Size(77, 17)
        Me.CheckBoxCustomDefault.TabIndex = 4
        Me.CheckBoxCustomDefault.Text = "Custom.xml"
        Me.CheckBoxCustomDefault.UseVisualStyleBackColor = True
        Me.CheckBoxCustomDefault.Visible = False
        '
        'CheckBoxConfigDefault
        '
        Me.CheckBoxConfigDefault.AutoSize = True
        Me.CheckBoxConfigDefault.Location = New System.Drawing.Point(12, 114)
        Me.CheckBoxConfigDefault.Name = "CheckBoxConfigDefault"
        Me.CheckBoxConfigDefault.Size = New System.Drawing.Size(75, 17)
        Me.CheckBoxConfigDefault.TabIndex = 5
        Me.CheckBoxConfigDefault.Text = "Config.xml"
        Me.CheckBoxConfigDefault.UseVisualStyleBackColor = True
        Me.CheckBoxConfigDefault.Visible = False
        '
        'GroupboxEncryptedFilesDefault
        '
        Me.GroupboxEncryptedFilesDefault.Controls.Add(Me.ComboBoxEncryptedfilesDefault)
        Me.GroupboxEncryptedFilesDefault.Location = New System.Drawing.Point(6, 295)
        Me.GroupboxEncryptedFilesDefault.Name = "GroupboxEncryptedFilesDefault"
        Me.GroupboxEncryptedFilesDefault.Size = New System.Drawing.Size(150, 48)
        Me.GroupboxEncryptedFilesDefault.TabIndex = 1
        Me.GroupboxEncryptedFilesDefault.TabStop = False
        Me.GroupboxEncryptedFilesDefault.Text = "Encrypted files"
        '
        'ComboBoxEncryptedfilesDefault
        '
        Me.ComboBoxEncryptedfilesDefault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEncryptedfilesDefault.FormattingEnabled = True
        Me.ComboBoxEncryptedfilesDefault.Items.AddRange(New Object() {"/efs:abort", "/efs:skip", "/efs:decryptcopy", "/efs:copyraw"})
        Me.ComboBoxEncryptedfilesDefault.Location = New System.Drawing.Point(6, 18)
        Me.ComboBoxEncryptedfilesDefault.Name = "ComboBoxEncryptedfilesDefault"
        Me.ComboBoxEncryptedfilesDefault.Size = New System.Drawing.Size(138, 21)
        Me.ComboBoxEncryptedfilesDefault.TabIndex = 0
        '
        'GroupBoxVHDbackupDefault
        '
        Me.GroupBoxVHDbackupDefault.Controls.Add(Me.CheckBoxFullVHDdefault)
        Me.GroupBoxVHDbackupDefault.Location = New System.Drawing.Point(160, 295)
        Me.GroupBoxVHDbackupDefault.Name = "GroupBoxVHDbackupDefault"
        Me.GroupBoxVHDbackupDefault.Size = New System.Drawing.Size(174, 48)
        Me.GroupBoxVHDbackupDefault.TabIndex = 2
        Me.GroupBoxVHDbackupDefault.TabStop = False
        Me.GroupBoxVHDbackupDefault.Text = "VHD disk backup"
        '
        'CheckBoxFullVHDdefault
        '
        Me.CheckBoxFullVHDdefault.AutoSize = True
        Me.CheckBoxFullVHDdefault.Location = New System.Drawing.Point(6, 20)
        Me.CheckBoxFullVHDdefault.Name = "CheckBoxFullVHDdefault"
        Me.CheckBoxFullVHDdefault.Size = New System.Drawing.Size(152, 17)
        Me.CheckBoxFullVHDdefault.TabIndex = 0
        Me.CheckBoxFullVHDdefault.Text = "Full VHD backup as default"
        Me.CheckBoxFullVHDdefault.UseVisualStyleBackColor = True
        '
        'GroupBoxIgnoreNetworkDrives
        '
        Me.GroupBoxIgnoreNetworkDrives.Controls.Add(Me.CheckBoxIgnoreNetworkDrives)
        Me.GroupBoxIgnoreNetworkDrives.Location = New System.Drawing.Point(6, 347)
        Me.GroupBoxIgnoreNetworkDrives.Name = "GroupBoxIgnoreNetworkDrives"
        Me.GroupBoxIgnoreNetworkDrives.Size = New System.Drawing.Size(150, 48)
        Me.GroupBoxIgnoreNetworkDrives.TabIndex = 3
        Me.GroupBoxIgnoreNetworkDrives.TabStop = False
        Me.GroupBoxIgnoreNetworkDrives.Text = "Network drives"
        '
        'CheckBoxIgnoreNetworkDrives
        '
        Me.CheckBoxIgnoreNetworkDrives.AutoSize = True
        Me.CheckBoxIgnoreNetworkDrives.Location = New System.Drawing.Point(6, 20)
        Me.CheckBoxIgnoreNetworkDrives.Name = "CheckBoxIgnoreNetworkDrives"
        Me.CheckBoxIgnoreNetworkDrives.Size = New System.Drawing.Size(129, 17)
        Me.CheckBoxIgnoreNetworkDrives.TabIndex = 0
        Me.CheckBoxIgnoreNetworkDrives.Text = "Ignore network drives"
        Me.CheckBoxIgnoreNetworkDrives.UseVisualStyleBackColor = True
        '
        'GroupBoxContinueOnerrorDefault
        '
        Me.GroupBoxContinueOnerrorDefault.Controls.Add(Me.CheckBoxContinueOnErrors)
        Me.GroupBoxContinueOnerrorDefault.Location = New System.Drawing.Point(160, 347)
        Me.GroupBoxContinueOnerrorDefault.Name = "GroupBoxContinueOnerrorDefault"
        Me.GroupBoxContinueOnerrorDefault.Size = New System.Drawing.Size(174, 48)
        Me.GroupBoxContinueOnerrorDefault.TabIndex = 4
        Me.GroupBoxContinueOnerrorDefault.TabStop = False
        Me.GroupBoxContinueOnerrorDefault.Text = "Errors"
        '
        'CheckBoxContinueOnErrors
        '
        Me.CheckBoxContinueOnErrors.AutoSize = True
        Me.CheckBoxContinueOnErrors.Location = New System.Drawing.Point(6, 20)
        Me.CheckBoxContinueOnErrors.Name = "CheckBoxContinueOnErrors"
        Me.CheckBoxContinueOnErrors.Size = New System.Drawing.Size(113, 17)
        Me.CheckBoxContinueOnErrors.TabIndex = 0
        Me.CheckBoxContinueOnErrors.Text = "Continue on errors"
        Me.CheckBoxContinueOnErrors.UseVisualStyleBackColor = True
        '
        'GroupEncryption
        '
        Me.GroupEncryption.Controls.Add(Me.CheckBoxEncrypt)
        Me.GroupEncryption.Controls.Add(Me.TextBoxEncryptPassword)
        Me.GroupEncryption.Location = New System.Drawing.Point(6, 399)
        Me.GroupEncryption.Name = "GroupEncryption"
        Me.GroupEncryption.Size = New System.Drawing.Size(328, 48)
        Me.GroupEncryption.TabIndex = 5
        Me.GroupEncryption.TabStop = False
        Me.GroupEncryption.Text = "Store encryption"
        '
        'CheckBoxEncrypt
        '
        Me.CheckBoxEncrypt.AutoSize = True
        Me.CheckBoxEncrypt.Location = New System.Drawing.Point(6, 20)
        Me.CheckBoxEncrypt.Name = "CheckBoxEncrypt"
        Me.CheckBoxEncrypt.Size = New System.Drawing.Size(117, 17)
        Me.CheckBoxEncrypt.TabIndex = 0
        Me.CheckBoxEncrypt.Text = "Encrypt the store, key:"
        Me.CheckBoxEncrypt.UseVisualStyleBackColor = True
        '
        'TextBoxEncryptPassword
        '
        Me.TextBoxEncryptPassword.Location = New System.Drawing.Point(150, 18)
        Me.TextBoxEncryptPassword.Name = "TextBoxEncryptPassword"
        Me.TextBoxEncryptPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxEncryptPassword.Size = New System.Drawing.Size(172, 20)
        Me.TextBoxEncryptPassword.TabIndex = 1
        '
        'ButtonSaveUPCUSMTsettings
        '
        Me.ButtonSaveUPCUSMTsettings.Location = New System.Drawing.Point(6, 460)
        Me.ButtonSaveUPCUSMTsettings.Name = "ButtonSaveUPCUSMTsettings"
        Me.ButtonSaveUPCUSMTsettings.Size = New System.Drawing.Size(78, 26)
        Me.ButtonSaveUPCUSMTsettings.TabIndex = 6
        Me.ButtonSaveUPCUSMTsettings.Text = "Save"
        Me.ButtonSaveUPCUSMTsettings.UseVisualStyleBackColor = True
        '
        'ButtonUPCfactoryDefaults
        '
        Me.ButtonUPCfactoryDefaults.Location = New System.Drawing.Point(88, 460)
        Me.ButtonUPCfactoryDefaults.Name = "ButtonUPCfactoryDefaults"
        Me.ButtonUPCfactoryDefaults.Size = New System.Drawing.Size(90, 26)
        Me.ButtonUPCfactoryDefaults.TabIndex = 7
        Me.ButtonUPCfactoryDefaults.Text = "Factory defaults"
        Me.ButtonUPCfactoryDefaults.UseVisualStyleBackColor = True
        '
        'ButtonReloadXMLfiles
        '
        Me.ButtonReloadXMLfiles.Location = New System.Drawing.Point(182, 460)
        Me.ButtonReloadXMLfiles.Name = "ButtonReloadXMLfiles"
        Me.ButtonReloadXMLfiles.Size = New System.Drawing.Size(74, 26)
        Me.ButtonReloadXMLfiles.TabIndex = 8
        Me.ButtonReloadXMLfiles.Text = "Reload XML"
        Me.ToolTip1.SetToolTip(Me.ButtonReloadXMLfiles, "Read the XML files of the UPC Tools USMT folder again")
        Me.ButtonReloadXMLfiles.UseVisualStyleBackColor = True
        '
        'ButtonUSMTdefaultCancel
        '
        Me.ButtonUSMTdefaultCancel.Location = New System.Drawing.Point(260, 460)
        Me.ButtonUSMTdefaultCancel.Name = "ButtonUSMTdefaultCancel"
        Me.ButtonUSMTdefaultCancel.Size = New System.Drawing.Size(74, 26)
        Me.ButtonUSMTdefaultCancel.TabIndex = 9
        Me.ButtonUSMTdefaultCancel.Text = "Cancel"
        Me.ButtonUSMTdefaultCancel.UseVisualStyleBackColor = True
        '
        'GroupboxMigrationrestoreXMLfiles
        '
        Me.GroupboxMigrationrestoreXMLfiles.Controls.Add(Me.CheckedListBoxRestoreXML)
        Me.GroupboxMigrationrestoreXMLfiles.Controls.Add(Me.ButtonCloseMigrationRestoreXMLs)
        Me.GroupboxMigrationrestoreXMLfiles.Location = New System.Drawing.Point(682, 436)
        Me.GroupboxMigrationrestoreXMLfiles.Name = "GroupboxMigrationrestoreXMLfiles"
        Me.GroupboxMigrationrestoreXMLfiles.Size = New System.Drawing.Size(390, 140)
        Me.GroupboxMigrationrestoreXMLfiles.TabIndex = 13
        Me.GroupboxMigrationrestoreXMLfiles.TabStop = False
        Me.GroupboxMigrationrestoreXMLfiles.Text = "Restore migration XML files"
        Me.GroupboxMigrationrestoreXMLfiles.Visible = False
        '
        'CheckedListBoxRestoreXML
        '
        Me.CheckedListBoxRestoreXML.CheckOnClick = True
        Me.CheckedListBoxRestoreXML.FormattingEnabled = True
        Me.CheckedListBoxRestoreXML.Location = New System.Drawing.Point(6, 19)
        Me.CheckedListBoxRestoreXML.Name = "CheckedListBoxRestoreXML"
        Me.CheckedListBoxRestoreXML.Size = New System.Drawing.Size(378, 86)
        Me.CheckedListBoxRestoreXML.TabIndex = 0
        '
        'ButtonCloseMigrationRestoreXMLs
        '
        Me.ButtonCloseMigrationRestoreXMLs.Location = New System.Drawing.Point(6, 110)
        Me.ButtonCloseMigrationRestoreXMLs.Name = "ButtonCloseMigrationRestoreXMLs"
        Me.ButtonCloseMigrationRestoreXMLs.Size = New System.Drawing.Size(90, 24)
        Me.ButtonCloseMigrationRestoreXMLs.TabIndex = 1
        Me.ButtonCloseMigrationRestoreXMLs.Text = "Close"
        Me.ButtonCloseMigrationRestoreXMLs.UseVisualStyleBackColor = True
        '
        'GroupBoxPCtoRestoreTo
        '
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.ComboBoxPcToRestoreTo)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.ButtonCheckTargetPC)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.LabelCheckingTargetPC)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.GroupboxMD)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.GroupboxCU)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.GroupBoxRestoredLocalUsers)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.ButtonShowRestoreXMLs)
        Me.GroupBoxPCtoRestoreTo.Controls.Add(Me.ButtonStartRestore)
        Me.GroupBoxPCtoRestoreTo.Location = New System.Drawing.Point(332, 316)
        Me.GroupBoxPCtoRestoreTo.Name = "GroupBoxPCtoRestoreTo"
        Me.GroupBoxPCtoRestoreTo.Size = New System.Drawing.Size(340, 260)
        Me.GroupBoxPCtoRestoreTo.TabIndex = 10
        Me.GroupBoxPCtoRestoreTo.TabStop = False
        Me.GroupBoxPCtoRestoreTo.Text = "Select PC to restore to"
        Me.GroupBoxPCtoRestoreTo.Visible = False
        '
        'ComboBoxPcToRestoreTo
        '
        Me.ComboBoxPcToRestoreTo.FormattingEnabled = True
        Me.ComboBoxPcToRestoreTo.Location = New System.Drawing.Point(10, 20)
        Me.ComboBoxPcToRestoreTo.Name = "ComboBoxPcToRestoreTo"
        Me.ComboBoxPcToRestoreTo.Size = New System.Drawing.Size(200, 21)
        Me.ComboBoxPcToRestoreTo.TabIndex = 0
        '
        'ButtonCheckTargetPC
        '
        Me.ButtonCheckTargetPC.Location = New System.Drawing.Point(216, 19)
        Me.ButtonCheckTargetPC.Name = "ButtonCheckTargetPC"
        Me.ButtonCheckTargetPC.Size = New System.Drawing.Size(114, 23)
        Me.ButtonCheckTargetPC.TabIndex = 1
        Me.ButtonCheckTargetPC.Text = "Check target PC"
        Me.ToolTip1.SetToolTip(Me.ButtonCheckTargetPC, "Check that the target PC answers before restoring")
        Me.ButtonCheckTargetPC.UseVisualStyleBackColor = True
        '
        'LabelCheckingTargetPC
        '
        Me.LabelCheckingTargetPC.AutoSize = True
        Me.LabelCheckingTargetPC.Location = New System.Drawing.Point(8, 46)
        Me.LabelCheckingTargetPC.Name = "LabelCheckingTargetPC"
        Me.LabelCheckingTargetPC.Size = New System.Drawing.Size(108, 13)
        Me.LabelCheckingTargetPC.TabIndex = 2
        Me.LabelCheckingTargetPC.Text = "Checking target PC.."
        Me.LabelCheckingTargetPC.Visible = False
        '
        'GroupboxMD
        '
        Me.GroupboxMD.Controls.Add(Me.CheckBoxMD)
        Me.GroupboxMD.Controls.Add(Me.TextBoxMD)
        Me.GroupboxMD.Location = New System.Drawing.Point(10, 60)
        Me.GroupboxMD.Name = "GroupboxMD"
        Me.GroupboxMD.Size = New System.Drawing.Size(320, 42)
        Me.GroupboxMD.TabIndex = 3
        Me.GroupboxMD.TabStop = False
        Me.GroupboxMD.Text = "Domain"
        Me.GroupboxMD.Visible = False
        '
        'CheckBoxMD
        '
        Me.CheckBoxMD.AutoSize = True
        Me.CheckBoxMD.Location = New System.Drawing.Point(6, 18)
        Me.CheckBoxMD.Name = "CheckBoxMD"
        Me.CheckBoxMD.Size = New System.Drawing.Size(131, 17)
        Me.CheckBoxMD.TabIndex = 0
        Me.CheckBoxMD.Text = "Move users to domain:"
        Me.CheckBoxMD.UseVisualStyleBackColor = True
        '
        'TextBoxMD
        '
        Me.TextBoxMD.Location = New System.Drawing.Point(150, 16)
        Me.TextBoxMD.Name = "TextBoxMD"
        Me.TextBoxMD.Size = New System.Drawing.Size(164, 20)
        Me.TextBoxMD.TabIndex = 1
        '
        'GroupboxCU
        '
        Me.GroupboxCU.Controls.Add(Me.CheckBoxCU)
        Me.GroupboxCU.Controls.Add(Me.TextBoxCU)
        Me.GroupboxCU.Location = New System.Drawing.Point(10, 104)
        Me.GroupboxCU.Name = "GroupboxCU"
        Me.GroupboxCU.Size = New System.Drawing.Size(320, 42)
        Me.GroupboxCU.TabIndex = 4
        Me.GroupboxCU.TabStop = False
        Me.GroupboxCU.Text = "User name"
        Me.GroupboxCU.Visible = False
        '
        'CheckBoxCU
        '
        Me.CheckBoxCU.AutoSize = True
        Me.CheckBoxCU.Location = New System.Drawing.Point(6, 18)
        Me.CheckBoxCU.Name = "CheckBoxCU"
        Me.CheckBoxCU.Size = New System.Drawing.Size(125, 17)
        Me.CheckBoxCU.TabIndex = 0
        Me.CheckBoxCU.Text = "Change user name to:"
        Me.CheckBoxCU.UseVisualStyleBackColor = True
        '
        'TextBoxCU
        '
        Me.TextBoxCU.Location = New System.Drawing.Point(150, 16)
        Me.TextBoxCU.Name = "TextBoxCU"
        Me.TextBoxCU.Size = New System.Drawing.Size(164, 20)
        Me.TextBoxCU.TabIndex = 1
        '
        'GroupBoxRestoredLocalUsers
        '
        Me.GroupBoxRestoredLocalUsers.Controls.Add(Me.CheckBoxCreateUserAccount)
        Me.GroupBoxRestoredLocalUsers.Controls.Add(Me.CheckBoxEnableUserAccount)
        Me.GroupBoxRestoredLocalUsers.Location = New System.Drawing.Point(10, 148)
        Me.GroupBoxRestoredLocalUsers.Name = "GroupBoxRestoredLocalUsers"
        Me.GroupBoxRestoredLocalUsers.Size = New System.Drawing.Size(320, 42)
        Me.GroupBoxRestoredLocalUsers.TabIndex = 5
        Me.GroupBoxRestoredLocalUsers.TabStop = False
        Me.GroupBoxRestoredLocalUsers.Text = "Restored local accounts"
        Me.GroupBoxRestoredLocalUsers.Visible = False
        '
        'CheckBoxCreateUserAccount
        '
        Me.CheckBoxCreateUserAccount.AutoSize = True
        Me.CheckBoxCreateUserAccount.Location = New System.Drawing.Point(6, 18)
        Me.CheckBoxCreateUserAccount.Name = "CheckBoxCreateUserAccount"
        Me.CheckBoxCreateUserAccount.Size = New System.Drawing.Size(130, 17)
        Me.CheckBoxCreateUserAccount.TabIndex = 0
        Me.CheckBoxCreateUserAccount.Text = "Create local accounts"
        Me.CheckBoxCreateUserAccount.UseVisualStyleBackColor = True
        '
        'CheckBoxEnableUserAccount
        '
        Me.CheckBoxEnableUserAccount.AutoSize = True
        Me.CheckBoxEnableUserAccount.Location = New System.Drawing.Point(160, 18)
        Me.CheckBoxEnableUserAccount.Name = "CheckBoxEnableUserAccount"
        Me.CheckBoxEnableUserAccount.Size = New System.Drawing.Size(130, 17)
        Me.CheckBoxEnableUserAccount.TabIndex = 1
        Me.CheckBoxEnableUserAccount.Text = "Enable local accounts"
        Me.CheckBoxEnableUserAccount.UseVisualStyleBackColor = True
        '
        'ButtonShowRestoreXMLs
        '
        Me.ButtonShowRestoreXMLs.Location = New System.Drawing.Point(10, 196)
        Me.ButtonShowRestoreXMLs.Name = "ButtonShowRestoreXMLs"
        Me.ButtonShowRestoreXMLs.Size = New System.Drawing.Size(150, 23)
        Me.ButtonShowRestoreXMLs.TabIndex = 6
        Me.ButtonShowRestoreXMLs.Text = "Migration XML files"
        Me.ButtonShowRestoreXMLs.UseVisualStyleBackColor = True
        Me.ButtonShowRestoreXMLs.Visible = False
        '
        'ButtonStartRestore
        '
        Me.ButtonStartRestore.Enabled = False
        Me.ButtonStartRestore.Location = New System.Drawing.Point(10, 224)
        Me.ButtonStartRestore.Name = "ButtonStartRestore"
        Me.ButtonStartRestore.Size = New System.Drawing.Size(320, 28)
        Me.ButtonStartRestore.TabIndex = 7
        Me.ButtonStartRestore.Text = "Restore selected users"
        Me.ButtonStartRestore.UseVisualStyleBackColor = True
        '
        'GroupConfigurationXmls
        '
        Me.GroupConfigurationXmls.Controls.Add(Me.ComboBoxTranxitionXMLs)
        Me.GroupConfigurationXmls.Location = New System.Drawing.Point(332, 316)
        Me.GroupConfigurationXmls.Name = "GroupConfigurationXmls"
        Me.GroupConfigurationXmls.Size = New System.Drawing.Size(340, 50)
        Me.GroupConfigurationXmls.TabIndex = 6
        Me.GroupConfigurationXmls.TabStop = False
        Me.GroupConfigurationXmls.Text = "Tranxition configuration XML"
        Me.GroupConfigurationXmls.Visible = False
        '
        'ComboBoxTranxitionXMLs
        '
        Me.ComboBoxTranxitionXMLs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTranxitionXMLs.FormattingEnabled = True
        Me.ComboBoxTranxitionXMLs.Location = New System.Drawing.Point(6, 19)
        Me.ComboBoxTranxitionXMLs.Name = "ComboBoxTranxitionXMLs"
        Me.ComboBoxTranxitionXMLs.Size = New System.Drawing.Size(328, 21)
        Me.ComboBoxTranxitionXMLs.TabIndex = 0
        '
        'GroupMigrationXML
        '
        Me.GroupMigrationXML.Controls.Add(Me.CheckedListBoxXML)
        Me.GroupMigrationXML.Controls.Add(Me.CheckBoxMigApp)
        Me.GroupMigrationXML.Controls.Add(Me.CheckBoxMigUser)
        Me.GroupMigrationXML.Controls.Add(Me.CheckBoxMigDocs)
        Me.GroupMigrationXML.Controls.Add(Me.CheckBoxCustom)
        Me.GroupMigrationXML.Controls.Add(Me.CheckBoxConfig)
        Me.GroupMigrationXML.Location = New System.Drawing.Point(332, 316)
        Me.GroupMigrationXML.Name = "GroupMigrationXML"
        Me.GroupMigrationXML.Size = New System.Drawing.Size(340, 140)
        Me.GroupMigrationXML.TabIndex = 5
        Me.GroupMigrationXML.TabStop = False
        Me.GroupMigrationXML.Text = "Migration XML files"
        Me.GroupMigrationXML.Visible = False
        '
        'CheckedListBoxXML
        '
        Me.CheckedListBoxXML.CheckOnClick = True
        Me.CheckedListBoxXML.FormattingEnabled = True
        Me.CheckedListBoxXML.Location = New System.Drawing.Point(6, 19)
        Me.CheckedListBoxXML.Name = "CheckedListBoxXML"
        Me.CheckedListBoxXML.Size = New System.Drawing.Size(328, 114)
        Me.CheckedListBoxXML.TabIndex = 0
        '
        'CheckBoxMigApp
        '
        Me.CheckBoxMigApp.AutoSize = True
        Me.CheckBoxMigApp.Location = New System.Drawing.Point(12, 22)
        Me.CheckBoxMigApp.Name = "CheckBoxMigApp"
        Me.CheckBoxMigApp.Size = New System.Drawing.Size(80, 17)
        Me.CheckBoxMigApp.TabIndex = 1
        Me.CheckBoxMigApp.Text = "MigApp.xml"
        Me.CheckBoxMigApp.UseVisualStyleBackColor = True
        Me.CheckBoxMigApp.Visible = False
        '
        'CheckBoxMigUser
        '
        Me.CheckBoxMigUser.AutoSize = True
        Me.CheckBoxMigUser.Location = New System.Drawing.Point(12, 45)
        Me.CheckBoxMigUser.Name = "CheckBoxMigUser"
        Me.CheckBoxMigUser.Size = New System.Drawing.Size(82, 17)
        Me.CheckBoxMigUser.TabIndex = 2
        Me.CheckBoxMigUser.Text = "MigUser.xml"
        Me.CheckBoxMigUser.UseVisualStyleBackColor = True
        Me.CheckBoxMigUser.Visible = False
        '
        'CheckBoxMigDocs
        '
        Me.CheckBoxMigDocs.AutoSize = True
        Me.CheckBoxMigDocs.Location = New System.Drawing.Point(12, 68)
        Me.CheckBoxMigDocs.Name = "CheckBoxMigDocs"
        Me.CheckBoxMigDocs.Size = New System.Drawing.Size(84, 17)
        Me.CheckBoxMigDocs.TabIndex = 3
        Me.CheckBoxMigDocs.Text = "MigDocs.xml"
        Me.CheckBoxMigDocs.UseVisualStyleBackColor = True
        Me.CheckBoxMigDocs.Visible = False
        '
        'CheckBoxCustom
        '
        Me.CheckBoxCustom.AutoSize = True
        Me.CheckBoxCustom.Location = New System.Drawing.Point(12, 91)
        Me.CheckBoxCustom.Name = "CheckBoxCustom"
        Me.CheckBoxCustom.Size = New System.Drawing.Size(77, 17)
        Me.CheckBoxCustom.TabIndex = 4
        Me.CheckBoxCustom.Text = "Custom.xml"
        Me.CheckBoxCustom.UseVisualStyleBackColor = True
        Me.CheckBoxCustom.Visible = False
        '
        'CheckBoxConfig
        '
        Me.CheckBoxConfig.AutoSize = True
        Me.CheckBoxConfig.Location = New System.Drawing.Point(12, 114)
        Me.CheckBoxConfig.Name = "CheckBoxConfig"
        Me.CheckBoxConfig.Size = New System.Drawing.Size(75, 17)
        Me.CheckBoxConfig.TabIndex = 5
        Me.CheckBoxConfig.Text = "Config.xml"
        Me.CheckBoxConfig.UseVisualStyleBackColor = True
        Me.CheckBoxConfig.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.LogsToolStripMenuItem, Me.ModeToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1084, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditRemoteCredentialsToolStripMenuItem, Me.EditFileLocationSettingsToolStripMenuItem, Me.EditAdvancedUSMTSettingsToolStripMenuItem, Me.USMTCommandlineToolStripMenuItem, Me.AtStartupToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(61, 20)
        Me.ToolStripMenuItem1.Text = "Settings"
        '
        'EditRemoteCredentialsToolStripMenuItem
        '
        Me.EditRemoteCredentialsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnableToolStripMenuItem, Me.DisableToolStripMenuItem})
        Me.EditRemoteCredentialsToolStripMenuItem.Name = "EditRemoteCredentialsToolStripMenuItem"
        Me.EditRemoteCredentialsToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.EditRemoteCredentialsToolStripMenuItem.Text = "Edit remote credentials"
        '
        'EnableToolStripMenuItem
        '
        Me.EnableToolStripMenuItem.Name = "EnableToolStripMenuItem"
        Me.EnableToolStripMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.EnableToolStripMenuItem.Text = "Enable"
        '
        'DisableToolStripMenuItem
        '
        Me.DisableToolStripMenuItem.Name = "DisableToolStripMenuItem"
        Me.DisableToolStripMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.DisableToolStripMenuItem.Text = "Disable"
        '
        'EditFileLocationSettingsToolStripMenuItem
        '
        Me.EditFileLocationSettingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnableToolStripMenuItem1, Me.DisableToolStripMenuItem1})
        Me.EditFileLocationSettingsToolStripMenuItem.Name = "EditFileLocationSettingsToolStripMenuItem"
        Me.EditFileLocationSettingsToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.EditFileLocationSettingsToolStripMenuItem.Text = "Edit file location settings"
        '
        'EnableToolStripMenuItem1
        '
        Me.EnableToolStripMenuItem1.Name = "EnableToolStripMenuItem1"
        Me.EnableToolStripMenuItem1.Size = New System.Drawing.Size(112, 22)
        Me.EnableToolStripMenuItem1.Text = "Enable"
        '
        'DisableToolStripMenuItem1
        '
        Me.DisableToolStripMenuItem1.Name = "DisableToolStripMenuItem1"
        Me.DisableToolStripMenuItem1.Size = New System.Drawing.Size(112, 22)
        Me.DisableToolStripMenuItem1.Text = "Disable"
        '
        'EditAdvancedUSMTSettingsToolStripMenuItem
        '
        Me.EditAdvancedUSMTSettingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowToolStripMenuItem, Me.HideToolStripMenuItem})
        Me.EditAdvancedUSMTSettingsToolStripMenuItem.Name = "EditAdvancedUSMTSettingsToolStripMenuItem"
        Me.EditAdvancedUSMTSettingsToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.EditAdvancedUSMTSettingsToolStripMenuItem.Text = "Edit advanced USMT settings"
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.ShowToolStripMenuItem.Text = "Show"
        '
        'HideToolStripMenuItem
        '
        Me.HideToolStripMenuItem.Name = "HideToolStripMenuItem"
        Me.HideToolStripMenuItem.Size = New System.Drawing.Size(103, 22)
        Me.HideToolStripMenuItem.Text = "Hide"
        '
        'USMTCommandlineToolStripMenuItem
        '
        Me.USMTCommandlineToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowToolStripMenuItem1, Me.HideToolStripMenuItem1})
        Me.USMTCommandlineToolStripMenuItem.Name = "USMTCommandlineToolStripMenuItem"
        Me.USMTCommandlineToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.USMTCommandlineToolStripMenuItem.Text = "USMT command line"
        '
        'ShowToolStripMenuItem1
        '
        Me.ShowToolStripMenuItem1.Name = "ShowToolStripMenuItem1"
        Me.ShowToolStripMenuItem1.Size = New System.Drawing.Size(103, 22)
        Me.ShowToolStripMenuItem1.Text = "Show"
        '
        'HideToolStripMenuItem1
        '
        Me.HideToolStripMenuItem1.Name = "HideToolStripMenuItem1"
        Me.HideToolStripMenuItem1.Size = New System.Drawing.Size(103, 22)
        Me.HideToolStripMenuItem1.Text = "Hide"
        '
        'AtStartupToolStripMenuItem
        '
        Me.AtStartupToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadDomainPCsToolStripMenuItem, Me.DoNOTLoadDomainPCsToolStripMenuItem})
        Me.AtStartupToolStripMenuItem.Name = "AtStartupToolStripMenuItem"
        Me.AtStartupToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.AtStartupToolStripMenuItem.Text = "At startup"
        '
        'LoadDomainPCsToolStripMenuItem
        '
        Me.LoadDomainPCsToolStripMenuItem.Name = "LoadDomainPCsToolStripMenuItem"
        Me.LoadDomainPCsToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
        Me.LoadDomainPCsToolStripMenuItem.Text = "Load domain PCs"
        '
        'DoNOTLoadDomainPCsToolStripMenuItem
        '
        Me.DoNOTLoadDomainPCsToolStripMenuItem.Name = "DoNOTLoadDomainPCsToolStripMenuItem"
        Me.DoNOTLoadDomainPCsToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
        Me.DoNOTLoadDomainPCsToolStripMenuItem.Text = "Do NOT load domain PCs"
        '
        'LogsToolStripMenuItem
        '
        Me.LogsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BackupLogToolStripMenuItem, Me.RestoreLogToolStripMenuItem, Me.ClearCachedBackupHistoryToolStripMenuItem, Me.ClearCachedRestoreHistoryToolStripMenuItem})
        Me.LogsToolStripMenuItem.Name = "LogsToolStripMenuItem"
        Me.LogsToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.LogsToolStripMenuItem.Text = "Logs"
        '
        'BackupLogToolStripMenuItem
        '
        Me.BackupLogToolStripMenuItem.Name = "BackupLogToolStripMenuItem"
        Me.BackupLogToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.BackupLogToolStripMenuItem.Text = "Backup log"
        '
        'RestoreLogToolStripMenuItem
        '
        Me.RestoreLogToolStripMenuItem.Name = "RestoreLogToolStripMenuItem"
        Me.RestoreLogToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.RestoreLogToolStripMenuItem.Text = "Restore log"
        '
        'ClearCachedBackupHistoryToolStripMenuItem
        '
        Me.ClearCachedBackupHistoryToolStripMenuItem.Name = "ClearCachedBackupHistoryToolStripMenuItem"
        Me.ClearCachedBackupHistoryToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.ClearCachedBackupHistoryToolStripMenuItem.Text = "Clear cached backup history"
        '
        'ClearCachedRestoreHistoryToolStripMenuItem
        '
        Me.ClearCachedRestoreHistoryToolStripMenuItem.Name = "ClearCachedRestoreHistoryToolStripMenuItem"
        Me.ClearCachedRestoreHistoryToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.ClearCachedRestoreHistoryToolStripMenuItem.Text = "Clear cached restore history"
        '
        'ModeToolStripMenuItem
        '
        Me.ModeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TransToolStripMenuItem, Me.USMTToolStripMenuItem})
        Me.ModeToolStripMenuItem.Name = "ModeToolStripMenuItem"
        Me.ModeToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.ModeToolStripMenuItem.Text = "Mode"
        '
        'TransToolStripMenuItem
        '
        Me.TransToolStripMenuItem.Name = "TransToolStripMenuItem"
        Me.TransToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.TransToolStripMenuItem.Text = "Tranxition"
        '
        'USMTToolStripMenuItem
        '
        Me.USMTToolStripMenuItem.Checked = True
        Me.USMTToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.USMTToolStripMenuItem.Name = "USMTToolStripMenuItem"
        Me.USMTToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.USMTToolStripMenuItem.Text = "USMT"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(52, 20)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'GroupBoxRemoteCon
        '
        Me.GroupBoxRemoteCon.Controls.Add(Me.RadioRemoteCred1)
        Me.GroupBoxRemoteCon.Controls.Add(Me.RadioRemoteCred2)
        Me.GroupBoxRemoteCon.Controls.Add(Me.RadioRemoteCred3)
        Me.GroupBoxRemoteCon.Controls.Add(Me.Label1)
        Me.GroupBoxRemoteCon.Controls.Add(Me.TextBoxUsername)
        Me.GroupBoxRemoteCon.Controls.Add(Me.Label2)
        Me.GroupBoxRemoteCon.Controls.Add(Me.TextBoxPassword)
        Me.GroupBoxRemoteCon.Controls.Add(Me.LabelRemoteAdminINFO)
        Me.GroupBoxRemoteCon.Location = New System.Drawing.Point(12, 30)
        Me.GroupBoxRemoteCon.Name = "GroupBoxRemoteCon"
        Me.GroupBoxRemoteCon.Size = New System.Drawing.Size(310, 170)
        Me.GroupBoxRemoteCon.TabIndex = 1
        Me.GroupBoxRemoteCon.TabStop = False
        Me.GroupBoxRemoteCon.Text = "Remote credentials"
        '
        'RadioRemoteCred1
        '
        Me.RadioRemoteCred1.AutoSize = True
        Me.RadioRemoteCred1.Location = New System.Drawing.Point(10, 19)
        Me.RadioRemoteCred1.Name = "RadioRemoteCred1"
        Me.RadioRemoteCred1.Size = New System.Drawing.Size(96, 17)
        Me.RadioRemoteCred1.TabIndex = 0
        Me.RadioRemoteCred1.Text = "Logged on user"
        Me.RadioRemoteCred1.UseVisualStyleBackColor = True
        '
        'RadioRemoteCred2
        '
        Me.RadioRemoteCred2.AutoSize = True
        Me.RadioRemoteCred2.Location = New System.Drawing.Point(10, 42)
        Me.RadioRemoteCred2.Name = "RadioRemoteCred2"
        Me.RadioRemoteCred2.Size = New System.Drawing.Size(146, 17)
        Me.RadioRemoteCred2.TabIndex = 1
        Me.RadioRemoteCred2.Text = "Other Domain local Admin"
        Me.RadioRemoteCred2.UseVisualStyleBackColor = True
        '
        'RadioRemoteCred3
        '
        Me.RadioRemoteCred3.AutoSize = True
        Me.RadioRemoteCred3.Location = New System.Drawing.Point(10, 65)
        Me.RadioRemoteCred3.Name = "RadioRemoteCred3"
        Me.RadioRemoteCred3.Size = New System.Drawing.Size(135, 17)
        Me.RadioRemoteCred3.TabIndex = 2
        Me.RadioRemoteCred3.Text = "Remote PC local Admin"
        Me.RadioRemoteCred3.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 94)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Username"
        '
        'TextBoxUsername
        '
        Me.TextBoxUsername.Location = New System.Drawing.Point(72, 91)
        Me.TextBoxUsername.Name = "TextBoxUsername"
        Me.TextBoxUsername.Size = New System.Drawing.Size(228, 20)
        Me.TextBoxUsername.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Password"
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Location = New System.Drawing.Point(72, 117)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(228, 20)
        Me.TextBoxPassword.TabIndex = 6
        '
        'LabelRemoteAdminINFO
        '
        Me.LabelRemoteAdminINFO.AutoSize = True
        Me.LabelRemoteAdminINFO.ForeColor = System.Drawing.Color.Red
        Me.LabelRemoteAdminINFO.Location = New System.Drawing.Point(8, 146)
        Me.LabelRemoteAdminINFO.Name = "LabelRemoteAdminINFO"
        Me.LabelRemoteAdminINFO.Size = New System.Drawing.Size(236, 13)
        Me.LabelRemoteAdminINFO.TabIndex = 7
        Me.LabelRemoteAdminINFO.Text = "> User must be Local admin on the remote PCs <"
        Me.LabelRemoteAdminINFO.Visible = False
        '
        'GroupBoxFileLocations
        '
        Me.GroupBoxFileLocations.Controls.Add(Me.LabelUPCToolsFolder)
        Me.GroupBoxFileLocations.Controls.Add(Me.TextboxUPCToolsFolder)
        Me.GroupBoxFileLocations.Controls.Add(Me.ButtonToolsPathChange)
        Me.GroupBoxFileLocations.Controls.Add(Me.LabelUPCStoreFolder)
        Me.GroupBoxFileLocations.Controls.Add(Me.TextBoxUPCStoreFolder)
        Me.GroupBoxFileLocations.Controls.Add(Me.ButtonUserProfilePathChange)
        Me.GroupBoxFileLocations.Controls.Add(Me.ComboBoxUPCStoreFolder)
        Me.GroupBoxFileLocations.Controls.Add(Me.ButtonRemoveStoragelocation)
        Me.GroupBoxFileLocations.Controls.Add(Me.LabelFileLocationINFO)
        Me.GroupBoxFileLocations.Location = New System.Drawing.Point(12, 206)
        Me.GroupBoxFileLocations.Name = "GroupBoxFileLocations"
        Me.GroupBoxFileLocations.Size = New System.Drawing.Size(310, 170)
        Me.GroupBoxFileLocations.TabIndex = 2
        Me.GroupBoxFileLocations.TabStop = False
        Me.GroupBoxFileLocations.Text = "File locations"
        '
        'LabelUPCToolsFolder
        '
        Me.LabelUPCToolsFolder.AutoSize = True
        Me.LabelUPCToolsFolder.Location = New System.Drawing.Point(8, 20)
        Me.LabelUPCToolsFolder.Name = "LabelUPCToolsFolder"
        Me.LabelUPCToolsFolder.Size = New System.Drawing.Size(86, 13)
        Me.LabelUPCToolsFolder.TabIndex = 0
        Me.LabelUPCToolsFolder.Text = "UPC Tools folder"
        '
        'TextboxUPCToolsFolder
        '
        Me.TextboxUPCToolsFolder.Location = New System.Drawing.Point(10, 36)
        Me.TextboxUPCToolsFolder.Name = "TextboxUPCToolsFolder"
        Me.TextboxUPCToolsFolder.Size = New System.Drawing.Size(225, 20)
        Me.TextboxUPCToolsFolder.TabIndex = 1
        '
        'ButtonToolsPathChange
        '
        Me.ButtonToolsPathChange.Location = New System.Drawing.Point(241, 34)
        Me.ButtonToolsPathChange.Name = "ButtonToolsPathChange"
        Me.ButtonToolsPathChange.Size = New System.Drawing.Size(59, 23)
        Me.ButtonToolsPathChange.TabIndex = 2
        Me.ButtonToolsPathChange.Text = "Browse"
        Me.ButtonToolsPathChange.UseVisualStyleBackColor = True
        '
        'LabelUPCStoreFolder
        '
        Me.LabelUPCStoreFolder.AutoSize = True
        Me.LabelUPCStoreFolder.Location = New System.Drawing.Point(8, 64)
        Me.LabelUPCStoreFolder.Name = "LabelUPCStoreFolder"
        Me.LabelUPCStoreFolder.Size = New System.Drawing.Size(240, 13)
        Me.LabelUPCStoreFolder.TabIndex = 3
        Me.LabelUPCStoreFolder.Text = "Network User Profile Store root folder (UNC path)"
        '
        'TextBoxUPCStoreFolder
        '
        Me.TextBoxUPCStoreFolder.Location = New System.Drawing.Point(10, 80)
        Me.TextBoxUPCStoreFolder.Name = "TextBoxUPCStoreFolder"
        Me.TextBoxUPCStoreFolder.Size = New System.Drawing.Size(225, 20)
        Me.TextBoxUPCStoreFolder.TabIndex = 4
        '
        'ButtonUserProfilePathChange
        '
        Me.ButtonUserProfilePathChange.Enabled = False
        Me.ButtonUserProfilePathChange.Location = New System.Drawing.Point(241, 78)
        Me.ButtonUserProfilePathChange.Name = "ButtonUserProfilePathChange"
        Me.ButtonUserProfilePathChange.Size = New System.Drawing.Size(59, 23)
        Me.ButtonUserProfilePathChange.TabIndex = 5
        Me.ButtonUserProfilePathChange.Text = "Browse"
        Me.ButtonUserProfilePathChange.UseVisualStyleBackColor = True
        '
        'ComboBoxUPCStoreFolder
        '
        Me.ComboBoxUPCStoreFolder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxUPCStoreFolder.FormattingEnabled = True
        Me.ComboBoxUPCStoreFolder.Location = New System.Drawing.Point(10, 110)
        Me.ComboBoxUPCStoreFolder.Name = "ComboBoxUPCStoreFolder"
        Me.ComboBoxUPCStoreFolder.Size = New System.Drawing.Size(225, 21)
        Me.ComboBoxUPCStoreFolder.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.ComboBoxUPCStoreFolder, "Network User Profile Store folders used before")
        '
        'ButtonRemoveStoragelocation
        '
        Me.ButtonRemoveStoragelocation.Location = New System.Drawing.Point(241, 109)
        Me.ButtonRemoveStoragelocation.Name = "ButtonRemoveStoragelocation"
        Me.ButtonRemoveStoragelocation.Size = New System.Drawing.Size(59, 23)
        Me.ButtonRemoveStoragelocation.TabIndex = 7
        Me.ButtonRemoveStoragelocation.Text = "Remove"
        Me.ToolTip1.SetToolTip(Me.ButtonRemoveStoragelocation, "Remove the selected folder from the list")
        Me.ButtonRemoveStoragelocation.UseVisualStyleBackColor = True
        '
        'LabelFileLocationINFO
        '
        Me.LabelFileLocationINFO.AutoSize = True
        Me.LabelFileLocationINFO.ForeColor = System.Drawing.Color.Red
        Me.LabelFileLocationINFO.Location = New System.Drawing.Point(8, 142)
        Me.LabelFileLocationINFO.Name = "LabelFileLocationINFO"
        Me.LabelFileLocationINFO.Size = New System.Drawing.Size(262, 13)
        Me.LabelFileLocationINFO.TabIndex = 8
        Me.LabelFileLocationINFO.Text = "> The store folder must be a UNC path: \\server\share <"
        Me.LabelFileLocationINFO.Visible = False
        '
        'GroupBoxSelectPC
        '
        Me.GroupBoxSelectPC.Controls.Add(Me.RadioButtonBackup)
        Me.GroupBoxSelectPC.Controls.Add(Me.RadioButtonRestore)
        Me.GroupBoxSelectPC.Location = New System.Drawing.Point(332, 30)
        Me.GroupBoxSelectPC.Name = "GroupBoxSelectPC"
        Me.GroupBoxSelectPC.Size = New System.Drawing.Size(340, 46)
        Me.GroupBoxSelectPC.TabIndex = 3
        Me.GroupBoxSelectPC.TabStop = False
        Me.GroupBoxSelectPC.Text = "Select task"
        '
        'RadioButtonBackup
        '
        Me.RadioButtonBackup.AutoSize = True
        Me.RadioButtonBackup.Location = New System.Drawing.Point(10, 19)
        Me.RadioButtonBackup.Name = "RadioButtonBackup"
        Me.RadioButtonBackup.Size = New System.Drawing.Size(111, 17)
        Me.RadioButtonBackup.TabIndex = 0
        Me.RadioButtonBackup.Text = "Backup users from"
        Me.RadioButtonBackup.UseVisualStyleBackColor = True
        '
        'RadioButtonRestore
        '
        Me.RadioButtonRestore.AutoSize = True
        Me.RadioButtonRestore.Location = New System.Drawing.Point(175, 19)
        Me.RadioButtonRestore.Name = "RadioButtonRestore"
        Me.RadioButtonRestore.Size = New System.Drawing.Size(115, 17)
        Me.RadioButtonRestore.TabIndex = 1
        Me.RadioButtonRestore.Text = "Restore users from"
        Me.RadioButtonRestore.UseVisualStyleBackColor = True
        '
        'GroupBoxBackupPC
        '
        Me.GroupBoxBackupPC.Controls.Add(Me.ComboBoxPCs)
        Me.GroupBoxBackupPC.Controls.Add(Me.ComboBoxBackedUpPCs)
        Me.GroupBoxBackupPC.Controls.Add(Me.ButtonCheckBackupPCavailability)
        Me.GroupBoxBackupPC.Controls.Add(Me.LabelBackupSet)
        Me.GroupBoxBackupPC.Controls.Add(Me.ComboBoxBackupSet)
        Me.GroupBoxBackupPC.Controls.Add(Me.ButtonListUsers)
        Me.GroupBoxBackupPC.Controls.Add(Me.GroupBoxUsers)
        Me.GroupBoxBackupPC.Enabled = False
        Me.GroupBoxBackupPC.Location = New System.Drawing.Point(332, 80)
        Me.GroupBoxBackupPC.Name = "GroupBoxBackupPC"
        Me.GroupBoxBackupPC.Size = New System.Drawing.Size(340, 232)
        Me.GroupBoxBackupPC.TabIndex = 4
        Me.GroupBoxBackupPC.TabStop = False
        Me.GroupBoxBackupPC.Text = "Select PC to backup from"
        '
        'ComboBoxPCs
        '
        Me.ComboBoxPCs.FormattingEnabled = True
        Me.ComboBoxPCs.Location = New System.Drawing.Point(10, 20)
        Me.ComboBoxPCs.Name = "ComboBoxPCs"
        Me.ComboBoxPCs.Size = New System.Drawing.Size(200, 21)
        Me.ComboBoxPCs.TabIndex = 0
        '
        'ComboBoxBackedUpPCs
        '
        Me.ComboBoxBackedUpPCs.FormattingEnabled = True
        Me.ComboBoxBackedUpPCs.Location = New System.Drawing.Point(10, 20)
        Me.ComboBoxBackedUpPCs.Name = "ComboBoxBackedUpPCs"
        Me.ComboBoxBackedUpPCs.Size = New System.Drawing.Size(200, 21)
        Me.ComboBoxBackedUpPCs.TabIndex = 1
        Me.ComboBoxBackedUpPCs.Visible = False
        '
        'ButtonCheckBackupPCavailability
        '
        Me.ButtonCheckBackupPCavailability.Location = New System.Drawing.Point(216, 19)
        Me.ButtonCheckBackupPCavailability.Name = "ButtonCheckBackupPCavailability"
        Me.ButtonCheckBackupPCavailability.Size = New System.Drawing.Size(114, 23)
        Me.ButtonCheckBackupPCavailability.TabIndex = 2
        Me.ButtonCheckBackupPCavailability.Text = "Check PC"
        Me.ToolTip1.SetToolTip(Me.ButtonCheckBackupPCavailability, "Check that the PC answers a ping")
        Me.ButtonCheckBackupPCavailability.UseVisualStyleBackColor = True
        '
        'LabelBackupSet
        '
        Me.LabelBackupSet.AutoSize = True
        Me.LabelBackupSet.Location = New System.Drawing.Point(8, 51)
        Me.LabelBackupSet.Name = "LabelBackupSet"
        Me.LabelBackupSet.Size = New System.Drawing.Size(64, 13)
        Me.LabelBackupSet.TabIndex = 3
        Me.LabelBackupSet.Text = "Backup date"
        Me.LabelBackupSet.Visible = False
        '
        'ComboBoxBackupSet
        '
        Me.ComboBoxBackupSet.FormattingEnabled = True
        Me.ComboBoxBackupSet.Location = New System.Drawing.Point(80, 47)
        Me.ComboBoxBackupSet.Name = "ComboBoxBackupSet"
        Me.ComboBoxBackupSet.Size = New System.Drawing.Size(130, 21)
        Me.ComboBoxBackupSet.TabIndex = 4
        Me.ComboBoxBackupSet.Text = "Select Backup set"
        Me.ComboBoxBackupSet.Visible = False
        '
        'ButtonListUsers
        '
        Me.ButtonListUsers.Location = New System.Drawing.Point(216, 46)
        Me.ButtonListUsers.Name = "ButtonListUsers"
        Me.ButtonListUsers.Size = New System.Drawing.Size(114, 23)
        Me.ButtonListUsers.TabIndex = 5
        Me.ButtonListUsers.Text = "List users"
        Me.ButtonListUsers.UseVisualStyleBackColor = True
        '
        'GroupBoxUsers
        '
        Me.GroupBoxUsers.Controls.Add(Me.CheckedListBoxUsers)
        Me.GroupBoxUsers.Controls.Add(Me.ButtonSelectedUserDefaults)
        Me.GroupBoxUsers.Location = New System.Drawing.Point(10, 74)
        Me.GroupBoxUsers.Name = "GroupBoxUsers"
        Me.GroupBoxUsers.Size = New System.Drawing.Size(320, 150)
        Me.GroupBoxUsers.TabIndex = 6
        Me.GroupBoxUsers.TabStop = False
        Me.GroupBoxUsers.Text = "Select users"
        '
        'CheckedListBoxUsers
        '
        Me.CheckedListBoxUsers.CheckOnClick = True
        Me.CheckedListBoxUsers.FormattingEnabled = True
        Me.CheckedListBoxUsers.Location = New System.Drawing.Point(6, 19)
        Me.CheckedListBoxUsers.Name = "CheckedListBoxUsers"
        Me.CheckedListBoxUsers.Size = New System.Drawing.Size(308, 94)
        Me.CheckedListBoxUsers.TabIndex = 0
        '
        'ButtonSelectedUserDefaults
        '
        Me.ButtonSelectedUserDefaults.Location = New System.Drawing.Point(6, 119)
        Me.ButtonSelectedUserDefaults.Name = "ButtonSelectedUserDefaults"
        Me.ButtonSelectedUserDefaults.Size = New System.Drawing.Size(170, 23)
        Me.ButtonSelectedUserDefaults.TabIndex = 1
        Me.ButtonSelectedUserDefaults.Text = "Save selection as default"
        Me.ButtonSelectedUserDefaults.UseVisualStyleBackColor = True
        Me.ButtonSelectedUserDefaults.Visible = False
        '
        'GroupboxEncryptedFiles
        '
        Me.GroupboxEncryptedFiles.Controls.Add(Me.ComboBoxEncryptedfiles)
        Me.GroupboxEncryptedFiles.Location = New System.Drawing.Point(332, 460)
        Me.GroupboxEncryptedFiles.Name = "GroupboxEncryptedFiles"
        Me.GroupboxEncryptedFiles.Size = New System.Drawing.Size(150, 48)
        Me.GroupboxEncryptedFiles.TabIndex = 7
        Me.GroupboxEncryptedFiles.TabStop = False
        Me.GroupboxEncryptedFiles.Text = "Encrypted files"
        Me.GroupboxEncryptedFiles.Visible = False
        '
        'ComboBoxEncryptedfiles
        '
        Me.ComboBoxEncryptedfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEncryptedfiles.FormattingEnabled = True
        Me.ComboBoxEncryptedfiles.Items.AddRange(New Object() {"/efs:abort", "/efs:skip", "/efs:decryptcopy", "/efs:copyraw"})
        Me.ComboBoxEncryptedfiles.Location = New System.Drawing.Point(6, 18)
        Me.ComboBoxEncryptedfiles.Name = "ComboBoxEncryptedfiles"
        Me.ComboBoxEncryptedfiles.Size = New System.Drawing.Size(138, 21)
        Me.ComboBoxEncryptedfiles.TabIndex = 0
        '
        'GroupBoxVHDbackup
        '
        Me.GroupBoxVHDbackup.Controls.Add(Me.CheckBoxVHDbackup)
        Me.GroupBoxVHDbackup.Location = New System.Drawing.Point(486, 460)
        Me.GroupBoxVHDbackup.Name = "GroupBoxVHDbackup"
        Me.GroupBoxVHDbackup.Size = New System.Drawing.Size(186, 48)
        Me.GroupBoxVHDbackup.TabIndex = 8
        Me.GroupBoxVHDbackup.TabStop = False
        Me.GroupBoxVHDbackup.Text = "VHD disk backup"
        Me.GroupBoxVHDbackup.Visible = False
        '
        'CheckBoxVHDbackup
        '
        Me.CheckBoxVHDbackup.AutoSize = True
        Me.CheckBoxVHDbackup.Location = New System.Drawing.Point(6, 20)
        Me.CheckBoxVHDbackup.Name = "CheckBoxVHDbackup"
        Me.CheckBoxVHDbackup.Size = New System.Drawing.Size(161, 17)
        Me.CheckBoxVHDbackup.TabIndex = 0
        Me.CheckBoxVHDbackup.Text = "Create full VHD disk backup"
        Me.CheckBoxVHDbackup.UseVisualStyleBackColor = True
        '
        'ButtonStartBackup
        '
        Me.ButtonStartBackup.Enabled = False
        Me.ButtonStartBackup.Location = New System.Drawing.Point(332, 512)
        Me.ButtonStartBackup.Name = "ButtonStartBackup"
        Me.ButtonStartBackup.Size = New System.Drawing.Size(340, 28)
        Me.ButtonStartBackup.TabIndex = 9
        Me.ButtonStartBackup.Text = "Backup selected users"
        Me.ButtonStartBackup.UseVisualStyleBackColor = True
        '
        'GroupBoxMonitor
        '
        Me.GroupBoxMonitor.Controls.Add(Me.LabelBackups)
        Me.GroupBoxMonitor.Controls.Add(Me.LabelCheckRunning)
        Me.GroupBoxMonitor.Controls.Add(Me.ListBoxBackups)
        Me.GroupBoxMonitor.Controls.Add(Me.ListBoxBackupStatus)
        Me.GroupBoxMonitor.Controls.Add(Me.LabelRestores)
        Me.GroupBoxMonitor.Controls.Add(Me.ListBoxRestores)
        Me.GroupBoxMonitor.Controls.Add(Me.ListBoxRestoreStatus)
        Me.GroupBoxMonitor.Controls.Add(Me.ButtonClearFailed)
        Me.GroupBoxMonitor.Controls.Add(Me.ButtonClearSuccess)
        Me.GroupBoxMonitor.Enabled = False
        Me.GroupBoxMonitor.Location = New System.Drawing.Point(682, 30)
        Me.GroupBoxMonitor.Name = "GroupBoxMonitor"
        Me.GroupBoxMonitor.Size = New System.Drawing.Size(390, 400)
        Me.GroupBoxMonitor.TabIndex = 12
        Me.GroupBoxMonitor.TabStop = False
        Me.GroupBoxMonitor.Text = "Monitor"
        '
        'LabelBackups
        '
        Me.LabelBackups.AutoSize = True
        Me.LabelBackups.ForeColor = System.Drawing.Color.Blue
        Me.LabelBackups.Location = New System.Drawing.Point(6, 18)
        Me.LabelBackups.Name = "LabelBackups"
        Me.LabelBackups.Size = New System.Drawing.Size(49, 13)
        Me.LabelBackups.TabIndex = 0
        Me.LabelBackups.Text = "Backups"
        '
        'LabelCheckRunning
        '
        Me.LabelCheckRunning.AutoSize = True
        Me.LabelCheckRunning.Location = New System.Drawing.Point(290, 18)
        Me.LabelCheckRunning.Name = "LabelCheckRunning"
        Me.LabelCheckRunning.Size = New System.Drawing.Size(76, 13)
        Me.LabelCheckRunning.TabIndex = 1
        Me.LabelCheckRunning.Text = "Check running"
        Me.LabelCheckRunning.Visible = False
        '
        'ListBoxBackups
        '
        Me.ListBoxBackups.FormattingEnabled = True
        Me.ListBoxBackups.Location = New System.Drawing.Point(6, 34)
        Me.ListBoxBackups.Name = "ListBoxBackups"
        Me.ListBoxBackups.Size = New System.Drawing.Size(90, 147)
        Me.ListBoxBackups.TabIndex = 2
        '
        'ListBoxBackupStatus
        '
        Me.ListBoxBackupStatus.FormattingEnabled = True
        Me.ListBoxBackupStatus.HorizontalScrollbar = True
        Me.ListBoxBackupStatus.Location = New System.Drawing.Point(100, 34)
        Me.ListBoxBackupStatus.Name = "ListBoxBackupStatus"
        Me.ListBoxBackupStatus.Size = New System.Drawing.Size(284, 147)
        Me.ListBoxBackupStatus.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.ListBoxBackupStatus, "Double-click a line to open its log")
        '
        'LabelRestores
        '
        Me.LabelRestores.AutoSize = True
        Me.LabelRestores.ForeColor = System.Drawing.Color.Blue
        Me.LabelRestores.Location = New System.Drawing.Point(6, 190)
        Me.LabelRestores.Name = "LabelRestores"
        Me.LabelRestores.Size = New System.Drawing.Size(51, 13)
        Me.LabelRestores.TabIndex = 4
        Me.LabelRestores.Text = "Restores"
        '
        'ListBoxRestores
        '
        Me.ListBoxRestores.FormattingEnabled = True
        Me.ListBoxRestores.Location = New System.Drawing.Point(6, 206)
        Me.ListBoxRestores.Name = "ListBoxRestores"
        Me.ListBoxRestores.Size = New System.Drawing.Size(90, 147)
        Me.ListBoxRestores.TabIndex = 5
        '
        'ListBoxRestoreStatus
        '
        Me.ListBoxRestoreStatus.FormattingEnabled = True
        Me.ListBoxRestoreStatus.HorizontalScrollbar = True
        Me.ListBoxRestoreStatus.Location = New System.Drawing.Point(100, 206)
        Me.ListBoxRestoreStatus.Name = "ListBoxRestoreStatus"
        Me.ListBoxRestoreStatus.Size = New System.Drawing.Size(284, 147)
        Me.ListBoxRestoreStatus.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.ListBoxRestoreStatus, "Double-click a line to open its log")
        '
        'ButtonClearFailed
        '
        Me.ButtonClearFailed.Location = New System.Drawing.Point(6, 364)
        Me.ButtonClearFailed.Name = "ButtonClearFailed"
        Me.ButtonClearFailed.Size = New System.Drawing.Size(120, 26)
        Me.ButtonClearFailed.TabIndex = 7
        Me.ButtonClearFailed.Text = "Clear failed"
        Me.ButtonClearFailed.UseVisualStyleBackColor = True
        '
        'ButtonClearSuccess
        '
        Me.ButtonClearSuccess.Location = New System.Drawing.Point(132, 364)
        Me.ButtonClearSuccess.Name = "ButtonClearSuccess"
        Me.ButtonClearSuccess.Size = New System.Drawing.Size(120, 26)
        Me.ButtonClearSuccess.TabIndex = 8
        Me.ButtonClearSuccess.Text = "Clear successful"
        Me.ButtonClearSuccess.UseVisualStyleBackColor = True
        '
        'LabelWhatIsRunning
        '
        Me.LabelWhatIsRunning.AutoSize = True
        Me.LabelWhatIsRunning.Location = New System.Drawing.Point(12, 384)
        Me.LabelWhatIsRunning.Name = "LabelWhatIsRunning"
        Me.LabelWhatIsRunning.Size = New System.Drawing.Size(10, 13)
        Me.LabelWhatIsRunning.TabIndex = 16
        Me.LabelWhatIsRunning.Text = "-"
        Me.LabelWhatIsRunning.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 402)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(310, 12)
        Me.ProgressBar1.TabIndex = 17
        Me.ProgressBar1.Visible = False
        '
        'LabelDegraded
        '
        Me.LabelDegraded.AutoSize = True
        Me.LabelDegraded.ForeColor = System.Drawing.Color.Red
        Me.LabelDegraded.Location = New System.Drawing.Point(12, 424)
        Me.LabelDegraded.Name = "LabelDegraded"
        Me.LabelDegraded.Size = New System.Drawing.Size(125, 13)
        Me.LabelDegraded.TabIndex = 18
        Me.LabelDegraded.Text = "Running in degraded mode"
        Me.LabelDegraded.Visible = False
        '
        'PictureBoxTranxition
        '
        Me.PictureBoxTranxition.Location = New System.Drawing.Point(12, 474)
        Me.PictureBoxTranxition.Name = "PictureBoxTranxition"
        Me.PictureBoxTranxition.Size = New System.Drawing.Size(48, 48)
        Me.PictureBoxTranxition.TabIndex = 19
        Me.PictureBoxTranxition.TabStop = False
        Me.PictureBoxTranxition.Visible = False
        '
        'LabelTranxition
        '
        Me.LabelTranxition.AutoSize = True
        Me.LabelTranxition.Location = New System.Drawing.Point(66, 492)
        Me.LabelTranxition.Name = "LabelTranxition"
        Me.LabelTranxition.Size = New System.Drawing.Size(147, 13)
        Me.LabelTranxition.TabIndex = 20
        Me.LabelTranxition.Text = "Tranxition Migration Manager"
        Me.LabelTranxition.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 530)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.TabIndex = 21
        Me.PictureBox1.TabStop = False
        '
        'LabelCopyright
        '
        Me.LabelCopyright.AutoSize = True
        Me.LabelCopyright.Location = New System.Drawing.Point(66, 548)
        Me.LabelCopyright.Name = "LabelCopyright"
        Me.LabelCopyright.Size = New System.Drawing.Size(14, 13)
        Me.LabelCopyright.TabIndex = 22
        Me.LabelCopyright.Text = "©"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 684)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "USMT command line"
        '
        'TextBoxUSMTCommandLine
        '
        Me.TextBoxUSMTCommandLine.Location = New System.Drawing.Point(12, 700)
        Me.TextBoxUSMTCommandLine.Multiline = True
        Me.TextBoxUSMTCommandLine.Name = "TextBoxUSMTCommandLine"
        Me.TextBoxUSMTCommandLine.ReadOnly = True
        Me.TextBoxUSMTCommandLine.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxUSMTCommandLine.Size = New System.Drawing.Size(1060, 44)
        Me.TextBoxUSMTCommandLine.TabIndex = 14
        '
        'TimerStartup
        '
        Me.TimerStartup.Interval = 100
        '
        'TimerStartup2
        '
        Me.TimerStartup2.Interval = 500
        '
        'TimerWaitForGetUsers
        '
        Me.TimerWaitForGetUsers.Interval = 1000
        '
        'TimerProgress
        '
        Me.TimerProgress.Interval = 1000
        '
        'TimerWaitForStartBackup
        '
        Me.TimerWaitForStartBackup.Interval = 2000
        '
        'TimerWaitForStartRestore
        '
        Me.TimerWaitForStartRestore.Interval = 2000
        '
        'TimerMonitorRunning
        '
        Me.TimerMonitorRunning.Interval = 10000
        '
        'TimerMonitorBlink
        '
        Me.TimerMonitorBlink.Interval = 500
        '
        'BackgroundWorkerGetUsers
        '
        Me.BackgroundWorkerGetUsers.WorkerSupportsCancellation = True
        '
        'BackgroundWorkerStartBackup
        '
        Me.BackgroundWorkerStartBackup.WorkerSupportsCancellation = True
        '
        'BackgroundWorkerRestore
        '
        Me.BackgroundWorkerRestore.WorkerSupportsCancellation = True
        '
        'UPCmain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1084, 666)
        Me.Controls.Add(Me.GroupBoxGroupMigrationDefaults)
        Me.Controls.Add(Me.GroupboxMigrationrestoreXMLfiles)
        Me.Controls.Add(Me.GroupBoxPCtoRestoreTo)
        Me.Controls.Add(Me.GroupConfigurationXmls)
        Me.Controls.Add(Me.GroupMigrationXML)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.GroupBoxRemoteCon)
        Me.Controls.Add(Me.GroupBoxFileLocations)
        Me.Controls.Add(Me.GroupBoxSelectPC)
        Me.Controls.Add(Me.GroupBoxBackupPC)
        Me.Controls.Add(Me.GroupboxEncryptedFiles)
        Me.Controls.Add(Me.GroupBoxVHDbackup)
        Me.Controls.Add(Me.ButtonStartBackup)
        Me.Controls.Add(Me.GroupBoxMonitor)
        Me.Controls.Add(Me.LabelWhatIsRunning)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.LabelDegraded)
        Me.Controls.Add(Me.PictureBoxTranxition)
        Me.Controls.Add(Me.LabelTranxition)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LabelCopyright)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxUSMTCommandLine)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "UPCmain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "User Profile Central"
        Me.GroupBoxGroupMigrationDefaults.ResumeLayout(False)
        Me.GroupBoxGroupMigrationDefaults.PerformLayout()
        Me.GroupMigrationXMLdefault.ResumeLayout(False)
        Me.GroupMigrationXMLdefault.PerformLayout()
        Me.GroupboxEncryptedFilesDefault.ResumeLayout(False)
        Me.GroupboxEncryptedFilesDefault.PerformLayout()
        Me.GroupBoxVHDbackupDefault.ResumeLayout(False)
        Me.GroupBoxVHDbackupDefault.PerformLayout()
        Me.GroupBoxIgnoreNetworkDrives.ResumeLayout(False)
        Me.GroupBoxIgnoreNetworkDrives.PerformLayout()
        Me.GroupBoxContinueOnerrorDefault.ResumeLayout(False)
        Me.GroupBoxContinueOnerrorDefault.PerformLayout()
        Me.GroupEncryption.ResumeLayout(False)
        Me.GroupEncryption.PerformLayout()
        Me.GroupboxMigrationrestoreXMLfiles.ResumeLayout(False)
        Me.GroupboxMigrationrestoreXMLfiles.PerformLayout()
        Me.GroupBoxPCtoRestoreTo.ResumeLayout(False)
        Me.GroupBoxPCtoRestoreTo.PerformLayout()
        Me.GroupboxMD.ResumeLayout(False)
        Me.GroupboxMD.PerformLayout()
        Me.GroupboxCU.ResumeLayout(False)
        Me.GroupboxCU.PerformLayout()
        Me.GroupBoxRestoredLocalUsers.ResumeLayout(False)
        Me.GroupBoxRestoredLocalUsers.PerformLayout()
        Me.GroupConfigurationXmls.ResumeLayout(False)
        Me.GroupConfigurationXmls.PerformLayout()
        Me.GroupMigrationXML.ResumeLayout(False)
        Me.GroupMigrationXML.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBoxRemoteCon.ResumeLayout(False)
        Me.GroupBoxRemoteCon.PerformLayout()
        Me.GroupBoxFileLocations.ResumeLayout(False)
        Me.GroupBoxFileLocations.PerformLayout()
        Me.GroupBoxSelectPC.ResumeLayout(False)
        Me.GroupBoxSelectPC.PerformLayout()
        Me.GroupBoxBackupPC.ResumeLayout(False)
        Me.GroupBoxBackupPC.PerformLayout()
        Me.GroupBoxUsers.ResumeLayout(False)
        Me.GroupBoxUsers.PerformLayout()
        Me.GroupboxEncryptedFiles.ResumeLayout(False)
        Me.GroupboxEncryptedFiles.PerformLayout()
        Me.GroupBoxVHDbackup.ResumeLayout(False)
        Me.GroupBoxVHDbackup.PerformLayout()
        Me.GroupBoxMonitor.ResumeLayout(False)
        Me.GroupBoxMonitor.PerformLayout()
        CType(Me.PictureBoxTranxition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TimerStartup As Timer
    Friend WithEvents GroupBoxRemoteCon As GroupBox
    Friend WithEvents RadioRemoteCred3 As RadioButton
    Friend WithEvents RadioRemoteCred2 As RadioButton
    Friend WithEvents RadioRemoteCred1 As RadioButton
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents TextBoxPassword As TextBox
    Friend WithEvents TextBoxUsername As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBoxFileLocations As GroupBox
    Friend WithEvents LabelUPCStoreFolder As Label
    Friend WithEvents LabelUPCToolsFolder As Label
    Friend WithEvents TextBoxUPCStoreFolder As TextBox
    Friend WithEvents TextboxUPCToolsFolder As TextBox
    Friend WithEvents TimerWaitForGetUsers As Timer
    Friend WithEvents ButtonToolsPathChange As Button
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents GroupBoxSelectPC As GroupBox
    Friend WithEvents RadioButtonRestore As RadioButton
    Friend WithEvents RadioButtonBackup As RadioButton
    Friend WithEvents LabelRemoteAdminINFO As Label
    Friend WithEvents LabelFileLocationINFO As Label
    Friend WithEvents TimerStartup2 As Timer
    Friend WithEvents GroupBoxRestoredLocalUsers As GroupBox
    Friend WithEvents CheckBoxEnableUserAccount As CheckBox
    Friend WithEvents CheckBoxCreateUserAccount As CheckBox
    Friend WithEvents GroupBoxBackupPC As GroupBox
    Friend WithEvents GroupBoxPCtoRestoreTo As GroupBox
    Friend WithEvents ButtonStartRestore As Button
    Friend WithEvents ComboBoxPcToRestoreTo As ComboBox
    Friend WithEvents GroupboxMD As GroupBox
    Friend WithEvents TextBoxMD As TextBox
    Friend WithEvents CheckBoxMD As CheckBox
    Friend WithEvents GroupboxCU As GroupBox
    Friend WithEvents TextBoxCU As TextBox
    Friend WithEvents CheckBoxCU As CheckBox
    Friend WithEvents ComboBoxBackupSet As ComboBox
    Friend WithEvents ButtonStartBackup As Button
    Friend WithEvents ButtonListUsers As Button
    Friend WithEvents ComboBoxPCs As ComboBox
    Friend WithEvents GroupboxEncryptedFiles As GroupBox
    Friend WithEvents ComboBoxEncryptedfiles As ComboBox
    Friend WithEvents GroupBoxUsers As GroupBox
    Friend WithEvents CheckedListBoxUsers As CheckedListBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents EditRemoteCredentialsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditFileLocationSettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditAdvancedUSMTSettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DisableToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnableToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents DisableToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ComboBoxBackedUpPCs As ComboBox
    Friend WithEvents GroupBoxMonitor As GroupBox
    Friend WithEvents ListBoxRestores As ListBox
    Friend WithEvents LabelRestores As Label
    Friend WithEvents LabelBackups As Label
    Friend WithEvents ListBoxBackups As ListBox
    Friend WithEvents TimerMonitorRunning As Timer
    Friend WithEvents ListBoxRestoreStatus As ListBox
    Friend WithEvents ListBoxBackupStatus As ListBox
    Friend WithEvents ButtonClearFailed As Button
    Friend WithEvents ButtonClearSuccess As Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LabelCopyright As Label
    Friend WithEvents LabelBackupSet As Label
    Friend WithEvents CheckBoxMigDocs As CheckBox
    Friend WithEvents CheckBoxConfig As CheckBox
    Friend WithEvents CheckBoxCustom As CheckBox
    Friend WithEvents CheckBoxMigUser As CheckBox
    Friend WithEvents CheckBoxMigApp As CheckBox
    Friend WithEvents ShowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HideToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GroupBoxGroupMigrationDefaults As GroupBox
    Friend WithEvents ButtonUSMTdefaultCancel As Button
    Friend WithEvents ButtonSaveUPCUSMTsettings As Button
    Friend WithEvents ButtonUPCfactoryDefaults As Button
    Friend WithEvents GroupEncryption As GroupBox
    Friend WithEvents TextBoxEncryptPassword As TextBox
    Friend WithEvents CheckBoxEncrypt As CheckBox
    Friend WithEvents GroupBoxVHDbackupDefault As GroupBox
    Friend WithEvents CheckBoxFullVHDdefault As CheckBox
    Friend WithEvents GroupboxEncryptedFilesDefault As GroupBox
    Friend WithEvents ComboBoxEncryptedfilesDefault As ComboBox
    Friend WithEvents GroupMigrationXMLdefault As GroupBox
    Friend WithEvents CheckBoxMigDocsDefault As CheckBox
    Friend WithEvents CheckBoxConfigDefault As CheckBox
    Friend WithEvents CheckBoxCustomDefault As CheckBox
    Friend WithEvents CheckBoxMigUserDefault As CheckBox
    Friend WithEvents CheckBoxMigAppDefault As CheckBox
    Friend WithEvents GroupBoxIgnoreNetworkDrives As GroupBox
    Friend WithEvents CheckBoxIgnoreNetworkDrives As CheckBox
    Friend WithEvents GroupBoxContinueOnerrorDefault As GroupBox
    Friend WithEvents CheckBoxContinueOnErrors As CheckBox
    Friend WithEvents TextBoxUSMTCommandLine As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents BackgroundWorkerGetUsers As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents LabelWhatIsRunning As Label
    Friend WithEvents TimerProgress As Timer
    Friend WithEvents BackgroundWorkerStartBackup As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorkerRestore As System.ComponentModel.BackgroundWorker
    Friend WithEvents USMTCommandlineToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents HideToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ButtonUserProfilePathChange As Button
    Friend WithEvents AtStartupToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoadDomainPCsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DoNOTLoadDomainPCsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CheckedListBoxXMLdefault As CheckedListBox
    Friend WithEvents ButtonReloadXMLfiles As Button
    Friend WithEvents ButtonCheckTargetPC As Button
    Friend WithEvents LabelCheckingTargetPC As Label
    Friend WithEvents GroupboxMigrationrestoreXMLfiles As GroupBox
    Friend WithEvents CheckedListBoxRestoreXML As CheckedListBox
    Friend WithEvents ButtonShowRestoreXMLs As Button
    Friend WithEvents ButtonCloseMigrationRestoreXMLs As Button
    Friend WithEvents LabelDegraded As Label
    Friend WithEvents LogsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BackupLogToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RestoreLogToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ModeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TransToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents USMTToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GroupConfigurationXmls As GroupBox
    Friend WithEvents ComboBoxTranxitionXMLs As ComboBox
    Friend WithEvents PictureBoxTranxition As PictureBox
    Friend WithEvents LabelTranxition As Label
    Friend WithEvents TimerMonitorBlink As Timer
    Friend WithEvents ButtonSelectedUserDefaults As Button
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LabelCheckRunning As Label
    Friend WithEvents TimerWaitForStartBackup As Timer
    Friend WithEvents TimerWaitForStartRestore As Timer
    Friend WithEvents ButtonCheckBackupPCavailability As Button
    Friend WithEvents GroupMigrationXML As GroupBox
    Friend WithEvents CheckedListBoxXML As CheckedListBox
    Friend WithEvents GroupBoxVHDbackup As GroupBox
    Friend WithEvents CheckBoxVHDbackup As CheckBox
    Friend WithEvents ClearCachedBackupHistoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearCachedRestoreHistoryToolStripMenuItem As ToolStripMenuItem
End Class
