' Lets the user mark, on a grid preview of a worksheet, where examinee IDs, item labels, responses
' and optionally correct answers lie, then reads that block from the workbook through Excel
' Interop and lists each item's observed count and response categories for selection. The markings
' exist only as cell colors in Data11GridView: clicks paint them, and the Set handler finds the
' data's top-left cell, label row, ID column and answer row again by scanning those colors. Grid
' row and column indexes are used directly as sheet row and column numbers, so grid row 0 and
' column 0 serve as headers. Changing the missing indicator, unchecking scoring or clicking the
' preview grid empties the item list, so Set must be pressed again before items can be chosen.
' Confirming two or more items re-enables the main form, resets its analysis combos and hides this
' form.
Imports System.Drawing
Imports Microsoft.Office.Interop
Imports System.Windows.Forms

Public Class ItemSelectionForm
    Private frmscoring As String = "Score raw data"
    Private frmrtn As String = "Return"
    Private frmset As String = "Set"
    Private frmcheck As String = "Check all items"
    Private frmuncheck As String = "Uncheck all items"
    ''' <summary>
    ''' Each response equal to this value counts as missing; the combo handler sets it to empty or a
    ''' dot, and its first entry restores this initial value.
    ''' </summary>
    Friend missindex As String = "hanako example"
    ''' <summary>
    ''' 1 when correct answers are scored, else 0; it also offsets item grid column indexes, because
    ''' the answer column 4 exists only while it is 1.
    ''' </summary>
    Friend scoring As Integer = 0
    ''' <summary>
    ''' Default indexes written to the main form's IRT parameter and GTM/SOM target combos when a
    ''' selection is confirmed.
    ''' </summary>
    Private nparamdefaultindex As Integer = 1
    Private targetdfltGTM As Integer = 0
    Private targetdfltSOM As Integer = 1
    ''' <summary>
    ''' Number of items read by the last Set; the check-all, uncheck-all and confirm handlers loop
    ''' over that many item rows.
    ''' </summary>
    Private testlength As Integer
    Private nitem As Integer
    ''' <summary>
    ''' Last column and row indexes of the preview grid, captured once at load.
    ''' </summary>
    Private vcol As Integer
    Private vrow As Integer
    ''' <summary>
    ''' Column and row of the cell last clicked.
    ''' </summary>
    Private acol As Integer
    Private arow As Integer
    ''' <summary>
    ''' Top-left cell of the marked data block, found by scanning colors; -1 when no block is
    ''' marked.
    ''' </summary>
    Friend skycol As Integer
    Friend skyrow As Integer
    ''' <summary>
    ''' ID column and label row; bluerow is also the sheet row from which item labels are read.
    ''' </summary>
    Friend bluecol As Integer
    Private bluerow As Integer
    ''' <summary>
    ''' Row of the correct answers, -1 when none is marked at the time Set reads the sheet.
    ''' </summary>
    Private orarow As Integer

    ''' <summary>
    ''' These colors carry the marking: background marks the data block and the label row or ID
    ''' column, text color marks the answer row.
    ''' </summary>
    Private datacolor = Color.SkyBlue
    Private labelIDcolor = Color.SpringGreen
    Private correctcolor = Color.OrangeRed
    Private strlabel = "Label"
    Private strmiss = "Missing indicator"
    Private itemselecttip As String() = New String() {"N of observed responses", "N of categories", "Category 1"}
    Private missingcmt As String = "If the missing indicator is not specified, missing data will automatically be handled as incorrect responses."
    Private scoringcmt As String() = New String() {"Specify row entries indicating correct answers.", "Correct answer", "Specify top-left data entry."}
    Private data11cmt As String() = New String() {"Specify top-left data entry first.", "Var. ", "  Sub. ", "  Correct Ans.", "Allocate IDs to all examinees.", "Allocate labels to all items.", "Select items to be analyzed."}
    Private itemselectcmt As String = "Select two or more items."

    ''' <summary>
    ''' Sets captions, locks the main form's ORP checkboxes until a blank or dot missing indicator
    ''' is chosen, and records the preview grid's size.
    ''' </summary>
    Private Sub ItemSelectionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ScoringCheckBox.Text = frmscoring
        ItemSelectReturnButton.Text = frmrtn
        Data11Button.Text = frmset
        AllItemCheckRadioButton.Text = frmcheck
        AllItemUncheckRadioButton.Text = frmuncheck
        ItemSelectSetButton.Text = frmset
        TopForm.ORPCheckBox_GTM.Enabled = False
        TopForm.ORPCheckBox_SOM.Enabled = False
        ' COMBO Missing
        With Data11GridView
            ' Every color scan below relies on the preview grid keeping this size.
            vcol = .Columns.Count - 1
            vrow = .Rows.Count - 1
        End With
        With MissingCombo
            .Items.Add(strmiss)
            .Items.Add("(blank)")
            .Items.Add("(dot)")
            ' Selecting the first entry raises SelectedIndexChanged, whose handler sets
            ' ItemSelectionGridView to 5 + scoring columns before the headers of columns 1 to 4
            ' are set below.
            .SelectedIndex = 0
        End With
        MissIndicatorToolTip.SetToolTip(MissingCombo, missingcmt)
        ' Item Selection Grid view
        With ItemSelectionGridView
            .Columns(1).HeaderText = strlabel
            .Columns(2).ToolTipText = itemselecttip(0)
            .Columns(3).ToolTipText = itemselecttip(1)
            .Columns(4).ToolTipText = itemselecttip(2)
        End With
    End Sub

    '　COMBOBOX MissingCombo
    Private Sub MissingCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MissingCombo.SelectedIndexChanged
        ' Categories and observed counts depend on the missing indicator, so the listed items are
        ' dropped and selection stays locked until Set reads the sheet again.
        AllItemCheckRadioButton.Enabled = False
        AllItemUncheckRadioButton.Enabled = False
        ItemSelectSetButton.Enabled = False
        ' Item Selection Grid update
        With ItemSelectionGridView
            .RowCount = 0
            ' Base layout: check, label, observed count, category count, the answer column when
            ' scoring, then one category column.
            .ColumnCount = 5 + scoring
            .Enabled = False
        End With
        ' missing indicator
        Select Case MissingCombo.SelectedIndex
            ' The first entry restores the initial value and disables the main form's ORP
            ' checkboxes again. Only the blank or dot indicator enables them.
            Case 0
                missindex = "hanako example"
                TopForm.ORPCheckBox_GTM.Enabled = False
                TopForm.ORPCheckBox_SOM.Enabled = False
                Exit Sub
            Case 1 : missindex = ""
            Case 2 : missindex = "."
            Case Else
        End Select
        TopForm.ORPCheckBox_GTM.Enabled = True
        TopForm.ORPCheckBox_SOM.Enabled = True
    End Sub

    ' CHECKBOX ScoringCheckBox
    Private Sub ScoringCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScoringCheckBox.CheckedChanged
        ' Checking adds the answer column and switches the preview to whole-row selection so a row
        ' can be picked as correct answers; unchecking removes that column, empties the item list
        ' and clears the answer row marking.
        Select Case ScoringCheckBox.CheckState
            Case CheckState.Checked
                scoring = 1
                Me.Text = scoringcmt(0)
                Data11GridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                With ItemSelectionGridView
                    ' Inserting at 4 puts the answer column before the category columns, matching
                    ' the 3 + scoring + x offsets Set uses for categories.
                    .Columns.Insert(4, New DataGridViewTextBoxColumn)
                    With .Columns(4)
                        .HeaderText = "A"
                        .ToolTipText = scoringcmt(1)
                        .Width = 50
                        .MinimumWidth = 25
                        .ReadOnly = True
                        .SortMode = DataGridViewColumnSortMode.NotSortable
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    End With
                End With
            Case CheckState.Unchecked
                scoring = 0
                Me.Text = scoringcmt(2)
                AllItemCheckRadioButton.Enabled = False
                AllItemUncheckRadioButton.Enabled = False
                ItemSelectSetButton.Enabled = False
                With ItemSelectionGridView
                    .RowCount = 0
                    ' Removing column 4 and setting ColumnCount to 5 leaves the unscored layout.
                    .Columns.RemoveAt(4)
                    .ColumnCount = 5
                    .Enabled = False
                End With
                With Data11GridView
                    .SelectionMode = DataGridViewSelectionMode.CellSelect
                    ' Only the first row found with answer-colored text is reset, since one answer
                    ' row is marked at a time.
                    For j = 1 To vrow
                        If .Item(0, j).Style.ForeColor = correctcolor Then
                            .Item(0, j).Value = ""
                            For i = 0 To vcol
                                .Item(i, j).Style.ForeColor = Color.Black
                            Next
                            Exit For
                        End If
                    Next
                End With
        End Select
    End Sub

    ' GRID Data11GridView
    Private Sub Data11GridView_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Data11GridView.CellMouseClick
        ' Each click first locates the marked block: skyrow from the last column and skycol from
        ' the last row, because a painted block always reaches the grid's right and bottom edges.
        With Data11GridView
            skycol = -1
            skyrow = -1
            With .CurrentCell
                acol = .ColumnIndex
                arow = .RowIndex
            End With
            ' This loop stops at skyrow, so bluerow is taken only from rows above the data.
            For j = 1 To vrow
                ' The label row of this sheet, not the one an earlier Set read.
                If .Item(0, j).Style.BackColor = labelIDcolor Then bluerow = j
                With .Item(vcol, j)
                    If .Style.BackColor = datacolor Then
                        skyrow = .RowIndex
                        Exit For
                    End If
                End With
            Next
            For i = 1 To vcol
                With .Item(i, vrow)
                    If .Style.BackColor = datacolor Then
                        skycol = .ColumnIndex
                        Exit For
                    End If
                End With
            Next
            ' A scored click needs a marked block; unchecking here also runs the Unchecked branch
            ' of ScoringCheckBox, which removes the answer column.
            Select Case scoring
                Case 1
                    Select Case skyrow
                        Case -1
                            MsgBox(data11cmt(0))
                            ' jcmt : 左上から選択すべし
                            ScoringCheckBox.CheckState = CheckState.Unchecked
                            Exit Sub
                        Case Else
                    End Select
                Case Else
            End Select
            ' Any click that gets this far invalidates the previous read: the item list is emptied
            ' and Set is locked until a branch below re-enables it.
            Data11Button.Enabled = False
            AllItemCheckRadioButton.Enabled = False
            AllItemUncheckRadioButton.Enabled = False
            ItemSelectSetButton.Enabled = False
            With ItemSelectionGridView
                .RowCount = 0
                .ColumnCount = 5 + scoring
                .Enabled = False
            End With
            Select Case scoring
                Case 1
                    ' Clicks on data rows, the header row or the label row do not mark an answer
                    ' row; they only re-enable Set.
                    Select Case arow
                        Case Is >= skyrow
                            Data11Button.Enabled = True
                            Exit Sub
                        Case 0, bluerow
                            Data11Button.Enabled = True
                            Exit Sub
                        Case Else
                    End Select
                Case Else
                    ' Unscored clicks: the corner cell clears all markings, a row header above the
                    ' data moves the label row, a column header left of the data moves the ID
                    ' column, and an inner cell starts a new block.
                    Select Case (acol + arow)
                        Case 0
                        Case Else : Select Case acol
                                ' With no block a row header click does nothing, and on a data row
                                ' it leaves the markings unchanged.
                                Case 0
                                    Select skyrow
                                        Case -1
                                            Exit Sub
                                        Case Else
                                            Select Case arow
                                                Case Is >= skyrow
                                                    Data11Button.Enabled = True
                                                    Exit Sub
                                                Case Else
                                            End Select
                                    End Select
                                Case Else
                            End Select
                            Select Case arow
                                Case 0
                                    Select Case skycol
                                        Case -1
                                            Exit Sub
                                        Case Else
                                            Select Case acol
                                                Case Is >= skycol
                                                    Data11Button.Enabled = True
                                                    Exit Sub
                                                Case Else
                                            End Select
                                    End Select
                                Case Else
                            End Select
                            Select Case acol
                                Case 0
                                    GoTo lefttop
                                Case Else : Select Case arow
                                        Case 0
                                            GoTo leftup
                                        Case Else : Select Case acol
                                                ' A new block starts only from columns 2 to vcol - 1
                                                ' and rows 2 to vrow - 1: clicks in the first or
                                                ' last column or row exit here, so the ID column and
                                                ' label row land on real sheet columns and rows and
                                                ' the block has at least two rows and two columns.
                                                Case 1, vcol
                                                    Select Case skycol
                                                        Case -1
                                                            Exit Sub
                                                        Case Is <= vcol
                                                            Data11Button.Enabled = True
                                                            Exit Sub
                                                        Case Else
                                                    End Select
                                                Case Else
                                            End Select
                                            Select Case arow
                                                Case 1, vrow
                                                    Select Case skyrow
                                                        Case -1
                                                            Exit Sub
                                                        Case Is <= vrow
                                                            Data11Button.Enabled = True
                                                            Exit Sub
                                                        Case Else
                                                    End Select
                                                Case Else
                                            End Select
                                    End Select
                            End Select
                    End Select
                    ' Every header caption and color is cleared before the new block is painted.
                    For r = 1 To vrow
                        With .Item(0, r)
                            .Value = ""
                            .Style.BackColor = SystemColors.Control
                        End With
                    Next
                    For c = 1 To vcol
                        With .Item(c, 0)
                            .Value = ""
                            .Style.BackColor = SystemColors.Control
                        End With
                        For r = 1 To vrow
                            .Item(c, r).Style.BackColor = Color.White
                        Next
                    Next
                    ' A corner click stops here, leaving the grid cleared.
                    Select Case acol + arow
                        Case 0
                            Exit Sub
                    End Select
                    ' Example: clicking column 3, row 5 puts ID over column 2, the label caption
                    ' beside row 4, Var. 1 over column 3 and Sub. 1 beside row 5, and colors
                    ' columns 3 to vcol of rows 5 to vrow as data.
                    For c = 0 To vcol
                        Select Case c
                            Case acol - 1
                                .Item(c, 0).Value = "ID"
                            Case Is >= acol
                                .Item(c, 0).Value = data11cmt(1) & (c - acol + 1)
                            Case Else
                        End Select
                        ' The whole row arow - 1 becomes the label row; the next loop makes the
                        ' whole column acol - 1 the ID column.
                        .Item(c, arow - 1).Style.BackColor = labelIDcolor
                    Next
                    For r = 0 To vrow
                        Select Case r
                            Case arow - 1
                                .Item(0, r).Value = "  " & strlabel
                            Case Is >= arow
                                .Item(0, r).Value = data11cmt(2) & (r - arow + 1)
                            Case Else
                        End Select
                        .Item(acol - 1, r).Style.BackColor = labelIDcolor
                    Next
                    For c = acol To vcol
                        For r = arow To vrow
                            .Item(c, r).Style.BackColor = datacolor
                        Next
                    Next
                    Data11Button.Enabled = True
                    Exit Sub
