''' <summary>
''' Exercises the GTM and SOM tabs on answers simulated from three equal-sized true ranks. Book
''' writes a workbook from Simulate with a fixed seed. Setup selects the data, sets the chosen tab's
''' model and rank count, and clears every option box. Each test then runs the analysis and reads
''' result blocks through Matrix. The checks cover rising profiles, profiles and memberships summing
''' to one, fixed elements surviving a run, a result sheet fed back as fixing input, and a bad rank
''' count stopping the run before anything is written.
''' </summary>
Public Class LrtTests

    Private Const nitem As Integer = 8
    Private Shared ReadOnly labels As String() = Enumerable.Range(1, nitem).Select(Function(j) "Q" & j).ToArray()

    ''' <summary>
    ''' Answers of examinees spread evenly over three true ranks: item j is right with probability
    ''' 0.15 + 0.3 rank + 0.05 (j mod 3 - 1). kind 0: 1/0; 1: "a" right, else "b" or "c"; 2: 1 + two such trials.
    ''' </summary>
    Private Shared Function Simulate(n As Integer, kind As Integer, seed As Integer) As Object(,)
        Dim rnd As New Random(seed)
        Dim x(n - 1, nitem - 1) As Object
        For i = 0 To n - 1
            ' Examinees cycle through ranks 0, 1 and 2, so 300 examinees give exactly 100 per
            ' rank.
            Dim rank As Integer = i Mod 3
            For j = 0 To nitem - 1
                ' The chance rises 0.3 per rank and shifts by 0.05 with the item index mod 3. Rank
                ' 0 with item index 0 gives 0.10; rank 2 with item index 2 gives 0.80.
                Dim p As Double = 0.15 + 0.3 * rank + 0.05 * (j Mod 3 - 1)
                Dim right As Boolean = rnd.NextDouble() < p
                Select Case kind
                    Case 0 : x(i, j) = If(right, 1, 0)
                    ' Only "a" is correct; a wrong answer is split evenly between "b" and "c" by a
                    ' second draw.
                    Case 1 : x(i, j) = If(right, "a", If(rnd.NextDouble() < 0.5, "b", "c"))
                    ' Graded score from 1 to 3: one plus the number of successes in two trials
                    ' with the same chance p.
                    Case 2 : x(i, j) = 1 + If(right, 1, 0) + If(rnd.NextDouble() < p, 1, 0)
                End Select
            Next
        Next
        Return x
    End Function

    ''' <summary>
    ''' Seed 11 is fixed, so every Book call with the same kind and n writes identical answers; fill
    ''' can add sheets, such as a fixing sheet, before saving.
    ''' </summary>
    Private Shared Function Book(kind As Integer, Optional n As Integer = 300, Optional fill As Action(Of XLWorkbook) = Nothing) As String
        Return NewBook(Sub(wb)
                           AddAnswers(wb, "Data", labels, Simulate(n, kind, 11), If(kind = 1, Enumerable.Repeat(CObj("a"), nitem).ToArray(), Nothing))
                           If fill IsNot Nothing Then fill(wb)
                       End Sub)
    End Function

    ''' <summary>
    ''' Copies a rows-by-cols block of numbers whose top-left cell is (row, col) into a zero-based
    ''' array.
    ''' </summary>
    Private Shared Function Matrix(ws As IXLWorksheet, row As Integer, col As Integer, rows As Integer, cols As Integer) As Double(,)
        Dim m(rows - 1, cols - 1) As Double
        For r = 0 To rows - 1
            For c = 0 To cols - 1
                m(r, c) = ws.Cell(row + r, col + c).GetDouble()
            Next
        Next
        Return m
    End Function

    ''' <summary>
    ''' Tab 0 drives the GTM controls and tab 1 the SOM ones. All ten option boxes on both tabs are
    ''' cleared so that settings from an earlier test do not carry over; a test re-checks the ones
    ''' it needs after calling this.
    ''' </summary>
    Private Shared Sub Setup(tab As Integer, path As String, kind As Integer, nrank As Integer)
        SelectAll(path, "Data", kind = 1)
        Main.AnalysisTabControl.SelectedIndex = tab
        Dim s = tab = 1
        CType(If(s, Main.ModelCombo_SOM, Main.ModelCombo_GTM), ComboBox).SelectedIndex = kind
        CType(If(s, Main.NRankTextBox_SOM, Main.NRankTextBox_GTM), TextBox).Text = CStr(nrank)
        For Each box In {Main.FitCheckBox_GTM, Main.MonoIncCheckBox_GTM, Main.GraphCheckBox_GTM, Main.ItemSortCheckBox_GTM, Main.PriorCheckBox_GTM,
                         Main.FitCheckBox_SOM, Main.MonoIncCheckBox_SOM, Main.GraphCheckBox_SOM, Main.ItemSortCheckBox_SOM, Main.PriorCheckBox_SOM}
            box.Checked = False
        Next
    End Sub

    <Fact>
    Public Sub GtmDichotomousRunRecoversRisingProfilesAndItsFit()
        Run(Sub()
                Dim path = Book(0)
                Setup(0, path, 0, 3)
                Main.FitCheckBox_GTM.Checked = True
                Main.GraphCheckBox_GTM.Checked = True
                Using wb = Analyze(Main.AnalysisButton_GTM, path)
                    Assert.Equal({"Data", "GTM Test", "GTM Item", "GTM Item Graph", "GTM Examinee", "GTM Summary"}, wb.Worksheets.Select(Function(w) w.Name).ToArray())
                    ' Item profiles start at row 3, column 2, with one row per item and one column
                    ' per rank; the last rank must exceed the first by at least 0.1.
                    Dim irp = Matrix(wb.Worksheet("GTM Item"), 3, 2, nitem, 3)
                    For j = 0 To nitem - 1
                        Assert.InRange(irp(j, 2) - irp(j, 0), 0.1, 1)
                    Next
                    Dim test = wb.Worksheet("GTM Test")
                    Assert.Equal("The WOAC was satisfied.", test.Cell(TableRow(test, "Weakly Ordinal Alignment Condition (WOAC)") + 2, 2).GetString())
                    Dim dist = TableRow(test, "LATENT RANK")
                    ' Row dist+3 must total the 300 examinees exactly. Row dist+4 is compared only
                    ' to 6 decimals, since its entries need not be whole.
                    Assert.Equal(300.0, Enumerable.Range(2, 3).Sum(Function(c) test.Cell(dist + 3, c).GetDouble()))
                    Assert.Equal(300.0, Enumerable.Range(2, 3).Sum(Function(c) test.Cell(dist + 4, c).GetDouble()), 6)

                    Dim exam = wb.Worksheet("GTM Examinee")
                    ' Columns 6 to 8 of the examinee sheet hold each examinee's three rank
                    ' memberships, which must sum to 1.
                    Dim memb = Matrix(exam, 3, 6, 300, 3)
                    For i = 0 To 299
                        Assert.Equal(1.0, memb(i, 0) + memb(i, 1) + memb(i, 2), 9)
                    Next
                    ' item 1's chi-square against the benchmark model of total-score groups
                    Dim data = wb.Worksheet("Data")
                    Dim chi As Double = 0
                    ' Groups examinees by the value in column 4. For each group, the observed
                    ' right answers on item 1 are compared with p, the group mean of membership
                    ' times profile, adding 2·O·ln(O/E) for right and for wrong. A zero count
                    ' contributes nothing. Example: n = 10, right = 6 and p = 0.5 give 12·ln 1.2 +
                    ' 8·ln 0.8 ≈ 0.403.
                    For Each g In Enumerable.Range(0, 300).GroupBy(Function(i) exam.Cell(3 + i, 4).GetDouble())
                        ' Data rows start at row 2 and Q1 is in column 2, so row 2 + i is examinee
                        ' i.
                        Dim n = g.Count(), right = g.Count(Function(i) data.Cell(2 + i, 2).GetDouble() = 1)
                        Dim p = g.Average(Function(i) Enumerable.Range(0, 3).Sum(Function(q) memb(i, q) * irp(0, q)))
                        If right > 0 Then chi += 2 * right * Math.Log(right / n / p)
                        If right < n Then chi += 2 * (n - right) * Math.Log((n - right) / n / (1 - p))
                    Next
                    Dim item = wb.Worksheet("GTM Item")
                    ' The recomputed sum must match item 1's reported fit index to 6 decimals, and
                    ' the graph sheet must repeat item 1's rank-2 element exactly.
                    Assert.Equal(chi, item.Cell(TableRow(item, "Item Fit Index") + 2, 2).GetDouble(), 6)
                    Assert.Equal(irp(0, 1), wb.Worksheet("GTM Item Graph").Cell(3, 3).GetDouble())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub GtmPolytomousProfilesSumToOneAtEveryRank()
        Run(Sub()
                For Each kind In {1, 2}
                    Dim path = Book(kind)
                    Setup(0, path, kind, 3)
                    Using wb = Analyze(Main.AnalysisButton_GTM, path)
                        Dim cat = wb.Worksheet("GTM Category")
                        ' Category profiles use three rows per item, one per category, and columns
                        ' 3 to 5 for the ranks; at each rank an item's three categories sum to 1.
                        Dim icrp = Matrix(cat, 3, 3, 3 * nitem, 3)
                        For j = 0 To nitem - 1
                            For q = 0 To 2
                                Assert.Equal(1.0, icrp(3 * j, q) + icrp(3 * j + 1, q) + icrp(3 * j + 2, q), 9)
                            Next
                        Next
                        ' The boundary table must be found for the graded kind 2 and not for the
                        ' nominal kind 1.
                        Assert.Equal(kind = 2, TableRow(cat, "Boundary Category Reference Profile (BCRP)") > 0)
                    End Using
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub GtmMonotoneAndFixedElementsAndAResultSheetReadBack()
        Run(Sub()
                ' The Fix sheet sets Q2's three rank elements to 0.1, 0.5 and 0.9, which are
                ' already non-decreasing and so agree with the monotone option.
                Dim path = Book(0, fill:=Sub(wb)
                                            Dim fix = wb.Worksheets.Add("Fix")
                                            fix.Cell(2, 1).Value = "Item"
                                            fix.Cell(3, 1).Value = "Q2"
                                            fix.Cell(3, 2).Value = 0.1 : fix.Cell(3, 3).Value = 0.5 : fix.Cell(3, 4).Value = 0.9
                                        End Sub)
                Setup(0, path, 0, 3)
                Main.MonoIncCheckBox_GTM.Checked = True
                Commit(Main.FixCombo_GTM, 2)
                Press(Fixing.FixIRPSetButton)
                Dim irp As Double(,)
                Using wb = Analyze(Main.AnalysisButton_GTM, path)
                    irp = Matrix(wb.Worksheet("GTM Item"), 3, 2, nitem, 3)
                    ' Q2 is the second profile row and keeps its fixed values exactly, and every
                    ' profile must be non-decreasing across ranks.
                    Assert.Equal({0.1, 0.5, 0.9}, {irp(1, 0), irp(1, 1), irp(1, 2)})
                    For j = 0 To nitem - 1
                        Assert.True(irp(j, 0) <= irp(j, 1) AndAlso irp(j, 1) <= irp(j, 2))
                    Next
                End Using

                SelectAll(path, "Data", False)
                Commit(Main.FixCombo_GTM, Main.FixCombo_GTM.Items.IndexOf("GTM Item"))
                ' Read back from the result sheet, grid column 3, row 5 holds the fifth item's
                ' third-rank element.
                Assert.Equal(irp(4, 2), Fixing.FixIRPGridView.Item(3, 5).Value)
                Press(Fixing.FixIRPSetButton)
                Using wb = Analyze(Main.AnalysisButton_GTM, path)
                    ' With every element fixed from the first result, the second run reproduces
                    ' the whole matrix exactly.
                    Assert.Equal(irp, Matrix(wb.Worksheet("GTM Item (2)"), 3, 2, nitem, 3))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub GtmRankCountOutOfRangeWritesNothing()
        Run(Sub()
                Dim path = Book(0)
                ' nitem + 1 = 9 ranks is more than the 8 items, so the run is refused with one
                ' message and the workbook keeps only its Data sheet.
                Setup(0, path, 0, nitem + 1)
                Press(Main.AnalysisButton_GTM)
                Assert.Equal({"Specify the number of latent ranks within the range of [2, 20]. Also, ensure that the number of ranks is smaller than or equal to the number of items 8."}, Messages)
                Using wb As New XLWorkbook(path)
                    Assert.Equal(1, wb.Worksheets.Count)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub SomDichotomousRunWithUniformTargetRepeatsItself()
        Run(Sub()
                Dim path = Book(0)
                Setup(1, path, 0, 3)
                ' The SOM target is expected to be at its start-up choice, the same one the
                ' start-up test checks.
                Assert.Equal("Uniform distribution", Main.TargetCombo_SOM.Text)
                Dim first As Double(,)
                Using wb = Analyze(Main.AnalysisButton_SOM, path)
                    ' No graph sheet appears because Setup cleared the graph option.
                    Assert.Equal({"Data", "SOM Test", "SOM Item", "SOM Examinee", "SOM Summary"}, wb.Worksheets.Select(Function(w) w.Name).ToArray())
                    first = Matrix(wb.Worksheet("SOM Item"), 3, 2, nitem, 3)
                    For j = 0 To nitem - 1
                        Assert.InRange(first(j, 2) - first(j, 0), 0.2, 1)
                    Next
                    Dim test = wb.Worksheet("SOM Test")
                    Dim dist = TableRow(test, "LATENT RANK")
                    For c = 2 To 4
                        ' With a uniform target, each of the three ranks' values in row dist+7
                        ' must lie between 0.28 and 0.39, near one third.
                        Assert.InRange(test.Cell(dist + 7, c).GetDouble(), 0.28, 0.39)
                    Next
                    Dim summary = wb.Worksheet("SOM Summary")
                    Assert.Equal("Alpha_1", summary.Cell(12, 1).GetString())
                    Assert.Equal(0.12, summary.Cell(15, 2).GetDouble())
                End Using
                ' Pressing again with unchanged settings writes a second item sheet, which must
                ' match the first run exactly.
                Press(Main.AnalysisButton_SOM)
                Using wb As New XLWorkbook(path)
                    Assert.Equal(first, Matrix(wb.Worksheet("SOM Item (2)"), 3, 2, nitem, 3))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub SomGradedRunWithMonotoneAndFixedProfiles()
        Run(Sub()
                Dim path = Book(2, fill:=Sub(wb)
                                             Dim fix = wb.Worksheets.Add("Fix")
                                             fix.Cell(2, 1).Value = "Item" : fix.Cell(2, 2).Value = "Category"
                                             For k = 1 To 3
                                                 fix.Cell(2 + k, 2).Value = k
                                                 For q = 1 To 3
                                                     ' Q3's fixed 3×3 block has 0.6 on the diagonal and
                                                     ' 0.2 elsewhere. Each rank column sums to 1, the top
                                                     ' category stays level then rises, and the bottom
                                                     ' one falls then stays level, as the monotone option
                                                     ' requires.
                                                     fix.Cell(2 + k, 2 + q).Value = If(k = q, 0.6, 0.2)
                                                 Next
                                             Next
                                             fix.Cell(3, 1).Value = "Q3"
                                         End Sub)
                Setup(1, path, 2, 3)
                Main.MonoIncCheckBox_SOM.Checked = True
                Commit(Main.FixCombo_SOM, 2)
                Press(Fixing.FixIRPSetButton)
                Using wb = Analyze(Main.AnalysisButton_SOM, path)
                    Dim icrp = Matrix(wb.Worksheet("SOM Category"), 3, 3, 3 * nitem, 3)
                    ' Q3 is item index 2, so its category rows are 6 to 8 and its first-rank
                    ' elements are 0.6, 0.2 and 0.2.
                    Assert.Equal({0.6, 0.2, 0.2}, {icrp(6, 0), icrp(7, 0), icrp(8, 0)})
                    Assert.Equal(0.6, icrp(8, 2))
                    For j = 0 To nitem - 1
                        For q = 0 To 2
                            Assert.Equal(1.0, icrp(3 * j, q) + icrp(3 * j + 1, q) + icrp(3 * j + 2, q), 9)
                        Next
                        For q = 1 To 2
                            ' Under the monotone option the top category must not fall and the
                            ' bottom must not rise across ranks, with 1e-9 of slack for rounding.
                            Assert.True(icrp(3 * j + 2, q) >= icrp(3 * j + 2, q - 1) - 0.000000001)
                            Assert.True(icrp(3 * j, q) <= icrp(3 * j, q - 1) + 0.000000001)
                        Next
                    Next
                End Using
            End Sub)
    End Sub

End Class
