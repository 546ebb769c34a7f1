' Drives the real frmMain under the virtual display. This folder is the game folder: the build copies
' the stand-in server from stubs/ into its Bin32 and Bin64, and the stand-in logs each start to server.log.
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' CodeBase is a URI, so LocalPath turns it into a file path; the folder of the test assembly
    ''' serves as the game folder, holding Bin32, Bin64 and server.log.
    ''' </summary>
    Private ReadOnly GameFolder As String = Path.GetDirectoryName(New Uri(GetType(FrmMainTests).Assembly.CodeBase).LocalPath)
    Private ReadOnly ServerLog As String = Path.Combine(GameFolder, "server.log")
    ''' <summary>
    ''' Default is one shared settings object. The constructor writes to it before each test, and
    ''' Open must come after any change a test makes, because the tests expect the form to show
    ''' these values as soon as it loads.
    ''' </summary>
    Private ReadOnly Settings As Global.Crysis_Wars_Server_Manager.My.MySettings = Global.Crysis_Wars_Server_Manager.My.MySettings.Default
    Private Window As Global.Crysis_Wars_Server_Manager.frmMain

    Public Sub New()
        ' Deleting the log makes each test count server starts from zero, so ServerLines(1) means
        ' the first start in this test.
        File.Delete(ServerLog)
        Settings.WarsFolder = GameFolder
        Settings.RootFolder = "/srv/root"
        Settings.AutoStart = False
        Settings.Restart = True
        ' The expected command lines in the tests rely on these two defaults: Falcon True adds
        ' "-mod FalconServer", and Use64Bit False picks Bin32.
        Settings.Falcon = True
        Settings.Use64Bit = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Tests that never call Open have no window and no server to clean up.
        If Window Is Nothing Then Return
        ' Events are turned off before the kill, so the form never sees this kill as an exit. With
        ' Restart set, an exit would start a fresh server after the test ends.
        Window.ServerProcess.EnableRaisingEvents = False
        Try
            ' Kill throws when the process never started or has already ended; the test doesn't
            ' care which, so the error is ignored.
            Window.ServerProcess.Kill()
        Catch ex As Exception
        End Try
        Window.Dispose()
    End Sub

    Private Sub Open()
        Window = New Global.Crysis_Wars_Server_Manager.frmMain()
        Window.Show()
    End Sub

    Private Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As DateTime = DateTime.Now.AddSeconds(15)
        Do Until condition() OrElse DateTime.Now > deadline
            ' The form's handlers run on this thread, so the message loop is pumped between
            ' checks; otherwise its work would never run while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' After 15 seconds the condition is checked once more, so a timeout fails the test instead
        ' of returning quietly.
        Assert.True(condition())
    End Sub

    ' Waits until the stand-in has logged this many starts, and returns its lines.
    Private Function ServerLines(ByVal count As Integer) As String()
        ' The array starts empty, so a log that hasn't been written yet counts as zero lines.
        Dim lines As String() = {}
        WaitFor(Function()
                    If File.Exists(ServerLog) Then lines = File.ReadAllLines(ServerLog)
                    Return lines.Length >= count
                End Function)
        Return lines
    End Function

    Private Function Started(ByVal bin As String, ByVal arguments As String) As String
        ' Builds the line the server writes for one start, for example
        ' GameFolder\Bin64\CrysisWarsDedicatedServer.exe -root /srv/root +exec server.cfg.
        Return GameFolder & "\" & bin & "\CrysisWarsDedicatedServer.exe " & arguments
    End Function

    Private Function LogText() As String
        ' The log items are joined with LF so a test can check that two entries are next to each
        ' other.
        Return String.Join(vbLf, Window.lstLog.Items.Cast(Of String)())
    End Function

    Private Function Member(ByVal name As String) As Reflection.MemberInfo
        ' Looks up a private member of frmMain by name. Index 0 takes the first match and throws
        ' when the name doesn't exist.
        Return GetType(Global.Crysis_Wars_Server_Manager.frmMain).GetMember(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)(0)
    End Function

    <Fact>
    Public Sub LoadShowsSavedSettings()
        Settings.Restart = False
        Settings.Falcon = False
        Settings.Use64Bit = True
        Open()
        Assert.Equal(GameFolder, Window.txtWarsFolder.Text)
        Assert.Equal("/srv/root", Window.txtRootFolder.Text)
        ' The order is AutoStart, Restart, Falcon, 64-bit. The last three are set against the
        ' constructor's defaults, so each box must come from the saved settings.
        Assert.Equal({False, False, False, True}, {Window.chkAutoStart.Checked, Window.chkRestart.Checked, Window.chkFalcon.Checked, Window.chk64Bit.Checked})
        Assert.True(Window.cmdStart.Enabled)
        Assert.Equal(0, Window.lstLog.Items.Count)
    End Sub

    <Fact>
    Public Sub AutoStartStartsServerOnLoad()
        Settings.AutoStart = True
        Open()
        ' The server must be running straight after Open, with no click.
        Assert.EndsWith("Autostarting server", LogText())
        Assert.False(Window.cmdStart.Enabled)
        Assert.True(Window.cmdStop.Enabled)
        Assert.Equal(Started("Bin32", "-root /srv/root -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
    End Sub

    <Fact>
    Public Sub StartServerUsesBitnessAndFalcon()
        Open()
        Window.cmdStart.PerformClick()
        Assert.Equal(Started("Bin32", "-root /srv/root -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
        Window.cmdStop.PerformClick()
        Window.chk64Bit.Checked = True
        Window.chkFalcon.Checked = False
        Window.cmdStart.PerformClick()
        ' ServerLines(2)(1) is the second start, which must use Bin64 and leave out -mod
        ' FalconServer.
        Assert.Equal(Started("Bin64", "-root /srv/root +exec server.cfg"), ServerLines(2)(1))
        Assert.Contains("Starting server", LogText())
    End Sub

    <Fact>
    Public Sub StopServerEndsItForGood()
        Open()
        Window.cmdStart.PerformClick()
        ServerLines(1)
        ' The Id is read before Stop, while the process is still running.
        Dim server As Integer = Window.ServerProcess.Id
        Window.cmdStop.PerformClick()
        ' On Linux /proc/<pid> is gone once the process has ended.
        WaitFor(Function() Not Directory.Exists("/proc/" & server))
        ' This gives any late exit handling time to run. A wrong restart would add a second start,
        ' which Assert.Single would catch.
        Threading.Thread.Sleep(500)
        Application.DoEvents()
        Assert.EndsWith("Stopping server", LogText())
        Assert.Single(ServerLines(1))
        Assert.True(Window.cmdStart.Enabled)
        Assert.False(Window.cmdStop.Enabled)
    End Sub

    <Fact>
    Public Sub CrashRestartsServerOnlyWhenRestartChecked()
        Open()
        Window.cmdStart.PerformClick()
        ServerLines(1)
        ' The server is killed through a separate Process object, as a crash from outside the form
        ' would happen. ServerLines(2) then waits for the restart.
        Process.GetProcessById(Window.ServerProcess.Id).Kill()
        ServerLines(2)
        ' The crash entry must be followed by a timestamped entry, which is the restart.
        Assert.Contains("Server crashed" & vbLf & "[", LogText())
        Assert.Contains("Restarting server", LogText())
        Window.chkRestart.Checked = False
        Process.GetProcessById(Window.ServerProcess.Id).Kill()
        WaitFor(Function() Window.cmdStart.Enabled)
        Assert.EndsWith("Server crashed", LogText())
        Assert.False(Window.cmdStop.Enabled)
        ' With Restart unchecked, the second kill must not lead to a third start.
        Assert.Equal(2, ServerLines(2).Length)
    End Sub

    <Fact>
    Public Sub GameFolderMustHoldTheServer()
        Open()
        Dim changed As Reflection.MethodInfo = Member("WarsFolderPathChanged")
        Dim warsFolder As Reflection.FieldInfo = Member("WarsFolder")
        Dim refused As Boolean = False
        ' While the handler runs, a timer on this thread closes any form other than Window. A form
        ' opening there marks the folder as refused.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Window).ToList()
                                            refused = True
                                            dialog.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' The temp folder has no server executable under Bin32.
            Window.txtWarsFolder.Text = Path.GetTempPath()
            changed.Invoke(Window, Nothing)
        End Using
        Assert.True(refused)
        ' A refused folder leaves the WarsFolder field empty.
        Assert.Equal("", warsFolder.GetValue(Window))
        Window.cmdStart.PerformClick()
        ' Starting with no game folder must log a failure and leave the buttons as they were.
        Assert.Contains("Server failed to start", LogText())
        Assert.True(Window.cmdStart.Enabled And Not Window.cmdStop.Enabled)
        Window.txtWarsFolder.Text = GameFolder
        changed.Invoke(Window, Nothing)
        Assert.Equal(GameFolder, warsFolder.GetValue(Window))
    End Sub

    <Fact>
    Public Sub RootFolderIsPassedToServer()
        Open()
        ' The space is passed on unquoted, as the expected line shows.
        Window.txtRootFolder.Text = "/srv/other root"
        CType(Member("RootFolderPathChanged"), Reflection.MethodInfo).Invoke(Window, Nothing)
        Window.cmdStart.PerformClick()
        Assert.Equal(Started("Bin32", "-root /srv/other root -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
    End Sub

    <Fact>
    Public Sub LogStampsLinesAndKeepsTheNewest61()
        Open()
        For i As Integer = 1 To 70
            Window.Log("line " & i)
        Next
        Assert.Equal(61, Window.lstLog.Items.Count)
        Assert.EndsWith("] line 10", Window.lstLog.Items(0))
        Assert.Matches("^\[\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\] line 70$", Window.lstLog.Items(60))
    End Sub

    ' The whole program in its own process, as a user runs it from the game folder: it finds the game
    ' folder there, a server stopped and started again is the only one running, and Exit, which ends
    ' the process, kills it and saves the settings.
    <Fact>
    Public Sub ProgramFindsGameFolderAndExitSavesSettings()
        ' A fresh HOME means no saved settings exist, so the program has to find the game folder
        ' by itself. It also means exactly one user.config appears under this folder.
        Dim home As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(GameFolder, "CrysisWarsServerManager.exe") & """")
        info.UseShellExecute = False
        info.EnvironmentVariables("HOME") = home
        Using manager As Process = Process.Start(info)
            Try
                Click("Start Server")
                ' With no saved settings, the root folder also takes the game folder's value.
                Assert.Equal(Started("Bin32", "-root " & GameFolder & " -mod FalconServer +exec server.cfg"), ServerLines(1)(0))
                Click("Stop Server")
                Click("Start Server")
                ServerLines(2)
                ' Time for a wrong restart to show as a third line.
                Threading.Thread.Sleep(1000)
                ' Use64Bit changes only after the last start, so the saved value True must come
                ' from the checkbox at Exit.
                Click("64-bit")
                Click("Exit")
                Assert.True(manager.WaitForExit(15000))
                Assert.Equal(2, ServerLines(2).Length)
                ' pgrep -f matches any command line holding GameFolder, then any character, then
                ' "Bin". The wait ends once no server from Bin32 or Bin64 is left running.
                WaitFor(Function() Run("pgrep", "-f """ & GameFolder & ".Bin""").Length = 0)
            Finally
                ' If the test fails early, the manager is killed so it doesn't outlive the test.
                If Not manager.HasExited Then manager.Kill()
            End Try
        End Using
        Dim config As String = Directory.GetFiles(home, "user.config", SearchOption.AllDirectories).Single()
        ' Maps each setting element's name attribute to the text of its value child.
        Dim values As Dictionary(Of String, String) = XDocument.Load(config)...<setting>.ToDictionary(Function(s) s.@name, Function(s) s.<value>.Value)
        Assert.Equal(GameFolder, values("WarsFolder"))
        Assert.Equal(GameFolder, values("RootFolder"))
        Assert.Equal({"False", "True", "True", "True"}, {values("AutoStart"), values("Restart"), values("Falcon"), values("Use64Bit")})
        ' A settings file that can't be read: the program still opens, finds the game folder and roots
        ' the server there.
        File.WriteAllText(config, "<configuration>")
        Using manager As Process = Process.Start(info)
            Try
                Click("Start Server")
                ' ServerLines(3)(2) is the third start, made after the settings file could no
                ' longer be read.
                Assert.Equal(Started("Bin32", "-root " & GameFolder & " -mod FalconServer +exec server.cfg"), ServerLines(3)(2))
            Finally
                If Not manager.HasExited Then manager.Kill()
                ' This manager is killed rather than closed with Exit, so its server is ended
                ' here.
                Run("pkill", "-f """ & GameFolder & ".Bin""")
            End Try
        End Using
    End Sub

    Private Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using child As Process = Process.Start(info)
            ' All output is read before WaitForExit, so a full pipe can't leave the child blocked.
            Dim output As String = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Return output
        End Using
    End Function

    ' Under Mono each control is an X window named by its text; xdotool clicks it.
    Private Sub Click(ByVal text As String)
        Dim window As String = ""
        WaitFor(Function()
                    ' ^ and $ make the name match the whole text. The search repeats until a
                    ' visible window with that name appears.
                    window = Run("xdotool", "search --onlyvisible --name ""^" & text & "$""").Trim()
                    Return window <> ""
                End Function)
        ' If several windows match, the first id is used; the click lands 5 pixels in from its
        ' top-left corner.
        Run("xdotool", "mousemove --window " & window.Split()(0) & " 5 5 click 1")
    End Sub
End Class
