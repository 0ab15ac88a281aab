''' <summary>
''' When the form loads, ATScoordSetButton's caption is copied from the frmset field's text.
''' </summary>
Public Class ATScoordForm

    Dim frmset As String = "set"

    Private Sub ATScoordForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ATScoordSetButton.Text = frmset
    End Sub
End Class
