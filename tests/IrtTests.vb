''' <summary>
''' Checks the IRT tab end to end. Answers are simulated from known item parameters and normal
''' abilities, then written to a new workbook. The data is selected and run through the IRT analysis
''' button, and the result sheets are read back and compared with the true values within tolerances.
''' Run builds the workbook and sets the IRT controls. Each test reads cells at fixed row and column
''' offsets, so the sheet layouts they assume are part of what is tested, and the shared slopes and
''' locations arrays serve both as simulation inputs and as expected outputs.
''' </summary>
Public Class IrtTests

    Private Const nitem As Integer = 10
    Private Shared ReadOnly labels As String() = Enumerable.Range(1, nitem).Select(Function(j) "Q" & j).ToArray()
    ''' <summary>
    ''' Slopes rise by 0.1 from 0.6 to 1.5 and locations by one third from -1.5 to 1.5, so item j+1
    ''' is steeper and harder than item j.
    ''' </summary>
    Private Shared ReadOnly slopes As Double() = Enumerable.Range(0, nitem).Select(Function(j) 0.6 + 0.1 * j).ToArray()
    Private Shared ReadOnly locations As Double() = Enumerable.Range(0, nitem).Select(Function(j) -1.5 + j / 3).ToArray()

    ''' <summary>Answers under known parameters; kind 0: 2PL 1/0, 1: nominal "a" (key), "b", "c"; 2: graded 1..3.</summary>
    Private Shared Function Simulate(n As Integer, kind As Integer, ByRef theta As Double()) As Object(,)
        ' The seed is fixed, so every call with the same n and kind draws the same abilities and
        ' answers, which keeps the tolerance checks repeatable.
        Dim rnd As New Random(5)
        ReDim theta(n - 1)
        Dim x(n - 1, nitem - 1) As Object
        ' Two-parameter logistic with the 1.7 scaling: it rises with ability and falls as b grows;
        ' for example a = 1 and b = t gives 0.5.
        Dim p2 = Function(a As Double, b As Double, t As Double) 1 / (1 + Math.Exp(-1.7 * a * (t - b)))
        For i = 0 To n - 1
            ' Box–Muller draw of a standard normal ability; 1 - NextDouble lies in (0, 1], so the
            ' logarithm never sees zero.
            theta(i) = Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())
            For j = 0 To nitem - 1
                ' One uniform number is shared by all categories of a cell, so the category
                ' choices are nested rather than independent.
                Dim u = rnd.NextDouble()
                Select Case kind
                    Case 0
                        x(i, j) = If(u < p2(slopes(j), locations(j), theta(i)), 1, 0)
                    Case 1
                        ' Nominal model with slopes 1.2 and 0.3 and "c" as the baseline: "a" has
                        ' chance ea/(ea+eb+1), "b" eb/(ea+eb+1) and "c" 1/(ea+eb+1). At theta = -1
                        ' with location -1 both exponentials are 1, so each category gets one
                        ' third.
                        Dim ea = Math.Exp(1.2 * (theta(i) - locations(j))), eb = Math.Exp(0.3 * (theta(i) + 1))
                        x(i, j) = If(u < ea / (ea + eb + 1), "a", If(u < (ea + eb) / (ea + eb + 1), "b", "c"))
                    Case 2
                        ' Graded score from two thresholds 0.7 either side of the location. The
                        ' lower threshold's probability is higher, so a u under the upper one is
                        ' also under the lower, giving 1, 2 or 3 with no gaps.
                        x(i, j) = 1 + If(u < p2(slopes(j), locations(j) - 0.7, theta(i)), 1, 0) + If(u < p2(slopes(j), locations(j) + 0.7, theta(i)), 1, 0)
                End Select
            Next
        Next
        Return x
    End Function

    ''' <summary>
    ''' Writes and selects the data workbook, then sets up the IRT tab. Tab index 2 is IRT, the
    ''' model index equals kind, and the parameter index is nparam - 2, so two parameters is index
    ''' 0. Fit and sorting are off, and graphs are on only for the polytomous kinds, which is why
    ''' only those tests read the graph sheet. fill lets a test add sheets before saving.
    ''' </summary>
    Private Shared Function Run(kind As Integer, n As Integer, nparam As Integer, ByRef theta As Double(), Optional fill As Action(Of XLWorkbook) = Nothing) As String
        Dim data = Simulate(n, kind, theta)
        Dim path = NewBook(Sub(wb)
                               ' Only the nominal kind gets a key row, with "a" keyed for every
                               ' item; "a" is the category whose chance grows fastest with ability
                               ' in Simulate.
                               AddAnswers(wb, "Data", labels, data, If(kind = 1, Enumerable.Repeat(CObj("a"), nitem).ToArray(), Nothing))
                               If fill IsNot Nothing Then fill(wb)
                           End Sub)
        SelectAll(path, "Data", kind = 1)
        Main.AnalysisTabControl.SelectedIndex = 2
        Main.ModelCombo_IRT.SelectedIndex = kind
        Main.ParamCombo_IRT.SelectedIndex = nparam - 2
        Main.FitCheckBox_IRT.Checked = False
        Main.ItemSortCheckBox_IRT.Checked = False
        Main.GraphCheckBox_IRT.Checked = kind > 0
        Return path
    End Function

    ''' <summary>
    ''' Pearson correlation of two equal-length arrays; if either array is constant the denominator
    ''' is zero and the result is NaN.
    ''' </summary>
    Private Shared Function Correlation(x As Double(), y As Double()) As Double
        Dim mx = x.Average(), my = y.Average()
        Return Enumerable.Range(0, x.Length).Sum(Function(i) (x(i) - mx) * (y(i) - my)) / Math.Sqrt(x.Sum(Function(v) (v - mx) ^ 2) * y.Sum(Function(v) (v - my) ^ 2))
    End Function

    <Fact>
    Public Sub TwoParameterRunRecoversTheParametersAndAbilities()
        Ui.Run(Sub()
                   Dim theta As Double() = Nothing
                   Dim path = Run(0, 1000, 2, theta)
                   Using wb = Analyze(Main.AnalysisButton_IRT, path)
                       Dim item = wb.Worksheet("IRT Item")
                       ' Row 2 holds headers and items start at row 3; with two parameters the
                       ' fourth header is empty, so no third-parameter column is written.
                       Assert.Equal("A (Slope)", item.Cell(2, 2).GetString())
                       Assert.Equal("", item.Cell(2, 4).GetString())
                       For j = 0 To nitem - 1
                           ' Slopes may be off by 0.5 and locations by 0.25. The standard-error
                           ' table lists the items in the same order, starting two rows under its
                           ' title.
                           Assert.InRange(item.Cell(3 + j, 2).GetDouble() - slopes(j), -0.5, 0.5)
                           Assert.InRange(item.Cell(3 + j, 3).GetDouble() - locations(j), -0.25, 0.25)
                           Assert.InRange(item.Cell(TableRow(item, "Standard Error") + 2 + j, 3).GetDouble(), 0.01, 0.3)
                       Next
                       Dim exam = wb.Worksheet("IRT Examinee")
                       ' Column 6 of the examinee sheet, one row per examinee from row 3, is taken
                       ' as the EAP ability and must correlate at least 0.85 with the true theta.
                       Dim eap = Enumerable.Range(0, 1000).Select(Function(i) exam.Cell(3 + i, 6).GetDouble()).ToArray()
                       Assert.InRange(Correlation(eap, theta), 0.85, 1)
                       Dim test = wb.Worksheet("IRT Test")
                       Dim trf = TableRow(test, "Test Response Function (TRF)")
                       ' The TRF table starts at ability -4; 80 rows further down the expected
                       ' total score must lie between 9 and 10, just under the 10-item maximum.
                       Assert.Equal(-4.0, test.Cell(trf + 2, 1).GetDouble())
                       Assert.InRange(test.Cell(trf + 82, 2).GetDouble(), 9, 10)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ThreeFourAndFiveParameterRunsKeepCDAndEInRange()
        Ui.Run(Sub()
                   For nparam = 3 To 5
                       Dim theta As Double() = Nothing
                       Dim path = Run(0, 400, nparam, theta)
                       Using wb = Analyze(Main.AnalysisButton_IRT, path)
                           Dim item = wb.Worksheet("IRT Item")
                           ' The header row holds the item column plus one column per parameter,
                           ' for example 5 cells in the 4-parameter run.
                           Assert.Equal(nparam + 1, item.Row(2).CellsUsed().Count())
                           For j = 0 To nitem - 1
                               ' Column 4 must stay in [0, 0.999]. With 4 or more parameters,
                               ' column 5 must exceed it by at least 1e-6 and be at most 1, and
                               ' with 5 the sixth column must be positive.
                               Dim c = item.Cell(3 + j, 4).GetDouble()
                               Assert.InRange(c, 0.0, 0.999)
                               If nparam >= 4 Then Assert.InRange(item.Cell(3 + j, 5).GetDouble(), c + 0.000001, 1)
                               If nparam = 5 Then Assert.True(item.Cell(3 + j, 6).GetDouble() > 0)
                           Next
                       End Using
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub PolytomousRunsRecoverTheirParametersRoughly()
        Ui.Run(Sub()
                   Dim theta As Double() = Nothing
                   Dim path = Run(2, 1000, 2, theta)
                   Using wb = Analyze(Main.AnalysisButton_IRT, path)
                       Dim item = wb.Worksheet("IRT Item")
                       For j = 0 To nitem - 1
                           ' Polytomous results use three rows per item: the slope is on the
                           ' item's first row in column 3, and the two boundary locations are on
                           ' the next two rows in column 4, compared with location ∓ 0.7.
                           Assert.InRange(item.Cell(3 + 3 * j, 3).GetDouble() - slopes(j), -0.35, 0.35)
                           Assert.InRange(item.Cell(4 + 3 * j, 4).GetDouble() - (locations(j) - 0.7), -0.3, 0.3)
                           Assert.InRange(item.Cell(5 + 3 * j, 4).GetDouble() - (locations(j) + 0.7), -0.3, 0.3)
                       Next
                       Dim graph = wb.Worksheet("IRT Item Graph")
                       For r = 3 To 83
                           ' In every row from 3 to 83, the three category columns of the graph
                           ' sheet must sum to 1 within 9 decimals.
                           Assert.Equal(1.0, graph.Cell(r, 2).GetDouble() + graph.Cell(r, 3).GetDouble() + graph.Cell(r, 4).GetDouble(), 9)
                       Next
                   End Using

                   ' Simulate reallocates theta, so it now holds the nominal run's abilities.
                   path = Run(1, 1000, 2, theta)
                   Using wb = Analyze(Main.AnalysisButton_IRT, path)
                       Dim item = wb.Worksheet("IRT Item")
                       Assert.Equal({"Item", "Category", "A (Slope)", "B (Location)"}, Enumerable.Range(1, 4).Select(Function(c) item.Cell(2, c).GetString()).ToArray())
                       For j = 0 To nitem - 1
                           ' Simulate uses slope 1.2 for "a" in every item, hence the 0.8 to 1.6
                           ' window; the slope cell on each item's third row must be empty.
                           Assert.InRange(item.Cell(3 + 3 * j, 3).GetDouble(), 0.8, 1.6)
                           Assert.InRange(item.Cell(3 + 3 * j, 4).GetDouble() - locations(j), -0.4, 0.4)
                           Assert.Equal("", item.Cell(5 + 3 * j, 3).GetString())
                       Next
                       Dim cat = wb.Worksheet("IRT Category")
                       ' One cell of the category sheet is compared with the same cell of the item
                       ' sheet.
                       Assert.Equal(item.Cell(4, 3).GetDouble(), cat.Cell(4, 3).GetDouble())
                       Dim graph = wb.Worksheet("IRT Item Graph")
                       Assert.Equal(1.0, graph.Cell(40, 2).GetDouble() + graph.Cell(40, 3).GetDouble() + graph.Cell(40, 4).GetDouble(), 9)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FixedParametersStayAndAResultSheetIsReadBack()
        Ui.Run(Sub()
                   Dim theta As Double() = Nothing
                   Dim path = Run(0, 400, 2, theta, Sub(wb)
                                                        Dim fix = wb.Worksheets.Add("Fix")
                                                        fix.Cell(2, 1).Value = "Item"
                                                        fix.Cell(3, 1).Value = "Q2" : fix.Cell(3, 2).Value = 1.0 : fix.Cell(3, 3).Value = 0.5
                                                    End Sub)
                   ' Index 2 of the fixing combo is the "Fix" sheet added after "Data". Committing
                   ' it loads Q2's slope 1.0 and location 0.5, and the set button applies them to
                   ' the next run.
                   Commit(Main.FixCombo_IRT, 2)
                   Press(Fixing.FixIRPSetButton)
                   Dim first As Double()
                   Using wb = Analyze(Main.AnalysisButton_IRT, path)
                       Dim item = wb.Worksheet("IRT Item")
                       ' Q2 is the second item (row 4) and comes back exactly as fixed. Its
                       ' standard-error cell is empty.
                       Assert.Equal({1.0, 0.5}, {item.Cell(4, 2).GetDouble(), item.Cell(4, 3).GetDouble()})
                       Assert.Equal("", item.Cell(TableRow(item, "Standard Error") + 3, 2).GetString())
                       first = Enumerable.Range(3, nitem).Select(Function(r) item.Cell(r, 3).GetDouble()).ToArray()
                   End Using

                   SelectAll(path, "Data", False)
                   Main.ParamCombo_IRT.SelectedIndex = 0
                   Commit(Main.FixCombo_IRT, Main.FixCombo_IRT.Items.IndexOf("IRT Item"))
                   ' The grid now holds the first result sheet's values: column 2, row 7 is the
                   ' seventh item's location, first(6).
                   Assert.Equal(first(6), Fixing.FixIRPGridView.Item(2, 7).Value)
                   Press(Fixing.FixIRPSetButton)
                   Using wb = Analyze(Main.AnalysisButton_IRT, path)
                       ' All locations are fixed from the first result, so the second run's item
                       ' sheet, looked up with a "(2)" suffix beside the first, must reproduce
                       ' them exactly.
                       Assert.Equal(first, Enumerable.Range(3, nitem).Select(Function(r) wb.Worksheet("IRT Item (2)").Cell(r, 3).GetDouble()).ToArray())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RareCategoryIsWarnedAndTheRunGoesOn()
        Ui.Run(Sub()
                   Dim data(199, 2) As Object
                   For i = 0 To 199
                       ' Q1 has only three 0 answers among 200, which triggers the small-category
                       ' warning. Q2 alternates and Q3 alternates in pairs, so both stay balanced.
                       data(i, 0) = If(i < 3, 0, 1)
                       data(i, 1) = i Mod 2
                       data(i, 2) = (i \ 2) Mod 2
                   Next
                   Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", {"Q1", "Q2", "Q3"}, data))
                   SelectAll(path, "Data", False)
                   Main.ModelCombo_IRT.SelectedIndex = 0
                   Main.ParamCombo_IRT.SelectedIndex = 0
                   Press(Main.AnalysisButton_IRT)
                   ' The warning comes first and the completion message last, showing the analysis
                   ' still finishes after warning.
                   Assert.StartsWith("The number of observations of category ( 0 ) of the 1-th item ( Q1 ) is very small.", Messages.First())
                   Assert.Equal("Analysis results added to the Excel workbook.", Messages.Last())
               End Sub)
    End Sub

End Class
