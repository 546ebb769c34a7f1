' Runs and watches a dedicated server process from a Windows Forms window. On load, folder paths
' and option flags come from application settings into private fields and check boxes, and the
' server may start automatically. StartServer builds the executable path and command line from
' those fields. The Exited handler either starts the server again or resets the buttons. The
' ServerRunning flag is shared by start, stop, exit and restart to track whether a process was
' launched, and exiting kills the process, saves the fields back to settings and ends the
' application.
Option Explicit On

Public Class frmMain
    ''' <summary>
    ''' An empty value means no folder holding Bin32\CrysisWarsDedicatedServer.exe was found or
    ''' accepted, and StartServer joins it directly into the executable path and working directory.
    ''' </summary>
    Private WarsFolder As String = ""
    Private RootFolder As String = ""
    Private AutoStart As Boolean = False
    Private Restart As Boolean = True
    Private Falcon As Boolean = True
    Private Use64Bit As Boolean = False
    ''' <summary>
    ''' Set before the process is started and cleared on a failed start, a stop, or an exit without
    ''' restart, so cmdStart_Click does not launch a second process.
    ''' </summary>
    Private ServerRunning As Boolean = False
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A failing read, such as a missing key or a bad cast, skips the remaining reads, so those
        ' fields keep their declared defaults.
        Try
            WarsFolder = My.Settings.Item("WarsFolder")
            RootFolder = My.Settings.Item("RootFolder")
            AutoStart = My.Settings.Item("AutoStart")
            Restart = My.Settings.Item("Restart")
            Falcon = My.Settings.Item("Falcon")
            Use64Bit = My.Settings.Item("Use64Bit")
        Catch ex As Exception

        End Try
        ' The parent of the startup folder is checked first and the startup folder second, so if
        ' both hold the executable, the startup folder wins.
        If WarsFolder.Length = 0 Then
            Dim upperdir As String = System.IO.Directory.GetParent(Application.StartupPath).FullName
            If My.Computer.FileSystem.FileExists(upperdir & "\Bin32\CrysisWarsDedicatedServer.exe") Then WarsFolder = upperdir
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\Bin32\CrysisWarsDedicatedServer.exe") Then WarsFolder = Application.StartupPath
        End If
        If RootFolder.Length = 0 Then RootFolder = Application.StartupPath
        txtWarsFolder.Text = WarsFolder
        txtRootFolder.Text = RootFolder
        ' Setting Checked raises the CheckedChanged handlers, which write the same values back
        ' into the fields.
        chkAutoStart.Checked = AutoStart
        chkRestart.Checked = Restart
        chkFalcon.Checked = Falcon
        chk64Bit.Checked = Use64Bit
        ' StartServer sets the buttons back only when the server fails to start, so they are set here
        ' as cmdStart_Click does.
        If AutoStart = True Then
            cmdStart.Enabled = False
            cmdStop.Enabled = True
            Log("Autostarting server")
            StartServer()
        End If
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        cmdStart.Enabled = False
        cmdStop.Enabled = True
        If Not ServerRunning Then
            Log("Starting server")
            StartServer()
        End If
    End Sub
    Private Sub StartServer()
        ServerRunning = True
        Dim binfolder As String
        ' Reads the check box rather than Use64Bit, but chk64Bit_CheckedChanged keeps the two
        ' equal.
        If chk64Bit.Checked = True Then
            binfolder = "Bin64"
        Else
            binfolder = "Bin32"
        End If
        ServerProcess.StartInfo.FileName = WarsFolder & "\" & binfolder & "\CrysisWarsDedicatedServer.exe"
        ServerProcess.StartInfo.WorkingDirectory = WarsFolder
        Dim falcontext As String
        If Falcon = True Then falcontext = " -mod FalconServer" Else falcontext = ""
        ' For example, RootFolder D:\Srv with Falcon set gives: -root "D:\Srv" -mod FalconServer
        ' +exec "server.cfg".
        ServerProcess.StartInfo.Arguments = " -root """ & RootFolder & """" & falcontext & " +exec ""server.cfg"""
        Try
            ServerProcess.Start()
        Catch ex As Exception
            ' No server was started (no server under the folder): show it and set the buttons back.
            Log("Server failed to start: " & ex.Message)
            ServerRunning = False
            cmdStart.Enabled = True
            cmdStop.Enabled = False
            Exit Sub
        End Try
        ' Events are enabled only after a successful start, so ServerProcess_Exited runs only for
        ' a process that actually launched.
        ServerProcess.EnableRaisingEvents = True
    End Sub
    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        cmdStop.Enabled = False
        cmdStart.Enabled = True
        If ServerRunning Then
            Log("Stopping server")
            ' Events are turned off before Kill so the deliberate stop is not handled as a crash
            ' and restarted, and any Kill exception, such as the process having already exited, is
            ' ignored.
            ServerProcess.EnableRaisingEvents = False
            Try
                ServerProcess.Kill()
            Catch ex As Exception

            End Try
            ServerRunning = False
        End If
    End Sub
    Private Sub txtWarsFolder_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtWarsFolder.MouseDoubleClick
        ' The dialog always opens at the application folder, not at the current path.
        FolderBrowser.SelectedPath = Application.StartupPath
        If FolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtWarsFolder.Text = FolderBrowser.SelectedPath
            WarsFolderPathChanged()
        End If
    End Sub
    Private Sub WarsFolderPathChanged()
        ' Only the 32-bit executable is checked, and on failure the text box keeps the rejected
        ' path while WarsFolder becomes empty.
        If My.Computer.FileSystem.FileExists(txtWarsFolder.Text & "\Bin32\CrysisWarsDedicatedServer.exe") Then
            WarsFolder = txtWarsFolder.Text
        Else
            MsgBox("Invalid folder selected. Please select the Crysis Wars Server root folder (eg. C:\Program Files\Electronic Arts\Crytek\Crysis Wars)")
            WarsFolder = ""
        End If
    End Sub
    Private Sub RootFolderPathChanged()
        RootFolder = txtRootFolder.Text
    End Sub
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        If ServerRunning Then
            ServerProcess.EnableRaisingEvents = False
            Try
                ServerProcess.Kill()
            Catch ex As Exception

            End Try
        End If
        ' The fields are saved rather than the text boxes, so a rejected Wars path is stored as
        ' empty, and End then terminates the application at once.
        My.Settings.Item("WarsFolder") = WarsFolder
        My.Settings.Item("RootFolder") = RootFolder
        My.Settings.Item("AutoStart") = AutoStart
        My.Settings.Item("Restart") = Restart
        My.Settings.Item("Falcon") = Falcon
        My.Settings.Item("Use64Bit") = Use64Bit
        My.Settings.Save()
        Log("Exiting")
        End
    End Sub

    Private Sub chkFalcon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFalcon.CheckedChanged
        Falcon = chkFalcon.Checked
    End Sub

    Private Sub chkAutoStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoStart.CheckedChanged
        AutoStart = chkAutoStart.Checked
    End Sub

    Private Sub chkRestart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRestart.CheckedChanged
        Restart = chkRestart.Checked
    End Sub

    Private Sub chk64Bit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk64Bit.CheckedChanged
        Use64Bit = chk64Bit.Checked
    End Sub

    ''' <summary>
    ''' Runs for any exit while events are enabled, including the server closing on its own, and
    ''' restarting through StartServer sets ServerRunning again.
    ''' </summary>
    Private Sub ServerProcess_Exited(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServerProcess.Exited
        Log("Server crashed")
        If Restart Then
            Log("Restarting server")
            StartServer()
        Else
            ServerRunning = False
            cmdStart.Enabled = True
            cmdStop.Enabled = False
        End If
    End Sub
    Public Sub Log(ByVal LogText As String)
        ' The oldest entry is removed only once the count passes 60, so the list holds at most 61
        ' lines: at 61 one is removed and one is added.
        If lstLog.Items.Count > 60 Then lstLog.Items.RemoveAt(0)
        lstLog.Items.Add("[" & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "] " & LogText)
        ' Selecting and then deselecting the newest line scrolls it into view without leaving a
        ' selection.
        lstLog.SetSelected(lstLog.Items.Count - 1, True)
        lstLog.SetSelected(lstLog.Items.Count - 1, False)
    End Sub

    Private Sub txtRootFolder_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtRootFolder.MouseDoubleClick
        FolderBrowser.SelectedPath = Application.StartupPath
        If FolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtRootFolder.Text = FolderBrowser.SelectedPath
            RootFolderPathChanged()
        End If
    End Sub
End Class
