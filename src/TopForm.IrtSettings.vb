Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the chosen model against the scoring option and the checked rows of the item
    ''' selection grid. On a failed check it sets the index back to 0 and exits. That re-raises this
    ''' event, so the index-0 pass restores the parameter list and clears the fixed-parameter
    ''' choice.
    ''' </summary>
    Private Sub ModelCombo_IRT_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModelCombo_IRT.SelectedIndexChanged
        Dim selForm As ItemSelectionForm = My.Forms.ItemSelectionForm
        Dim i As Integer

        ' jj counts the checked rows so the message can give the item's position among the
        ' selected items.
        jj = 0
        Select Case ModelCombo_IRT.SelectedIndex
            Case 1
                ' Model 1 needs scoring switched on, and model 2 below needs it off.
                If selForm.ScoringCheckBox.CheckState = CheckState.Unchecked Then
                    MsgBox(modelcombocmt(0))
                    ModelCombo_IRT.SelectedIndex = 0
                    Exit Sub
                End If
                With selForm.ItemSelectionGridView
                    For i = 1 To .RowCount
                        If .Item(0, i - 1).Value = True Then
                            jj = jj + 1
                            ' Column 3 of the selection grid holds the item's category count,
                            ' which may not exceed ubncat.
                            If .Item(3, i - 1).Value > ubncat Then
                                MsgBox(modelcomboNcmt(0) & jj & modelcomboNcmt(1) & .Item(1, i - 1).FormattedValue & modelcomboNcmt(2) _
                                        & ubncat & modelcomboNcmt(3) & ubncat & modelcomboNcmt(4))
                                ModelCombo_IRT.SelectedIndex = 0
                                Exit Sub
                            End If
                        End If
                    Next
                End With
                ' Bock's nominal model has slope and location parameters only.
                With ParamCombo_IRT
                    .Items.Clear()
                    ' The fixing code takes nparam as SelectedIndex + 2, so this single entry at
                    ' index 0 gives two parameters.
                    .Items.Add(paramcombolistIRT(0))
                    .SelectedIndex = 0
                End With

            Case 2
                If selForm.ScoringCheckBox.CheckState = CheckState.Checked Then
                    MsgBox(modelcombocmt(1))
                    ModelCombo_IRT.SelectedIndex = 0
                    Exit Sub
                End If
                With selForm.ItemSelectionGridView
                    For i = 1 To .RowCount
                        If .Item(0, i - 1).Value = True Then
                            jj = jj + 1
                            kk = 0
                            ' Counts the blue-marked cells among columns 4 to 3 + count, the same
                            ' marking the fixing code uses to collect this model's categories.
                            For j = 1 To .Item(3, i - 1).Value
                                If CType(.Item(3 + j, i - 1).style.forecolor, Color) = Color.Blue Then kk = kk + 1
                            Next
                            ' These two cases only show a message. The model stays selected, and
                            ' the loop goes on to the remaining items.
                            Select Case kk
                                Case Is < 2
                                    MsgBox(modelcomboGcmt1(0) & jj & modelcomboGcmt1(1) & .Item(1, i - 1).FormattedValue & modelcomboGcmt1(2))
                                Case Is > ubncat
                                    MsgBox(modelcomboGcmt2(0) & jj & modelcomboGcmt2(1) & .Item(1, i - 1).FormattedValue & modelcomboGcmt2(2) _
                                            & ubncat & modelcomboGcmt2(3) & ubncat & modelcomboGcmt2(4))
                            End Select
                        End If
                    Next
                End With
        End Select
        selForm = Nothing

        ' The list narrowed for the nominal model gets all its entries back. Load fills the list
        ' itself, after this handler first runs.
        If ModelCombo_IRT.SelectedIndex <> 1 AndAlso ParamCombo_IRT.Items.Count = 1 Then
            With ParamCombo_IRT
                .Items.Clear()
                ' Entries are re-added in list order, so the index again maps to nparam as index +
                ' 2.
                For i = 1 To paramcombolistIRT.Length
                    .Items.Add(paramcombolistIRT(i - 1))
                Next
                .SelectedIndex = nparamdefaultindex
            End With
        End If
        ' A fixed-parameter sheet chosen under the previous model is dropped whenever the model
        ' changes.
        FixCombo_IRT.Text = FixParamComboTop
    End Sub

    Private Sub ParamCombo_IRT_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ParamCombo_IRT.DropDown
        ' A caption is inserted at index 0 only while the list is open. DropDownClosed removes it,
        ' so each open must be paired with one close.
        ParamCombo_IRT.Items.Insert(0, paramcomboIRTtop)
    End Sub

    Private Sub ParamCombo_IRT_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ParamCombo_IRT.DropDownClosed
        With ParamCombo_IRT
            Select Case .SelectedIndex
                Case 0
                    ' The +1 skips the caption at index 0, which is removed next. The nominal
                    ' model's single entry is its default.
                    .SelectedIndex = Math.Min(nparamdefaultindex, .Items.Count - 2) + 1
            End Select
            ' Removing the caption leaves the list as it was before it opened.
            .Items.RemoveAt(0)
        End With
    End Sub

    ''' <summary>
    ''' This also runs when the handlers above set SelectedIndex in code.
    ''' </summary>
    Private Sub ParamCombo_IRT_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ParamCombo_IRT.SelectedIndexChanged
        ' Parameters fixed for another number of parameters no longer apply.
        FixCombo_IRT.Text = FixParamComboTop
    End Sub

End Class
