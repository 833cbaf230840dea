Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ExcelDiff.frmWelcome
        End Sub
    End Class
End Namespace
