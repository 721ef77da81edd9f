<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FirstRun
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FirstRun))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.TimerInstall = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBoxUPCtoolsFfolder = New System.Windows.Forms.GroupBox()
        Me.LabelActText = New System.Windows.Forms.Label()
        Me.LabelInstallStatus = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LabelExpirationDate = New System.Windows.Forms.Label()
        Me.TextBoxSerial = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxToolsPath = New System.Windows.Forms.TextBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonInstall = New System.Windows.Forms.Button()
        Me.LabelFirstUseInfo = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBoxUPCtoolsFfolder.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "HELLO!! Setting things up for you.."
        '
        'TimerInstall
        '
        Me.TimerInstall.Interval = 1000
        '
        'GroupBoxUPCtoolsFfolder
        '
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.LabelActText)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.LabelInstallStatus)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.Button1)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.LabelExpirationDate)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.TextBoxSerial)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.Label4)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.LinkLabel1)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.Label2)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.TextBoxToolsPath)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.ProgressBar1)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.ButtonCancel)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.ButtonInstall)
        Me.GroupBoxUPCtoolsFfolder.Controls.Add(Me.LabelFirstUseInfo)
        Me.GroupBoxUPCtoolsFfolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxUPCtoolsFfolder.Location = New System.Drawing.Point(12, 61)
        Me.GroupBoxUPCtoolsFfolder.Name = "GroupBoxUPCtoolsFfolder"
        Me.GroupBoxUPCtoolsFfolder.Size = New System.Drawing.Size(317, 339)
        Me.GroupBoxUPCtoolsFfolder.TabIndex = 11
        Me.GroupBoxUPCtoolsFfolder.TabStop = False
        Me.GroupBoxUPCtoolsFfolder.Text = "Settings"
        '
        'LabelActText
        '
        Me.LabelActText.AutoSize = True
        Me.LabelActText.ForeColor = System.Drawing.SystemColors.Highlight
        Me.LabelActText.Location = New System.Drawing.Point(7, 21)
        Me.LabelActText.Name = "LabelActText"
        Me.LabelActText.Size = New System.Drawing.Size(296, 15)
        Me.LabelActText.TabIndex = 26
        Me.LabelActText.Text = "Activation Serial will be sent within hours of purchase "
        '
        'LabelInstallStatus
        '
        Me.LabelInstallStatus.AutoSize = True
        Me.LabelInstallStatus.Location = New System.Drawing.Point(11, 267)
        Me.LabelInstallStatus.Name = "LabelInstallStatus"
        Me.LabelInstallStatus.Size = New System.Drawing.Size(11, 15)
        Me.LabelInstallStatus.TabIndex = 25
        Me.LabelInstallStatus.Text = "-"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(201, 61)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Check serial"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'LabelExpirationDate
        '
        Me.LabelExpirationDate.AutoSize = True
        Me.LabelExpirationDate.Location = New System.Drawing.Point(59, 102)
        Me.LabelExpirationDate.Name = "LabelExpirationDate"
        Me.LabelExpirationDate.Size = New System.Drawing.Size(11, 15)
        Me.LabelExpirationDate.TabIndex = 24
        Me.LabelExpirationDate.Text = "-"
        '
        'TextBoxSerial
        '
        Me.TextBoxSerial.Location = New System.Drawing.Point(10, 63)
        Me.TextBoxSerial.Name = "TextBoxSerial"
        Me.TextBoxSerial.Size = New System.Drawing.Size(124, 21)
        Me.TextBoxSerial.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 44)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(125, 15)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Enter Activation Serial"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(6, 180)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(268, 15)
        Me.LinkLabel1.TabIndex = 18
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "©Sysinternals and ©MS EULA - Click to accept..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 202)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 15)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "UPC Tools folder path"
        '
        'TextBoxToolsPath
        '
        Me.TextBoxToolsPath.Location = New System.Drawing.Point(9, 220)
        Me.TextBoxToolsPath.Name = "TextBoxToolsPath"
        Me.TextBoxToolsPath.ReadOnly = True
        Me.TextBoxToolsPath.Size = New System.Drawing.Size(285, 21)
        Me.TextBoxToolsPath.TabIndex = 15
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(10, 286)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(284, 10)
        Me.ProgressBar1.TabIndex = 14
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(139, 302)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 13
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonInstall
        '
        Me.ButtonInstall.Enabled = False
        Me.ButtonInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonInstall.Location = New System.Drawing.Point(220, 302)
        Me.ButtonInstall.Name = "ButtonInstall"
        Me.ButtonInstall.Size = New System.Drawing.Size(75, 23)
        Me.ButtonInstall.TabIndex = 3
        Me.ButtonInstall.Text = "Install"
        Me.ButtonInstall.UseVisualStyleBackColor = True
        '
        'LabelFirstUseInfo
        '
        Me.LabelFirstUseInfo.AutoSize = True
        Me.LabelFirstUseInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFirstUseInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LabelFirstUseInfo.Location = New System.Drawing.Point(6, 148)
        Me.LabelFirstUseInfo.Name = "LabelFirstUseInfo"
        Me.LabelFirstUseInfo.Size = New System.Drawing.Size(287, 30)
        Me.LabelFirstUseInfo.TabIndex = 9
        Me.LabelFirstUseInfo.Text = "To use UPC You need several UPC and ©MS tools. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "UPC will install the tools to the UPC Tools folder."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(282, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(47, 48)
        Me.PictureBox1.TabIndex = 18
        Me.PictureBox1.TabStop = False
        '
        'FirstRun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(341, 412)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBoxUPCtoolsFfolder)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FirstRun"
        Me.Text = "User Profile Central Management Center First Run"
        Me.TopMost = True
        Me.GroupBoxUPCtoolsFfolder.ResumeLayout(False)
        Me.GroupBoxUPCtoolsFfolder.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents TimerInstall As Timer
    Friend WithEvents GroupBoxUPCtoolsFfolder As GroupBox
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBoxToolsPath As TextBox
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents ButtonInstall As Button
    Friend WithEvents LabelFirstUseInfo As Label
    Friend WithEvents TextBoxSerial As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents LabelExpirationDate As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents LabelInstallStatus As Label
    Friend WithEvents LabelActText As Label
    Friend WithEvents PictureBox1 As PictureBox
End Class
