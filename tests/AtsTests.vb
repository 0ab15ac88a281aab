''' <summary>
''' Runs the ATS analysis on a six-item table of 1/0 answers from a seeded generator and checks what
''' it writes to the workbook. Simulate returns the same 200 × 6 table on every call, and
''' Coordinates reads each item's three coordinates back from a result sheet. Each test works
''' through form controls on Main, Fixing, ATScoordForm and ATSPicForm: it sets options and presses
''' buttons, then reads the saved book with ClosedXML or checks Messages. The cases cover joint and
''' conditional correct rates computed by hand, coordinates inside the unit ball, fixed coordinates,
''' an item with no correct answers that is refused, and the map window's drawing and image saving.
''' </summary>
Public Class AtsTests

    Private Const nitem As Integer = 6
    Private Shared ReadOnly labels As String() = Enumerable.Range(1, nitem).Select(Function(j) "Q" & j).ToArray()

    ''' <summary>1/0 answers of 200 examinees; item j is right with probability rising with ability, easier for small j.</summary>
    Private Shared Function Simulate() As Object(,)
        ' The fixed seed makes each call return the same answers, so every test sees identical
        ' data.
        Dim rnd As New Random(3)
        Dim x(199, nitem - 1) As Object
        For i = 0 To 199
            Dim ability = rnd.NextDouble()
            For j = 0 To nitem - 1
                ' For item 1 (j = 0) the threshold 0.9·ability + 0.3 runs from 0.3 to 1.2, so
                ' anyone with ability above 7/9 is always right; for item 6 (j = 5) it runs from
                ' −0.2 to 0.7, so anyone with ability below about 0.222 is always wrong.
                x(i, j) = If(rnd.NextDouble() < 0.9 * ability + 0.3 - 0.1 * j, 1, 0)
            Next
        Next
        Return x
    End Function

    Private Shared Function Coordinates(wb As XLWorkbook, sheet As String) As Double(,)
        Dim ws = wb.Worksheet(sheet)
        Dim x(nitem - 1, 2) As Double
        For j = 0 To nitem - 1
            For d = 0 To 2
                ' Item j sits on row 3 + j, with its three coordinates in columns 2 to 4 (B to D).
                x(j, d) = ws.Cell(3 + j, 2 + d).GetDouble()
            Next
        Next
        Return x
    End Function

    <Fact>
    Public Sub RunMatchesHandComputedRatesKeepsPointsInTheBallAndRepeatsItself()
        Run(Sub()
                Dim data = Simulate()
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", labels, data))
                SelectAll(path, "Data", False)
                Main.AnalysisTabControl.SelectedIndex = 3
                Main.ItemSortCheckBox_ATS.Checked = False
                Main.ColoringCheckBox_ATS.Checked = True
                Dim first As Double(,)
                Using wb = Analyze(Main.AnalysisButton_ATS, path)
                    Assert.Equal({"Data", "ATS Test", "ATS Item", "ATS JCRR", "ATS CCRR", "ATS Examinee", "ATS Summary"}, wb.Worksheets.Select(Function(w) w.Name).ToArray())
                    ' both counts examinees right on Q1 and Q2; q1 counts those right on Q1,
                    ' whatever their Q2 answer.
                    Dim both = Enumerable.Range(0, 200).Count(Function(i) data(i, 0) = 1 AndAlso data(i, 1) = 1)
                    Dim q1 = Enumerable.Range(0, 200).Count(Function(i) data(i, 0) = 1)
                    ' Rows from 3 are items and so are columns from 2, as the diagonal value 1 at
                    ' (4, 3) below shows; (3, 3) therefore pairs Q1 with Q2, and the joint rate is
                    ' both/200 to 12 places.
                    Assert.Equal(both / 200, wb.Worksheet("ATS JCRR").Cell(3, 3).GetDouble(), 12)
                    Dim ccrr = wb.Worksheet("ATS CCRR")
                    ' Among those right on Q1, the share also right on Q2: both/q1.
                    Assert.Equal(both / q1, ccrr.Cell(3, 3).GetDouble(), 12)
                    Assert.Equal(1.0, ccrr.Cell(4, 3).GetDouble())
                    ' With ColoringCheckBox_ATS on, the diagonal cell is expected to carry the
                    ' fill RGB 255, 130, 130.
                    Assert.Equal(Color.FromArgb(255, 130, 130).ToArgb(), ccrr.Cell(4, 3).Style.Fill.BackgroundColor.Color.ToArgb())

                    first = Coordinates(wb, "ATS Item")
                    For j = 0 To nitem - 1
                        ' The 1e-9 allowance leaves room for rounding on points that lie on the
                        ' sphere itself.
                        Assert.True(first(j, 0) ^ 2 + first(j, 1) ^ 2 + first(j, 2) ^ 2 <= 1 + 0.000000001)
                    Next
                    Dim test = wb.Worksheet("ATS Test")
                    Dim h = TableRow(test, "Stress Value")
                    ' The first row under the "Stress Value" heading is iteration 0 and holds the
                    ' stress after the GA stage; 50 rows further down the iteration reads 500. SDM
                    ' must not raise the stress, and the Model Overview table repeats the final
                    ' value.
                    Assert.Equal(0.0, test.Cell(h + 2, 1).GetDouble())
                    Dim afterGa = test.Cell(h + 2, 2).GetDouble(), afterSdm = test.Cell(h + 52, 2).GetDouble()
                    Assert.Equal(500.0, test.Cell(h + 52, 1).GetDouble())
                    Assert.True(afterSdm <= afterGa)
                    Assert.Equal(afterSdm, test.Cell(TableRow(test, "Model Overview") + 2, 2).GetDouble())
                End Using
                ' A second press on the same book writes another set of sheets, and "ATS Item (2)"
                ' must match the first run exactly, so the analysis must be deterministic for the
                ' same data.
                Press(Main.AnalysisButton_ATS)
                Using wb As New XLWorkbook(path)
                    Assert.Equal(first, Coordinates(wb, "ATS Item (2)"))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub FixedCoordinatesStay()
        Run(Sub()
                Dim path = NewBook(Sub(wb)
                                       AddAnswers(wb, "Data", labels, Simulate())
                                       Dim fix = wb.Worksheets.Add("Fix")
                                       fix.Cell(2, 1).Value = "Item"
                                       ' The Fix sheet has an "Item" heading on row 2 and one row
                                       ' per fixed item with three coordinates; Q4's point has a
                                       ' squared length of 0.75, so it lies inside the ball.
                                       fix.Cell(3, 1).Value = "Q1" : fix.Cell(3, 2).Value = 0.1 : fix.Cell(3, 3).Value = 0.2 : fix.Cell(3, 4).Value = 0.3
                                       fix.Cell(4, 1).Value = "Q4" : fix.Cell(4, 2).Value = -0.5 : fix.Cell(4, 3).Value = 0.5 : fix.Cell(4, 4).Value = 0.5
                                   End Sub)
                SelectAll(path, "Data", False)
                Main.AnalysisTabControl.SelectedIndex = 3
                Main.ItemSortCheckBox_ATS.Checked = False
                ' After the fix option is set to index 2 and the Fixing form's set button is
                ' pressed, rows 0 (Q1) and 3 (Q4) of ATS Item must come back exactly as entered.
                Commit(Main.FixCombo_ATS, 2)
                Press(Fixing.FixIRPSetButton)
                Using wb = Analyze(Main.AnalysisButton_ATS, path)
                    Dim x = Coordinates(wb, "ATS Item")
                    Assert.Equal({0.1, 0.2, 0.3, -0.5, 0.5, 0.5}, {x(0, 0), x(0, 1), x(0, 2), x(3, 0), x(3, 1), x(3, 2)})
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub ItemWithNoCorrectAnswerStopsTheRun()
        Run(Sub()
                Dim data = Simulate()
                For i = 0 To 199
                    ' Every Q3 answer becomes 0 except one answer of 2; the message still reports
                    ' 0 correct responses, so 2 is not counted as correct, and the book keeps only
                    ' its Data sheet.
                    data(i, 2) = 0
                Next
                data(0, 2) = 2
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", labels, data))
                SelectAll(path, "Data", False)
                Press(Main.AnalysisButton_ATS)
                Assert.Equal({"The number of correct responses of the 3-th item ( Q3 ) is 0. The number of correct responses must be larger than or equal to 1."}, Messages)
                Using wb As New XLWorkbook(path)
                    Assert.Equal(1, wb.Worksheets.Count)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub DisplayMapDrawsTheItemsAndSavesMasteryMaps()
        Run(Sub()
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", labels, Simulate()))
                SelectAll(path, "Data", False)
                Press(Main.AnalysisButton_ATS)
                Assert.True(Main.DisplayButton_ATS.Enabled)
                ' The coordinate grid is expected to hold one row more than there are items: 7.
                Assert.Equal(nitem + 1, Global.dalratec.My.MyProject.Forms.ATScoordForm.ATScoordGridView.RowCount)
                Press(Main.DisplayButton_ATS)
                Dim map = Global.dalratec.My.MyProject.Forms.ATSPicForm
                Assert.True(map.Visible)
                map.MapTypeCombo.SelectedIndex = 2
                Press(map.MapDrawButton)
                Dim image = CType(map.MapPicBox.Image, Bitmap)
                Dim colored As Integer = 0
                ' Every fourth pixel in each direction is sampled; a sample counts as coloured
                ' when its R, G and B differ, which rules out the greys.
                For px = 0 To image.Width - 1 Step 4
                    For py = 0 To image.Height - 1 Step 4
                        Dim c = image.GetPixel(px, py)
                        If Not (c.R = c.G AndAlso c.G = c.B) Then colored += 1
                    Next
                Next
                Assert.True(colored > 100)
                ' An empty From box is rejected with the range [1, 200], which matches the 200
                ' examinees, and reset to "1"; with To set to "2", one image per examinee, S1.png
                ' and S2.png, lands in masterymaps beside the book.
                map.FromTextBox.Text = ""
                Press(map.MasterySaveButton)
                Assert.Equal("Specify the first number within the range of [1, 200].", Messages.Last())
                Assert.Equal("1", map.FromTextBox.Text)
                map.ToTextBox.Text = "2"
                Press(map.MasterySaveButton)
                Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(path), "masterymaps")
                Assert.Equal({"S1.png", "S2.png"}, IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
                map.Hide()
            End Sub)
    End Sub

End Class
