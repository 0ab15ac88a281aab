' Event handlers that check the SOM settings against the item grid on ItemSelectionForm and keep
' the prior checkbox and target combo consistent. A model choice that fails a check shows a
' message and returns the model combo to index 0. The target combo carries an extra top entry only
' while its list is open. DropDown adds that entry and DropDownClosed removes it, so index checks
' made on close count it.
Option Explicit On

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    Private Sub ModelCombo_SOM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModelCombo_SOM.SelectedIndexChanged
        Dim selForm As ItemSelectionForm = My.Forms.ItemSelectionForm
        Dim i As Integer

        ' jj counts checked rows, so each message names the item by its position among the checked
        ' items.
        jj = 0
        Select Case ModelCombo_SOM.SelectedIndex
            Case 1
                ' Model 1 needs scoring turned on.
                If selForm.ScoringCheckBox.CheckState = CheckState.Unchecked Then
                    MsgBox(modelcombocmt(0))
                    ModelCombo_SOM.SelectedIndex = 0
                    Exit Sub
                End If
                With selForm.ItemSelectionGridView
                    For i = 1 To .RowCount
                        If .Item(0, i - 1).Value = True Then
                            jj = jj + 1
                            ' Column 3 holds the row's category count, and it may not exceed
                            ' ubncat.
                            If .Item(3, i - 1).Value > ubncat Then
                                MsgBox(modelcomboNcmt(0) & jj & modelcomboNcmt(1) & .Item(1, i - 1).FormattedValue & modelcomboNcmt(2) _
                                        & ubncat & modelcomboNcmt(3) & ubncat & modelcomboNcmt(4))
                                ModelCombo_SOM.SelectedIndex = 0
                                Exit Sub
                            End If
                        End If
                    Next
                End With

            ' Model 2 needs scoring turned off.
            Case 2
                If selForm.ScoringCheckBox.CheckState = CheckState.Checked AndAlso ModelCombo_SOM.SelectedIndex = 2 Then
                    MsgBox(modelcombocmt(1))
                    ModelCombo_SOM.SelectedIndex = 0
                    Exit Sub
                End If
                With selForm.ItemSelectionGridView
                    For i = 1 To .RowCount
                        If .Item(0, i - 1).Value = True Then
                            jj = jj + 1
                            kk = 0
                            ' This counts the blue-coloured cells in columns 4 to 3 + n. For
                            ' example, n = 3 checks columns 4, 5 and 6, and two blue cells give kk
                            ' = 2.
                            For j = 1 To .Item(3, i - 1).Value
                                If CType(.Item(3 + j, i - 1).style.forecolor, Color) = Color.Blue Then kk = kk + 1
                            Next
                            ' These two cases only show a message. The model selection stays as it
                            ' is.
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

        ' This runs on every path that doesn't exit early, including when no case matched.
        FixCombo_SOM.Text = FixIRPComboTop
    End Sub

    Private Sub NRankTextBox_SOM_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles NRankTextBox_SOM.KeyPress
        ' Only digits and backspace reach the textbox.
        If (e.KeyChar < "0" Or e.KeyChar > "9") And e.KeyChar <> vbBack Then
            e.Handled = True
        End If
        ' This runs for every key, rejected ones included.
        FixCombo_SOM.SelectedIndex = 0
    End Sub

    Private Sub PriorCheckBox_SOM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PriorCheckBox_SOM.CheckedChanged
        ' Prior can be checked only while the target combo is at index 0.
        If PriorCheckBox_SOM.CheckState = CheckState.Checked And TargetCombo_SOM.SelectedIndex > 0 Then
            MsgBox(priorcmt1)
            PriorCheckBox_SOM.CheckState = CheckState.Unchecked
        End If
    End Sub

    Private Sub TargetCombo_SOM_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetCombo_SOM.DropDown
        ' Adds an entry at index 0 each time the list opens. DropDownClosed removes it, so
        ' while the list is open every real target sits one index higher.
        TargetCombo_SOM.Items.Insert(0, targetcombotop)
    End Sub

    Private Sub TargetCombo_SOM_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetCombo_SOM.DropDownClosed
        ' The top entry is still present here, so index 1 is the first real target. With prior
        ' checked, only that target is kept.
        If PriorCheckBox_SOM.CheckState = CheckState.Checked And TargetCombo_SOM.SelectedIndex > 1 Then
            MsgBox(priorcmt2)
            TargetCombo_SOM.SelectedIndex = 1
        End If
        With TargetCombo_SOM
            Select Case .SelectedIndex
                Case 0
                    ' The +1 offsets the top entry that is still at index 0.
                    .SelectedIndex = targetdfltSOM + 1
            End Select
            .Items.RemoveAt(0)
        End With
    End Sub

End Class
