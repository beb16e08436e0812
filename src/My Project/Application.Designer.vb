Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PingIp.wizfrm
        End Sub
    End Class
End Namespace
