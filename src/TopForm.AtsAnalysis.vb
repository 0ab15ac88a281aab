Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

#Region "非対称三角尺度"
    ''' <summary>
    ''' Holds NaN where no examinee observed on both items got row item k right, since CCRR(j|k) is
    ''' then undefined. The diagonal is 0 whenever it is defined, because CCRR(k|k) = 1.
    ''' </summary>
    Dim atsdelta(,) As Double               'dissimilarity from row k to column j: 1 - CCRR(j|k)
    ''' <summary>
    ''' True for items whose coordinates are read from the fix grid. The crossover and the descent
    ''' step never change these coordinates.
    ''' </summary>
    Dim atsfixed() As Boolean
    ''' <summary>
    ''' With survivalrate 0.5, the 100 individuals give 50 parents in each generation.
    ''' </summary>
    Dim npop As Integer = 100               'SGA population
    Dim ngen As Integer = 200               'SGA generations
    Dim survivalrate As Double = 0.5
    ''' <summary>
    ''' The best individuals are copied unchanged into the next generation, so the lowest stress in
    ''' the population never rises from one generation to the next.
    ''' </summary>
    Dim nelite As Integer = 2
    Dim nsdm As Integer = 500               'SDM iterations
    Dim sdmalpha As Double = 0.1
    ''' <summary>
    ''' The step size is multiplied by this after every iteration. After 500 iterations it is 0.1 ×
    ''' 0.99^500, about 0.00066.
    ''' </summary>
    Dim sdmbeta As Double = 0.99
#End Region

    ''' <summary>Asymmetric triangulation scaling of the selected dichotomous items; the sheets of sheetnamelistATS, then the map's grids.</summary>
    Private Sub AnalysisButton_ATS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AnalysisButton_ATS.Click
        analysis_tab = 3
        ReadData(ModelCombo_ATS.SelectedIndex)
        ' The run stops at the first item that fails either check, before any output is built.
        For j = 0 To nitem - 1
            If rawncat(j) = 1 Then
                MsgBox(atsccrrcmt1(0) & (j + 1) & atsccrrcmt1(1) & itemname(j) & atsccrrcmt1(2))
                Exit Sub
            End If
            If MeanOf(ItemColumn(j)) = 0 Then
                MsgBox(atsccrrcmt2(0) & (j + 1) & atsccrrcmt2(1) & itemname(j) & atsccrrcmt2(2))
                Exit Sub
            End If
        Next
        equating = If(FixCombo_ATS.SelectedIndex > 0, 1, 0)
        coloring = If(ColoringCheckBox_ATS.Checked, 1, 0)
        OrderItems(ItemSortCheckBox_ATS.Checked)

        'JCRR and CCRR over the examinees observed on both items
        Dim jcrr(nitem - 1, nitem - 1) As Double, ccrr(nitem - 1, nitem - 1) As Double
        ' Reallocated on every run, so no dissimilarities carry over from an earlier analysis.
        ReDim atsdelta(nitem - 1, nitem - 1)
        For k = 0 To nitem - 1
            For j = 0 To nitem - 1
                ' Negative responses count as missing. Each ordered pair (k, j) uses only the
                ' examinees observed on both items, and for j = k that means those observed on k.
                Dim both = Enumerable.Range(0, nexam).Where(Function(i) resp(i, j) >= 0 AndAlso resp(i, k) >= 0).ToArray()
                Dim njk As Integer = both.Count(Function(i) resp(i, j) = 1 AndAlso resp(i, k) = 1)
                Dim nk As Integer = both.Count(Function(i) resp(i, k) = 1)
                ' Both operands are Integer, so / yields a Double. When no examinee is shared, 0/0
                ' gives NaN.
                jcrr(k, j) = njk / both.Length
                ' CCRR(j|k) = P(right on j | right on k). For example, 40 right on k with 30 of
                ' them also right on j gives 0.75, and the dissimilarity is 0.25.
                ccrr(k, j) = If(nk = 0, Double.NaN, njk / nk)
                atsdelta(k, j) = 1 - ccrr(k, j)
            Next
        Next

        'fixed coordinates, then the genetic algorithm and the steepest descent
        Dim x(nitem - 1, ndim - 1) As Double
        ' Reallocation resets every flag to False, so all items are free unless equating marks
        ' them.
        ReDim atsfixed(nitem - 1)
        If equating = 1 Then
            With FixIRPForm.FixIRPGridView
                For j = 0 To nitem - 1
                    ' Grid row j + 1 is item j in data order, not in itemorder. Column 1 is white
                    ' for a fixed item, and columns 1..ndim hold its coordinates.
                    If .Item(1, j + 1).Style.BackColor = Color.White Then
                        atsfixed(j) = True
                        For d = 0 To ndim - 1
                            x(j, d) = CDbl(.Item(d + 1, j + 1).Value)
                        Next
                    End If
                Next
            End With
        End If
        ' The fixed seed makes repeated runs on the same data give the same solution.
        Dim rnd As New Random(1)
        x = AtsGenetic(x, rnd)
        Dim stress As Double = AtsStress(x)
        Dim history As New List(Of Object()) From {New Object() {0, stress}}
        Dim stepsize As Double = sdmalpha
        ' The descent is greedy: a trial is accepted only if it lowers stress. The step shrinks
        ' whether or not the trial is accepted, and the stress is logged at 0 and then every tenth
        ' iteration.
        For itr = 1 To nsdm
            If itr Mod 10 = 0 Then ShowPhase(strcomputing, itr)
            Dim trial = AtsDescend(x, stepsize)
            Dim trialstress As Double = AtsStress(trial)
            If trialstress < stress Then
                x = trial
                stress = trialstress
            End If
            stepsize *= sdmbeta
            If itr Mod 10 = 0 Then history.Add(New Object() {itr, stress})
        Next

        'model fit
        Dim norm() As Double = Enumerable.Range(0, nitem).Select(Function(j) AtsNorm(x, j)).ToArray()
        Dim diffs As New List(Of Double)
        Dim triples As Integer = 0, kept As Integer = 0
        For k = 0 To nitem - 1
            For j = 0 To nitem - 1
                If j = k OrElse Double.IsNaN(atsdelta(k, j)) Then Continue For
                ' Records model CCRR minus observed CCRR. For example, with x_k at the origin, the
                ' model dissimilarity is (|x_j| + |x_j| - 0)/2 = |x_j|, so |x_j| = 0.3 predicts
                ' CCRR 0.7.
                diffs.Add((1 - (AtsDistance(x, j, k) + norm(j) - norm(k)) / 2) - ccrr(k, j))
                For l = 0 To nitem - 1
                    ' Counts ordered triples with all three dissimilarities defined and how many
                    ' satisfy the triangle inequality. With no such triple, kept / triples is 0/0
                    ' and gives NaN.
                    If l = j OrElse l = k OrElse Double.IsNaN(atsdelta(k, l)) OrElse Double.IsNaN(atsdelta(l, j)) Then Continue For
                    triples += 1
                    If atsdelta(k, j) <= atsdelta(k, l) + atsdelta(l, j) Then kept += 1
                Next
            Next
        Next

        BeginOutput()
        Dim names() As String = sheetnamelistATS
        Dim labels() As Object = itemorder.Select(Function(j) CObj(itemname(j))).ToArray()
        ' Builds one row per item in itemorder: the item name, then that row's values in the same
        ' column order.
        Dim matrix = Function(m(,) As Double) itemorder.Select(Function(k) New Object() {itemname(k)}.Concat(itemorder.Select(Function(j) CObj(m(k, j)))).ToArray())
        'Test
        AddSimpleStats(names(0))
        ' Holds, in order: final stress, the share of triples keeping the triangle inequality, the
        ' mean residual, and the root mean square residual.
        Dim summary() As Object = {stress, kept / triples, diffs.Average(), Math.Sqrt(diffs.Average(Function(v) v * v))}
        AddTable(names(0), stratssummary, {"", strest}, Enumerable.Range(0, 4).Select(Function(m) New Object() {Tatslabelpre(m), summary(m)}))
        ' Index 0 is never read. A Nothing entry makes If() fall back to the label table's second
        ' column.
        Dim sga() As Object = {Nothing, npop, ngen, Nothing, Nothing, survivalrate, Nothing, nelite}
        AddTable(names(0), Ssgalabel(0, 0), {"", strest}, Enumerable.Range(1, 7).Select(Function(m) New Object() {Ssgalabel(m, 0), If(sga(m), Ssgalabel(m, 1))}))
        Dim sdm() As Object = {Nothing, nsdm, sdmalpha, sdmbeta}
        AddTable(names(0), Ssdmlabel(0, 0), {"", strest}, Enumerable.Range(1, 3).Select(Function(m) New Object() {Ssdmlabel(m, 0), sdm(m)}))
        ' Each history row is an (iteration, stress) pair from the descent loop.
        AddTable(names(0), strstvalue, {Ssdmlabel(4, 0), Ssdmlabel(4, 1)}, history)
        'Item
        AddTable(names(1), strcoord, ItemHeader(Iatslabel), itemorder.Select(Function(j) New Object() {itemname(j)}.Concat(Enumerable.Range(0, ndim).Select(Function(d) CObj(x(j, d)))).ToArray()))
        AddTable(names(1), strdome, ItemHeader(Iatslabel), itemorder.Select(Function(j) New Object() {itemname(j)}.Concat(Enumerable.Range(0, ndim).Select(Function(d) CObj(x(j, d) / norm(j)))).ToArray()))
        ' Uses the first two coordinates, so ndim must be at least 2. An item at the origin has
        ' norm 0, and the division then yields NaN.
        AddTable(names(1), strtopo, ItemHeader(Iatslabel), itemorder.Select(Function(j) New Object() {itemname(j), x(j, 0) / norm(j), x(j, 1) / norm(j), 1 - norm(j)}))
        AddItemStats(names(1))
        'JCRR, CCRR
        AddTable(names(2), strjcrr, ItemHeader(labels), matrix(jcrr))
        ' AddTable returns the first data row, which anchors the painting offsets below.
        Dim first As Integer = AddTable(names(3), strccrr, ItemHeader(labels), matrix(ccrr))
        If coloring = 1 Then
            For a = 0 To nitem - 1
                For b = 0 To nitem - 1
                    ' Looks up cells through itemorder so each colour matches the sorted table
                    ' layout.
                    PaintValue(names(3), first + a, b + 2, ccrr(itemorder(a), itemorder(b)), False)
                Next
            Next
        End If
        'Examinee, Summary
        AddExaminees(names(5), {}, Function(i) New Object() {})
        AddSummary(names(6), {{stranalysismodel, ModelCombo_ATS.Text}, {strequating, If(equating = 1, FixCombo_ATS.Text, "")}, {strnpop, npop}, {strngen, ngen},
                              {strsrate, survivalrate}, {strnelite, nelite}, {strnit, nsdm}, {Ssdmlabel(2, 0), sdmalpha}, {Ssdmlabel(3, 0), sdmbeta}})
        WriteOutput("ATS")

        'the map's data
        With ATScoordForm.ATScoordGridView
            .ColumnCount = ndim + 1
            .RowCount = nitem + 1
            .Item(0, 0).Value = stritem
            For d = 1 To ndim
                .Item(d, 0).Value = Iatslabel(d - 1)
            Next
            For r = 1 To nitem
                .Item(0, r).Value = itemname(itemorder(r - 1))
                For d = 1 To ndim
                    ' Coordinates are written in itemorder, while the fix grid was read in data
                    ' order.
                    .Item(d, r).Value = x(itemorder(r - 1), d - 1)
                Next
            Next
        End With
        With ResponseForm.ResponseGridView
            .ColumnCount = nitem + 1
            .RowCount = nexam + 1
            .Item(0, 0).Value = "ID"
            For c = 1 To nitem
                .Item(c, 0).Value = itemname(itemorder(c - 1))
            Next
            For r = 1 To nexam
                .Item(0, r).Value = examid(r - 1)
                For c = 1 To nitem
                    ' Missing (negative) responses are copied unchanged.
                    .Item(c, r).Value = resp(r - 1, itemorder(c - 1))
                Next
            Next
        End With
        ' Enabled only after both map grids are filled.
        DisplayButton_ATS.Enabled = True
    End Sub

    Private Function AtsNorm(ByVal x(,) As Double, ByVal j As Integer) As Double
        Return Math.Sqrt(Enumerable.Range(0, ndim).Sum(Function(d) x(j, d) ^ 2))
    End Function

    Private Function AtsDistance(ByVal x(,) As Double, ByVal j As Integer, ByVal k As Integer) As Double
        Return Math.Sqrt(Enumerable.Range(0, ndim).Sum(Function(d) (x(j, d) - x(k, d)) ^ 2))
    End Function

    ''' <summary>sqrt(sum (delta - model)^2 / sum delta^2) over j &lt;&gt; k, model (|x_j - x_k| + |x_j| - |x_k|) / 2.</summary>
    Private Function AtsStress(ByVal x(,) As Double) As Double
        ' Computes the norms once per call instead of once per pair.
        Dim norm() As Double = Enumerable.Range(0, nitem).Select(Function(j) AtsNorm(x, j)).ToArray()
        Dim num As Double = 0, den As Double = 0
        For k = 0 To nitem - 1
            For j = 0 To nitem - 1
                ' The diagonal and undefined dissimilarities contribute to neither sum.
                If j = k OrElse Double.IsNaN(atsdelta(k, j)) Then Continue For
                Dim m As Double = (AtsDistance(x, j, k) + norm(j) - norm(k)) / 2
                num += (atsdelta(k, j) - m) ^ 2
                den += atsdelta(k, j) ^ 2
            Next
        Next
        ' If every defined dissimilarity is 0, den is 0 and the result is NaN or infinity.
        Return Math.Sqrt(num / den)
    End Function

    ''' <summary>
    ''' Simple genetic algorithm: random free points in the unit ball; each generation keeps the
    ''' survivors by stress, copies the elites and fills up with uniform crossovers (each item's
    ''' point from either parent) of parents drawn uniformly from the survivors.
    ''' </summary>
    Private Function AtsGenetic(ByVal start(,) As Double, ByVal rnd As Random) As Double(,)
        Dim pop As New List(Of Double(,))
        For p = 1 To npop
            ' Each individual starts as a copy of start, so fixed rows keep their equating
            ' coordinates.
            Dim x = CType(start.Clone(), Double(,))
            For j = 0 To nitem - 1
                If atsfixed(j) Then Continue For
                ' Rejection sampling in the cube [-1, 1)^ndim until the point lies in the unit
                ' ball. In two dimensions about 79% of draws are accepted.
                Do
                    For d = 0 To ndim - 1
                        x(j, d) = 2 * rnd.NextDouble() - 1
                    Next
                Loop While AtsNorm(x, j) > 1
            Next
            pop.Add(x)
        Next
        For g = 1 To ngen
            If g Mod 10 = 0 Then ShowPhase(strestimating, g)
            ' OrderBy evaluates the stress key once per individual, then sorts in ascending order.
            pop = pop.OrderBy(Function(x) AtsStress(x)).ToList()
            ' CInt rounds half to even: 100 × 0.5 = 50 parents, drawn from the front of the sorted
            ' list.
            Dim nsurv As Integer = CInt(npop * survivalrate)
            Dim children As New List(Of Double(,))(pop.Take(nelite))
            Do While children.Count < npop
                ' Both parents may be the same individual.
                Dim a = pop(rnd.Next(nsurv)), b = pop(rnd.Next(nsurv))
                Dim child = CType(a.Clone(), Double(,))
                For j = 0 To nitem - 1
                    ' Each item's whole point comes from one parent, so coordinates are never
                    ' mixed within a point. Fixed rows are identical in both parents.
                    If rnd.NextDouble() < 0.5 Then
                        For d = 0 To ndim - 1
                            child(j, d) = b(j, d)
                        Next
                    End If
                Next
                children.Add(child)
            Loop
            pop = children
        Next
        ' Re-sorts because the last generation's children were never ranked.
        Return pop.OrderBy(Function(x) AtsStress(x)).First()
    End Function

    ''' <summary>One step of the given length against the stress gradient (central differences) over the free points, kept inside the ball.</summary>
    Private Function AtsDescend(ByVal x(,) As Double, ByVal stepsize As Double) As Double(,)
        Dim h As Double = 0.000001
        Dim grad(nitem - 1, ndim - 1) As Double
        Dim length As Double = 0
        For j = 0 To nitem - 1
            If atsfixed(j) Then Continue For
            For d = 0 To ndim - 1
                ' Perturbs the caller's array in place and restores it. The array is shared by
                ' reference, so the restore on the following lines is needed.
                Dim keep As Double = x(j, d)
                x(j, d) = keep + h
                Dim up As Double = AtsStress(x)
                x(j, d) = keep - h
                grad(j, d) = (up - AtsStress(x)) / (2 * h)
                x(j, d) = keep
                length += grad(j, d) ^ 2
            Next
        Next
        Dim y = CType(x.Clone(), Double(,))
        ' A zero gradient returns an unchanged copy, avoiding a division by zero.
        If length = 0 Then Return y
        length = Math.Sqrt(length)
        For j = 0 To nitem - 1
            For d = 0 To ndim - 1
                ' Divides by the gradient's overall length, so the combined move of all free
                ' coordinates has Euclidean length stepsize. For example, stepsize 0.1 moves the
                ' whole configuration 0.1.
                y(j, d) -= stepsize * grad(j, d) / length
            Next
            Dim n As Double = AtsNorm(y, j)
            ' A point pushed outside the unit ball is scaled back onto the sphere.
            If n > 1 Then
                For d = 0 To ndim - 1
                    y(j, d) /= n
                Next
            End If
        Next
        Return y
    End Function

End Class
