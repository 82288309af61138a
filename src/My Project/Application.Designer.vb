Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.碳汇样地设置工具.Form1
        End Sub
    End Class
End Namespace
