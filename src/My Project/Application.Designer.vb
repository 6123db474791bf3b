Namespace My

    Partial Friend Class MyApplication

        'FormLaunch es el formulario principal; la aplicación termina al cerrarlo.
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Zuwerfen.FormLaunch
        End Sub
    End Class
End Namespace
