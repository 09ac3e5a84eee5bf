Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Recoding_Station.frmMain
        End Sub
    End Class
End Namespace
