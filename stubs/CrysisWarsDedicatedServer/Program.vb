' Stand-in for the game's dedicated server, which can't be had here: it plays no game. It appends one
' line to server.log in its working folder, naming its own path and the arguments it was given, and
' then runs until it is killed.
Module Program
    Sub Main(ByVal args As String())
        System.IO.File.AppendAllText("server.log", System.Reflection.Assembly.GetExecutingAssembly().Location & " " & String.Join(" ", args) & Environment.NewLine)
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
