Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SelfTest.StartForm
        End Sub

    End Class

End Namespace
