Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' Anaform's default instance is the form the application framework opens at startup.
            Me.MainForm = Global.RenneNo.Anaform
        End Sub
    End Class
End Namespace
