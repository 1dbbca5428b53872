Namespace My

  Partial Friend Class MyApplication

    <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.syleRia.My.MyProject.Forms.gp2x
    End Sub

  End Class

End Namespace
