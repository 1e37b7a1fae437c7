Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ReadMac.ReadMac
        End Sub
    End Class
End Namespace
