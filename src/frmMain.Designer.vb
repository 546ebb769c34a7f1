<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.txtWarsFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.chkAutoStart = New System.Windows.Forms.CheckBox()
        Me.chkFalcon = New System.Windows.Forms.CheckBox()
        Me.chkRestart = New System.Windows.Forms.CheckBox()
        Me.ServerProcess = New System.Diagnostics.Process()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtRootFolder = New System.Windows.Forms.TextBox()
        Me.chk64Bit = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(136, 95)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(90, 23)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "Start Server"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'cmdStop
        '
        Me.cmdStop.Enabled = False
        Me.cmdStop.Location = New System.Drawing.Point(232, 95)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(90, 23)
        Me.cmdStop.TabIndex = 1
        Me.cmdStop.Text = "Stop Server"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'txtWarsFolder
        '
        Me.txtWarsFolder.Location = New System.Drawing.Point(112, 12)
        Me.txtWarsFolder.Name = "txtWarsFolder"
        Me.txtWarsFolder.ReadOnly = True
        Me.txtWarsFolder.Size = New System.Drawing.Size(291, 20)
        Me.txtWarsFolder.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Crysis Wars Folder"
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(328, 95)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(75, 23)
        Me.cmdExit.TabIndex = 6
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'chkAutoStart
        '
        Me.chkAutoStart.AutoSize = True
        Me.chkAutoStart.Location = New System.Drawing.Point(38, 72)
        Me.chkAutoStart.Name = "chkAutoStart"
        Me.chkAutoStart.Size = New System.Drawing.Size(73, 17)
        Me.chkAutoStart.TabIndex = 7
        Me.chkAutoStart.Text = "Auto Start"
        Me.chkAutoStart.UseVisualStyleBackColor = True
        '
        'chkFalcon
        '
        Me.chkFalcon.AutoSize = True
        Me.chkFalcon.Checked = True
        Me.chkFalcon.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFalcon.Location = New System.Drawing.Point(117, 72)
        Me.chkFalcon.Name = "chkFalcon"
        Me.chkFalcon.Size = New System.Drawing.Size(94, 17)
        Me.chkFalcon.TabIndex = 8
        Me.chkFalcon.Text = "Enable Falcon"
        Me.chkFalcon.UseVisualStyleBackColor = True
        '
        'chkRestart
        '
        Me.chkRestart.AutoSize = True
        Me.chkRestart.Checked = True
        Me.chkRestart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRestart.Location = New System.Drawing.Point(223, 72)
        Me.chkRestart.Name = "chkRestart"
        Me.chkRestart.Size = New System.Drawing.Size(159, 17)
        Me.chkRestart.TabIndex = 9
        Me.chkRestart.Text = "Restart Server Automatically"
        Me.chkRestart.UseVisualStyleBackColor = True
        '
        'ServerProcess
        '
        Me.ServerProcess.StartInfo.Domain = ""
        Me.ServerProcess.StartInfo.LoadUserProfile = False
        Me.ServerProcess.StartInfo.Password = Nothing
        Me.ServerProcess.StartInfo.StandardErrorEncoding = Nothing
        Me.ServerProcess.StartInfo.StandardOutputEncoding = Nothing
        Me.ServerProcess.StartInfo.UserName = ""
        Me.ServerProcess.SynchronizingObject = Me
        '
        'lstLog
        '
        Me.lstLog.FormattingEnabled = True
        Me.lstLog.Location = New System.Drawing.Point(12, 124)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(391, 95)
        Me.lstLog.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Root folder"
        '
        'txtRootFolder
        '
        Me.txtRootFolder.Location = New System.Drawing.Point(77, 38)
        Me.txtRootFolder.Name = "txtRootFolder"
        Me.txtRootFolder.ReadOnly = True
        Me.txtRootFolder.Size = New System.Drawing.Size(326, 20)
        Me.txtRootFolder.TabIndex = 11
        '
        'chk64Bit
        '
        Me.chk64Bit.AutoSize = True
        Me.chk64Bit.Location = New System.Drawing.Point(38, 95)
        Me.chk64Bit.Name = "chk64Bit"
        Me.chk64Bit.Size = New System.Drawing.Size(52, 17)
        Me.chk64Bit.TabIndex = 13
        Me.chk64Bit.Text = "64-bit"
        Me.chk64Bit.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 231)
        Me.Controls.Add(Me.chk64Bit)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtRootFolder)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.chkRestart)
        Me.Controls.Add(Me.chkFalcon)
        Me.Controls.Add(Me.chkAutoStart)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtWarsFolder)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdStart)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = My.Resources.Resources.Crysis_Wars
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Crysis Wars Server Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents txtWarsFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents chkAutoStart As System.Windows.Forms.CheckBox
    Friend WithEvents chkFalcon As System.Windows.Forms.CheckBox
    Friend WithEvents chkRestart As System.Windows.Forms.CheckBox
    Friend WithEvents ServerProcess As System.Diagnostics.Process
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents FolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtRootFolder As System.Windows.Forms.TextBox
    Friend WithEvents chk64Bit As System.Windows.Forms.CheckBox

End Class
