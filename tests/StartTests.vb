''' <summary>
''' Covers start-up and data loading. The steps tested are creating the main form, dropping a
''' workbook or another file on it, previewing the chosen sheet, choosing items and scoring, and
''' loading fixing sheets for each analysis tab. Each test writes the shared four-item answer table,
''' with or without its key, to a fresh workbook and then drives the controls. Messages collects
''' what the program reports, and several tests check both the message and whether a control was
''' reset or left as it was.
''' </summary>
Public Class StartTests

    Private Shared ReadOnly labels As String() = {"Q1", "Q2", "Q3", "Q4"}
    ''' <summary>
    ''' Four examinees by four items; one cell of Q3 holds "." and the key marks "a", "b", "a" and
    ''' "c" as correct.
    ''' </summary>
    Private Shared ReadOnly answers As Object(,) = {{"a", "b", ".", "c"}, {"a", "c", "a", "c"}, {"b", "b", "b", "d"}, {"a", "b", "a", "c"}}
    Private Shared ReadOnly key As Object() = {"a", "b", "a", "c"}

    <Fact>
    Public Sub StartShowsTopFormWithItsFiveTabs()
        Run(Sub()
                ' OnCreateMainForm and MainForm are non-public members of
                ' WindowsFormsApplicationBase, so reflection runs the form-creation step without
                ' starting the application.
                Dim app As New Global.dalratec.My.MyApplication()
                Dim base = GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase)
                Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                base.GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
                Assert.Same(Main, base.GetProperty("MainForm", flags).GetValue(app))
                Assert.Equal("Dalratec Version 5.4", Main.Text)
                ' The tabs come in this order, which is why the other tests use index 0 for GTM, 1
                ' for SOM and 2 for IRT.
                Assert.Equal({"GTM", "SOM", "IRT", "ATS", "CDA"}, Main.AnalysisTabControl.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
                Assert.StartsWith("Analysis by IRT", Main.AnalysisTabControl.TabPages(2).ToolTipText)
                Assert.Equal(3, Main.ModelCombo_GTM.Items.Count)
                Assert.Equal("Uniform distribution", Main.TargetCombo_SOM.Text)
                Assert.Equal("A, B, C", Main.ParamCombo_IRT.Text)
                Assert.True(Main.AllowDrop)
            End Sub)
    End Sub

    <Fact>
    Public Sub DropListsTheSheetsAndRefusesOtherFiles()
        Run(Sub()
                Dim path = NewBook(Sub(wb)
                                       AddAnswers(wb, "Data", labels, answers)
                                       wb.Worksheets.Add("Params")
                                   End Sub)
                Drop(path)
                Dim expected = {"Data", "Params"}
                ' Each combo starts with one extra entry, skipped here, followed by the workbook's
                ' sheets in order; all four fixing combos list the same sheets.
                Assert.Equal(expected, Main.DataSheetNameCombo.Items.Cast(Of String).Skip(1).ToArray())
                For Each combo In {Main.FixCombo_GTM, Main.FixCombo_SOM, Main.FixCombo_IRT, Main.FixCombo_ATS}
                    Assert.Equal(expected, combo.Items.Cast(Of String).Skip(1).ToArray())
                Next
                Assert.True(Main.DataSheetNameCombo.Enabled)
                ' The analysis tabs stay disabled until items are selected.
                Assert.False(Main.AnalysisTabControl.Enabled)

                Dim other = IO.Path.ChangeExtension(path, ".txt")
                IO.File.WriteAllText(other, "x")
                ' A .txt file is refused with one message, and the previous path and its
                ' three-entry sheet list stay in place.
                Drop(other)
                Assert.Equal({"Incorrect file format"}, Messages)
                Assert.Equal(path, Main.FilePathText.Text)
                Assert.Equal(3, Main.DataSheetNameCombo.Items.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingTheSheetPreviewsItsTopLeftCells()
        Run(Sub()
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", labels, answers, key))
                Drop(path)
                ' Index 1 is the Data sheet; committing it opens the preview with 21 rows by 11
                ' columns and leaves the main form disabled while the preview is open.
                Commit(Main.DataSheetNameCombo, 1)
                With Selection.Data11GridView
                    Assert.True(Selection.Visible)
                    Assert.Equal(11, .ColumnCount)
                    Assert.Equal(21, .RowCount)
                    ' Column 1, row 1 reads "Key" and row 2 holds the item labels, so Q2 is in
                    ' column 3.
                    Assert.Equal("Key", .Item(1, 1).Value)
                    Assert.Equal("Q2", .Item(3, 2).Value)
                    Assert.Equal("c", .Item(5, 6).Value)
                    Using bmp As New Bitmap(.Width, .Height)
                        .DrawToBitmap(bmp, New Rectangle(0, 0, .Width, .Height))
                        Dim cell = .GetCellDisplayRectangle(1, 1, False)
                        ' The pixel 2 px inside the cell's corner is taken as the background.
                        ' Counting pixels within the same margin that differ from it shows whether
                        ' the text was actually painted, not just stored as the cell value.
                        Dim back = bmp.GetPixel(cell.Left + 2, cell.Top + 2)
                        Dim ink = 0
                        For x = cell.Left + 2 To cell.Right - 3
                            For y = cell.Top + 2 To cell.Bottom - 3
                                If bmp.GetPixel(x, y) <> back Then ink += 1
                            Next
                        Next
                        Assert.True(ink > 10, "the cell holding ""Key"" is drawn with no text")
                    End Using
                End With
                Assert.False(Main.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ItemSelectionSummarisesTheItemsAndEnablesTheTabs()
        Run(Sub()
                Dim path = NewBook(Sub(wb) AddAnswers(wb, "Data", labels, answers, key))
                Drop(path)
                Commit(Main.DataSheetNameCombo, 1)
                Dim ff = Selection
                ff.MissingCombo.SelectedIndex = 2
                ClickCell(ff.Data11GridView, 2, 3)
                ff.ScoringCheckBox.Checked = True
                ClickCell(ff.Data11GridView, 1, 1)
                Press(ff.Data11Button)
                With ff.ItemSelectionGridView
                    ' One row per item. Q3's expected row follows from its answers ".", "a", "b"
                    ' and "a" with key "a": 3 in column 2, 2 in column 3, the key in column 4 and
                    ' "b" in the C1 column.
                    Assert.Equal(4, .RowCount)
                    Assert.Equal("Q3", .Item(1, 2).Value)
                    Assert.Equal(3, .Item(2, 2).Value)
                    Assert.Equal(2, .Item(3, 2).Value)
                    Assert.Equal("a", .Item(4, 2).Value)
                    Assert.Equal("b", .Item(.Columns("C1Column").Index + 1, 2).Value)
                End With

                ' Unchecking every item is refused with a message and the tabs stay disabled.
                ' Checking all items then enables the tabs, closes the selection form and
                ' re-enables the main form.
                ff.AllItemUncheckRadioButton.Checked = True
                Press(ff.ItemSelectSetButton)
                Assert.Equal({"Select two or more items."}, Messages)
                Assert.False(Main.AnalysisTabControl.Enabled)

                ff.AllItemCheckRadioButton.Checked = True
                Press(ff.ItemSelectSetButton)
                Assert.True(Main.AnalysisTabControl.Enabled)
                Assert.True(Main.Enabled)
                Assert.False(ff.Visible)

                ' The item selection button reopens the form and disables the main form until
                ' Return closes it again.
                Press(Main.ItemSelectionButton)
                Assert.True(ff.Visible)
                Assert.False(Main.Enabled)
                Press(ff.ItemSelectReturnButton)
                Assert.False(ff.Visible)
                Assert.True(Main.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub FixingSheetsFillTheFixingWindow()
        Run(Sub()
                Dim path = NewBook(Sub(wb)
                                       AddAnswers(wb, "Data", labels, answers)
                                       ' This IRP sheet holds 1.5 for Q3, outside [0, 1], so GTM
                                       ' fixing from it must be refused and the combo reset to 0.
                                       Dim irp = wb.Worksheets.Add("IRP")
                                       irp.Cell(1, 1).Value = "IRP"
                                       irp.Cell(2, 1).Value = "Item"
                                       irp.Cell(3, 1).Value = "Q2" : irp.Cell(3, 2).Value = 0.25 : irp.Cell(3, 3).Value = 0.75
                                       irp.Cell(4, 1).Value = "Q3" : irp.Cell(4, 2).Value = 1.5
                                       Dim par = wb.Worksheets.Add("Param")
                                       par.Cell(2, 1).Value = "Item"
                                       par.Cell(3, 1).Value = "Q1" : par.Cell(3, 2).Value = 1.2 : par.Cell(3, 3).Value = -0.5 : par.Cell(3, 4).Value = 0.1
                                       Dim crd = wb.Worksheets.Add("Coord")
                                       crd.Cell(2, 1).Value = "Item"
                                       For i = 0 To 1
                                           crd.Cell(3 + i, 1).Value = labels(i)
                                           crd.Cell(3 + i, 2).Value = 0.1 * (i + 1) : crd.Cell(3 + i, 3).Value = 0.2 : crd.Cell(3 + i, 4).Value = 0.3
                                       Next
                                   End Sub)
                SelectAll(path, "Data", False)
                ' Two ranks, so the two value columns of each IRP row match the rank count.
                Main.NRankTextBox_GTM.Text = "2"
                Commit(Main.FixCombo_GTM, 2)
                Assert.Equal({"In rank ( 1 ) of the 3-th item ( Q3 ), the rank reference element must be fixed within the range of [0.0, 1.0]."}, Messages)
                Assert.Equal(0, Main.FixCombo_GTM.SelectedIndex)

                Messages.Clear()
                ' Index 1 is the Data sheet, which no tab accepts as a fixing sheet.
                Commit(Main.FixCombo_GTM, 1)
                Assert.Equal({"Data worksheet cannot be selected."}, Messages)

                Main.AnalysisTabControl.SelectedIndex = 1
                Main.NRankTextBox_SOM.Text = "2"
                Commit(Main.FixCombo_SOM, 1)
                Assert.Equal("Data worksheet cannot be selected.", Messages.Last())

                ' A second book with only Q2 fixed loads cleanly: the grid has 5 rows, the loaded
                ' cell is white and an unfixed cell is not.
                Dim irpBook = NewBook(Sub(wb)
                                          AddAnswers(wb, "Data", labels, answers)
                                          Dim irp = wb.Worksheets.Add("IRP")
                                          irp.Cell(2, 1).Value = "Item"
                                          irp.Cell(3, 1).Value = "Q2" : irp.Cell(3, 2).Value = 0.25 : irp.Cell(3, 3).Value = 0.75
                                      End Sub)
                SelectAll(irpBook, "Data", False)
                Main.AnalysisTabControl.SelectedIndex = 1
                Main.NRankTextBox_SOM.Text = "2"
                Commit(Main.FixCombo_SOM, 2)
                With Fixing.FixIRPGridView
                    Assert.True(Fixing.Visible)
                    Assert.Equal(5, .RowCount)
                    Assert.Equal(0.75, .Item(2, 2).Value)
                    Assert.Equal(Color.White, .Item(2, 2).Style.BackColor)
                    Assert.NotEqual(Color.White, .Item(1, 1).Style.BackColor)
                End With
                Press(Fixing.FixIRPSetButton)
                Assert.False(Fixing.Visible)
                Assert.True(Main.Enabled)

                SelectAll(path, "Data", False)
                ' Indices 3 and 4 are the Param and Coord sheets. IRT shows Q1's second value,
                ' -0.5, in grid row 1, and ATS shows Q2's first coordinate, 0.2, in grid row 2.
                Commit(Main.FixCombo_IRT, 3)
                Assert.Equal("Fix item parameters", Fixing.Text)
                Assert.Equal(-0.5, Fixing.FixIRPGridView.Item(2, 1).Value)
                Press(Fixing.FixIRPSetButton)

                Commit(Main.FixCombo_ATS, 4)
                Assert.Equal("Fix item coordinates", Fixing.Text)
                Assert.Equal(0.2, Fixing.FixIRPGridView.Item(1, 2).Value)
                Assert.Equal(Color.White, Fixing.FixIRPGridView.Item(3, 2).Style.BackColor)
                Press(Fixing.FixIRPSetButton)
                Commit(Main.FixCombo_ATS, 1)
                Assert.Equal("Data worksheet cannot be selected.", Messages.Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub FixingSheetsWithNumberedItemsAreReadAndAnOverfullRemainderIsRefused()
        Run(Sub()
                Dim path = NewBook(Sub(wb)
                                       ' Items are labelled by numbers. At rank 1, ICRP item 1 has
                                       ' 0.7 in category 1 and 0.6 in category 2, a sum of 1.3, so
                                       ' both GTM and SOM refuse it with the overfull message and
                                       ' the fixing window stays hidden.
                                       AddAnswers(wb, "Data", {"1", "2", "3"}, {{1, 2, 3}, {2, 3, 1}, {3, 1, 2}, {1, 1, 1}})
                                       Dim icrp = wb.Worksheets.Add("ICRP")
                                       icrp.Cell(2, 1).Value = "Item" : icrp.Cell(2, 2).Value = "Category"
                                       icrp.Cell(3, 1).Value = 1
                                       For k = 1 To 3
                                           icrp.Cell(2 + k, 2).Value = k
                                       Next
                                       icrp.Cell(3, 3).Value = 0.7 : icrp.Cell(4, 3).Value = 0.6
                                       Dim par = wb.Worksheets.Add("Param")
                                       par.Cell(2, 1).Value = "Item"
                                       par.Cell(3, 1).Value = 2 : par.Cell(3, 2).Value = 1.5 : par.Cell(3, 3).Value = -0.5 : par.Cell(3, 4).Value = 0.1
                                       Dim crd = wb.Worksheets.Add("Coord")
                                       crd.Cell(2, 1).Value = "Item"
                                       For i = 1 To 2
                                           crd.Cell(2 + i, 1).Value = i : crd.Cell(2 + i, 2).Value = 0.1 : crd.Cell(2 + i, 3).Value = 0.2 : crd.Cell(2 + i, 4).Value = 0.3
                                       Next
                                   End Sub)
                SelectAll(path, "Data", False)
                Dim overfull = "In rank ( 1 ) of the 1-th item ( 1 ), the sum of the rank reference elements must be 1.00."
                Main.ModelCombo_GTM.SelectedIndex = 2
                Main.NRankTextBox_GTM.Text = "2"
                Commit(Main.FixCombo_GTM, 2)
                Assert.Equal(overfull, Messages.Last())
                Assert.Equal(0, Main.FixCombo_GTM.SelectedIndex)
                Main.AnalysisTabControl.SelectedIndex = 1
                Main.ModelCombo_SOM.SelectedIndex = 2
                Main.NRankTextBox_SOM.Text = "2"
                Messages.Clear()
                Commit(Main.FixCombo_SOM, 2)
                Assert.Equal({overfull}, Messages)
                Assert.False(Fixing.Visible)

                ' Numeric labels still match: Param fixes item 2, shown in grid row 2, and Coord
                ' fixes items 1 and 2.
                Commit(Main.FixCombo_IRT, 3)
                Assert.True(Fixing.Visible)
                Assert.Equal(1.5, Fixing.FixIRPGridView.Item(1, 2).Value)
                Press(Fixing.FixIRPSetButton)
                Commit(Main.FixCombo_ATS, 4)
                Assert.Equal(0.2, Fixing.FixIRPGridView.Item(2, 2).Value)
                Press(Fixing.FixIRPSetButton)
            End Sub)
    End Sub

End Class
