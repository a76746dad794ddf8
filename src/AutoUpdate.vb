Imports System.Threading

Public Class AutoUpdate

    ''' <summary>
    ''' Staging folder under the program folder. Downloads are written here, copied over the targets
    ''' by UpdateFile, and then removed by DelTmpFiles.
    ''' </summary>
    Private Tempfolder As String = Application.StartupPath & "\temp"
    ''' <summary>
    ''' Base address. get_serverurl fills it before the worker thread starts. "UpdateList.xml" and
    ''' each row's target are appended to it directly, so it must already end with the separator the
    ''' server expects.
    ''' </summary>
    Dim address As String = ""     ''定义远程IP和端口    
    ''' <summary>
    ''' ReadXml fills this from UpdateList.xml. Rows of its "file" table carry target, filename,
    ''' version, lastmodifydate and filelength. ChkUpdateMethod deletes rows that need no update, so
    ''' every later step works only on the rows left.
    ''' </summary>
    Dim UPdateDataSet As New DataSet()
    Dim MyWebClient As New System.Net.WebClient
    ''' <summary>
    ''' Sum of filelength over the rows left after pruning. It is used as the Maximum of the overall
    ''' progress bar.
    ''' </summary>
    Dim Alldownloadbyte As Integer
    ''' <summary>
    ''' Worker thread that runs Downfiles. The Closing handler checks its state to decide whether
    ''' the form may close.
    ''' </summary>
    Private t As Threading.Thread
    Private OldVer As String, NewVer As String

    ''连接服务器，探测是否存在可用升级包    
    Private Sub Connectsvr()
        Try
            If Not IO.Directory.Exists(Tempfolder) Then
                IO.Directory.CreateDirectory(Tempfolder)
            End If
            ' Only shows an error when the download fails. Getnewversion detects the failure
            ' separately by checking whether the list file exists.
            MyWebClient.DownloadFile(address & "UpdateList.xml", Tempfolder + "\UpdateList.xml")


        Catch ex As Exception
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
        End Try
    End Sub

    ''检测可用新版本号    
    Private Sub Getnewversion()
        Try
            If Not IO.File.Exists(Tempfolder + "\UpdateList.xml") Then
                PictureBox1.Image = My.Resources._error
                Me.LblStatus.Text = "检查可更新版本失败,请检查网络或服务器设置..."

                Exit Sub
            End If
            ' ReadXml infers tables from element names, so a "file" table exists only if the list
            ' contains such elements.
            UPdateDataSet.ReadXml(Tempfolder + "\UpdateList.xml")

            If UPdateDataSet.Tables.Count = 0 Then
                PictureBox1.Image = My.Resources._error
                Me.LblStatus.Text = "检查可更新版本失败..."
                Exit Sub
            End If
            If UPdateDataSet.Tables(0).Rows.Count <= 0 Or UPdateDataSet Is Nothing Then
                PictureBox1.Image = My.Resources._error
                Me.LblStatus.Text = "检查可更新版本失败..."
                Exit Sub
            End If

        Catch ex As Exception
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
        End Try
    End Sub
    ''检查更新    
    Private Sub ChkUpdate()

        ' Rows are pruned first, so an empty "file" table afterwards means every listed file is
        ' already current.
        ChkUpdateMethod()
        If UPdateDataSet.Tables.Count = 0 Then
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
            Exit Sub
        End If
        If UPdateDataSet.Tables("file").Rows.Count = 0 Then
            MsgBox("您目前的版本已经是最新版,不需要升级。")
            Me.Close()
            Application.Exit()   '退出自身
            Exit Sub
        End If
        ' Shows the local and server versions of the first remaining row only.
        Me.Label2.Text = "当前版本：" & Getcurversion(Application.StartupPath & "\" & UPdateDataSet.Tables("file").Rows(0).Item("target"))
        Me.Label3.Text = "服务器版本：" & UPdateDataSet.Tables("file").Rows(0).Item("version")
        ' Totals bytes after pruning, so the overall bar covers only the files that will actually
        ' be downloaded.
        ChkAlldownloadbyte()
    End Sub

    ''真正开始下载    
    Private Sub Downfiles()
        ' Runs on the worker thread in this order: fetch the list, read it, prune it, download
        ' each file, copy the files into place, clean up, then restart the program.
        PictureBox1.Image = My.Resources.Link
        Me.LblStatus.Text = "正在检查可用更新..."
        Connectsvr()
        PictureBox1.Image = My.Resources.Link
        Me.LblStatus.Text = "正在检查可用更新..."
        Getnewversion()

        PictureBox1.Image = My.Resources.Link
        Me.LblStatus.Text = "正在检查可用更新..."
        ChkUpdate()

        PictureBox1.Image = My.Resources.Link
        Me.LblStatus.Text = "正在下载更新文件..."

        Dim length As Long
        Dim downurladdress As String = ""
        Dim fs As System.IO.FileStream
        Dim i As Integer, n As Integer
        Dim buffer() As Byte
        Dim resp As System.Net.WebResponse
        Dim req As System.Net.WebRequest
        Dim s As System.IO.Stream = Nothing
        req = Nothing
        Dim starti As Integer
        Dim wc As New System.Net.WebClient
        Progressdownload.Minimum = 0
        Progressdownload.Maximum = Me.Alldownloadbyte
        Progressdownload.Value = 0
        If UPdateDataSet.Tables.Count = 0 Then
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
            Exit Sub
        End If
        If UPdateDataSet.Tables("file").Rows.Count = 0 Then Exit Sub   '已是最新版
        Try
            ' For each remaining row, downloads address + target and stores it in the temp folder
            ' under the row's filename.
            For i = 0 To UPdateDataSet.Tables("file").Rows.Count - 1
                downurladdress = address + UPdateDataSet.Tables("file").Rows(i).Item("target").ToString
                Label5.Text = "当前下载文件：" & UPdateDataSet.Tables("file").Rows(i).Item("filename")
                Me.Label10.Text = CStr(i + 1) & "/" & CStr(UPdateDataSet.Tables("file").Rows.Count)
                ProgressCdownload.Minimum = 0

                starti = 0
                ' ReDim with upper bound n gives n + 1 bytes. For example, a filelength of 1000
                ' gives a 1001-byte buffer.
                ReDim buffer(UPdateDataSet.Tables("file").Rows(i).Item("filelength"))

                req = System.Net.WebRequest.Create(downurladdress)
                resp = req.GetResponse()
                s = wc.OpenRead(downurladdress)
                length = buffer.Length
                ProgressCdownload.Maximum = length
                ProgressCdownload.Value = 0

                ' The condition does not change inside the loop. The loop ends only through the n
                ' = 0 exit, at end of stream or on a full buffer.
                Do While UPdateDataSet.Tables("file").Rows(i).Item("filelength") > 0
                    ' count is the space still free after starti, so a read never runs past the
                    ' buffer. Once the buffer is full the count is 0 and Read returns 0, which
                    ' ends the loop.
                    n = s.Read(buffer, starti, CInt(length))

                    If n = 0 Then Exit Do
                    starti = starti + n
                    length = length - n
                    ProgressCdownload.Value += n
                    Progressdownload.Value += n
                    ' Above 1048576 bytes the label shows megabytes to two places; for example,
                    ' 1572864 shows 1.5M. Otherwise it uses integer kilobytes, so 5000 shows 4K.
                    If Progressdownload.Value > 1048576 Then
                        Me.Label6.Text = Math.Round(Progressdownload.Value / 1048576, 2) & "M/" & Math.Round(Progressdownload.Maximum / 1048576, 2) & "M"
                    Else
                        Me.Label6.Text = CStr(Progressdownload.Value \ 1024) & "K/" & CStr(Progressdownload.Maximum \ 1024) & "K"
                    End If
                Loop
                ' Writes only the starti bytes actually received, not the spare byte. PathWithin
                ' throws if the filename leads outside the temp folder, and the Catch below then
                ' stops all downloading.
                fs = New IO.FileStream(PathWithin(Tempfolder, UPdateDataSet.Tables("file").Rows(i).Item("filename").ToString), IO.FileMode.Create)
                fs.Write(buffer, 0, starti)
                fs.Flush()
                fs.Close()
                req.Abort()
                s.Close()
            Next
            ' Forces the bar to full, since the received bytes can differ from the listed lengths.
            Progressdownload.Value = Alldownloadbyte
        Catch ex As Exception
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "下载更新文件失败..."
            Exit Sub
        End Try

        PictureBox1.Image = My.Resources.Ready
        Me.LblStatus.Text = "正在更新文件..."
        ' Files are copied into place only after every download succeeded. Any download failure
        ' exits above, before this point.
        UpdateFile()

        DelTmpFiles()
        PictureBox1.Image = My.Resources.Ready
        Me.LblStatus.Text = "正在启动应用程序..."
        Startexe()
    End Sub
    ''检查全部下载文件的字节数 
    Private Sub ChkAlldownloadbyte()
        If UPdateDataSet.Tables.Count = 0 Then
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
            Exit Sub
        End If
        Try
            For i As Integer = 0 To UPdateDataSet.Tables("file").Rows.Count - 1
                ' Adds to the field's existing value. An error (missing column, non-numeric
                ' length) is swallowed and leaves a partial total.
                Alldownloadbyte += UPdateDataSet.Tables("file").Rows(i).Item("filelength")
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''镜像文件，将需要更新文件的时间与本地的一个时间做比较，筛选出需要下载的文件

    Private Sub ChkUpdateMethod()
        If UPdateDataSet.Tables.Count = 0 Then
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
            Exit Sub
        End If
        Try
            For i As Integer = 0 To UPdateDataSet.Tables(0).Rows.Count - 1
                If UPdateDataSet.Tables("file").Rows.Count > 0 Then
                    ' A target missing from the program folder keeps its row and is always
                    ' downloaded.
                    If IO.File.Exists(Application.StartupPath & "\" & UPdateDataSet.Tables("file").Rows(i).Item("target")) Then     '起始目录中的文件，如果文件不存在则下载    
                        ' A row with a version is judged by the file version resource. A row
                        ' without one is judged by date.
                        If UPdateDataSet.Tables("file").Rows(i).Item("version") <> "" Then     '如果加载的是EXE文件，则根据版本号来判断    

                            ' Getcurversion returns Nothing for unreadable files, which does not
                            ' equal a non-empty version string, so such files are kept.
                            If Getcurversion(Application.StartupPath & "\" & UPdateDataSet.Tables("file").Rows(i).Item("target")) = UPdateDataSet.Tables("file").Rows(i).Item("version") Then    '如果本地的EXE与升级包里面的EXE版本相同，则删除升级信息    
                                UPdateDataSet.Tables("file").Rows(i).Delete()
                                ' After each deletion the scan restarts from the first row instead
                                ' of continuing with indexes taken before the deletion.
                                ChkUpdateMethod()
                                Exit Sub     '迭代，继续查找可用升级文件    
                            End If
                        Else
                            ''文件日期比较    
                            If (IO.File.GetLastWriteTime(Application.StartupPath & "\" & UPdateDataSet.Tables("file").Rows(i).Item("target")) >= CDate(UPdateDataSet.Tables("file").Rows(i).Item("lastmodifydate"))) Then
                                UPdateDataSet.Tables("file").Rows(i).Delete()
                                ChkUpdateMethod()
                                Exit Sub     '迭代，继续查找可用升级文件    
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

            MsgBox(ex.ToString)
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "升级失败,无法分析更新版本..."
        End Try
    End Sub
    ''获取当前版本号，只适用操作对象为应用程序的情况，文件需要更换动态库为VB的，一般在起始文件夹里面获取时直接用比较文件日期法来筛选    
    Private Function Getcurversion(ByVal filepath As String) As String
        Try
            ' Reads FileVersion from the file's version resource. Files without one can yield
            ' Nothing.
            Getcurversion = FileVersionInfo.GetVersionInfo(filepath).FileVersion
        Catch ex As Exception
            Getcurversion = Nothing
        End Try
    End Function

    ''更新文件    
    Private Sub UpdateFile()
        If UPdateDataSet.Tables.Count = 0 Then
            PictureBox1.Image = My.Resources._error
            Me.LblStatus.Text = "检查可更新版本失败..."
            Exit Sub
        End If
        Try

            For i As Integer = 0 To UPdateDataSet.Tables("file").Rows.Count - 1
                ' Overwrites each target with its downloaded copy. Both paths go through
                ' PathWithin, so neither may resolve outside its folder.
                IO.File.Copy(PathWithin(Tempfolder, UPdateDataSet.Tables("file").Rows(i).Item("filename").ToString), PathWithin(Application.StartupPath, UPdateDataSet.Tables("file").Rows(i).Item("target").ToString), True)
            Next

        Catch ex As Exception
            ' The first failed copy ends the loop. Files copied before it stay replaced.
            MsgBox("升级到新版本失败,可能应用程序未关闭...")
        End Try

    End Sub

    ''删除临时文件__    
    Private Sub DelTmpFiles()
        Try
            ' Deletes only top-level files. The non-recursive Directory.Delete then throws if a
            ' subfolder remains, and the error is shown in a message box.
            DeleteDir(dirChild(Tempfolder))
            IO.Directory.Delete(Tempfolder)
        Catch myerror As Exception
            MsgBox(myerror.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves baseDir\relative to an absolute path and throws unless it lies inside baseDir.
    ''' Example: base C:\app\temp with "..\a.dll" resolves to C:\app\a.dll, which does not start
    ''' with "C:\app\temp\", so it throws.
    ''' </summary>
    Private Function PathWithin(ByVal baseDir As String, ByVal relative As String) As String
        ' The trailing separator keeps a sibling such as C:\app\temp2 from passing the prefix test
        ' for C:\app\temp.
        Dim root As String = IO.Path.GetFullPath(baseDir).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim full As String = IO.Path.GetFullPath(baseDir & "\" & relative)
        If Not full.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
            Throw New IO.IOException("文件路径不在目标文件夹内: " & relative)
        End If
        Return full
    End Function

    ''' <summary>
    ''' Deletes every path in the array. The Int16 index limits it to 32767 entries.
    ''' </summary>
    Private Sub DeleteDir(ByVal strDir() As String)
        Dim Index As Int16
        For Index = 0 To UBound(strDir)
            IO.File.Delete(strDir(Index))
        Next
    End Sub
    Private ReadOnly Property dirChild(ByVal str_path As String) As Array
        Get
            ' Returns top-level file paths only.
            Return IO.Directory.GetFiles(str_path)
        End Get
    End Property

    ''重新启动应用程序    
    Private Sub Startexe()
        Try
            Dim app_exe = New Process
            ' Starts a fixed executable from the program folder, then closes the updater. If the
            ' start fails, the user is told to launch it manually.
            app_exe.StartInfo.FileName = Application.StartupPath + "\" + "SX百宝箱.exe"     '启动自身     

            app_exe.StartInfo.UseShellExecute = False
            app_exe.Start()
            Me.Close()
            Application.Exit()   '退出自身  
        Catch myerror As Exception
            MsgBox("更新成功,但未能启动应用程序,请手动启动...")
        End Try
    End Sub


#Region "界面和事件  ,仅供参考"
    Private Sub AutoUpdate_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancels closing while the worker is running or waiting, unless the close comes from the
        ' worker itself. ChkUpdate and Startexe call Me.Close on that thread.
        If t IsNot Thread.CurrentThread And (t.ThreadState = Threading.ThreadState.Running Or t.ThreadState = Threading.ThreadState.WaitSleepJoin) Then
            e.Cancel = True
        Else
            '强制释放资源    
            Dispose()
        End If
    End Sub
    ''用于检查是否重复执行该程序
    Private Sub AutoUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' If another process with this process's name is already running, the form disposes itself
        ' before any update work starts.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            Me.Dispose()
            Exit Sub
        End If
        ' Must run before the thread starts, because Downfiles reads address immediately.
        Me.get_serverurl()

        ' Turns off the cross-thread check so the worker can set labels, images and progress bars
        ' directly.
        Control.CheckForIllegalCrossThreadCalls = False
        t = New Threading.Thread(AddressOf Me.Downfiles)
        '创建新线程，以避免更新程序卡死    
        t.Start()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Ending the worker first lets the Closing handler allow the close.
        t.Abort()
        Me.Close()
    End Sub

    Private Sub get_serverurl()

        address = My.Settings.ServerUrl   '定义升级包发布地址(一定是一个HTTP地址)，要确保此地址正确可用 

    End Sub

#End Region
End Class
