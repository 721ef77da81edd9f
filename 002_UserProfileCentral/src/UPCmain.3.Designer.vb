Partial Class UPCmain
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents ComboBoxTransxitionXMLs As ComboBox
    Friend WithEvents PictureBoxTranxition As PictureBox
    Friend WithEvents LabelTranxition As Label
    Friend WithEvents TimerMontorblink As Timer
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
