Option Strict On
Option Explicit On


Namespace My

    Partial Friend Class MyApplication

        ' The main form is InstAllForm's default instance, the one basComPlus writes to.
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WindowsApplication1.InstAllForm
        End Sub
    End Class
End Namespace
