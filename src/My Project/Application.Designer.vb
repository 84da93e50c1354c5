Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Zenlenor.BL2.frmBL2App
        End Sub
    End Class
End Namespace
