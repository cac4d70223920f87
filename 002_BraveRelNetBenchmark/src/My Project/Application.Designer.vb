Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BraveRelNetBenchmark.frmSpeedTest
        End Sub
    End Class
End Namespace
