Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    ''' <summary>Categorical data analysis of the selected items; the sheets of sheetnamelistCDA, prefixed "CDA".</summary>
    Private Sub AnalysisButton_CDA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AnalysisButton_CDA.Click
        ' Shows the phase text and clears the iteration label, since no iteration number is
        ' passed.
        ShowPhase(strcomputing)
        ' ReadData must run first: it sets model and fills resp, iscore and tscore, which
        ' OrderItems and every statistic below read.
        ReadData(ModelCombo_CDA.SelectedIndex)
        OrderItems(ItemSortCheckBox_CDA.Checked)
        BiserialOutput = If(BiserialCheckBox_CDA.Checked, 1, 0)
        TetraOutput = If(TetraCheckBox_CDA.Checked, 1, 0)
        coloring = If(ColoringCheckBox_CDA.Checked, 1, 0)
        ' Clears the output sheets, colour marks and charts, so that AddTable and PaintValue have
        ' lists to add to.
        BeginOutput()
        Dim names() As String = sheetnamelistCDA
        Dim labels() As Object = itemorder.Select(Function(j) CObj(itemname(j))).ToArray()
        ' Scores for the correlations: the category order for graded data, else the 0/1 score.
        Dim ordinal = Function(j As Integer) Enumerable.Range(0, nexam).Select(Function(i) If(resp(i, j) < 0, Double.NaN, If(model = 2, resp(i, j), iscore(i, j)))).ToArray()

        'Test
        AddSimpleStats(names(0))
        ' Cronbach's alpha is nitem/(nitem-1) times (1 - sum of item variances / total-score
        ' variance). For example, 4 items with item variances summing to 2 and a total variance of
        ' 5 give 4/3 × (1 - 0.4) = 0.8.
        Dim sumvar As Double = Enumerable.Range(0, nitem).Sum(Function(j) VarianceOf(ItemColumn(j)))
        Dim alpha As Double = nitem / (nitem - 1) * (1 - sumvar / VarianceOf(tscore))
        AddTable(names(0), strcronbach, {"", strest}, {New Object() {strcronbach, alpha}})

        'Item
        AddItemStats(names(1))
        ' The item table always has the entropy column. Graded data drops the Icdalabel(1) column,
        ' and the last column appears only when biserial output is ticked.
        Dim header As New List(Of Object) From {stritem, Icdalabel(0)}
        If model <> 2 Then header.Add(Icdalabel(1))
        If BiserialOutput = 1 Then header.Add(If(model = 2, stritpolycor, Icdalabel(2)))
        Dim rows As New List(Of Object())
        For Each j In itemorder
            Dim row As New List(Of Object) From {itemname(j), Entropy(j)}
            ' For 0/1 scores the item mean is the proportion correct, so this passes 1 minus that
            ' proportion to NormInv.
            If model <> 2 Then row.Add(NormInv(1 - MeanOf(ItemColumn(j))))
            If BiserialOutput = 1 Then row.Add(Polyserial(tscore, ordinal(j)))
            rows.Add(row.ToArray())
        Next
        AddTable(names(1), analysistabtooltip(4), header, rows)

        'Covariance, Correlation
        AddTable(names(2), Tcdalabelpre(0), ItemHeader(labels), itemorder.Select(Function(j) New Object() {itemname(j)}.Concat(itemorder.Select(Function(k) CObj(Covariance(ItemColumn(j), ItemColumn(k))))).ToArray()))
        ' Pearson correlations as a jagged matrix, with both rows and columns in item order.
        Dim pearsons = itemorder.Select(Function(j) itemorder.Select(Function(k) Pearson(ItemColumn(j), ItemColumn(k))).ToArray()).ToArray()
        AddMatrix(names(3), Tcdalabelpre(1), labels, pearsons)
        ' Only the lower triangle is estimated. Each value is mirrored to the upper triangle, and
        ' the diagonal is set to 1.
        If TetraOutput = 1 Then
            Dim tetra(nitem - 1)() As Double
            For a = 0 To nitem - 1
                ReDim tetra(a)(nitem - 1)
                tetra(a)(a) = 1
                For b = 0 To a - 1
                    ' Counts the pairs done so far. For example, a = 2 and b = 1 gives 1 + 1 + 1 =
                    ' 3, after the pairs (1,0), (2,0) and (2,1).
                    ShowPhase(strcomputing, a * (a - 1) / 2 + b + 1)
                    ' Graded items are tabulated over their ncat categories. Otherwise, including
                    ' nominal data, ordinal gives 0/1 scores, so the table is 2 by 2.
                    tetra(a)(b) = Polychoric(Crosstab(ordinal(itemorder(a)), ordinal(itemorder(b)), If(model = 2, ncat(itemorder(a)), 2), If(model = 2, ncat(itemorder(b)), 2)))
                    tetra(b)(a) = tetra(a)(b)
                Next
            Next
            ' Goes on the same sheet as the Pearson matrix; AddTable puts it below that matrix
            ' after a blank row.
            AddMatrix(names(3), If(model = 2, Tcdalabelpreg(2), Tcdalabelpre(2)), labels, tetra)
        End If

        'Category
        If model <> 0 Then
            rows = New List(Of Object())
            For Each j In itemorder
                ' Counts the examinees in each category 0 to ncat-1; missing answers (-1) fall in
                ' none of them.
                Dim counts = Enumerable.Range(0, ncat(j)).Select(Function(k) Enumerable.Range(0, nexam).Count(Function(i) resp(i, j) = k)).ToArray()
                Dim tau = Thresholds(counts.Select(Function(c) CDbl(c)).ToArray())
                For k = 0 To ncat(j) - 1
                    ' The item name appears only on its first category row. Proportions are taken
                    ' over the examinees who answered the item.
                    Dim row As New List(Of Object) From {If(k = 0, itemname(j), Nothing), catname(j)(k), counts(k), counts(k) / counts.Sum()}
                    ' Only graded data gets thresholds, and only from the second category on, so k
                    ' categories give k - 1 values.
                    If model = 2 AndAlso k > 0 Then row.Add(tau(k))
                    rows.Add(row.ToArray())
                Next
            Next
            header = New List(Of Object) From {stritem, strcat}
            header.AddRange(Cstatlabel)
            If model = 2 Then header.AddRange(Ccdalabel)
            AddTable(names(4), strcat, header, rows)
        End If

        'Examinee
        Dim mean As Double = MeanOf(tscore), sd As Double = Math.Sqrt(VarianceOf(tscore))
        ' The standardized total score is (score - mean) / sd. For example, a score of 30 with
        ' mean 20 and sd 5 gives 2.
        AddExaminees(names(5), Ecdalabel, Function(i) New Object() {(tscore(i) - mean) / sd})

        'Summary
        AddSummary(names(6), {{stranalysismodel, ModelCombo_CDA.Text}})
        ' Every sheet is written with the prefix "CDA ".
        WriteOutput("CDA")
    End Sub

    ''' <summary>A correlation matrix in item order, coloured by absolute value when colouring is on.</summary>
    Private Sub AddMatrix(ByVal sheet As String, ByVal title As String, ByVal labels() As Object, ByVal m()() As Double)
        ' AddTable returns the sheet row of the first matrix row. Each body row is the label
        ' followed by that row of m.
        Dim first As Integer = AddTable(sheet, title, ItemHeader(labels), Enumerable.Range(0, labels.Length).Select(Function(a) New Object() {labels(a)}.Concat(m(a).Cast(Of Object)).ToArray()))
        If coloring = 0 Then Exit Sub
        For a = 0 To labels.Length - 1
            For b = 0 To labels.Length - 1
                ' Column 1 holds the labels, so matrix column b is sheet column b + 2.
                ' Correlations are coloured only red, by their absolute value.
                PaintValue(sheet, first + a, b + 2, m(a)(b), True)
            Next
        Next
    End Sub

    ''' <summary>Entropy of the item's observed category distribution, -sum p ln p.</summary>
    Private Function Entropy(ByVal j As Integer) As Double
        ' Only observed answers (resp >= 0) enter the distribution.
        Dim obs = Enumerable.Range(0, nexam).Where(Function(i) resp(i, j) >= 0).Select(Function(i) resp(i, j)).ToArray()
        ' Uses the natural log. For example, two equally common categories give ln 2 ≈ 0.693. With
        ' no observed answers the sum has no terms and the result is 0.
        Return -obs.GroupBy(Function(k) k).Sum(Function(g) g.Count() / obs.Length * Math.Log(g.Count() / obs.Length))
    End Function

    ''' <summary>The contingency table of two items' categories over the examinees who answered both.</summary>
    Private Shared Function Crosstab(ByVal x() As Double, ByVal y() As Double, ByVal nx As Integer, ByVal ny As Integer) As Double(,)
        Dim t(nx - 1, ny - 1) As Double
        For i = 0 To x.Length - 1
            ' A NaN in either array marks a missing answer, so that examinee is skipped. The
            ' values are category indices, or 0/1 scores, that fit the nx by ny table.
            If Not Double.IsNaN(x(i)) AndAlso Not Double.IsNaN(y(i)) Then t(CInt(x(i)), CInt(y(i))) += 1
        Next
        Return t
    End Function

End Class
