Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.RG900_Test_App.Form1
        End Sub
    End Class
End Namespace
