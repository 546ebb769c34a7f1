' Drives the real frmMain under the virtual display. This folder is the game folder: the build copies
' the stand-in server from stubs/ into its Bin32 and Bin64, and the stand-in logs each start to server.log.
Public Class FrmMainTests
    Implements IDisposable

    Private ReadOnly GameFolder As String = Path.GetDirectoryName(New Uri(GetType(FrmMainTests).Assembly.CodeBase).LocalPath)
    Private ReadOnly ServerLog As String = Path.Combine(GameFolder, "server.log")
    Private ReadOnly Settings As Global.Crysis_Wars_Server_Manager.My.MySettings = Global.Crysis_Wars_Server_Manager.My.MySettings.Default
    Private Form As Global.Crysis_Wars_Server_Manager.frmMain

    Public Sub New()
        File.Delete(ServerLog)
        Settings.WarsFolder = GameFolder
        Settings.RootFolder = "/srv/root"
        Settings.AutoStart = False
        Settings.Restart = True
        Settings.Falcon = True
        Settings.Use64Bit = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form Is Nothing Then Return
        Form.ServerProcess.EnableRaisingEvents = False
        Try
            Form.ServerProcess.Kill()
        Catch ex As Exception
        End Try
        Form.Dispose()
    End Sub

    Private Sub Open()
        Form = New Global.Crysis_Wars_Server_Manager.frmMain()
        Form.Show()
    End Sub

    Private Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As DateTime = DateTime.Now.AddSeconds(15)
        Do Until condition() OrElse DateTime.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(condition())
    End Sub

    ' Waits until the stand-in has logged this many starts, and returns its lines.
    Private Function ServerLines(ByVal count As Integer) As String()
        Dim lines As String() = {}
        WaitFor(Function()
                    If File.Exists(ServerLog) Then lines = File.ReadAllLines(ServerLog)
                    Return lines.Length >= count
                End Function)
        Return lines
    End Function

    Private Function Started(ByVal bin As String, ByVal arguments As String) As String
        Return GameFolder & "\" & bin & "\CrysisWarsDedicatedServer.exe " & arguments
    End Function

    Private Function LogText() As String
        Return String.Join(vbLf, Form.lstLog.Items.Cast(Of String)())
    End Function

    Private Function Member(ByVal name As String) As Reflection.MemberInfo
        Return GetType(Global.Crysis_Wars_Server_Manager.frmMain).GetMember(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)(0)
    End Function

    <Fact>
    Public Sub LoadShowsSavedSettings()
        Settings.Restart = False
        Settings.Falcon = False
        Settings.Use64Bit = True
        Open()
        Assert.Equal(GameFolder, Form.txtWarsFolder.Text)
        Assert.Equal("/srv/root", Form.txtRootFolder.Text)
        Assert.Equal({False, False, False, True}, {Form.chkAutoStart.Checked, Form.chkRestart.Checked, Form.chkFalcon.Checked, Form.chk64Bit.Checked})
        Assert.True(Form.cmdStart.Enabled)
        Assert.Equal(0, Form.lstLog.Items.Count)
    End Sub

    <Fact>
    Public Sub AutoStartStartsServerOnLoad()
        Settings.AutoStart = True
        Open()
        Assert.EndsWith("Autostarting server", LogText())
        Assert.False(Form.cmdStart.Enabled)
        Assert.True(Form.cmdStop.Enabled)
        Assert.Equal(Started("Bin32", "-root /srv/root -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
    End Sub

    <Fact>
    Public Sub StartServerUsesBitnessAndFalcon()
        Open()
        Form.cmdStart.PerformClick()
        Assert.Equal(Started("Bin32", "-root /srv/root -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
        Form.cmdStop.PerformClick()
        Form.chk64Bit.Checked = True
        Form.chkFalcon.Checked = False
        Form.cmdStart.PerformClick()
        Assert.Equal(Started("Bin64", "-root /srv/root +exec server.cfg"), ServerLines(2)(1))
        Assert.Contains("Starting server", LogText())
    End Sub

    <Fact>
    Public Sub StopServerEndsItForGood()
        Open()
        Form.cmdStart.PerformClick()
        ServerLines(1)
        Dim server As Integer = Form.ServerProcess.Id
        Form.cmdStop.PerformClick()
        WaitFor(Function() Not Directory.Exists("/proc/" & server))
        Threading.Thread.Sleep(500)
        Application.DoEvents()
        Assert.EndsWith("Stopping server", LogText())
        Assert.Single(ServerLines(1))
        Assert.True(Form.cmdStart.Enabled)
        Assert.False(Form.cmdStop.Enabled)
    End Sub

    <Fact>
    Public Sub CrashRestartsServerOnlyWhenRestartChecked()
        Open()
        Form.cmdStart.PerformClick()
        ServerLines(1)
        Process.GetProcessById(Form.ServerProcess.Id).Kill()
        ServerLines(2)
        Assert.Contains("Server crashed" & vbLf & "[", LogText())
        Assert.Contains("Restarting server", LogText())
        Form.chkRestart.Checked = False
        Process.GetProcessById(Form.ServerProcess.Id).Kill()
        WaitFor(Function() Form.cmdStart.Enabled)
        Assert.EndsWith("Server crashed", LogText())
        Assert.False(Form.cmdStop.Enabled)
        Assert.Equal(2, ServerLines(2).Length)
    End Sub

    <Fact>
    Public Sub GameFolderMustHoldTheServer()
        Open()
        Dim changed As Reflection.MethodInfo = Member("FolderPathChanged")
        Dim warsFolder As Reflection.FieldInfo = Member("WarsFolder")
        Dim refused As Boolean = False
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).ToList()
                                            refused = True
                                            dialog.Close()
                                        Next
                                    End Sub
            closer.Start()
            Form.txtWarsFolder.Text = Path.GetTempPath()
            changed.Invoke(Form, Nothing)
        End Using
        Assert.True(refused)
        Assert.Equal("", warsFolder.GetValue(Form))
        Form.txtWarsFolder.Text = GameFolder
        changed.Invoke(Form, Nothing)
        Assert.Equal(GameFolder, warsFolder.GetValue(Form))
    End Sub

    <Fact>
    Public Sub RootFolderIsPassedToServer()
        Open()
        Form.txtRootFolder.Text = "/srv/other root"
        CType(Member("FolderPathChanged2"), Reflection.MethodInfo).Invoke(Form, Nothing)
        Form.cmdStart.PerformClick()
        Assert.Equal(Started("Bin32", "-root /srv/other root -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
    End Sub

    <Fact>
    Public Sub LogStampsLinesAndKeepsTheNewest61()
        Open()
        For i As Integer = 1 To 70
            Form.Log("line " & i)
        Next
        Assert.Equal(61, Form.lstLog.Items.Count)
        Assert.EndsWith("] line 10", Form.lstLog.Items(0))
        Assert.Matches("^\[\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\] line 70$", Form.lstLog.Items(60))
    End Sub

    ' The whole program in its own process, as a user runs it from the game folder: it finds the game
    ' folder there, a server stopped and started again is the only one running, and Exit, which ends
    ' the process, kills it and saves the settings.
    <Fact>
    Public Sub ProgramFindsGameFolderAndExitSavesSettings()
        Dim home As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(GameFolder, "CrysisWarsServerManager.exe") & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("HOME") = home
        Using manager As Process = Process.Start(info)
            Try
                Click("Start Server")
                Assert.Equal(Started("Bin32", "-root " & GameFolder & " -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
                Click("Stop Server")
                Click("Start Server")
                ServerLines(2)
                ' Time for a wrong restart to show as a third line.
                Threading.Thread.Sleep(1000)
                Click("64-bit")
                Click("Exit")
                Assert.True(manager.WaitForExit(15000))
                Assert.Equal(2, ServerLines(2).Length)
                WaitFor(Function() Run("pgrep", "-f """ & GameFolder & ".Bin""").Length = 0)
            Finally
                If Not manager.HasExited Then manager.Kill()
            End Try
        End Using
        Dim saved As XDocument = XDocument.Load(Directory.GetFiles(home, "user.config", SearchOption.AllDirectories).Single())
        Dim values As Dictionary(Of String, String) = saved...<setting>.ToDictionary(Function(s) s.@name, Function(s) s.<value>.Value)
        Assert.Equal(GameFolder, values("WarsFolder"))
        Assert.Equal(GameFolder, values("RootFolder"))
        Assert.Equal({"False", "True", "True", "True"}, {values("AutoStart"), values("Restart"), values("Falcon"), values("Use64Bit")})
    End Sub

    Private Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using child As Process = Process.Start(info)
            Dim output As String = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Return output
        End Using
    End Function

    ' Under Mono each control is an X window named by its text; xdotool clicks it.
    Private Sub Click(ByVal text As String)
        Dim window As String = ""
        WaitFor(Function()
                    window = Run("xdotool", "search --onlyvisible --name ""^" & text & "$""").Trim()
                    Return window <> ""
                End Function)
        Run("xdotool", "mousemove --window " & window.Split()(0) & " 5 5 click 1")
    End Sub
End Class
