' Lets the user pick a worksheet of fixed item response probabilities for a GTM run. It loads that
' sheet through Excel from the workbook in FilePathText and lays it out in FixIRPForm's grid for
' the items checked in ItemSelectionForm. The selection handler sets the shared fields equating,
' model, polytomous, graded and nrank, and copies the sheet range into an array. It then builds
' per-item name, category and grid-row arrays from the selection grid, and fills, checks and
' colours the grid. An invalid value shows a message and jumps to ResetCombos; on success this
' form is disabled while FixIRPForm is shown.
Imports Microsoft.Office.Interop   '後期バインディング（Excel記述に必要）
Imports Microsoft.Office.Interop.Excel

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The selection is moved before the first item is removed, so an index of 0, or any index
    ''' above 1 while PriorCheckBox_GTM is checked, becomes index 1 before the list shrinks by one.
    ''' </summary>
    Private Sub TargetCombo_GTM_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetCombo_GTM.DropDownClosed
        If PriorCheckBox_GTM.CheckState = CheckState.Checked And TargetCombo_GTM.SelectedIndex > 1 Then
            MsgBox(priorcmt2)
            TargetCombo_GTM.SelectedIndex = 1
        End If
        Select Case TargetCombo_GTM.SelectedIndex
            Case 0
                TargetCombo_GTM.SelectedIndex = 1
        End Select
        TargetCombo_GTM.Items.RemoveAt(0)
    End Sub

    ''' <summary>
    ''' Runs when a sheet is chosen in FixCombo_GTM and drives the whole load, check and display
    ''' sequence described above.
    ''' </summary>
    Private Sub FixCombo_GTM_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles FixCombo_GTM.SelectionChangeCommitted
        Select Case FixCombo_GTM.Text
            ' Choosing the entry equal to FixIRPComboTop turns equating off. Choosing the sheet
            ' already named in DataSheetNameCombo is refused with a message, and the combo returns
            ' to index 0.
            Case FixIRPComboTop
                equating = 0
                Exit Sub
            Case DataSheetNameCombo.Text
                MsgBox(fixformcmt(0))
                FixCombo_GTM.SelectedIndex = 0
                equating = 0
                Exit Sub
            Case Else
                equating = 1
                model = ModelCombo_GTM.SelectedIndex
                ' Math.Sign maps model index 0 to polytomous 0 and any higher index to 1. graded
                ' is 0 for indexes 0 and 1, 1 for index 2, and 2 for larger indexes.
                polytomous = Math.Sign(ModelCombo_GTM.SelectedIndex)
                graded = Math.Sign(ModelCombo_GTM.SelectedIndex - 2) + 1
                ' nrank is used below as the number of rank columns both in the sheet range and in
                ' the grid.
                nrank = NRankTextBox_GTM.Text
        End Select

        'dataファイルの内容を配列にコピー
        Dim myExcel As New Excel.Application
        Dim myBooks As Workbook = Nothing
        Dim mySheet2 As Worksheet
        Dim i1 As Integer = 2
        Dim j1, k1 As Integer
        Dim datasheet(,) As Object
        Dim Area As Range
        ' Excel is closed and quit here, also when opening or reading throws, and before any
        ' check that jumps to ResetCombos. Closing with False discards any changes.
        Try
            myBooks = myExcel.Workbooks.Open(FilePathText.Text)
            myExcel.Visible = False
            mySheet2 = CType(myBooks.Worksheets(FixCombo_GTM.Text), Worksheet)
            With mySheet2
                ' The end of the column is searched in the category column when polytomous,
                ' because item names there may be blank on later rows. If that column runs from
                ' row 2 to row 5, k1 is 3.
                k1 = .Cells(i1, polytomous + 1).End(XlDirection.xlDown).row - i1
                ' The range starts at header row 2 and spans the item name column, the category
                ' column when polytomous, then nrank rank columns.
                Area = .Range(.Cells(i1, 1), .Cells(i1 + k1, polytomous + 1 + nrank))
            End With
            ' The range value is a 1-based two-dimensional array. Its row 1 is the header, and the
            ' data rows are 2 to k1+1.
            datasheet = Area.Value()
        Finally
            If myBooks IsNot Nothing Then myBooks.Close(False)
            myExcel.Quit()
        End Try
        ' Blank item names are copied down from the row above, so every category row of an item
        ' written once can be matched by name later.
        For j1 = 2 To k1 + 1
            If (CStr(datasheet(j1, 1)) = "") Then
                datasheet(j1, 1) = datasheet(j1 - 1, 1)
            End If
        Next j1
        myBooks = Nothing
        With ItemSelectionForm.ItemSelectionGridView
            testlength = .RowCount
            ' maxncat counts the columns from C1Column to the last one, which bounds the
            ' categories per item.
            maxncat = .ColumnCount - .Columns("C1Column").Index
            nitem = 0
            ' Only rows whose first column is checked count, and nitem sizes all the per-item
            ' arrays below.
            For i = 1 To testlength
                If .Item(0, i - 1).Value = True Then
                    nitem = nitem + 1
                End If
            Next
        End With
        Dim itemname(nitem - 1) As String
        Dim datacategory(nitem - 1, maxncat - 1) As String
        Dim datarank(nitem - 1) As Integer
        ' datacolumn is a running sum giving the grid row where each item's block starts. With
        ' ranks 3 and 2 it holds 1, 4 and 6, and the last entry is also the polytomous grid's row
        ' count.
        Dim datacolumn(nitem) As Integer
        datacolumn(0) = 1
        With ItemSelectionForm.ItemSelectionGridView
            jj = 0
            For i = 1 To testlength
                If .Item(0, i - 1).Value = True Then
                    jj = jj + 1
                    itemname(jj - 1) = CType(.Item(1, i - 1).Value, String)
                    ' For graded 0, the category count comes from column 3 and that many cells are
                    ' read from C1Column on. For graded 1, only cells drawn blue are taken, in
                    ' column order, and their count becomes the rank.
                    Select Case graded
                        Case 0
                            datarank(jj - 1) = .Item(3, i - 1).Value
                            For j = 1 To datarank(jj - 1)
                                datacategory(jj - 1, j - 1) = CType(.Item(.Columns("C1Column").Index + j - 1, i - 1).Value, String)
                            Next
                        Case 1
                            kk = 0
                            For j = .Columns("C1Column").Index To .ColumnCount - 1
                                If .Item(j, i - 1).Style.ForeColor = Color.Blue Then
                                    kk = kk + 1
                                    datacategory(jj - 1, kk - 1) = CType(.Item(j, i - 1).Value, String)
                                End If
                            Next
                            datarank(jj - 1) = kk
                    End Select
                    datacolumn(jj) = datacolumn(jj - 1) + datarank(jj - 1)
                End If
            Next
        End With

        With FixIRPForm
            .Text = fixformcmt(1)
            .FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            With .FixIRPGridView
                .ColumnCount = 0
                .RowCount = 0
                ' Columns are the item label, the category label when polytomous, then one column
                ' per rank.
                .ColumnCount = polytomous + 1 + nrank
                Select Case polytomous
                    Case 0
                        ' Dichotomous layout: a header row plus one row per item.
                        .RowCount = nitem + 1
                    Case 1
                        .RowCount = datacolumn(nitem)
                End Select
                With .DefaultCellStyle
                    .Alignment = DataGridViewContentAlignment.MiddleCenter
                    .BackColor = Color.Gray
                    ' Gray marks cells with no given value. Cells filled below turn white with
                    ' blue text.
                    .Format = "0.0000"
                End With
                With .Rows(0)
                    .Frozen = True
                    .DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                End With
                For i = 1 To polytomous + 1
                    With .Columns(i - 1)
                        .Frozen = True
                        .Width = 100
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                    End With
                Next
                For i = 1 To nrank
                    .Columns(polytomous + i).Width = 70
                    .Item(polytomous + i, 0).Value = "Rank " & i
                Next

                For i = 1 To nitem
                    Select Case polytomous
                        Case 0
                            ' In the dichotomous layout item i sits on grid row i.
                            .Item(0, 0).Value = " " & stritem
                            .Item(0, i).Value = " " & itemname(i - 1)
                            For k = 1 To k1
                                ' Every data row whose name matches is copied, so a later matching
                                ' row overwrites the parseable cells of an earlier one. Cells that
                                ' do not parse as a number stay blank and gray.
                                If datasheet(k + 1, 1) = itemname(i - 1) Then
                                    For j = 1 To nrank
                                        With .Item(j, i)
                                            ' Only the result of the parse test is used; the
                                            ' parsed number itself is discarded.
                                            If Double.TryParse(datasheet(k + 1, j + 1), 0) Then
                                                .Value = datasheet(k + 1, j + 1)
                                                .Style.ForeColor = Color.Blue
                                                .Style.BackColor = Color.White
                                            End If
                                        End With
                                    Next
                                End If
                            Next
                            'チェック開始，オブジェクトに追加の時にもチェック
                            For j = 1 To nrank
                                ' Blank formatted values count as not given. Given ones are
                                ' compared as numbers and must lie in 0 to 1. The english flag
                                ' only reorders the message arguments to suit each language's
                                ' wording.
                                If .Item(j, i).FormattedValue <> "" Then
                                    If .Item(j, i).FormattedValue < 0 OrElse .Item(j, i).FormattedValue > 1 Then
                                        Select Case english
                                            Case 0
                                                MsgBox(fixirpcmt(0) & i & fixirpcmt(1) & .Item(0, i).Value & fixirpcmt(2) & j & fixirpcmt(3))
                                            Case 1
                                                MsgBox(fixirpcmt(0) & j & fixirpcmt(1) & i & fixirpcmt(2) & .Item(0, i).Value & fixirpcmt(3))
                                        End Select
                                        ' Leaving here skips showing FixIRPForm, and its grid
                                        ' stays partly filled.
                                        GoTo ResetCombos
                                    End If
                                End If
                            Next
                        Case 1
                            .Item(0, 0).Value = " " & stritem
                            .Item(1, 0).Value = " " & strcat
                            ' Each item's name appears only on the first row of its block, while
                            ' every row of the block carries a category label in column 1.
                            .Item(0, datacolumn(i - 1)).Value = " " & itemname(i - 1)
                            For j = 1 To datarank(i - 1)
                                .Item(1, datacolumn(i - 1) + j - 1).Value = datacategory(i - 1, j - 1)
                            Next
                            For k = 1 To k1
                                If datasheet(k + 1, 1) = itemname(i - 1) Then
                                    ' A sheet row is copied to each category of the item whose
                                    ' label equals the row's second column.
                                    For j = datarank(i - 1) To 1 Step -1
                                        If datasheet(k + 1, 2).ToString = datacategory(i - 1, j - 1) Then
                                            For l = 1 To nrank
                                                With .Item(l + 1, datacolumn(i - 1) + j - 1)
                                                    If Double.TryParse(datasheet(k + 1, l + 2), 0) Then
                                                        .Value = datasheet(k + 1, l + 2)
                                                        .Style.ForeColor = Color.Blue
                                                        .Style.BackColor = Color.White
                                                    End If
                                                End With
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                            'チェック開始，オブジェクトに追加の時にもチェック
                            For j = 1 To nrank
                                ' For each rank column, the given values of this item's categories
                                ' are summed and counted to decide the case below.
                                Dim trsum As Double = 0
                                Dim trcount2 As Integer = 0
                                For k = 1 To datarank(i - 1)
                                    If .Item(j + 1, datacolumn(i - 1) + k - 1).FormattedValue <> "" Then
                                        If .Item(j + 1, datacolumn(i - 1) + k - 1).FormattedValue < 0 OrElse .Item(j + 1, datacolumn(i - 1) + k - 1).FormattedValue > 1 Then
                                            Select Case english
                                                Case 0
                                                    MsgBox(fixicrpcmt(0) & i & fixicrpcmt(1) & .Item(0, datacolumn(i - 1)).Value & fixicrpcmt(2) & k & fixicrpcmt(3) & .Item(1, datacolumn(i - 1) + k - 1).Value & fixicrpcmt(4) & j & fixicrpcmt(5))
                                                Case 1
                                                    MsgBox(fixicrpcmt(0) & j & fixicrpcmt(1) & k & fixicrpcmt(2) & .Item(1, datacolumn(i - 1) + k - 1).Value & fixicrpcmt(3) & i & fixicrpcmt(4) & .Item(0, datacolumn(i - 1)).Value & fixicrpcmt(5))
                                            End Select
                                            GoTo ResetCombos
                                        End If
                                        ' The sum adds the cell values taken from the sheet, not
                                        ' their formatted text.
                                        trsum = trsum + .Item(j + 1, datacolumn(i - 1) + k - 1).Value
                                        trcount2 = trcount2 + 1
                                    End If
                                Next
                                ' Select Case takes the first matching case. If every category is
                                ' filled, the sum must lie within 0.999 to 1.001. If exactly one
                                ' is blank, it is filled with the remainder. If 1 to n-2 are
                                ' filled, it is an error. If none are filled, the rank is left
                                ' blank unless the item has one category; then case 0 matches and
                                ' the cell becomes 1. Given values already past one leave no room
                                ' for the blank one, so that rank is checked as a full one.
                                If trcount2 = datarank(i - 1) - 1 AndAlso trsum > 1 Then trcount2 = datarank(i - 1)
                                Select Case trcount2
                                    Case datarank(i - 1)
                                        If trsum < 0.999 OrElse trsum > 1.001 Then
                                            Select Case english
                                                Case 0
                                                    MsgBox(fixicrpsumcmt(0) & i & fixicrpsumcmt(1) & .Item(0, datacolumn(i - 1)).Value & fixicrpsumcmt(2) & j & fixicrpsumcmt(3))
                                                Case 1
                                                    MsgBox(fixicrpsumcmt(0) & j & fixicrpsumcmt(1) & i & fixicrpsumcmt(2) & .Item(0, datacolumn(i - 1)).Value & fixicrpsumcmt(3))
                                            End Select
                                            GoTo ResetCombos
                                        End If
                                    ' Example: with three categories, given values 0.2 and 0.5
                                    ' leave the blank one to be set to 0.3, drawn like a given
                                    ' value.
                                    Case (datarank(i - 1) - 1)
                                        For k = 1 To datarank(i - 1)
                                            With .Item(j + 1, datacolumn(i - 1) + k - 1)
                                                If .FormattedValue = "" Then
                                                    .Value = 1 - trsum
                                                    .Style.BackColor = Color.White
                                                    .Style.ForeColor = Color.Blue
                                                End If
                                            End With
                                        Next
                                    Case 1 To datarank(i - 1) - 2
                                        Select Case english
                                            Case 0
                                                MsgBox(fixicrpallcmt(0) & i & fixicrpallcmt(1) & .Item(0, datacolumn(i - 1)).Value & fixicrpallcmt(2) & j & fixicrpallcmt(3))
                                            Case 1
                                                MsgBox(fixicrpallcmt(0) & j & fixicrpallcmt(1) & i & fixicrpallcmt(2) & .Item(0, datacolumn(i - 1)).Value & fixicrpallcmt(3))
                                        End Select
                                        GoTo ResetCombos
                                End Select
                            Next
                    End Select
                Next
                ' Label cells of the first item row start the banding in light gray.
                Dim prevrow As Color = Color.LightGray, prevrow2 As Color = prevrow
                For j = 0 To polytomous
                    .Item(j, 1).Style.BackColor = prevrow
                Next
                ' Each later row's label cells take a band colour by comparing its label with the
                ' one above.
                For i = 1 To .RowCount - 2
                    If prevrow2 = Color.LightGray Then
                        prevrow = Color.Honeydew
                    Else
                        prevrow = Color.LightGray
                    End If
                    ' A blank label, on a category row after the first of a polytomous item, keeps
                    ' the current item's band. A label equal to the row above leaves the row's
                    ' colour unchanged. A new label switches to the other band.
                    Select Case .Item(0, i + 1).Value
                        Case ""
                            For j = 0 To polytomous
                                .Item(j, i + 1).Style.BackColor = prevrow2
                            Next
                        Case .Item(0, i).Value
                        Case Else
                            For j = 0 To polytomous
                                .Item(j, i + 1).Style.BackColor = prevrow
                                prevrow2 = prevrow
                            Next
                    End Select
                Next
            End With
            ' This form stays disabled while FixIRPForm is open, and Exit Sub keeps a successful
            ' load out of the reset code.
            Me.Enabled = False
            .Show()
            .Activate()
            Exit Sub
        End With
' Every failed check lands here: equating is cleared, all three fix combos go back to index 0, and
' this form is enabled again.
ResetCombos:
        equating = 0
        FixCombo_GTM.SelectedIndex = 0
        FixCombo_SOM.SelectedIndex = 0
        FixCombo_IRT.SelectedIndex = 0
        Me.Enabled = True
    End Sub

End Class
