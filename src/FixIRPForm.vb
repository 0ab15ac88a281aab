''' <summary>
''' Reads the rank count and model choice from TopForm's active analysis tab into the fields, then
''' scans the grid's white cells. It warns once if a row's pattern suggests adding more than one
''' rank. Finally it re-enables TopForm and hides itself.
''' </summary>
Public Class FixIRPForm

    Dim nrank As Integer
    Dim polytomous As Integer
    Dim theory As Integer
    Dim frmset As String = "Set"
    Dim equatingcmt As String = "We recommend adding one rank at a time in vertical equating. The analysis can be executed as is, but there is a strong possibility that the results will not meet the weakly ordinal alignment condition."

    Private Sub FixIRPForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FixIRPSetButton.Text = frmset
    End Sub

    Private Sub datagridviewSetButton_Click(sender As Object, e As EventArgs) Handles FixIRPSetButton.Click
        With TopForm
            theory = .AnalysisTabControl.SelectedIndex
            Select Case theory
                Case 0
                    nrank = CInt(.NRankTextBox_GTM.Text)
                    ' The sign turns the model index into 0 for the first entry and 1 otherwise.
                    ' It is then used as a column offset, so rank columns start at 1 or 2.
                    polytomous = Math.Sign(.ModelCombo_GTM.SelectedIndex)
                Case 1  ' IRP-SOM
                    nrank = CInt(.NRankTextBox_SOM.Text)
                    polytomous = Math.Sign(.ModelCombo_SOM.SelectedIndex)
            End Select
        End With
        With FixIRPGridView
            Select Case theory
                Case 0, 1
                    ' Row 0 is skipped.
                    For r As Integer = 1 To .RowCount - 1
                        Dim numsel As Integer = 0
                        Dim minat As Integer = nrank + 1
                        For t As Integer = 1 To nrank
                            ' After the loop, numsel holds the highest white rank. minat holds the
                            ' lowest, or nrank + 1 if none is white.
                            If .Item(polytomous + t, r).Style.BackColor = Color.White Then
                                numsel = t
                                If t < minat Then
                                    minat = t
                                End If
                            End If
                        Next t
                        ' And binds tighter than Or. With nrank = 5, white ranks 1–5 give numsel 5
                        ' and minat 1, so no warning. White ranks 4–5 give minat 4 and trigger it.
                        If numsel >= 1 And numsel <= nrank - 2 Or minat >= 3 And minat <= nrank Then
                            MsgBox(equatingcmt)
                            ' Exit For stops the scan, so the message appears at most once.
                            Exit For
                        End If
                    Next r
            End Select
        End With
        ' TopForm is re-enabled whether or not the warning was shown.
        TopForm.Enabled = True
        Me.Hide()
    End Sub
End Class