' Moves the label row above the data: the old row loses its color except in the ID column, whose
' header keeps labelIDcolor, and the clicked row is painted.
lefttop:
                    For r = 1 To (skyrow - 1)
                        If .Item(0, r).Style.BackColor = labelIDcolor Then
                            With .Item(0, r)
                                .Value = ""
                                .Style.BackColor = SystemColors.Control
                            End With
                            For c = 1 To vcol
                                If .Item(c, 0).Style.BackColor <> labelIDcolor Then
                                    .Item(c, r).Style.BackColor = Color.White
                                End If
                            Next
                        End If
                    Next
                    With .Item(0, arow)
                        .Value = "  " & strlabel
                        .Style.BackColor = labelIDcolor
                    End With
                    For c = 1 To vcol
                        .Item(c, arow).Style.BackColor = labelIDcolor
                    Next
                    Data11Button.Enabled = True
                    Exit Sub
' Moves the ID column left of the data: the old column loses its color except in the label row,
' whose row header keeps labelIDcolor, and the clicked column is painted.
leftup:
                    For c = 1 To (skycol - 1)
                        If .Item(c, 0).Style.BackColor = labelIDcolor Then
                            With .Item(c, 0)
                                .Value = ""
                                .Style.BackColor = SystemColors.Control
                            End With
                            For r = 1 To vrow
                                If .Item(0, r).Style.BackColor <> labelIDcolor Then
                                    .Item(c, r).Style.BackColor = Color.White
                                End If
                            Next
                        End If
                    Next
                    With .Item(acol, 0)
                        .Value = "ID"
                        .Style.BackColor = labelIDcolor
                    End With
                    For r = 1 To vrow
                        .Item(acol, r).Style.BackColor = labelIDcolor
                    Next
                    Data11Button.Enabled = True
                    Exit Sub
            End Select
            ' Scored clicks on a row above the data end here: the previous answer row is cleared
            ' and the clicked row gets answer-colored text from the data's first column to the
            ' last.
            For r = 1 To (skyrow - 1)
                If .Item(0, r).Style.ForeColor = correctcolor Then
                    ' jcmt:上下いずれかのボーダーを超えてドラッグしてきたとき、前に塗った部分を消す
                    .Item(0, r).Value = ""
                    For c = 0 To vcol
                        .Item(c, r).Style.ForeColor = Color.Black
                    Next
                    Exit For
                End If
            Next
            With .Item(0, arow)
                .Value = data11cmt(3)
                .Style.ForeColor = correctcolor
            End With
            For c = skycol To vcol
                .Item(c, arow).Style.ForeColor = correctcolor
            Next
            Data11Button.Enabled = True
        End With
    End Sub

    ' BUTTON Data11Button
    Private Sub data11Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Data11Button.Click
        ' Re-reads the markings, checks them, copies the marked block from the workbook and fills
        ' the item list with one row per item.
        Dim allbookarr As Excel.Application
        Dim allbook As Excel.Workbook
        Dim allsheet As Excel.Worksheet
        Dim itemnumber As Integer
        Dim totalnumber As Long
        Dim part1 As Object(,)
        Dim part11 As Object(,)
        Dim part12 As Object(,)
        Dim answers(,) As String
        Dim correctanswers() As String
        Dim observed(,) As Integer
        Dim maxnumber As Integer

        With Data11GridView
            ' The scan stops at skyrow, so label and answer rows come from rows above the data;
            ' when several are colored the last one wins.
            orarow = -1
            For r = 1 To vrow
                If .Item(0, r).Style.BackColor = labelIDcolor Then
                    bluerow = .Item(0, r).RowIndex
                End If
                If .Item(0, r).Style.ForeColor = correctcolor Then
                    orarow = .Item(0, r).RowIndex
                End If

                If .Item(vcol, r).Style.BackColor = datacolor Then
                    skyrow = .Item(vcol, r).RowIndex
                    Exit For
                End If
            Next
            For c = 1 To vcol
                If .Item(c, 0).Style.BackColor = labelIDcolor Then
                    bluecol = .Item(c, 0).ColumnIndex
                End If
                If .Item(c, vrow).Style.BackColor = datacolor Then
                    skycol = .Item(c, vrow).ColumnIndex
                    Exit For
                End If
            Next
            ' The first two data rows need an ID and the first two items a label, because the End
            ' lookups below extend from these cells to find the last ID and label.
            For i = 0 To 1
                If .Item(bluecol, skyrow + i).FormattedValue = "" Then
                    MsgBox(data11cmt(4))
                    Exit Sub
                End If
                If .Item(skycol + i, bluerow).FormattedValue = "" Then
                    MsgBox(data11cmt(5))
                    Exit Sub
                End If
            Next
            ' Without a marked answer row scoring is turned off, and row 1 is read in its place so
            ' the range stays valid; those values are written to the grid only when scoring is 1.
            Select Case orarow
                Case -1
                    ScoringCheckBox.CheckState = CheckState.Unchecked
                    orarow = 1
                Case Else
            End Select
        End With

        ' 選択した範囲をオブジェクトに移す。
        allbookarr = New Excel.Application()
        allbook = Nothing
        Try
            ' The sheet is opened from the workbook rather than read from the preview, with Excel
            ' kept hidden; the Finally block closes it without saving and quits Excel even when a
            ' lookup fails.
            allbook = allbookarr.Workbooks.Open(TopForm.FilePathText.Text)
            allbookarr.Visible = False
            allsheet = allbook.Worksheets(TopForm.DataSheetNameCombo.Text)
            With allsheet
                ' Example: with items starting at skycol 3 and labels running to column 12,
                ' itemnumber is 12 and testlength 10; IDs running from skyrow 5 to row 104 give
                ' totalnumber 100.
                itemnumber = .Cells(bluerow, skycol).End(Excel.XlDirection.xlToRight).column  '各行の最後の項目番号
                testlength = itemnumber - skycol + 1
                totalnumber = .Cells(skyrow, bluecol).End(Excel.XlDirection.xlDown).row - skyrow + 1 '総データ数
                ' Range.Value returns 1-based two-dimensional arrays, which is why the loops below
                ' index part1, part11 and part12 from 1; the two-cell checks above keep each range
                ' larger than one cell.
                part1 = .Range(.Cells(skyrow, skycol), .Cells(skyrow + totalnumber - 1, skycol + testlength - 1)).Value
                part11 = .Range(.Cells(bluerow, skycol), .Cells(bluerow, itemnumber)).Value
                part12 = .Range(.Cells(orarow, skycol), .Cells(orarow, itemnumber)).Value
            End With
        Finally
            If allbook IsNot Nothing Then allbook.Close(False)
            allbookarr.Quit()
        End Try
        allbook = Nothing
        allsheet = Nothing


        ' Part1, Part11, Part12
        With ItemSelectionGridView
            ' Clearing to zero first drops the values and category columns left from an earlier
            ' read.
            .RowCount = 0
            .ColumnCount = 5 + scoring
            .RowCount = testlength
            ReDim answers(totalnumber - 1, testlength - 1)
            ReDim correctanswers(testlength - 1)
            ReDim observed(totalnumber - 1, testlength - 1)
            ' Counts the category columns in the grid, starting at the one column that 5 + scoring
            ' provides.
            maxnumber = 1

            For c = 1 To testlength

                correctanswers(c - 1) = part12(1, c)

                For examinee = 1 To totalnumber

                    answers(examinee - 1, c - 1) = part1(examinee, c)

                    ' An answer counts as observed unless it equals missindex; v below sums these
                    ' flags per item.
                    If answers(examinee - 1, c - 1) = missindex Then
                        observed(examinee - 1, c - 1) = 0
                    Else
                        observed(examinee - 1, c - 1) = 1
                    End If

                Next

                Dim v As Integer = 0
                Dim sortedanswers(totalnumber - 1) As String
                For examinee = 1 To totalnumber
                    sortedanswers(examinee - 1) = answers(examinee - 1, c - 1)
                    v = v + observed(examinee - 1, c - 1)
                Next
                ' Sorting brings equal answers together, so each change between neighbours that is
                ' not missing marks one more category; the order is string order, so 10 comes
                ' before 2.
                Array.Sort(sortedanswers)
                Dim x As Integer = 0
                ' 4th + 1iterm catefory 1
                If sortedanswers(0) <> missindex Then
                    x = 1
                    With .Item(3 + scoring + x, c - 1)
                        Select Case sortedanswers(0)
                            Case "" : .Value = "(blank)"
                            Case "." : .Value = "(dot)"
                            Case Else : .Value = sortedanswers(0) : If (Double.TryParse(sortedanswers(0), Nothing)) Then .Style.ForeColor = Color.Blue
                        End Select
                    End With
                End If

                For examinee = 1 To totalnumber - 1
                    If sortedanswers(examinee - 1) <> sortedanswers(examinee) AndAlso sortedanswers(examinee) <> missindex Then
                        x = x + 1
                        ' A column is added only when an item has more categories than any earlier
                        ' item, so the grid ends with as many category columns as the largest item
                        ' needs.
                        If x > maxnumber Then
                            maxnumber = x
                            .Columns.Add(New DataGridViewTextBoxColumn)
                            With .Columns(3 + scoring + x)
                                .HeaderText = "C" & x
                                .ToolTipText = "Category " & x
                                .Width = 50
                                .MinimumWidth = 25
                                .ReadOnly = True
                                .SortMode = DataGridViewColumnSortMode.NotSortable
                                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                            End With
                        End If
                        With .Item(3 + scoring + x, c - 1)
                            Select Case sortedanswers(examinee)
                                Case "" : .Value = "(blank)"
                                Case "." : .Value = "(dot)"
                                Case Else : .Value = sortedanswers(examinee) : If (Double.TryParse(sortedanswers(examinee), Nothing)) Then .Style.ForeColor = Color.Blue
                            End Select
                        End With
                    End If
                Next
                ' Items with no observed responses or a single category start unchecked; the item
                ' grid's click handler will not toggle them.
                If v = 0 Or x = 1 Then
                    .Item(0, c - 1).Value = False
                Else
                    .Item(0, c - 1).Value = True
                End If

                .Item(1, c - 1).Value = part11(1, c)
                .Item(2, c - 1).Value = v
                .Item(3, c - 1).Value = x

                With Me.ItemSelectionGridView
                    Select Case scoring
                        Case 1
                            .Item(4, c - 1).Value = correctanswers(c - 1)
                        Case Else
                    End Select
                End With
            Next
        End With
        ' Shrinking the examinee-by-item arrays releases their memory once the list is filled.
        ReDim answers(0, 0)
        ReDim observed(0, 0)


        ItemSelectionGridView.Enabled = True
        Me.Text = data11cmt(6)
        ' When this button was not already checked, checking it raises its handler, which ticks
        ' every item, including those left unchecked above.
        With AllItemCheckRadioButton
            .Enabled = True
            .Checked = True
        End With

        AllItemUncheckRadioButton.Enabled = True
        ItemSelectSetButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on any change of this button's state, gaining or losing its check, and ticks every
    ''' listed item without reading Checked.
    ''' </summary>
    Private Sub AllItemRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllItemCheckRadioButton.CheckedChanged
        With ItemSelectionGridView
            For c = 1 To testlength
                .Item(0, c - 1).Value = True
            Next
        End With
    End Sub
    ''' <summary>
    ''' Like the handler above, it runs whether the button gains or loses its check.
    ''' </summary>
    Private Sub AllItemUncheckRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllItemUncheckRadioButton.CheckedChanged
        With ItemSelectionGridView
            For c = 1 To testlength
                .Item(0, c - 1).Value = False
            Next
        End With
    End Sub

    Private Sub ItemSelectionGridView_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ItemSelectionGridView.CellMouseClick
        With ItemSelectionGridView
            ' arow is shared with the preview grid's handler, which reassigns it on each of its
            ' own clicks.
            arow = .CurrentCell.RowIndex
            ' Toggling is skipped for items with no observed responses or a single category,
            ' matching the defaults Set gave them.
            If Not (.Item(2, arow).Value = 0 Or .Item(3, arow).Value = 1) Then
                With .Item(0, arow)
                    Select Case .Value
                        Case True
                            .Value = False
                        Case False
                            .Value = True
                    End Select
                End With
            End If
        End With
    End Sub

    ' BUTTON ItemSelectSetButton
    Private Sub ItemSelectsetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemSelectSetButton.Click
        With ItemSelectionGridView
            ' Counts ticked rows; fewer than two leaves the form open with a message.
            nitem = 0
            For i = 1 To testlength
                If .Item(0, i - 1).Value = True Then
                    nitem = nitem + 1
                End If
            Next
        End With
        If nitem < 2 Then
            MsgBox(itemselectcmt)
        Else

            ' Confirming re-enables the main form and resets its analysis combos to their first
            ' entries or to the defaults held in the fields above.
            With TopForm
                .Enabled = True
                .ItemSelectionButton.Enabled = True
                .AnalysisTabControl.Enabled = True
                .ModelCombo_GTM.SelectedIndex = 0
                .TargetCombo_GTM.SelectedIndex = targetdfltGTM
                .FixCombo_GTM.SelectedIndex = 0
                .ModelCombo_SOM.SelectedIndex = 0
                .TargetCombo_SOM.SelectedIndex = targetdfltSOM
                .FixCombo_SOM.SelectedIndex = 0
                .ModelCombo_IRT.SelectedIndex = 0
                .ParamCombo_IRT.SelectedIndex = nparamdefaultindex
                .FixCombo_IRT.SelectedIndex = 0
                .ModelCombo_CDA.SelectedIndex = 0
                .FixCombo_ATS.SelectedIndex = 0
            End With
            ' Hidden rather than closed, so this instance keeps its grids and fields.
            Me.Hide()
        End If
    End Sub

    'ItemSelectionLinkLabel_LinkClicked
    Private Sub ItemSelectionLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles ItemSelectionLinkLabel.LinkClicked
        ' Marks the link visited and opens the help page with the system's default handler.
        ItemSelectionLinkLabel.LinkVisited = True
        System.Diagnostics.Process.Start("http://help.example/exmk/HLP002.htm")
    End Sub


    'ItemSelectReturnButton_Click
    Private Sub ItemSelectReturnButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemSelectReturnButton.Click
        ' Returns to the main form without counting or applying the selection.
        TopForm.Enabled = True
        Me.Hide()
    End Sub
End Class
