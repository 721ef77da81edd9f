Partial Class UPCmain
    Inherits System.Windows.Forms.Form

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
End Class
