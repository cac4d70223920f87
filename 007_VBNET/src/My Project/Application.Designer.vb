Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.VB.NET.BraveRelSampleVB_date.frmSample
        End Sub
    End Class
End Namespace
