Namespace My

    'La aplicación se cierra cuando se cierra el formulario principal.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Parcheador_TWEWY_Final.Form1
        End Sub
    End Class
End Namespace
