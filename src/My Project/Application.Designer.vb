Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.NTM_For_NVDA.NTMForNVDAWindow
        End Sub
    End Class
End Namespace
