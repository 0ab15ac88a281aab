' Loads fixed item parameters from a chosen worksheet into FixIRPForm's grid when the user picks a
' sheet in FixCombo_SOM. The sheet is read through Excel interop into RangeArray, and its rows are
' matched to the items checked in ItemSelectionForm's grid. For each item, itemarray, fixarray,
' datarank and idx record its name, category labels, category count and first grid row. Numeric
' cells are copied as blue on white and checked to lie in [0,1]; polytomous ranks must also sum to
' one across categories. On any failed check, control jumps to ExamineError, which clears equating
' and resets all three fix combos; otherwise this form is disabled and FixIRPForm is shown.
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    Private Sub FixCombo_SOM_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixCombo_SOM.SelectionChangeCommitted
        Dim oXls As Excel.Application
        Dim oXlsBook As Excel.Workbook
        Dim oXlsSheet As Excel.Worksheet
        Dim k As Integer
        Dim m, k0, j As Integer
        Dim RangeArray(,) As Object
        Dim fixarray(,) As String
        Dim fixsheet As String
        Dim n As Integer
        Dim itemarray() As String
        Dim datarank() As Integer
        Dim idx() As Integer
        Dim idRow As Integer
        Dim fr As Object
        Dim sumgomi As Double
        Dim ngomi As Integer

        fixsheet = FixCombo_SOM.Text
        ' The combo's top entry means no fixing, so equating is cleared and nothing is loaded.
        If fixsheet = FixIRPComboTop Then
            equating = 0
            Exit Sub
        ElseIf fixsheet = DataSheetNameCombo.Text Then
            MsgBox(fixformcmt(0))
            FixCombo_SOM.SelectedIndex = 0
            equating = 0
            Exit Sub
        Else
            equating = 1
        End If

        ' Get parameters
        model = ModelCombo_SOM.SelectedIndex
        ' Model index 0 gives polytomous 0; any higher index gives 1.
        polytomous = Math.Sign(ModelCombo_SOM.SelectedIndex)
        ' Sign(index - 2) + 1 maps index 0 or 1 to 0, index 2 to 1 and index 3 or more to 2. The
        ' Select below handles only 0 and 1, so any other value leaves datarank at zero for every
        ' item.
        graded = Math.Sign(ModelCombo_SOM.SelectedIndex - 2) + 1
        nrank = NRankTextBox_SOM.Text

        ' Start up Excel
        oXls = New Excel.ApplicationClass
        Try
            oXlsBook = oXls.Workbooks.Open(FilePathText.Text)
            oXls.Visible = False

            ' Get sheet by name
            oXlsSheet = oXlsBook.Worksheets(FixCombo_SOM.Text)

            ' Get data
            idRow = 2
            With oXlsSheet
                ' End(xlDown) from row 2 finds the last contiguous filled cell in column
                ' polytomous + 1, and n is the count of data rows below the header. For example, a
                ' last cell in row 12 gives n = 10.
                n = .Cells(idRow, polytomous + 1).End(Excel.XlDirection.xlDown).row - idRow
                ' Value returns a 1-based two-dimensional array, so RangeArray(1, ·) is the header
                ' row and data rows are 2 to n + 1.
                RangeArray = .Range(.Cells(idRow, 1), .Cells(idRow + n, polytomous + 1 + nrank)).Value
            End With
        Finally
            ' Terminate Excel, also when opening or reading throws
            If oXlsBook IsNot Nothing Then oXlsBook.Close(False)
            oXls.Quit()
        End Try
        ' A blank item cell takes the item name of the row above. This lets every row be matched
        ' by name when a name is written only on an item's first category row.
        For k = 2 To n + 1
            If CStr(RangeArray(k, 1)) = "" Then
                RangeArray(k, 1) = RangeArray(k - 1, 1)
            End If
        Next
        oXlsBook = Nothing

        ' Get itemarray
        With ItemSelectionForm.ItemSelectionGridView
            testlength = .RowCount
            ' maxncat is the number of columns from C1Column to the last column, which is the
            ' widest category list fixarray must hold.
            maxncat = .ColumnCount - .Columns("C1Column").Index
            nitem = 0
            For j = 1 To testlength
                ' Column 0 of the selection grid is the check box; only checked items are counted
                ' and loaded.
                If .Item(0, j - 1).Value = True Then nitem += 1
            Next
        End With
        ReDim itemarray(0 To nitem - 1)
        ReDim fixarray(0 To nitem - 1, 0 To maxncat - 1)
        ReDim datarank(0 To nitem - 1)
        ' idx(j) is the grid row where item j + 1 starts in the polytomous layout, and idx(nitem)
        ' is one past the last row. For example, items with 3 and 4 categories give idx = 1, 4, 8,
        ' so the grid needs 8 rows including header row 0.
        ReDim idx(0 To nitem)
        idx(0) = 1
        With ItemSelectionForm.ItemSelectionGridView
            jj = 0
            For j = 1 To testlength
                If .Item(0, j - 1).Value = True Then
                    jj += 1
                    itemarray(jj - 1) = .Item(1, j - 1).Value
                    Select Case graded
                        Case 0
                            ' For graded 0, the category count comes from column 3, and the labels
                            ' are that many cells starting at C1Column.
                            datarank(jj - 1) = .Item(3, j - 1).Value
                            For k = 1 To datarank(jj - 1)
                                fixarray(jj - 1, k - 1) = .Item(.Columns("C1Column").Index + k - 1, j - 1).Value
                            Next
                        Case 1
                            kk = 0
                            For k0 = .Columns("C1Column").Index To .ColumnCount - 1
                                ' For graded 1, only cells drawn in blue count as categories, so
                                ' datarank is the number of blue cells.
                                If .Item(k0, j - 1).Style.ForeColor = Color.Blue Then
                                    kk += 1
                                    fixarray(jj - 1, kk - 1) = .Item(k0, j - 1).Value
                                End If
                            Next
                            datarank(jj - 1) = kk
                    End Select
                    idx(jj) = idx(jj - 1) + datarank(jj - 1)
                End If
            Next
        End With

        ' Set FixIRPForm controls
        With FixIRPForm
            .Text = fixformcmt(1)
            .FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            With .FixIRPGridView
                ' Clearing to zero first drops the cells and styles left from an earlier load
                ' before the grid is resized.
                .ColumnCount = 0
                .RowCount = 0

                ' Set dimensions
                .ColumnCount = polytomous + 1 + nrank
                ' A dichotomous layout has one row per item plus the header; a polytomous layout
                ' has one row per category.
                Select Case polytomous
                    Case 0
                        .RowCount = nitem + 1
                    Case 1
                        .RowCount = idx(nitem)
                End Select

                ' Set style
                With .DefaultCellStyle
                    .Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Gray marks a cell with no fixed value; cells filled from the sheet are
                    ' switched to white with blue text.
                    .BackColor = Color.Gray
                    .Format = "0.0000"
                End With

                ' Set header
                With .Rows(0)
                    .Frozen = True
                    .DefaultCellStyle.BackColor = SystemColors.Control
                End With

                ' Set rankheader
                For k = 1 To polytomous + 1
                    With .Columns(k - 1)
                        .Frozen = True
                        .Width = 100
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .DefaultCellStyle.BackColor = SystemColors.Control
                    End With
                Next
                For k = 1 To nrank
                    .Columns(polytomous + k).Width = 70
                    .Item(polytomous + k, 0).Value = "Rank " & k
                Next

                ' Set values
                For k0 = 1 To nitem
                    Select Case polytomous
                        Case 0
                            .Item(0, 0).Value = " " & stritem
                            .Item(0, k0).Value = " " & itemarray(k0 - 1)
                            For k = 2 To n + 1
                                ' Every sheet row for this item is applied, so a later row for the
                                ' same item overwrites earlier values.
                                If RangeArray(k, 1) = itemarray(k0 - 1) Then
                                    For m = 1 To nrank
                                        With .Item(m, k0)
                                            Dim value As Double
                                            ' Only text that parses as a number is copied; other
                                            ' cells stay blank and gray.
                                            If Double.TryParse(CStr(RangeArray(k, m + 1)), value) Then
                                                .Value = RangeArray(k, m + 1)
                                                .Style.ForeColor = Color.Blue
                                                .Style.BackColor = Color.White
                                            End If
                                        End With
                                    Next
                                End If
                            Next
                            For m = 1 To nrank
                                ' FormattedValue is the "0.0000" text, and the comparisons below
                                ' convert it to a number through late binding.
                                fr = .Item(m, k0).FormattedValue
                                If fr <> "" Then
                                    If fr < 0 OrElse fr > 1 Then

                                        Select Case english
                                            Case 0
                                                ' english picks the order in which the message
                                                ' pieces and the item, row and rank numbers are
                                                ' joined.
                                                MsgBox(fixirpcmt(0) & k0 & fixirpcmt(1) & .Item(0, k0).Value & fixirpcmt(2) & m & fixirpcmt(3))
                                            Case 1

                                                MsgBox(fixirpcmt(0) & m & fixirpcmt(1) & k0 & fixirpcmt(2) & .Item(0, k0).Value & fixirpcmt(3))
                                        End Select
                                        GoTo ExamineError
                                    End If
                                End If
                            Next
                        Case 1
                            .Item(0, 0).Value = " " & stritem
                            .Item(1, 0).Value = " " & strcat
                            ' The item name goes only on the item's first category row, and its
                            ' category labels fill column 1 of the following rows.
                            .Item(0, idx(k0 - 1)).Value = " " & itemarray(k0 - 1)
                            For kk As Integer = 1 To datarank(k0 - 1)
                                .Item(1, idx(k0 - 1) + kk - 1).Value = fixarray(k0 - 1, kk - 1)
                            Next
                            For k = 2 To n + 1
                                If RangeArray(k, 1) = itemarray(k0 - 1) Then
                                    ' Each sheet row is placed on the category row whose label
                                    ' matches the sheet's column 2. Rank values start at sheet
                                    ' column 3, hence m + 2.
                                    For kk As Integer = datarank(k0 - 1) To 1 Step -1
                                        If RangeArray(k, 2).ToString = fixarray(k0 - 1, kk - 1) Then
                                            For m = 1 To nrank
                                                With .Item(m + 1, idx(k0 - 1) + kk - 1)
                                                    Dim value As Double
                                                    If Double.TryParse(CStr(RangeArray(k, m + 2)), value) Then
                                                        .Value = RangeArray(k, m + 2)
                                                        .Style.ForeColor = Color.Blue
                                                        .Style.BackColor = Color.White
                                                    End If
                                                End With
                                            Next
                                        End If
                                    Next
                                End If
                            Next
                            For m = 1 To nrank
                                sumgomi = 0
                                ngomi = 0
                                For kk As Integer = 1 To datarank(k0 - 1)
                                    fr = .Item(m + 1, idx(k0 - 1) + kk - 1).FormattedValue
                                    If fr <> "" Then
                                        If fr < 0 OrElse fr > 1 Then

                                            Select Case english
                                                Case 0
                                                    MsgBox(fixicrpcmt(0) & k0 & fixicrpcmt(1) & .Item(0, idx(k0 - 1)).Value & fixicrpcmt(2) & kk & fixicrpcmt(3) & .Item(1, idx(k0 - 1) + kk - 1).Value & fixicrpcmt(4) & m & fixicrpcmt(5))
                                                Case 1
                                                    MsgBox(fixicrpcmt(0) & m & fixicrpcmt(1) & kk & fixicrpcmt(2) & .Item(1, idx(k0 - 1) + kk - 1).Value & fixicrpcmt(3) & k0 & fixicrpcmt(4) & .Item(0, idx(k0 - 1)).Value & fixicrpcmt(5))
                                            End Select
                                            GoTo ExamineError
                                        Else
                                            ' Only values inside [0,1] reach this sum, because a
                                            ' value outside jumps to ExamineError.
                                            sumgomi += .Item(m + 1, idx(k0 - 1) + kk - 1).Value
                                            ngomi += 1
                                        End If
                                    End If
                                Next
                                ' ngomi counts the filled categories for this rank. If all are
                                ' filled, they must sum to one. If exactly one is blank, it is
                                ' filled with the remainder. If one to datarank-2 are filled, that
                                ' is an error. If none are filled, the rank stays free. Given values
                                ' already past one leave no room for the blank one, so that rank is
                                ' checked as a full one.
                                If ngomi = datarank(k0 - 1) - 1 AndAlso sumgomi > 1 Then ngomi = datarank(k0 - 1)
                                ' Example with three categories where 0.2 and 0.5 are given: ngomi
                                ' is 2, so the blank one gets 0.3. If 0.6 and 0.7 are given
                                ' instead, the sum of 1.3 makes ngomi 3, and the sum check fails.
                                Select Case ngomi
                                    Case datarank(k0 - 1)
                                        Select Case sumgomi
                                            ' The 0.001 tolerance absorbs rounding in values
                                            ' entered to four decimals.
                                            Case Is < 0.999, Is > 1.001

                                                Select Case english
                                                    Case 0
                                                        MsgBox(fixicrpsumcmt(0) & k0 & fixicrpsumcmt(1) & .Item(0, idx(k0 - 1)).Value & fixicrpsumcmt(2) & m & fixicrpsumcmt(3))
                                                    Case 1
                                                        MsgBox(fixicrpsumcmt(0) & m & fixicrpsumcmt(1) & k0 & fixicrpsumcmt(2) & .Item(0, idx(k0 - 1)).Value & fixicrpsumcmt(3))
                                                End Select

                                                GoTo ExamineError
                                        End Select

                                    Case datarank(k0 - 1) - 1
                                        For kk As Integer = 1 To datarank(k0 - 1)
                                            With .Item(m + 1, idx(k0 - 1) + kk - 1)
                                                If .FormattedValue = "" Then
                                                    .Value = 1 - sumgomi
                                                    .Style.BackColor = Color.White
                                                    .Style.ForeColor = Color.Blue
                                                End If
                                            End With
                                        Next
                                    ' With two categories this range is empty, because one given
                                    ' value is always completed by the remainder.
                                    Case 1 To datarank(k0 - 1) - 2

                                        Select Case english
                                            Case 0
                                                MsgBox(fixicrpallcmt(0) & k0 & fixicrpallcmt(1) & .Item(0, idx(k0 - 1)).Value & fixicrpallcmt(2) & m & fixicrpallcmt(3))
                                            Case 1
                                                MsgBox(fixicrpallcmt(0) & m & fixicrpallcmt(1) & k0 & fixicrpallcmt(2) & .Item(0, idx(k0 - 1)).Value & fixicrpallcmt(3))
                                        End Select
                                        GoTo ExamineError
                                End Select
                            Next
                    End Select
                Next k0

                ' Add background color to the grid
                Dim color1 = Color.LightGray
                ' color2 holds the band of the row just shaded, and color1 is the other band.
                Dim color2 = color1
                For j = 0 To polytomous
                    ' Row 1, the first data row, always starts the light gray band.
                    .Item(j, 1).Style.BackColor = color1
                Next
                ' Each pass shades row k + 1 by comparing its item cell with row k.
                For k = 1 To .RowCount - 2
                    If color2 = Color.LightGray Then
                        color1 = Color.Honeydew
                    Else
                        color1 = Color.LightGray
                    End If
                    Select Case .Item(0, k + 1).Value
                        ' A blank item cell is a further category row of the same item, so it
                        ' keeps the current band.
                        Case ""
                            For j = 0 To polytomous
                                .Item(j, k + 1).Style.BackColor = color2
                            Next
                        ' A new item name switches to the other band. A row that repeats the
                        ' previous row's name gets no band color.
                        Case Is <> .Item(0, k).Value
                            For j = 0 To polytomous
                                .Item(j, k + 1).Style.BackColor = color1
                                color2 = color1
                            Next
                    End Select
                Next
            End With

            ' Show FixIRPForm
            Me.Enabled = False
            With FixIRPForm
                .Show()
                .Activate()
            End With
            ' Leaving here skips the error block below, so a successful load keeps equating at 1.
            Exit Sub
        End With

' Reached only through GoTo from a failed range, sum or completeness check.
ExamineError:
        equating = 0
        FixCombo_GTM.SelectedIndex = 0
        ' Setting SelectedIndex from code does not raise SelectionChangeCommitted, so these resets
        ' do not run this handler again.
        FixCombo_SOM.SelectedIndex = 0
        FixCombo_IRT.SelectedIndex = 0
        Me.Enabled = True
    End Sub

End Class
