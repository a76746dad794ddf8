Option Strict On
Option Explicit On


Namespace My

    '启动时创建主窗体 AutoUpdate
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WindowsApplication1.AutoUpdate
        End Sub
    End Class
End Namespace
