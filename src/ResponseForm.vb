''' <summary>
''' When the form loads, ResponseSetButton's caption is copied from the frmset field's text.
''' </summary>
Public Class ResponseForm

    Dim frmset As String = "set"

    Private Sub ResponseForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ResponseSetButton.Text = frmset
    End Sub
End Class
