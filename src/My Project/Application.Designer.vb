Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.LocalDataMigration.Welcome
        End Sub
    End Class
End Namespace
