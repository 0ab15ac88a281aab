''' <summary>
''' Checks how Main's IRT, GTM and SOM combo boxes react to selections and to their lists opening
''' and closing, reading Items, Text, SelectedIndex and Messages afterwards. Each test first loads a
''' three-item answer table, with or without a key row, through SelectAll.
''' </summary>
Public Class ComboTests

    Private Shared ReadOnly labels As String() = {"Q1", "Q2", "Q3"}
    Private Shared ReadOnly answers As Object(,) = {{"a", "b", "c"}, {"b", "b", "a"}, {"a", "c", "c"}}

    <Fact>
    Public Sub IrtModelComboRefusesNominalWithoutKeyAndNarrowsTheParameters()
        Run(Sub()
                SelectAll(NewBook(Sub(wb) AddAnswers(wb, "Data", labels, answers)), "Data", False)
                ' With no key row, model 1 is refused with a message, the combo falls back to 0
                ' and four parameter choices remain.
                Main.ModelCombo_IRT.SelectedIndex = 1
                Assert.Equal({"Specify the correct answer row on the item selection window."}, Messages)
                Assert.Equal(0, Main.ModelCombo_IRT.SelectedIndex)
                Assert.Equal(4, Main.ParamCombo_IRT.Items.Count)

                SelectAll(NewBook(Sub(wb) AddAnswers(wb, "Data", labels, answers, {"a", "b", "c"})), "Data", True)
                ' With a key and fixing at index 1, model 1 narrows the parameters to "A, B" alone
                ' and keeps the fixing-sheet choice.
                Main.FixCombo_IRT.SelectedIndex = 1
                Main.ModelCombo_IRT.SelectedIndex = 1
                Assert.Equal({"A, B"}, Main.ParamCombo_IRT.Items.Cast(Of String).ToArray())
                Assert.Equal("Parameter fixing sheet", Main.FixCombo_IRT.Text)
                ' Model 2 with a key set is refused, and the list goes back to four entries
                ' showing "A, B, C".
                Main.ModelCombo_IRT.SelectedIndex = 2
                Assert.Equal("Cancel the correct answer specification on the item selection window.", Messages.Last())
                Assert.Equal(0, Main.ModelCombo_IRT.SelectedIndex)
                Assert.Equal(4, Main.ParamCombo_IRT.Items.Count)
                Assert.Equal("A, B, C", Main.ParamCombo_IRT.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub IrtParameterComboCaptionComesAndGoesAndVoidsTheFixingSheet()
        Run(Sub()
                Dim path = NewBook(Sub(wb)
                                       AddAnswers(wb, "Data", labels, answers)
                                       wb.Worksheets.Add("Param").Cell(2, 1).Value = "Item"
                                   End Sub)
                SelectAll(path, "Data", False)
                Dim combo = Main.ParamCombo_IRT
                ' Opening the list puts the caption at index 0; choosing the caption and closing
                ' removes it again, leaving four entries and the text "A, B, C".
                Raise(combo, "OnDropDown", EventArgs.Empty)
                Assert.Equal("Model parameters", combo.Items(0))
                combo.SelectedIndex = 0
                Raise(combo, "OnDropDownClosed", EventArgs.Empty)
                Assert.Equal(4, combo.Items.Count)
                Assert.Equal("A, B, C", combo.Text)

                ' With fixing at index 2, index 4 is the last of five entries while the caption is
                ' in the list; closing on "A, B, C, D, E" resets the fixing combo to 0.
                Main.FixCombo_IRT.SelectedIndex = 2
                Raise(combo, "OnDropDown", EventArgs.Empty)
                combo.SelectedIndex = 4
                Raise(combo, "OnDropDownClosed", EventArgs.Empty)
                Assert.Equal("A, B, C, D, E", combo.Text)
                Assert.Equal(0, Main.FixCombo_IRT.SelectedIndex)
            End Sub)
    End Sub

    <Fact>
    Public Sub TargetCaptionComesWhenTheListOpensAndGoesWhenItCloses()
        Run(Sub()
                SelectAll(NewBook(Sub(wb) AddAnswers(wb, "Data", labels, answers)), "Data", False)
                For Each combo In {Main.TargetCombo_GTM, Main.TargetCombo_SOM, Main.ParamCombo_IRT}
                    ' Each combo must end with the same entries it started with, however its list
                    ' was opened and closed.
                    Dim items = combo.Items.Cast(Of String).ToArray()
                    ' Opened and closed with the keyboard: no click.
                    Raise(combo, "OnDropDown", EventArgs.Empty)
                    Raise(combo, "OnDropDownClosed", EventArgs.Empty)
                    Assert.Equal(items, combo.Items.Cast(Of String).ToArray())
                    ' Opened and closed with two clicks.
                    Press(combo)
                    Raise(combo, "OnDropDown", EventArgs.Empty)
                    Press(combo)
                    Raise(combo, "OnDropDownClosed", EventArgs.Empty)
                    Assert.Equal(items, combo.Items.Cast(Of String).ToArray())
                Next
            End Sub)
    End Sub

End Class
