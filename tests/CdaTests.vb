''' <summary>
''' Checks the CDA analysis against values worked out by hand from answer tables built so the
''' expected statistics have closed forms. Dichotomous gives 80 examinees' letter answers to three
''' items, and the keys a, b and c turn those answers into right or wrong. Other tests build a
''' five-examinee nominal table and a 2000-examinee graded table with a known correlation. Each test
''' writes the answers into a new book, sets the CDA options on Main and runs the analysis. It then
''' reads the result sheets back with ClosedXML, finding each table by its heading with TableRow.
''' </summary>
Public Class CdaTests

    ' Q1 and Q2: a examinees right on both, a wrong on both, b right on one only, so both margins
    ' are even. Q3: right for every third examinee; the first examinee's Q3 is missing (".").
    Private Const a As Integer = 30, b As Integer = 10

    Private Shared Function Dichotomous() As Object(,)
        ' n = 80: both right for i < 30, both wrong for 30–59, Q1 only for 60–69 and Q2 only for
        ' 70–79, so each item has 40 right.
        Dim n As Integer = 2 * (a + b)
        Dim x(n - 1, 2) As Object
        For i = 0 To n - 1
            Dim q1 As Boolean = i < a OrElse (i >= 2 * a AndAlso i < 2 * a + b)
            Dim q2 As Boolean = i < a OrElse i >= 2 * a + b
            ' Q1's key is "a" and Q2's is "b", so the first letter in each If is the right answer
            ' and the second is wrong.
            x(i, 0) = If(q1, "a", "b")
            x(i, 1) = If(q2, "b", "c")
            ' Q3's key is "c": multiples of 3 from 3 to 78 give 26 right out of 79 observed, since
            ' examinee 0 holds ".".
            x(i, 2) = If(i = 0, ".", If(i Mod 3 = 0, "c", "a"))
        Next
        Return x
    End Function

    <Fact>
    Public Sub DichotomousRunMatchesHandComputation()
        Run(Sub()
                Dim data = Dichotomous()
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", {"Q1", "Q2", "Q3"}, data, {"a", "b", "c"}))
                SelectAll(path, "Data", True, 2)
                Main.TetraCheckBox_CDA.Checked = True
                Main.BiserialCheckBox_CDA.Checked = True
                Main.ColoringCheckBox_CDA.Checked = True
                Main.ItemSortCheckBox_CDA.Checked = False
                Using wb = Analyze(Main.AnalysisButton_CDA, path)
                    Assert.Equal({"Data", "CDA Test", "CDA Item", "CDA Covariance", "CDA Correlation", "CDA Examinee", "CDA Summary"}, wb.Worksheets.Select(Function(w) w.Name).ToArray())

                    ' scores by hand
                    Dim n As Integer = data.GetLength(0)
                    Dim key = {"a", "b", "c"}
                    Dim s(n - 1, 2) As Double
                    For i = 0 To n - 1
                        For j = 0 To 2
                            ' "." becomes NaN, so it drops out of an item's variance; a match with
                            ' the key scores 1 and anything else 0.
                            s(i, j) = If(data(i, j) = ".", Double.NaN, If(data(i, j) = key(j), 1, 0))
                        Next
                    Next
                    Dim col = Function(j As Integer) Enumerable.Range(0, n).Select(Function(i) s(i, j)).Where(Function(v) Not Double.IsNaN(v)).ToArray()
                    ' Sample variance, dividing by length − 1.
                    Dim variance = Function(v As Double()) v.Sum(Function(x) (x - v.Average()) ^ 2) / (v.Length - 1)
                    ' A missing answer adds 0 to the total, so examinee 0 totals 2.
                    Dim total = Enumerable.Range(0, n).Select(Function(i) Enumerable.Range(0, 3).Sum(Function(j) If(Double.IsNaN(s(i, j)), 0, s(i, j)))).ToArray()
                    ' Coefficient alpha with k = 3 items: k/(k − 1) = 3/2 times one minus the
                    ' summed item variances over the total variance.
                    Dim alpha = 3 / 2 * (1 - Enumerable.Range(0, 3).Sum(Function(j) variance(col(j))) / variance(total))

                    Dim test = wb.Worksheet("CDA Test")
                    Assert.Equal(alpha, test.Cell(TableRow(test, "Alpha Coefficient") + 2, 2).GetDouble(), 9)
                    Assert.Equal(CDbl(n), test.Cell(3, 2).GetDouble())

                    Dim corr = wb.Worksheet("CDA Correlation")
                    Dim p = TableRow(corr, "Pearson's Correlation Matrix")
                    ' With both margins at 40/40, φ = (30·30 − 10·10)/(40·40) = 800/1600 = 0.5;
                    ' row p + 3, column 2 pairs Q2 with Q1.
                    Assert.Equal(CDbl(a * a - b * b) / ((a + b) * (a + b)), corr.Cell(p + 3, 2).GetDouble(), 9)
                    Dim t = TableRow(corr, "Tetrachoric Correlation Matrix")
                    ' For a median split on both items the tetrachoric value is cos(π·10/40) =
                    ' cos(π/4) ≈ 0.7071, checked to only 3 places.
                    Assert.Equal(Math.Cos(Math.PI * b / (a + b)), corr.Cell(t + 3, 2).GetDouble(), 3)
                    Assert.Equal(1.0, corr.Cell(t + 2, 2).GetDouble())
                    ' 0.707 lies in the second red band; the Pearson 0.5 in the first.
                    Assert.Equal(Color.FromArgb(255, 170, 170).ToArgb(), corr.Cell(t + 3, 2).Style.Fill.BackgroundColor.Color.ToArgb())
                    Assert.Equal(Color.FromArgb(255, 210, 210).ToArgb(), corr.Cell(p + 3, 2).Style.Fill.BackgroundColor.Color.ToArgb())

                    Dim item = wb.Worksheet("CDA Item")
                    Assert.Equal("Q3", item.Cell(5, 1).GetString())
                    ' Q3 counts 79 observed answers, one fewer than n because of the ".".
                    Assert.Equal(CDbl(n - 1), item.Cell(5, 4).GetDouble())
                    Dim cda = TableRow(item, "Categorical Data Analysis")
                    ' An even 40/40 split gives ln 2 ≈ 0.693, the natural-log entropy of two equal
                    ' categories.
                    Assert.Equal(Math.Log(2), item.Cell(cda + 2, 2).GetDouble(), 9)
                    Assert.Equal(0.0, item.Cell(cda + 2, 3).GetDouble(), 6)

                    Dim exam = wb.Worksheet("CDA Examinee")
                    Assert.Equal("S1", exam.Cell(3, 1).GetString())
                    ' S1 is right on Q1 and Q2 and missing on Q3, so its score is 2.
                    Assert.Equal(2.0, exam.Cell(3, 2).GetDouble())
                    ' Standardized score with the sample SD; the mean total is (40 + 40 + 26)/80 =
                    ' 1.325.
                    Assert.Equal((total(0) - total.Average()) / Math.Sqrt(variance(total)), exam.Cell(3, 6).GetDouble(), 9)

                    Dim sheet = wb.Worksheet("Data")
                    Assert.Equal("Key", sheet.Cell(1, 1).GetString())
                    ' The data sheet keeps "." as typed, and its last used row, n + 2 = 82, puts
                    ' the 80 answer rows below two rows at the top, the first of which starts with
                    ' "Key".
                    Assert.Equal(".", sheet.Cell(3, 4).GetString())
                    Assert.Equal(n + 2, sheet.LastRowUsed().RowNumber())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub OptionsChangeWhatIsWritten()
        Run(Sub()
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", {"Q1", "Q2", "Q3"}, Dichotomous(), {"a", "b", "c"}))
                SelectAll(path, "Data", True)
                Main.TetraCheckBox_CDA.Checked = False
                Main.BiserialCheckBox_CDA.Checked = False
                Main.ColoringCheckBox_CDA.Checked = False
                Main.ItemSortCheckBox_CDA.Checked = True
                Press(Main.AnalysisButton_CDA)
                ' The first press writes Data plus six CDA sheets (7 in all), so the second run's
                ' first sheet is the 8th, with " (2)" appended.
                Using wb = Analyze(Main.AnalysisButton_CDA, path)
                    Assert.Equal("CDA Test (2)", wb.Worksheet(8).Name)
                    Dim corr = wb.Worksheet("CDA Correlation")
                    ' With tetrachoric off the heading is absent, and TableRow gives 0 for it.
                    Assert.Equal(0, TableRow(corr, "Tetrachoric Correlation Matrix"))
                    Assert.Equal(XLFillPatternValues.None, corr.Cell(4, 3).Style.Fill.PatternType)
                    Dim item = wb.Worksheet("CDA Item")
                    ' Without a missing indicator "." is a wrong answer: Q3 counts all 80 as observed.
                    Assert.Equal({"Q1", "Q2", "Q3"}, {item.Cell(3, 1).GetString(), item.Cell(4, 1).GetString(), item.Cell(5, 1).GetString()})
                    Assert.Equal(80.0, item.Cell(5, 4).GetDouble())
                    ' With the biserial column off, the heading row of this table has three filled
                    ' cells.
                    Assert.Equal(3, item.Row(TableRow(item, "Categorical Data Analysis") + 1).CellsUsed().Count())
                End Using

                Dim lowfirst = Dichotomous()
                For i = 0 To lowfirst.GetLength(0) - 1
                    ' Q1 is now right only for i Mod 4 = 0, which is 20 of 80; Q2 keeps 40 and Q3
                    ' 26 (with "." wrong), and the expected order Q2, Q3, Q1 follows these counts
                    ' from high to low.
                    lowfirst(i, 0) = If(i Mod 4 = 0, "a", "b")
                Next
                path = NewBook(Sub(wb) AddAnswers(wb, "Data", {"Q1", "Q2", "Q3"}, lowfirst, {"a", "b", "c"}))
                SelectAll(path, "Data", True)
                ' The options set above, sorting on among them, still hold for this run.
                Using wb = Analyze(Main.AnalysisButton_CDA, path)
                    Dim item = wb.Worksheet("CDA Item")
                    Assert.Equal({"Q2", "Q3", "Q1"}, {item.Cell(3, 1).GetString(), item.Cell(4, 1).GetString(), item.Cell(5, 1).GetString()})
                    ' The covariance matrix headings follow the same sorted order.
                    Assert.Equal("Q2", wb.Worksheet("CDA Covariance").Cell(2, 2).GetString())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub NominalRunCountsCategoriesAndScoresTheKey()
        Run(Sub()
                ' Q1 answers a, b, blank, a, c; Q2 answers b, b, c, a, b.
                Dim data As Object(,) = {{"a", "b"}, {"b", "b"}, {Nothing, "c"}, {"a", "a"}, {"c", "b"}}
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", {"Q1", "Q2"}, data, {"a", "b"}))
                SelectAll(path, "Data", True)
                Main.ModelCombo_CDA.SelectedIndex = 1
                Using wb = Analyze(Main.AnalysisButton_CDA, path)
                    Dim cat = wb.Worksheet("CDA Category")
                    ' Q1's categories are listed with the blank first, then a, b and c.
                    Assert.Equal({"(blank)", "a", "b", "c"}, Enumerable.Range(3, 4).Select(Function(r) cat.Cell(r, 2).GetString()).ToArray())
                    Assert.Equal("Q1", cat.Cell(3, 1).GetString())
                    Assert.Equal(2.0, cat.Cell(4, 3).GetDouble())
                    ' "a" occurs twice among 5 answers, so 2/5 = 0.4: the blank stays in the
                    ' denominator.
                    Assert.Equal(0.4, cat.Cell(4, 4).GetDouble(), 9)
                    Dim item = wb.Worksheet("CDA Item")
                    ' Q1 counts 5 observed answers, so the blank is not treated as missing here.
                    Assert.Equal(5.0, item.Cell(3, 4).GetDouble())
                    ' By the key, Q1 (key a) has 2 right and Q2 (key b) has 3.
                    Assert.Equal(2.0, item.Cell(3, 6).GetDouble())
                    Assert.Equal(3.0, item.Cell(4, 6).GetDouble())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub GradedRunRecoversASimulatedPolychoricCorrelation()
        Run(Sub()
                Dim rnd As New Random(7)
                ' Box–Muller transform; 1 − NextDouble lies in (0, 1], which keeps Log away from
                ' 0.
                Dim gauss = Function() Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())
                ' Cuts at ±0.5 turn a normal value into category 1, 2 or 3.
                Dim cut = Function(z As Double) If(z < -0.5, 1, If(z < 0.5, 2, 3))
                Dim n As Integer = 2000
                Dim data(n - 1, 2) As Object
                For i = 0 To n - 1
                    ' z2 = 0.6·z1 + 0.8·noise has variance 0.36 + 0.64 = 1 and correlation 0.6
                    ' with z1; Q3 is drawn on its own, so its correlation with Q1 is near 0.
                    Dim z1 = gauss(), z2 = 0.6 * z1 + 0.8 * gauss()
                    data(i, 0) = cut(z1) : data(i, 1) = cut(z2) : data(i, 2) = cut(gauss())
                Next
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", {"Q1", "Q2", "Q3"}, data))
                SelectAll(path, "Data", False)
                Main.ModelCombo_CDA.SelectedIndex = 2
                ' Choosing the graded model relabels the tetrachoric check box as polychoric.
                Assert.Equal("Polychoric correlation", Main.TetraCheckBox_CDA.Text)
                Main.TetraCheckBox_CDA.Checked = True
                Main.BiserialCheckBox_CDA.Checked = True
                Main.ItemSortCheckBox_CDA.Checked = False
                Using wb = Analyze(Main.AnalysisButton_CDA, path)
                    Dim corr = wb.Worksheet("CDA Correlation")
                    Dim t = TableRow(corr, "Polychoric Correlation Matrix")
                    ' Q2 with Q1 must land within 0.06 of 0.6, and Q3 with Q1 within 0.06 of 0.
                    Assert.InRange(corr.Cell(t + 3, 2).GetDouble(), 0.54, 0.66)
                    Assert.InRange(corr.Cell(t + 4, 2).GetDouble(), -0.06, 0.06)
                    Dim cat = wb.Worksheet("CDA Category")
                    Assert.Equal("Threshold", cat.Cell(2, 5).GetString())
                    ' The threshold at row 4 must lie near the −0.5 cut.
                    Assert.InRange(cat.Cell(4, 5).GetDouble(), -0.56, -0.44)
                    Dim item = wb.Worksheet("CDA Item")
                    Assert.Equal("Item-Total Polyserial Correlation", item.Cell(TableRow(item, "Categorical Data Analysis") + 1, 3).GetString())
                    ' The cuts are symmetric, so the expected and the middle category are both 2;
                    ' the check passes to 1 decimal place.
                    Assert.Equal(2.0, item.Cell(3, 7).GetDouble(), 1)
                End Using
            End Sub)
    End Sub

End Class
