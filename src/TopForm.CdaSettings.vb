' Checks the model chosen in ModelCombo_CDA against the items ticked in ItemSelectionForm's grid,
' then sets the labels of two check boxes to match. Index 0 is always accepted. Index 1 needs
' ScoringCheckBox checked and each selected item's category count to be no more than ubncat. Index
' 2 needs it unchecked and counts each item's blue-marked categories. A rejected choice shows a
' message and resets the combo to 0, which fires this handler again for index 0.
Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    Private Sub ModelCombo_CDA_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ModelCombo_CDA.SelectedIndexChanged

        With ItemSelectionForm

            ' jj numbers the selected items in grid order so messages can name the failing one,
            ' for example 2 for the second ticked row; it restarts at zero on each change.
            jj = 0

            Select Case ModelCombo_CDA.SelectedIndex
                Case 0
                    BiserialCheckBox_CDA.Text = topoutbi
                    TetraCheckBox_CDA.Text = topouttetra
                Case 1
                    If .ScoringCheckBox.CheckState = CheckState.Unchecked Then
                        MsgBox(modelcombocmt(0))
                        ModelCombo_CDA.SelectedIndex = 0
                        Exit Sub
                    End If
                    With .ItemSelectionGridView
                        ' Rows are counted from 1, so cells use j - 1. Column 0 marks selection,
                        ' column 1 holds the name shown in messages, and column 3 holds the
                        ' category count.
                        For j = 1 To .RowCount
                            If .Item(0, j - 1).Value = True Then
                                jj += 1
                                If .Item(3, j - 1).Value > ubncat Then    '順序型反応の数がubncatを超えた場合
                                    MsgBox(modelcomboNcmt(0) & jj & modelcomboNcmt(1) & .Item(1, j - 1).FormattedValue & modelcomboNcmt(2) & ubncat & modelcomboNcmt(3) & ubncat & modelcomboNcmt(4))
                                    ModelCombo_CDA.SelectedIndex = 0
                                    Exit Sub
                                End If
                            End If
                        Next
                    End With
                    BiserialCheckBox_CDA.Text = topoutbi
                    TetraCheckBox_CDA.Text = topouttetra

                Case 2
                    If .ScoringCheckBox.CheckState = CheckState.Checked Then
                        Select Case ModelCombo_CDA.SelectedIndex
                            Case 2
                                MsgBox(modelcombocmt(1))     '順序型カテゴリーを持つ項目でGradedはできない
                                ModelCombo_CDA.SelectedIndex = 0
                                Exit Sub
                        End Select
                    End If
                    With .ItemSelectionGridView
                        For j = 1 To .RowCount
                            If .Item(0, j - 1).Value = True Then
                                jj += 1
                                kk = 0
                                ' Category cells start at column 4, so an item with count 3 checks
                                ' columns 4 to 6, and kk counts the blue ones.
                                For jk = 1 To .Item(3, j - 1).Value

                                    If .Item(3 + jk, j - 1).style.forecolor = Color.Blue Then kk += 1
                                Next
                                ' Fewer than 2 or more than ubncat marked categories only show a
                                ' message; scanning continues and index 2 stays selected.
                                Select Case kk
                                    Case Is < 2
                                        MsgBox(modelcomboGcmt1(0) & jj & modelcomboGcmt1(1) & .Item(1, j - 1).FormattedValue & modelcomboGcmt1(2))  '指定順序型カテゴリー数が１
                                    Case Is > ubncat
                                        MsgBox(modelcomboGcmt2(0) & jj & modelcomboGcmt2(1) & .Item(1, j - 1).FormattedValue & modelcomboGcmt2(2) & ubncat & modelcomboGcmt2(3) & ubncat & modelcomboGcmt2(4))  '指定順序型カテゴリー数がubncat超
                                End Select
                            End If
                        Next
                    End With
                    ' Only index 2 uses these texts; indexes 0 and 1 use topoutbi and topouttetra.
                    BiserialCheckBox_CDA.Text = topoutpoly
                    TetraCheckBox_CDA.Text = topoutpolycho


            End Select
        End With

    End Sub

End Class
