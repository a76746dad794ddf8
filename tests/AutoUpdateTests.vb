''' <summary>
''' 更新程序的作业：启动后检查失败并可取消
''' </summary>
Public Class AutoUpdateTests

    <Fact>
    Public Sub ShowsAFailedCheckAndCancelEndsIt()
        Dim updater As Process = Install.StartUpdater(Install.NewFolder("http://127.0.0.1:" & Install.FreePort() & "/"))
        Try
            Assert.NotNull(Install.WaitForWindow("检查可更新版本失败...", 30))
            Install.Click(Install.WaitForWindow("取消", 5))
            Assert.True(updater.WaitForExit(20000))
        Finally
            If Not updater.HasExited Then updater.Kill()
        End Try
    End Sub

End Class
