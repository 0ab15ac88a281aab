' Runs when the user picks a sheet in the ATS fixing combo. It opens the workbook in a hidden
' Excel instance, copies the label column and ndim coordinate columns into an array, and fills
' blank labels from the row above. It then collects the items ticked in ItemSelectionForm's grid
' and builds FixIRPForm's grid with one row per item, writing in blue on white any numeric
' coordinates found under that item's label. A row must give either all of its coordinates or
' none, with a sum of squares of at most 1. At least two filled rows open FixIRPForm and disable
' this form; otherwise the fixing state and the four fixing combos are reset.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Interop

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    Private Sub FixCombo_ATS_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles FixCombo_ATS.SelectionChangeCommitted
        ' The top entry switches fixing off. Choosing the sheet already selected as the data sheet
        ' is refused with a message and the combo is set back to its first entry.
        Select Case FixCombo_ATS.Text
            Case FixCoordComboTop
                equating = 0
                Exit Sub

            Case DataSheetNameCombo.Text
                MsgBox(fixformcmt(0))
                FixCombo_ATS.SelectedIndex = 0
                equating = 0
                Exit Sub
            Case Else
                equating = 1
        End Select
        ' Forcing polytomous and graded to 0 means the label is read from column 1 alone and the
        ' coordinates from columns 2 to ndim+1.
        model = ModelCombo_ATS.SelectedIndex
        polytomous = 0
        graded = 0

        Dim startRow As Integer
        Dim dataRowNum As Integer
        Dim xlApp1 As Excel.Application = New Excel.Application()
        Dim objBook As Excel.Workbook = Nothing
        Dim objSheet As Excel.Worksheet
        'range object of original data
        Dim range As Excel.Range
        Dim entireArray(,) As Object
        Try
            objBook = xlApp1.Workbooks.Open(FilePathText.Text)
            xlApp1.Visible = False
            'get data sheet
            objSheet = objBook.Worksheets(FixCombo_ATS.Text)

            startRow = 2
            With objSheet
                '[Excel] セルの最終行を取得 
                dataRowNum = .Cells(startRow, polytomous + 1).End(Excel.XlDirection.xlDown).row - startRow
                range = .Range(.Cells(startRow, 1), .Cells(startRow + dataRowNum, polytomous + 1 + ndim))
            End With
            'data values set to an array
            entireArray = range.Value
        Finally
            ' The workbook is closed without saving, so the source file is never changed; it is
            ' closed and Excel quits also when opening or reading throws.
            If objBook IsNot Nothing Then objBook.Close(False)
            xlApp1.Quit()
        End Try
        Dim r As Integer
        ' The loop runs in ascending order, so a run of blank label cells all take the last label
        ' above them.
        For r = 2 To dataRowNum + 1
            If CStr(entireArray(r, 1)) = "" Then entireArray(r, 1) = entireArray(r - 1, 1)
        Next

        objBook = Nothing

        Dim i, j As Integer
        With ItemSelectionForm.ItemSelectionGridView
            testlength = .RowCount
            ' maxncat is the number of grid columns from C1Column to the last column, which is the
            ' widest category list any item can have.
            maxncat = (.ColumnCount - .Columns("C1Column").Index)
            'Determine the number of selected items
            nitem = 0
            For i = 1 To testlength
                ' Column 0 of the selection grid holds the tick box that marks an item as
                ' selected.
                If .Item(0, i - 1).Value = True Then
                    nitem += 1
                End If
            Next
        End With
        Dim itemLabel(nitem - 1) As String
        Dim itemCategory(nitem - 1, maxncat - 1) As String
        Dim ncat(nitem - 1) As Integer
        ' incat holds running start positions. For example, ncat 3 and 2 give incat 1, 4, 6, and
        ' incat(nitem) is the total plus one.
        Dim incat(nitem) As Integer
        incat(0) = 1

        With ItemSelectionForm.ItemSelectionGridView
            jj = 0
            For i = 1 To testlength
                If .Item(0, i - 1).Value = True Then
                    jj += 1
                    itemLabel(jj - 1) = .Item(1, i - 1).Value
                    ' Because graded is 0, Case 0 runs: column 3 gives the category count and the
                    ' categories are read from C1Column onward. Case 1 would instead count the
                    ' blue cells.
                    Select Case graded
                        Case 0
                            ncat(jj - 1) = .Item(3, i - 1).Value
                            Dim ii As Integer
                            For ii = 1 To ncat(jj - 1)
                                itemCategory(jj - 1, ii - 1) = .Item(.Columns("C1Column").Index + ii - 1, i - 1).Value
                            Next
                        Case 1
                            kk = 0
                            For j = .Columns("C1Column").Index To .ColumnCount - 1
                                If .Item(j, i - 1).Style.ForeColor = Color.Blue Then
                                    kk += 1
                                    itemCategory(jj - 1, kk - 1) = .Item(j, i - 1).Value
                                End If
                            Next
                            ncat(jj - 1) = kk
                    End Select
                    incat(jj) = incat(jj - 1) + ncat(jj - 1)
                End If
            Next
        End With

        With FixIRPForm
            .Text = fixformcmt(3)
            .FormBorderStyle = FormBorderStyle.Sizable
            With .FixIRPGridView
                ' Setting the counts to zero first discards the rows and columns of any earlier
                ' selection before the grid is resized.
                .ColumnCount = 0
                .RowCount = 0
                .ColumnCount = polytomous + 1 + ndim
                Dim c1, c2 As Color
                'Setting of content of fixIRPGridView1
                Select Case polytomous
                    Case 0
                        ' Row 0 is the header, followed by one row for each selected item.
                        .RowCount = nitem + 1
                    Case 1
                        .RowCount = incat(nitem)
                End Select
                With .DefaultCellStyle
                    .Alignment = DataGridViewContentAlignment.MiddleRight
                    ' A coordinate cell that stays gray has no value; cells that get a value are
                    ' switched to white, and the row check below relies on that.
                    .BackColor = Color.Gray
                    .Format = "0.0000"
                End With
                With .Rows(0)
                    .Frozen = True
                    .DefaultCellStyle.BackColor = SystemColors.Control
                End With
                Dim ii As Integer
                For ii = 1 To polytomous + 1
                    With .Columns(ii - 1)
                        .Frozen = True
                        .Width = 100
                        .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .DefaultCellStyle.BackColor = SystemColors.Control
                    End With
                Next
                For ii = 1 To ndim
                    .Columns(polytomous + ii).Width = 70
                    .Item(polytomous + ii, 0).Value = Iatslabel(ii - 1)
                Next
                sum2 = 0
                For i = 1 To nitem
                    .Item(0, 0).Value = " " & stritem
                    .Item(0, i).Value = " " & itemLabel(i - 1)
                    Dim m As Integer
                    For m = 1 To dataRowNum
                        ' Every sheet row whose label matches fills this grid row, so a later
                        ' match overwrites an earlier one. Non-numeric cells stay empty and gray.
                        If entireArray(m + 1, 1) = itemLabel(i - 1) Then
                            Dim f As Integer
                            Dim value1 As Double
                            For f = 1 To ndim
                                With .Item(f, i)
                                    If Double.TryParse(entireArray(m + 1, f + 1), value1) Then
                                        .Value = entireArray(m + 1, f + 1)
                                        .Style.ForeColor = Color.Blue
                                        .Style.BackColor = Color.White
                                    End If
                                End With
                            Next
                        End If
                    Next
                    ' kk counts the empty coordinate cells and sum1 adds the squares of the filled
                    ' ones. For example, 0.6 and 0.8 give 1.0 and are accepted, while 0.8 and 0.8
                    ' give 1.28 and are rejected.
                    kk = 0
                    sum1 = 0
                    For ii = 1 To ndim
                        If .Item(ii, i).FormattedValue = "" Then
                            kk += 1
                        Else
                            sum1 += .Item(ii, i).FormattedValue ^ 2
                        End If
                    Next
                    ' A row with some but not all coordinates empty is rejected. An all-empty row
                    ' gives sum1 0 and stays gray, so it passes without being counted. When ndim
                    ' is 1 the range 1 To 0 is empty and never matches.
                    Select Case kk
                        Case 1 To ndim - 1
                            MsgBox(fixcoordcmt1(0) & i & fixcoordcmt1(1) & .Item(0, i).Value & fixcoordcmt1(2))
                            GoTo Loop1
                        Case Else
                            If sum1 > 1 Then
                                MsgBox(fixcoordcmt2(0) & i & fixcoordcmt2(1) & .Item(0, i).Value & fixcoordcmt2(2))
                                GoTo Loop1
                            Else
                                If .Item(1, i).Style.BackColor = Color.White Then
                                    sum2 += 1
                                End If
                            End If
                    End Select
                Next
                ' With fewer than two fixed items the message is shown and control falls through
                ' to the reset at Loop1.
                If sum2 < 2 Then
                    MsgBox(fixcoordcmt3)
                Else
                    c1 = Color.LightGray
                    c2 = c1
                    For i = 0 To polytomous
                        .Item(i, 1).Style.BackColor = c1
                    Next
                    ' Rows are shaded in alternating bands. A row with a blank label keeps the
                    ' previous band's color c2, and a change of label switches to the other color.
                    For i = 1 To .RowCount - 2
                        If c2 = Color.LightGray Then
                            c1 = Color.Honeydew
                        Else
                            c1 = Color.LightGray
                        End If
                        Select Case .Item(0, i + 1).Value
                            Case ""
                                For j = 0 To polytomous
                                    .Item(j, i + 1).Style.BackColor = c2
                                Next
                            Case Is <> .Item(0, i).Value
                                For j = 0 To polytomous
                                    .Item(j, i + 1).Style.BackColor = c1
                                    c2 = c1
                                Next
                        End Select
                    Next i
                End If

            End With
        End With

        ' The main form stays disabled while FixIRPForm is open, so the fixing settings can't be
        ' changed underneath it.
        If sum2 >= 2 Then
            Me.Enabled = False
            FixIRPForm.Show()
            FixIRPForm.Activate()
            Exit Sub
        End If
        'Mark the loop which goes to when error is found at a fixed coordinate specification process
Loop1:
        ' Reached after any rejected row or too few fixed items: fixing is switched off and every
        ' fixing combo returns to its first entry.
        equating = 0
        FixCombo_GTM.SelectedIndex = 0
        FixCombo_SOM.SelectedIndex = 0
        FixCombo_IRT.SelectedIndex = 0
        FixCombo_ATS.SelectedIndex = 0
        Me.Enabled = True
    End Sub

    Private Sub DisplayButton_ATS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisplayButton_ATS.Click
        ATSPicForm.Show()
        ' This handler does not re-enable the button after showing the picture form.
        DisplayButton_ATS.Enabled = False
    End Sub
End Class
