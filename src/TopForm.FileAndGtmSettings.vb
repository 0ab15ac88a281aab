' Lets the user pick an .xlsx workbook by drag-and-drop or a file dialog and fills each
' sheet-choice combo with its sheet names. Choosing a data sheet reopens the workbook from
' FilePathText.Text and copies a fixed 20-row, 10-column block into the item selection form's
' grid, then disables this form. Every Excel read opens a hidden Excel instance, closes the
' workbook without saving and quits. The GTM handlers check the chosen model against the item grid
' and keep several GTM settings consistent, putting FixCombo_GTM back to its placeholder when
' related inputs change.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Runtime.Interopservices

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    Private Sub TopForm_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        Dim ScoreFilePath As String()

        ' Only the first dropped path is used; the extension test is an exact, case-sensitive
        ' string match, so ".XLSX" is rejected.
        ScoreFilePath = e.Data.GetData(DataFormats.FileDrop)
        Dim buf As String = e.Data.GetData(DataFormats.FileDrop)(0)
        Dim buf1 As String = Path.GetExtension(buf)

        If buf1 = ".xlsx" Then
            FilePathText.Text = buf
        Else
            ' Brings this form to the front before the message box, since a drop usually comes
            ' while another window has focus.
            Call Activate()
            MsgBox(filecmt(0))
            Exit Sub
        End If
        Dim xlApp As New Microsoft.Office.Interop.Excel.Application
        Dim xlBook As Workbook = Nothing
        Try
            xlBook = xlApp.Workbooks.Open(buf)

            xlApp.Visible = False

            With DataSheetNameCombo
                With .Items
                    .Clear()
                    ' Index 0 always holds a placeholder and sheet i lands at index i, because the
                    ' Sheets collection is 1-based; the sheet-name handler treats index 0 as "no
                    ' sheet chosen".
                    .Add(DataWSComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
                .Enabled = True
            End With

            With FixCombo_GTM
                With .Items
                    .Clear()
                    .Add(FixIRPComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            With FixCombo_SOM
                With .Items
                    .Clear()
                    .Add(FixIRPComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            With ParamCombo_IRT
                With .Items
                    .Clear()
                    ' The IRT parameter list comes from paramcombolistIRT, not from the workbook,
                    ' so it is the same for every file; the loop converts the 1-based counter to
                    ' the array's 0-based index.
                    For i = 1 To paramcombolistIRT.Length Step 1
                        .Add(paramcombolistIRT(i - 1))
                    Next
                End With
                .SelectedIndex = nparamdefaultindex
            End With

            With FixCombo_IRT
                With .Items
                    .Clear()
                    .Add(FixParamComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            With FixCombo_ATS
                With .Items
                    .Clear()
                    .Add(FixCoordComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With
        Finally
            ' The workbook is closed without saving before Excel quits, so the source file is never
            ' modified; this happens also when opening or reading throws.
            If xlBook IsNot Nothing Then xlBook.Close(False)
            xlApp.Quit()
        End Try

        xlBook = Nothing
        xlApp = Nothing
        Call Activate()
        ' A new file makes any earlier item selection invalid, so item selection and analysis stay
        ' locked until a data sheet is chosen again.
        ItemSelectionButton.Enabled = False
        AnalysisTabControl.Enabled = False

    End Sub

    Private Sub FileRefButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FileRefButton.Click
        Dim ofd As New OpenFileDialog()

        ofd.InitialDirectory = "C:\"
        ofd.Filter = filecmt(1)
        ' FilterIndex is 1-based, so the second filter pair in filecmt(1) is preselected.
        ofd.FilterIndex = 2
        ofd.Title = filecmt(2)
        ofd.RestoreDirectory = True

        Dim dr As DialogResult = ofd.ShowDialog()

        ' ダイアログで選択されたファイルの取り出し
        If dr = DialogResult.OK Then
            Console.WriteLine(ofd.FileName)
            Dim xlApp As New Microsoft.Office.Interop.Excel.Application
            ' Unlike the drag-and-drop path, this open and read are not wrapped in Try/Finally, so
            ' an exception skips the Close and Quit below.
            Dim xlBook As Workbook = xlApp.Workbooks.Open(ofd.FileName)

            xlApp.Visible = False

            With DataSheetNameCombo
                With .Items
                    .Clear()
                    .Add(DataWSComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
                .Enabled = True
            End With

            With FixCombo_GTM
                With .Items
                    .Clear()
                    .Add(FixIRPComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            With FixCombo_SOM
                With .Items
                    .Clear()
                    .Add(FixIRPComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            With ParamCombo_IRT
                With .Items
                    .Clear()
                    For i = 1 To paramcombolistIRT.Length Step 1
                        .Add(paramcombolistIRT(i - 1))
                    Next
                End With
                .SelectedIndex = nparamdefaultindex
            End With

            With FixCombo_IRT
                With .Items
                    .Clear()
                    .Add(FixParamComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            With FixCombo_ATS
                With .Items
                    .Clear()
                    .Add(FixCoordComboTop)
                    For i = 1 To xlBook.Sheets.Count Step 1
                        .Add(xlBook.Sheets(i).name)
                    Next
                End With
                .SelectedIndex = 0
            End With

            xlBook.Close(False)
            xlApp.Quit

            xlBook = Nothing
            xlApp = Nothing
            ' The path is stored only after the sheets were read; the sheet-name handler reopens
            ' the workbook from this text.
            FilePathText.Text = ofd.FileName
            ItemSelectionButton.Enabled = False
            AnalysisTabControl.Enabled = False
        End If
    End Sub

    Private Sub DataSheetNameCombo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles DataSheetNameCombo.SelectionChangeCommitted
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim nwscol As Integer
        Dim nwsrow As Integer
        Dim wsarray As Object(,)
        Dim nselectindexC As Integer
        Dim ff As ItemSelectionForm = ItemSelectionForm


        nselectindexC = DataSheetNameCombo.SelectedIndex
        ' Choosing the placeholder puts every analysis combo back to its default and reads no
        ' file; note that TargetCombo_SOM defaults to index 1, not 0.
        If nselectindexC = 0 Then
            ItemSelectionButton.Enabled = False
            AnalysisTabControl.Enabled = False
            ModelCombo_GTM.SelectedIndex = 0
            TargetCombo_GTM.SelectedIndex = 0
            FixCombo_GTM.SelectedIndex = 0
            ModelCombo_SOM.SelectedIndex = 0
            TargetCombo_SOM.SelectedIndex = 1
            FixCombo_SOM.SelectedIndex = 0
            ModelCombo_IRT.SelectedIndex = 0
            With ParamCombo_IRT
                With .Items
                    .Clear()
                    For i = 1 To paramcombolistIRT.Length Step 1
                        .Add(paramcombolistIRT(i - 1))
                    Next
                End With
                .SelectedIndex = nparamdefaultindex
            End With
            FixCombo_IRT.SelectedIndex = 0
            ModelCombo_CDA.SelectedIndex = 0
            ModelCombo_ATS.SelectedIndex = 0
            FixCombo_ATS.SelectedIndex = 0
            Exit Sub
        End If
        xlApp = New Microsoft.Office.Interop.Excel.Application
        xlBook = Nothing
        Try
            xlBook = xlApp.Workbooks.Open(FilePathText.Text)

            xlApp.Visible = False

            ' The worksheet is looked up by the name shown in the combo, which works because the
            ' combo entries are copied from the sheet names.
            xlWorksheet = xlBook.Worksheets(DataSheetNameCombo.Text)

            ' Only a fixed preview of 20 rows by 10 columns is read, whatever the sheet's actual
            ' size.
            nwscol = 10
            nwsrow = 20

            ' Range.Value on a multi-cell range returns a 1-based 2-D array indexed (row, column);
            ' empty cells come back as Nothing.
            wsarray = xlWorksheet.Range(xlWorksheet.Cells(1, 1), xlWorksheet.Cells(nwsrow, nwscol)).Value
        Finally
            If xlBook IsNot Nothing Then xlBook.Close(False)
            xlApp.Quit
        End Try
        xlWorksheet = Nothing

        With ff
            .Text = filecmt(3)
            With .Data11GridView
                .MultiSelect = False
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                ' Setting the counts to zero first clears any earlier preview; one extra row and
                ' column are then added as frozen headers, giving 21 by 11.
                .ColumnCount = 0
                .RowCount = 0
                .ColumnCount = nwscol + 1
                .RowCount = nwsrow + 1
                ' Grid indexes are (column, row), so (1, 1) is the first data cell, past the
                ' header row and column.
                .CurrentCell = ItemSelectionForm.Data11GridView(1, 1)
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                With .Rows(0)
                    .Frozen = True
                    .DefaultCellStyle.BackColor = SystemColors.Control
                End With
                With .Columns(0)
                    .Frozen = True
                    .Width = 100
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .DefaultCellStyle.BackColor = SystemColors.Control
                End With
                For j = 1 To nwscol Step 1
                    .Columns(j).Width = 60
                    For i = 1 To nwsrow Step 1
                        ' Grid Item takes (column, row) while wsarray takes (row, column), so
                        ' sheet cell B3, which is wsarray(3, 2), lands in grid Item(2, 3).
                        .Item(j, i).Value = wsarray(i, j)
                    Next
                Next
            End With


            .Show()
            .Activate()
            ' Resets the item selection form to its first step, so controls for a previous sheet's
            ' selection are cleared and disabled.
            .ScoringCheckBox.CheckState = CheckState.Unchecked
            .Data11Button.Enabled = False
            .AllItemCheckRadioButton.Enabled = False
            .AllItemUncheckRadioButton.Enabled = False
            With .ItemSelectionGridView
                .Enabled = False
                .RowCount = 0
                .ColumnCount = 5
            End With
            .ItemSelectSetButton.Enabled = False
        End With
        ' Disables this form so input goes to the item selection form.
        Me.Enabled = False

    End Sub

    Private Sub ItemSelectionButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ItemSelectionButton.Click
        Dim ff As ItemSelectionForm = ItemSelectionForm

        ' Reopens the form with the grid already loaded; nothing is reread from Excel and only the
        ' title and selection mode are set.
        ff.Show()
        ff.Text = filecmt(4)
        ff.Data11GridView.SelectionMode = DataGridViewSelectionMode.CellSelect
        Me.Enabled = False
    End Sub

    Private Sub ModelCombo_GTM_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ModelCombo_GTM.SelectedIndexChanged
        Dim itemlist As ItemSelectionForm = ItemSelectionForm
        Dim nselectmodel As Integer

        ' jj is reset here and, in both model checks, incremented once per checked row, so the
        ' messages give that row's position among checked rows only.
        jj = 0
        nselectmodel = ModelCombo_GTM.SelectedIndex
        Select Case nselectmodel
            Case 1
                ' Model 1 needs the scoring box in any state other than Unchecked, so
                ' Indeterminate is accepted.
                If itemlist.ScoringCheckBox.CheckState <> CheckState.Unchecked Then
                    With itemlist.ItemSelectionGridView
                        For ii = 1 To .RowCount Step 1
                            ' Column 0 of ItemSelectionGridView is read as the row's check state;
                            ' column 3 is compared with ubncat and column 1 names the item in the
                            ' message.
                            If .Item(0, ii - 1).Value = True Then
                                jj = jj + 1
                                If .Item(3, ii - 1).Value > ubncat Then
                                    MsgBox(modelcomboNcmt(0) & jj & modelcomboNcmt(1) & .Item(1, ii - 1).FormattedValue & modelcomboNcmt(2) & ubncat & modelcomboNcmt(3) & ubncat & modelcomboNcmt(4))
                                    ' Resetting to index 0 raises this handler again, where no
                                    ' Case matches and only the FixCombo_GTM reset runs.
                                    ModelCombo_GTM.SelectedIndex = 0
                                    Exit Sub
                                End If
                            End If
                        Next
                    End With
                Else
                    MsgBox(modelcombocmt(0))
                    ModelCombo_GTM.SelectedIndex = 0
                    Exit Sub
                End If
            Case 2
                ' Model 2 is refused only when the scoring box is fully Checked, which is the
                ' reverse of the Model 1 rule.
                If itemlist.ScoringCheckBox.CheckState = CheckState.Checked Then
                    If ModelCombo_GTM.SelectedIndex = 2 Then
                        MsgBox(modelcombocmt(1))
                        ModelCombo_GTM.SelectedIndex = 0
                        Exit Sub
                    End If
                End If
                With itemlist.ItemSelectionGridView
                    For ii = 1 To .RowCount Step 1
                        If .Item(0, ii - 1).Value = True Then
                            jj = jj + 1
                            kk = 0
                            ' For a checked row whose column 3 holds 4, columns 4 to 7 are
                            ' examined; if two of them have a blue ForeColor, kk becomes 2 and no
                            ' message is shown.
                            For mm = 1 To .Item(3, ii - 1).Value Step 1
                                Select Case .Item(3 + mm, ii - 1).style.forecolor
                                    ' Only a ForeColor equal to Color.Blue counts.
                                    Case Color.Blue
                                        kk = kk + 1
                                End Select
                            Next
                            ' Unlike the Model 1 check, these messages leave the selection in
                            ' place and keep checking the remaining rows.
                            Select Case kk
                                Case Is < 2
                                    MsgBox(modelcomboGcmt1(0) & jj & modelcomboGcmt1(1) & .Item(1, ii - 1).FormattedValue & modelcomboGcmt1(2))
                                Case Is > ubncat
                                    MsgBox(modelcomboGcmt2(0) & jj & modelcomboGcmt2(1) & .Item(1, ii - 1).FormattedValue & modelcomboGcmt2(2) & ubncat & modelcomboGcmt2(3) & ubncat & modelcomboGcmt2(4))
                            End Select
                        End If
                    Next
                End With
        End Select
        itemlist = Nothing
        ' Any model change that passes the checks puts FixCombo_GTM back to its placeholder text.
        FixCombo_GTM.Text = FixIRPComboTop
    End Sub

    Private Sub NRankTextBox_GTM_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles NRankTextBox_GTM.KeyPress
        ' Blocks every character except digits and backspace by marking the key as handled.
        If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> vbBack Then
            e.Handled = True
        End If
        ' Runs on every key press, including rejected ones, so FixCombo_GTM always returns to its
        ' placeholder.
        FixCombo_GTM.SelectedIndex = 0
    End Sub

    Private Sub PriorCheckBox_GTM_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PriorCheckBox_GTM.CheckStateChanged
        ' The prior option is allowed only while TargetCombo_GTM is at index 0; unchecking raises
        ' this event again, but the condition then fails, so it does not loop.
        If (PriorCheckBox_GTM.CheckState = CheckState.Checked And TargetCombo_GTM.SelectedIndex > 0) Then
            MsgBox(priorcmt1)
            PriorCheckBox_GTM.CheckState = CheckState.Unchecked
        End If
    End Sub

    Private Sub TargetCombo_GTM_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles TargetCombo_GTM.DropDown
        ' Each time the list opens, targetcombotop is inserted at index 0, shifting the existing
        ' entries down by one.
        TargetCombo_GTM.Items.Insert(0, targetcombotop)
    End Sub

End Class
