Option Strict On
Option Explicit On

Namespace My

    Partial Friend Class MyApplication

        ' Form1 is the default instance, the same window that Hamlog.vb reports progress to.
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.hamlog2adif.Form1
        End Sub
    End Class
End Namespace
