''' <summary>
''' 更新程序的作业：检查时窗口关不掉，检查失败后可取消；下载较新的文件、更新并启动应用程序；已是最新版时什么也不改，也不启动应用程序
''' </summary>
Public Class AutoUpdateTests

    ''' <summary>
    ''' Each test hands its scenario to RunAgainAfterAFailure, so a scenario fails the test only
    ''' when it throws on both runs.
    ''' </summary>
    <Fact>
    Public Sub KeepsItsWindowWhileCheckingShowsAFailedCheckAndCancelEndsIt()
        Install.RunAgainAfterAFailure(AddressOf FailedCheckAndCancel)
    End Sub

    <Fact>
    Public Sub DownloadsWhatIsNewerInstallsItAndStartsTheApplication()
        Install.RunAgainAfterAFailure(AddressOf UpdateAndStart)
    End Sub

    <Fact>
    Public Sub SaysTheVersionIsCurrentAndChangesNothing()
        Install.RunAgainAfterAFailure(AddressOf NothingNewer)
    End Sub

    Private Shared Sub FailedCheckAndCancel()
        ' Port 0 lets the system pick a free loopback port, which the next line reads back from
        ' LocalEndpoint to build the server URL.
        Dim site As New Sockets.TcpListener(IPAddress.Loopback, 0)   '接受连接但不应答，检查就一直进行到它停下
        site.Start()
        Dim updater As Process = Install.StartUpdater(Install.NewFolder("http://127.0.0.1:" & CType(site.LocalEndpoint, IPEndPoint).Port & "/"))
        Try
            Assert.NotNull(Install.WaitForWindow("正在检查可用更新...", 30))
            Install.CloseWindow(Install.WaitForWindow("自动更新程序www.update.example", 1))   '检查进行中关窗口：窗口不关
            ' The pause gives the close request time to be handled while the check is still
            ' pending; only stopping the listener afterwards makes the check fail.
            Threading.Thread.Sleep(2000)
            site.Stop()
            Assert.NotNull(Install.WaitForWindow("检查可更新版本失败...", 30))
            ' Cancel is the only step that should end the updater here, so the exit wait that
            ' follows is the check that it works.
            Install.Click(Install.WaitForWindow("取消", 5))
            Assert.True(updater.WaitForExit(20000))
        Finally
            ' WaitForWindow searches every window on the display by name, so an updater left
            ' running would leave windows that a retry could wrongly find.
            If Not updater.HasExited Then updater.Kill()
            ' This also stops the listener when an assertion fails before the planned stop.
            site.Stop()
        End Try
    End Sub

    Private Shared Sub UpdateAndStart()
        Dim port As Integer = Install.FreePort()
        ' The install folder's config points at the port before anything listens on it; the site
        ' is started on that same port further down.
        Dim folder As String = Install.NewFolder("http://127.0.0.1:" & port & "/")
        IO.File.Copy(Install.StandIn("old"), IO.Path.Combine(folder, "SX百宝箱.exe"))
        Place(folder, "readme.txt", "old", 0)
        Place(folder, "current.txt", "current", 0)
        Dim site As String = NewSite()
        ' Against the installed copies (dated now), the site's readme is one day newer and its
        ' current.txt one day older, so only readme.txt should be fetched and current.txt never
        ' requested.
        Place(site, "readme.txt", "new", 1)
        Place(site, "current.txt", "current", -1)
        Dim log As New List(Of String)
        Dim server As Process = Install.StartSite(site, port, log)
        Dim updater As Process = Install.StartUpdater(folder)
        Try
            ' Reading standard output before waiting for exit keeps a full pipe from blocking the
            ' updater; the text also holds what the started application prints, because it shares
            ' this output.
            Dim output As Task(Of String) = updater.StandardOutput.ReadToEndAsync()
            Assert.True(updater.WaitForExit(60000))
            Assert.Equal("2.0.0.0", FileVersionInfo.GetVersionInfo(IO.Path.Combine(folder, "SX百宝箱.exe")).FileVersion)
            Assert.Equal("new", IO.File.ReadAllText(IO.Path.Combine(folder, "readme.txt")))
            Assert.DoesNotContain(Requests(log), Function(line) line.Contains("/current.txt"))
            ' No temp subfolder may remain in the install folder once the update has finished.
            Assert.False(IO.Directory.Exists(IO.Path.Combine(folder, "temp")))
            Assert.True(output.Wait(10000))
            ' The leading space matches the "name version" line the started application prints, so
            ' this shows the replaced exe, not the old one, was run.
            Assert.Contains(" 2.0.0.0", output.Result)
        Finally
            If Not updater.HasExited Then updater.Kill()
            server.Kill()
        End Try
    End Sub

    Private Shared Sub NothingNewer()
        Dim port As Integer = Install.FreePort()
        Dim folder As String = Install.NewFolder("http://127.0.0.1:" & port & "/")
        IO.File.Copy(Install.StandIn("new"), IO.Path.Combine(folder, "SX百宝箱.exe"))
        ' The local readme is dated two days ahead and the site's one day ahead, so the local copy
        ' is the newer one, and both exe copies are the new build.
        Place(folder, "readme.txt", "same", 2)   '写入晚于创建，像上次运行覆盖过的文件
        Dim site As String = NewSite()
        Place(site, "readme.txt", "same", 1)
        ' This snapshot of names, lengths and write times is compared after the run to show that
        ' no file was touched.
        Dim before As String = Listing(folder)
        Dim log As New List(Of String)
        Dim server As Process = Install.StartSite(site, port, log)
        Dim updater As Process = Install.StartUpdater(folder)
        Try
            Dim output As Task(Of String) = updater.StandardOutput.ReadToEndAsync()
            Assert.NotNull(Install.WaitForWindow("WindowsApplication1", 30))   '消息框的标题
            Assert.NotNull(Install.WaitForWindow("正在检查可用更新...", 1))
            Install.Click(Install.WaitForWindow("OK", 1))
            Assert.True(updater.WaitForExit(30000))
            ' A single GET for UpdateList.xml means the updater downloaded no files after reading
            ' the list.
            Assert.Equal(1, Requests(log).Count)
            Assert.Contains("/UpdateList.xml", Requests(log)(0))
            Assert.Equal(before, Listing(folder))
            Assert.True(output.Wait(10000))
            ' The started application always prints its own file name, so its absence from the
            ' output shows nothing was launched.
            Assert.DoesNotContain("SX百宝箱", output.Result)   '不启动应用程序
        Finally
            If Not updater.HasExited Then updater.Kill()
            server.Kill()
        End Try
    End Sub

    ''' <summary>更新网站的文件夹，已放入新版本的替身程序</summary>
    Private Shared Function NewSite() As String
        ' The GUID in "N" format (32 hex digits, no hyphens) keeps every site folder unique
        ' between tests and between retry runs.
        Dim site As String = IO.Path.Combine(IO.Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(site)
        IO.File.Copy(Install.StandIn("new"), IO.Path.Combine(site, "SX百宝箱.exe"))
        Return site
    End Function

    ''' <summary>写入文本文件，修改时间为现在加 days 天</summary>
    Private Shared Sub Place(ByVal folder As String, ByVal name As String, ByVal text As String, ByVal days As Integer)
        IO.File.WriteAllText(IO.Path.Combine(folder, name), text)
        ' Only the write time moves; for example, days = -1 dates the file a day before now, while
        ' its creation time stays now.
        IO.File.SetLastWriteTime(IO.Path.Combine(folder, name), Now.AddDays(days))
    End Sub

    Private Shared Function Requests(ByVal log As List(Of String)) As List(Of String)
        ' The lock is the same one the site's stderr handler takes on another thread; Nothing
        ' lines, such as the end-of-stream signal, are dropped, and only lines holding a quoted
        ' GET request line count.
        SyncLock log
            Return log.Where(Function(line) line IsNot Nothing AndAlso line.Contains("""GET ")).ToList()
        End SyncLock
    End Function

    ''' <summary>文件夹中每个文件的名字、长度和修改时间</summary>
    Private Shared Function Listing(ByVal folder As String) As String
        ' Sorting by full path gives a stable order, so two listings of an unchanged folder
        ' compare equal; write times are compared to the tick.
        Return String.Join(vbLf, IO.Directory.GetFiles(folder).OrderBy(Function(entry) entry).Select(
            Function(entry) entry & " " & New IO.FileInfo(entry).Length & " " & IO.File.GetLastWriteTime(entry).Ticks))
    End Function

End Class
