Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Hands the application framework TopForm's default instance as the startup form.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.dalratec.TopForm
        End Sub

    End Class

End Namespace
