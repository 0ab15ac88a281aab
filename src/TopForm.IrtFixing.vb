' Handles a choice in the IRT fixed-parameter combo by loading item parameters from a worksheet in
' the workbook named in FilePathText and setting them up for review in FixIRPForm. The method
' copies the chosen sheet into an array and closes Excel. It then gathers the checked items and
' their categories from ItemSelectionForm and lays them out as grid rows. Numeric sheet values
' become blue-on-white fixed cells, and each item is checked for partly fixed or out-of-range
' parameters. On success it shows FixIRPForm and disables this form; on any failed check it clears
' the equating state and resets the fix combos.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' equating, model, polytomous, graded and nparam are written to shared state, not to locals,
    ''' so whatever this handler leaves in them outlives the call.
    ''' </summary>
    Private Sub FixCombo_IRT_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixCombo_IRT.SelectionChangeCommitted

        ' The first entry means no fixing. A sheet with the same name as the data sheet is refused
        ' and the combo snaps back to that first entry.
        Select Case FixCombo_IRT.Text

            Case FixParamComboTop
                equating = 0

            Case DataSheetNameCombo.Text
                MsgBox(fixformcmt(0))
                FixCombo_IRT.SelectedIndex = 0
                equating = 0

            Case Else
                equating = 1

                model = ModelCombo_IRT.SelectedIndex
                ' polytomous is 0 for model index 0 and 1 for any higher index. It is used as the
                ' number of label columns beyond the item column, both in the sheet and in the
                ' grid.
                polytomous = Math.Sign(ModelCombo_IRT.SelectedIndex)
                ' graded works out to 0 for model index 0 or 1 and to 1 for model index 2, since
                ' Sign(-2) and Sign(-1) are -1 and Sign(0) is 0.
                graded = Math.Sign(ModelCombo_IRT.SelectedIndex - 2) + 1
                ' nparam is the number of parameter columns, one more than the selected ParamCombo
                ' index plus one. For example, index 1 gives 3 parameters.
                nparam = ParamCombo_IRT.SelectedIndex + 2

                '外部パラメータシート読込
                Dim nrange As Integer = Iirtlabel.Length
                Dim xlApp As New Excel.Application
                Dim xlBooks As Excel.Workbook = Nothing
                Dim xlSheet As Excel.Worksheet
                Dim row2 As Integer = 2
                Dim norder As Integer
                Dim rFix As Excel.Range
                Dim cell_Fix(,) As Object
                ' This opens a hidden Excel instance. Values are copied into cell_Fix before the
                ' workbook closes, so nothing below touches Excel. Finally closes it and quits,
                ' also when opening or reading throws.
                Try
                    xlBooks = xlApp.Workbooks.Open(FilePathText.Text)
                    xlApp.Visible = False
                    xlSheet = xlBooks.Worksheets(FixCombo_IRT.Text) 'シートオブジェクトのコピーを取得

                    With xlSheet
                        ' The length is measured in the column that is filled on every data row:
                        ' the item column (1) for dichotomous models, or the category column (2)
                        ' for polytomous ones, where the item name may be left blank. For example,
                        ' if the block starting at row 2 ends at row 10, then norder is 8.
                        norder = CInt(.Cells(row2, polytomous + 1).End(Excel.XlDirection.xlDown).row - row2)
                        ' The range takes in the header row 2 plus norder data rows. Its width is
                        ' the label columns plus one column for each entry in Iirtlabel.
                        rFix = .Range(.Cells(row2, 1), .Cells(row2 + norder, polytomous + 1 + nrange))
                    End With
                    ' Row 1 of cell_Fix is the sheet header, and data sit in rows 2 to norder+1.
                    ' The lookups below therefore use the index j+1.
                    cell_Fix = CType(rFix.Value, Object(,))
                Finally
                    '変更しなかったシートは保存しないこと
                    If xlBooks IsNot Nothing Then xlBooks.Close(False)

                    'Excel操作完了後
                    xlApp.Quit()
                End Try

                ' Range.Value is 1-based. A blank item cell takes the name from the row above, so
                ' an item name need only appear on its first category row. Empty cells come back
                ' as Nothing, which CStr turns into "", and numbers as Double, which it turns into
                ' their text.
                For i As Integer = 2 To norder + 1
                    If CStr(cell_Fix(i, 1)) = "" Then
                        cell_Fix(i, 1) = cell_Fix(i - 1, 1)
                    End If
                Next

                'リリース
                xlBooks = Nothing


                '------項目選択valueの取得----------
                With ItemSelectionForm.ItemSelectionGridView
                    testlength = .RowCount
                    ' maxncat counts the columns from C1Column to the end. It is the largest
                    ' number of category names any item can hold, and it sizes the second
                    ' dimension of CatNamevalue.
                    maxncat = .ColumnCount - (.Columns("C1Column").Index)
                    nitem = 0
                    For i As Integer = 1 To testlength
                        ' Column 0 of the selection grid is the include checkbox. Only checked
                        ' rows become items.
                        If .Item(0, i - 1).Value = True Then
                            nitem += 1
                        End If
                    Next
                End With

                Dim Itemvalue(nitem - 1) As String
                Dim CatNamevalue(nitem - 1, maxncat - 1) As String
                Dim Ncatvalue(nitem - 1) As Integer
                Dim IYend(nitem) As Integer
                ' IYend(k) is the grid row where item k+1 starts. Row 0 is the header, so the
                ' first item starts at row 1. For example, items with 3 and 4 categories give
                ' IYend = 1, 4, 8.
                IYend(0) = 1

                With ItemSelectionForm.ItemSelectionGridView
                    jj = 0
                    For i As Integer = 1 To testlength
                        If .Item(0, i - 1).Value = True Then
                            jj += 1
                            Itemvalue(jj - 1) = CStr(.Item(1, i - 1).Value)
                            Select Case graded
                                ' For graded 0, the category count is read from column 3, and that
                                ' many names are taken from consecutive columns starting at
                                ' C1Column.
                                Case 0
                                    Ncatvalue(jj - 1) = CInt(.Item(3, i - 1).Value)

                                    For j As Integer = 1 To Ncatvalue(jj - 1)
                                        CatNamevalue(jj - 1, j - 1) = CStr(.Item(.Columns("C1Column").Index + j - 1, i - 1).Value)
                                    Next

                                ' For graded 1, only category cells drawn in blue count, and their
                                ' number becomes the category count.
                                Case 1
                                    kk = 0
                                    For j As Integer = .Columns("C1Column").Index To .ColumnCount - 1
                                        If .Item(j, i - 1).Style.ForeColor = Color.Blue Then
                                            kk += 1
                                            CatNamevalue(jj - 1, kk - 1) = CStr(.Item(j, i - 1).Value)
                                        End If
                                    Next
                                    Ncatvalue(jj - 1) = kk
                            End Select
                            ' Any graded value not handled above leaves Ncatvalue at 0, so the
                            ' item takes up no rows.
                            IYend(jj) = IYend(jj - 1) + Ncatvalue(jj - 1)
                        End If
                    Next
                End With 'ItemSelectionForm

                '新規パラメータグリッドビュー作成
                With FixIRPForm
                    .Text = fixformcmt(2)
                    .FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                    With .FixIRPGridView
                        ' Both counts are cleared first, so no leftover rows or columns from an
                        ' earlier run remain before the new shape is set.
                        .ColumnCount = 0
                        .RowCount = 0
                        .ColumnCount = polytomous + 1 + nparam

                        Select Case polytomous
                            Case 0
                                .RowCount = nitem + 1
                            Case 1
                                ' A polytomous grid has one row per category, with the header in
                                ' row 0. In the 3-and-4-category example it has 8 rows.
                                .RowCount = IYend(nitem)
                        End Select
                        With .DefaultCellStyle
                            .Alignment = DataGridViewContentAlignment.MiddleRight
                            .BackColor = Color.Gray
                            ' Gray means not fixed. Cells filled from the sheet are turned white
                            ' below, and the check for partial fixing reads this formatted text.
                            .Format = "0.0000"
                        End With

                        'grid設定(一行目)
                        With .Rows(0)
                            .Frozen = True
                            .DefaultCellStyle.BackColor = SystemColors.Control
                        End With

                        'grid設定(先頭列)
                        For i As Integer = 1 To polytomous + 1
                            With .Columns(i - 1)
                                .Frozen = True
                                .Width = 100
                                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                                .DefaultCellStyle.BackColor = SystemColors.Control
                            End With
                        Next

                        For i As Integer = 1 To nparam
                            .Columns(polytomous + i).Width = 70
                            ' The parameter headers sit in row 0, just right of the label columns,
                            ' in Iirtlabel order.
                            .Item(polytomous + i, 0).Value = Iirtlabel(i - 1)
                        Next

                        'grid値シートから記入
                        For i As Integer = 1 To nitem
                            Select Case model
                                Case 0
                                    .Item(0, 0).Value = " " & stritem
                                    .Item(0, i).Value = " " & Itemvalue(i - 1)
                                    For j As Integer = 1 To norder
                                        ' Every sheet row whose item name matches is applied. If a
                                        ' name repeats, a later row overwrites the cells of an
                                        ' earlier one.
                                        If cell_Fix(j + 1, 1) = Itemvalue(i - 1) Then
                                            For k As Integer = 1 To nparam
                                                With .Item(k, i)
                                                    Dim dummy As Double
                                                    ' Only text that parses as a number is copied and
                                                    ' marked fixed in blue on white. Other cells stay
                                                    ' empty and gray.
                                                    If Double.TryParse(cell_Fix(j + 1, k + 1), dummy) Then
                                                        .Value = cell_Fix(j + 1, k + 1)
                                                        .Style.ForeColor = Color.Blue
                                                        .Style.BackColor = Color.White
                                                    End If
                                                End With
                                            Next
                                        End If
                                    Next
                                    kk = 0
                                    For j As Integer = 1 To nparam
                                        If .Item(j, i).FormattedValue = "" Then
                                            kk += 1
                                        End If
                                    Next
                                    ' An item must have all its parameters fixed or none of them.
                                    ' For example, with nparam 3, one or two blanks abort, while
                                    ' zero or three are accepted.
                                    Select Case kk
                                        Case 1 To nparam - 1
                                            MsgBox(fixparamcmt(0) & CStr(i) & fixparamcmt(1) & .Item(0, i).Value & fixparamcmt(2))
                                            GoTo AfterSet1
                                    End Select
                                    ' Each range check runs only when that column exists and is
                                    ' filled. The blank case is listed first so that an empty cell
                                    ' never reaches the numeric comparisons.
                                    If nparam >= 3 Then
                                        Select Case .Item(3, i).FormattedValue
                                            Case Is = ""
                                            Case Is < 0, Is > 1
                                                MsgBox(fixccmt(0) & CStr(i) & fixccmt(1) & .Item(0, i).Value & fixccmt(2))
                                                GoTo AfterSet1
                                        End Select
                                    End If
                                    ' The fourth parameter must lie above the third and be at most
                                    ' 1. This compares the formatted text of the two cells.
                                    If nparam >= 4 Then
                                        Select Case .Item(4, i).FormattedValue
                                            Case Is = ""
                                            Case Is <= .Item(3, i).FormattedValue, Is > 1
                                                MsgBox(fixdcmt(0) & CStr(i) & fixdcmt(1) & .Item(0, i).Value & fixdcmt(2))
                                                GoTo AfterSet1
                                        End Select
                                    End If
                                    If nparam >= 5 Then
                                        Select Case .Item(5, i).FormattedValue
                                            Case Is = ""
                                            Case Is < 0
                                                MsgBox(fixecmt(0) & CStr(i) & fixecmt(1) & .Item(0, i).Value & fixecmt(2))
                                                GoTo AfterSet1
                                        End Select
                                    End If

                                Case 1
                                    .Item(0, 0).Value = " " & stritem
                                    .Item(1, 0).Value = " " & strcat
                                    ' The item name goes only on its first category row. The rows
                                    ' below it keep an empty item cell, which the striping later
                                    ' relies on.
                                    .Item(0, IYend(i - 1)).Value = " " & Itemvalue(i - 1)

                                    'grid値シートから記入
                                    For j As Integer = 1 To Ncatvalue(i - 1)
                                        .Item(1, IYend(i - 1) + j - 1).Value = CatNamevalue(i - 1, j - 1)
                                    Next

                                    For j As Integer = 1 To norder
                                        If cell_Fix(j + 1, 1) = Itemvalue(i - 1) Then
                                            ' The loop runs only down to Ncat-1, so the last
                                            ' category row gets no parameters. This matches the
                                            ' blank count below, which covers only the first
                                            ' Ncat-1 categories.
                                            For k As Integer = Ncatvalue(i - 1) - 1 To 1 Step -1
                                                If cell_Fix(j + 1, 2).ToString() = CatNamevalue(i - 1, k - 1) Then
                                                    For l As Integer = 1 To nparam
                                                        With .Item(l + 1, IYend(i - 1) + k - 1)
                                                            Dim dummy As Double
                                                            If Double.TryParse(cell_Fix(j + 1, l + 2), dummy) Then
                                                                .Value = cell_Fix(j + 1, l + 2)
                                                                .Style.ForeColor = Color.Blue
                                                                .Style.BackColor = Color.White
                                                            End If
                                                        End With
                                                    Next
                                                End If
                                            Next
                                        End If
                                    Next
                                    kk = 0
                                    For j As Integer = 1 To Ncatvalue(i - 1) - 1
                                        For k As Integer = 1 To nparam
                                            If .Item(k + 1, IYend(i - 1) + j - 1).FormattedValue = "" Then
                                                kk += 1
                                            End If
                                        Next
                                    Next
                                    Select Case kk
                                        ' For example, with 4 categories and 2 parameters there
                                        ' are 6 cells to check. Any count from 1 to 5 blanks means
                                        ' the item is partly fixed.
                                        Case 1 To nparam * (Ncatvalue(i - 1) - 1) - 1
                                            MsgBox(fixparamcmt(0) & CStr(i) & fixparamcmt(1) & .Item(0, IYend(i - 1)).Value & fixparamcmt(2))
                                            GoTo AfterSet1
                                    End Select

                                ' In this layout, parameter 2 is stored per category in grid
                                ' column 3, and the other parameters are stored once on the item's
                                ' first row in column 1+k.
                                Case 2
                                    .Item(0, 0).Value = " " & stritem
                                    .Item(1, 0).Value = " " & strcat
                                    .Item(0, IYend(i - 1)).Value = " " & Itemvalue(i - 1)

                                    'grid値シートから記入
                                    For j As Integer = 1 To Ncatvalue(i - 1)
                                        .Item(1, IYend(i - 1) + j - 1).Value = CatNamevalue(i - 1, j - 1)
                                    Next

                                    For j As Integer = 1 To norder
                                        If cell_Fix(j + 1, 1) = Itemvalue(i - 1) Then
                                            For k As Integer = 1 To nparam
                                                ' Parameter k is read from sheet column k+2.
                                                ' Parameter 2's sheet column (4) is skipped here
                                                ' because it is read per category below.
                                                If k <> 2 Then
                                                    With .Item(1 + k, IYend(i - 1))
                                                        Dim dummy As Double
                                                        If Double.TryParse(cell_Fix(j + 1, k + 2), dummy) Then
                                                            .Value = cell_Fix(j + 1, k + 2)
                                                            .Style.ForeColor = Color.Blue
                                                            .Style.BackColor = Color.White
                                                        End If
                                                    End With
                                                End If
                                            Next
                                        End If
                                        If cell_Fix(j + 1, 1) = Itemvalue(i - 1) Then
                                            ' The first category has no column-3 value, so the
                                            ' loop stops at category 2.
                                            For k As Integer = Ncatvalue(i - 1) To 2 Step -1
                                                If cell_Fix(j + 1, 2).ToString() = CatNamevalue(i - 1, k - 1) Then
                                                    With .Item(3, IYend(i - 1) + k - 1)
                                                        Dim dummy As Double
                                                        If Double.TryParse(cell_Fix(j + 1, 4), dummy) Then
                                                            .Value = cell_Fix(j + 1, 4)
                                                            .Style.ForeColor = Color.Blue
                                                            .Style.BackColor = Color.White
                                                        End If
                                                    End With
                                                End If
                                            Next
                                        End If
                                    Next
                                    kk = 0
                                    For j As Integer = 2 To Ncatvalue(i - 1)
                                        If .Item(3, IYend(i - 1) + j - 1).FormattedValue = "" Then
                                            kk += 1
                                        End If
                                    Next
                                    For j As Integer = 1 To nparam
                                        If j <> 2 Then
                                            If .Item(j + 1, IYend(i - 1)).FormattedValue = "" Then
                                                kk += 1
                                            End If
                                        End If
                                    Next
                                    Select Case kk
                                        ' The cells to check are the Ncat-1 category values plus
                                        ' nparam-1 item-level values. For example, 3 categories
                                        ' and 3 parameters give 4 cells, so 1 to 3 blanks abort.
                                        Case 1 To Ncatvalue(i - 1) + nparam - 3
                                            MsgBox(fixparamcmt(0) & CStr(i) & fixparamcmt(1) & .Item(0, IYend(i - 1)).Value & fixparamcmt(2))
                                            GoTo AfterSet1
                                    End Select
                                    ' The blank-count check has already passed at this point. So
                                    ' when column 2 is filled, every column-3 category value is
                                    ' filled too.
                                    If .Item(2, IYend(i - 1)).FormattedValue <> "" Then
                                        If Ncatvalue(i - 1) >= 3 Then
                                            For j As Integer = 2 To Ncatvalue(i - 1) - 1
                                                ' The differences between successive category values
                                                ' must not share the sign of the column-2 parameter.
                                                ' For example, with 1.2 in column 2, values -0.5
                                                ' then 0.3 give a difference of -0.8 and pass, while
                                                ' 0.3 then -0.5 abort. If column 2 is 0, two equal
                                                ' values abort.
                                                If Math.Sign(.Item(3, IYend(i - 1) + j - 1).Value - .Item(3, IYend(i - 1) + j).Value) = Math.Sign(.Item(2, IYend(i - 1)).Value) Then
                                                    MsgBox(fixbcmt(0) & CStr(i) & fixbcmt(1) & .Item(0, IYend(i - 1)).Value & fixbcmt(2))
                                                    GoTo AfterSet1
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' These are the same range checks as for model 0, shifted one
                                    ' column right by the category column.
                                    If nparam >= 3 Then
                                        Select Case .Item(4, IYend(i - 1)).FormattedValue
                                            Case Is = ""
                                            Case Is < 0, Is > 1
                                                MsgBox(fixccmt(0) & CStr(i) & fixccmt(1) & .Item(0, IYend(i - 1)).Value & fixccmt(2))
                                                GoTo AfterSet1
                                        End Select
                                    End If
                                    If nparam >= 4 Then
                                        Select Case .Item(5, IYend(i - 1)).FormattedValue
                                            Case Is = ""
                                            Case Is <= .Item(4, IYend(i - 1)).FormattedValue, Is > 1
                                                MsgBox(fixdcmt(0) & CStr(i) & fixdcmt(1) & .Item(0, IYend(i - 1)).Value & fixdcmt(2))
                                                GoTo AfterSet1
                                        End Select
                                    End If
                                    If nparam >= 5 Then
                                        Select Case .Item(6, IYend(i - 1)).FormattedValue
                                            Case Is = ""
                                            Case Is < 0
                                                MsgBox(fixecmt(0) & CStr(i) & fixecmt(1) & .Item(0, IYend(i - 1)).Value & fixecmt(2))
                                                GoTo AfterSet1
                                        End Select
                                    End If

                            End Select
                        Next

                        '縞模様背景色
                        Dim grayColor As Color = Color.LightGray
                        ' whiteColor holds the current item's band color, and grayColor holds the
                        ' color for the next item. The first data row starts the bands in
                        ' LightGray.
                        Dim whiteColor As Color = grayColor
                        For i As Integer = 0 To polytomous
                            .Item(i, 1).Style.BackColor = grayColor
                        Next
                        ' Each pass colors row i+1. grayColor is first flipped to whichever color
                        ' whiteColor is not.
                        For i As Integer = 1 To .RowCount - 2
                            If whiteColor = Color.LightGray Then
                                grayColor = Color.Honeydew
                            Else
                                grayColor = Color.LightGray
                            End If
                            ' An empty item cell is a continuation category row, so it keeps its
                            ' item's band. A new item name starts a band in the other color, which
                            ' then becomes the current one.
                            Select Case .Item(0, i + 1).Value
                                Case Is = ""
                                    For j As Integer = 0 To polytomous
                                        .Item(j, i + 1).Style.BackColor = whiteColor
                                    Next
                                Case Is <> .Item(0, i).Value
                                    For j As Integer = 0 To polytomous
                                        .Item(j, i + 1).Style.BackColor = grayColor
                                        whiteColor = grayColor
                                    Next
                            End Select
                        Next
                    End With

                    ' This form stays disabled while FixIRPForm is open. The failure path below
                    ' turns it back on.
                    Me.Enabled = False

                End With 'FixIRPForm

                With FixIRPForm
                    .Show()
                    .Activate()
                End With
                ' Exit Sub keeps the success path from running into the reset code under
                ' AfterSet1.
                Exit Sub

' Any failed check jumps here after showing its message. FixIRPForm is not shown, although its
' grid may already be partly filled.
AfterSet1:
                equating = 0

                ' All three fix combos go back to their first entry, so no fixed-parameter sheet
                ' stays selected for any method.
                FixCombo_GTM.SelectedIndex = 0
                FixCombo_SOM.SelectedIndex = 0
                FixCombo_IRT.SelectedIndex = 0

                Me.Enabled = True

        End Select 'FixParamComboTop

    End Sub

End Class
