<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CheckedListBoxBackups = New System.Windows.Forms.CheckedListBox()
        Me.ListBoxLines = New System.Windows.Forms.ListBox()
        Me.ButtonRestoreSettings = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckedListBoxBackups)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(311, 222)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Windows 10 Modern App-settings "
        '
        'CheckedListBoxBackups
        '
        Me.CheckedListBoxBackups.CheckOnClick = True
        Me.CheckedListBoxBackups.FormattingEnabled = True
        Me.CheckedListBoxBackups.Location = New System.Drawing.Point(6, 19)
        Me.CheckedListBoxBackups.Name = "CheckedListBoxBackups"
        Me.CheckedListBoxBackups.Size = New System.Drawing.Size(293, 184)
        Me.CheckedListBoxBackups.TabIndex = 1
        '
        'ListBoxLines
        '
        Me.ListBoxLines.FormattingEnabled = True
        Me.ListBoxLines.Location = New System.Drawing.Point(18, 323)
        Me.ListBoxLines.Name = "ListBoxLines"
        Me.ListBoxLines.Size = New System.Drawing.Size(293, 147)
        Me.ListBoxLines.TabIndex = 2
        '
        'ButtonRestoreSettings
        '
        Me.ButtonRestoreSettings.Location = New System.Drawing.Point(153, 241)
        Me.ButtonRestoreSettings.Name = "ButtonRestoreSettings"
        Me.ButtonRestoreSettings.Size = New System.Drawing.Size(157, 23)
        Me.ButtonRestoreSettings.TabIndex = 3
        Me.ButtonRestoreSettings.Text = "Restore Settings"
        Me.ButtonRestoreSettings.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(335, 281)
        Me.Controls.Add(Me.ButtonRestoreSettings)
        Me.Controls.Add(Me.ListBoxLines)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "USMT Afterburner By Example Author"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Timer1 As Timer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents CheckedListBoxBackups As CheckedListBox
    Friend WithEvents ListBoxLines As ListBox
    Friend WithEvents ButtonRestoreSettings As Button
End Class
