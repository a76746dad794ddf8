''' <summary>
''' 把编译好的更新程序装进临时文件夹，在 Mono 下作为子进程启动，并通过 X 窗口名查看、点击它的控件
''' </summary>
Module Install

    ''' <summary>
    ''' The build output directory is where the updater, its libraries, the old and new application
    ''' builds and update_site.py are read from.
    ''' </summary>
    Private ReadOnly BuildDir As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>新建安装文件夹：更新程序、它的库和配置，ServerUrl 指向 serverUrl</summary>
    Function NewFolder(ByVal serverUrl As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "install-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        For Each file As String In IO.Directory.GetFiles(BuildDir)
            Dim name As String = IO.Path.GetFileName(file)
            ' "WindowsApplication1.exe.config" also starts with the exe's name, so the config is
            ' copied here, which the rewrite below depends on.
            If name.StartsWith("WindowsApplication1.exe") Or (name.StartsWith("System.") And name.EndsWith(".dll")) Then
                IO.File.Copy(file, IO.Path.Combine(folder, name))
            End If
        Next
        Dim config As String = IO.Path.Combine(folder, "WindowsApplication1.exe.config")
        ' Every <value>…</value> match in the config gets serverUrl, not only the ServerUrl
        ' setting; the pattern does not cross line breaks.
        IO.File.WriteAllText(config, Regex.Replace(IO.File.ReadAllText(config), "<value>.*</value>", "<value>" & serverUrl & "</value>"))
        Return folder
    End Function

    ''' <summary>替身程序（old 或 new 版本）的路径</summary>
    Function StandIn(ByVal build As String) As String
        ' For example, StandIn("old") gives BuildDir/old/ followed by the application's exe name.
        Return IO.Path.Combine(BuildDir, build, "SX百宝箱.exe")
    End Function

    Function FreePort() As Integer
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Binding port 0 and reading the assigned port, then stopping the listener, leaves that
        ' port unbound for the site to take.
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>像用户一样启动更新程序：mono，MONO_IOMAP=all，从安装文件夹</summary>
    Function StartUpdater(ByVal folder As String) As Process
        Dim info As New ProcessStartInfo("mono", "WindowsApplication1.exe")
        ' The updater runs from its install folder, so relative paths it uses resolve there.
        info.WorkingDirectory = folder
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        ' MONO_IOMAP=all makes Mono ignore case and path-separator differences in file paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ''' <summary>启动替身更新网站，返回时已在 port 上监听；log 收集它记下的请求</summary>
    Function StartSite(ByVal folder As String, ByVal port As Integer, ByVal log As List(Of String)) As Process
        ' The script path and folder are quoted so paths with spaces reach the script as single
        ' arguments.
        Dim info As New ProcessStartInfo("python3", """" & IO.Path.Combine(BuildDir, "update_site.py") & """ """ & folder & """ " & port)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Dim site As Process = Process.Start(info)
        ' Each stderr line the site writes is added under a lock on log, matching the lock taken
        ' when AutoUpdateTests reads it.
        AddHandler site.ErrorDataReceived, Sub(sender, e)
                                               SyncLock log
                                                   log.Add(e.Data)
                                               End SyncLock
                                           End Sub
        site.BeginErrorReadLine()
        ' Blocking on the first line the script prints on stdout is what makes the site ready
        ' before this returns.
        site.StandardOutput.ReadLine()
        Return site
    End Function

    ''' <summary>名为 name 的 X 窗口（控件的文字）的 id，等到 seconds 秒为止；没有时为 Nothing</summary>
    Function WaitForWindow(ByVal name As String, ByVal seconds As Integer) As String
        ' The loop body runs at least once, so even seconds = 0 makes one search of the window
        ' tree.
        Dim until As Date = Now.AddSeconds(seconds)
        Do
            Dim info As New ProcessStartInfo("xwininfo", "-root -tree")
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            info.StandardOutputEncoding = Text.Encoding.UTF8
            ' UTF-8 output and locale let non-ASCII window names come through as text that the
            ' pattern can match.
            info.EnvironmentVariables("LANG") = "C.UTF-8"
            Dim tree As String = Process.Start(info).StandardOutput.ReadToEnd()
            ' Lines of the tree read like 0x… "name": …; the escaped name must match a window name
            ' exactly, and the first match's id is returned.
            Dim found As Match = Regex.Match(tree, "(0x[0-9a-f]+) """ & Regex.Escape(name) & """:")
            If found.Success Then Return found.Groups(1).Value
            Threading.Thread.Sleep(200)
        Loop While Now < until
        Return Nothing
    End Function

    ''' <summary>
    ''' 更新程序在工作线程里直接改界面并关闭窗体（CheckForIllegalCrossThreadCalls = False）。Mono 的 WinForms
    ''' 不支持这样：偶尔有一次运行在本机代码里崩溃，或启动应用程序后不退出。所以失败的过程再完整地做一次；
    ''' 作业真的坏了时两次都失败。
    ''' </summary>
    Sub RunAgainAfterAFailure(ByVal run As Action)
        ' The second run is outside the Try, so its exception reaches the test runner unchanged.
        Try
            run()
        Catch
            run()
        End Try
    End Sub

    Sub Click(ByVal window As String)
        ' The pointer moves to 10,10 inside the window before button 1 is clicked; waiting for
        ' xdotool to exit makes the click finish before the caller goes on.
        Process.Start("xdotool", "mousemove --window " & window & " 10 10 click 1").WaitForExit()
    End Sub

    ''' <summary>像窗口管理器的关闭按钮一样，给窗口发送 WM_DELETE_WINDOW</summary>
    Sub CloseWindow(ByVal window As String)
        ' A zero pointer makes Xlib open the display named by the DISPLAY environment variable.
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' New IntPtr(16) {} has 17 elements, matching SizeConst 17; format 32 tells the receiver
        ' to read data as longs.
        Dim message As New XClientMessageEvent With {.type = 33, .format = 32, .data = New IntPtr(16) {}}   '33: ClientMessage
        ' Convert.ToInt64 with base 16 accepts the "0x" prefix that WaitForWindow returns.
        message.window = New IntPtr(Convert.ToInt64(window, 16))
        message.message_type = XInternAtom(display, "WM_PROTOCOLS", False)
        message.data(0) = XInternAtom(display, "WM_DELETE_WINDOW", False)
        ' With no event mask and no propagation, the event goes to the client that created the
        ' window.
        XSendEvent(display, message.window, False, IntPtr.Zero, message)
        XCloseDisplay(display)
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal propagate As Boolean, ByVal mask As IntPtr, ByRef message As XClientMessageEvent) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer

    ''' <summary>XClientMessageEvent，data 补足到 XEvent 的大小</summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure XClientMessageEvent
        ''' <summary>
        ''' The fields follow Xlib's XClientMessageEvent order; with 64-bit pointers the header
        ''' takes 56 bytes and 17 eight-byte data slots add 136, giving XEvent's 192 bytes.
        ''' </summary>
        Dim type As Integer
        Dim serial As IntPtr
        Dim send_event As Integer
        Dim display As IntPtr
        Dim window As IntPtr
        Dim message_type As IntPtr
        Dim format As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Dim data() As IntPtr
    End Structure

End Module
