Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MisExistencias.FGestionExistencias
        End Sub

    End Class

End Namespace
