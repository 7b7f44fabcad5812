Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CASPER.交互识别
        End Sub
    End Class
End Namespace
