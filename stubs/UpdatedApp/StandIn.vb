' Stand-in for the application that the updater starts after an update (Startexe); not that program.
' It prints its file name and file version to the standard output that it shares with the updater.
Module StandIn

    Sub Main()
        Dim exe As String = Reflection.Assembly.GetExecutingAssembly().Location
        Console.WriteLine(IO.Path.GetFileName(exe) & " " & FileVersionInfo.GetVersionInfo(exe).FileVersion)
    End Sub

End Module
