Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

#Region "項目反応理論"
    'item parameters: dichotomous a, b, c, d, e; nominal a(1..K-1), b(1..K-1); graded a, b(2..K), c, d, e
    'as shown (irtshow); estimated on irtpar, where the nominal model has intercepts -a b in place of b
    Dim irtpar()() As Double
    ''' <summary>
    ''' Parameters as displayed: the same as irtpar, except that nominal intercepts are turned back
    ''' into b = -intercept / a; filled at the end of IrtEstimate.
    ''' </summary>
    Dim irtshow()() As Double
    ''' <summary>
    ''' True for each parameter the M-step moves; false for ones the model fixes (c, d, e beyond
    ''' nparam) and for ones taken from the fixing window.
    ''' </summary>
    Dim irtfree()() As Boolean
    ''' <summary>
    ''' Standard errors aligned with irtpar; they stay NaN for fixed parameters or when the Hessian
    ''' cannot be inverted.
    ''' </summary>
    Dim irtse()() As Double
    ''' <summary>
    ''' 31 equally spaced ability points from -4 to 4, step 8/30 (t = 15 gives 0), shared by
    ''' estimation, posteriors, EAP and fit.
    ''' </summary>
    Dim quadtheta() As Double = Enumerable.Range(0, 31).Select(Function(t) -4 + 8 * t / 30).ToArray()
    ''' <summary>
    ''' Standard normal density at each quadrature point, rescaled to sum to 1 so it acts as a
    ''' discrete prior on ability.
    ''' </summary>
    Dim quadweight() As Double
    ''' <summary>
    ''' Filled by IrtEStep with rows that sum to 1; the last E-step leaves it at the final
    ''' parameters for EAP and fit.
    ''' </summary>
    Dim post(,) As Double                   'posterior (examinee, quadrature point)
#End Region

    ''' <summary>
    ''' Runs the whole analysis: it reads the settings, checks category counts and sets up
    ''' quadrature, then starts and estimates the parameters and writes the test, item, category and
    ''' examinee sheets. IrtStart must run before IrtEstimate, and every output below relies on the
    ''' post, irtpar, irtshow and irtse that IrtEstimate leaves.
    ''' </summary>
    Private Sub AnalysisButton_IRT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AnalysisButton_IRT.Click
        analysis_tab = 2
        ReadData(ModelCombo_IRT.SelectedIndex)
        ' nparam counts parameters per item in A..E order, so the first combo entry means two.
        nparam = ParamCombo_IRT.SelectedIndex + 2
        equating = If(FixCombo_IRT.SelectedIndex > 0, 1, 0)
        FitOutput = If(FitCheckBox_IRT.Checked, 1, 0)
        IRPgraph = If(GraphCheckBox_IRT.Checked, 1, 0)
        OrderItems(ItemSortCheckBox_IRT.Checked)
        For j = 0 To nitem - 1
            For k = 0 To ncat(j) - 1
                ' Only responses coded exactly k are counted, so negative codes never count; a
                ' category chosen by fewer than five examinees gets a warning, but the analysis
                ' goes on.
                Dim n As Integer = Enumerable.Range(0, nexam).Count(Function(i) resp(i, j) = k)
                If n < 5 Then MsgBox(nirtcmt(0) & catname(j)(k) & nirtcmt(1) & (j + 1) & nirtcmt(2) & itemname(j) & nirtcmt(3))
            Next
        Next
        ' Dichotomous items use 1, the "right" slot of IrtProb; otherwise the position of the
        ' correct answer among the category names, or -1 when it is absent, which IrtScore turns
        ' into 0.
        correctcat = Enumerable.Range(0, nitem).Select(Function(j) If(model = 0, 1, Array.IndexOf(catname(j), correctans(j)))).ToArray()
        quadweight = quadtheta.Select(Function(t) NormPdf(t)).ToArray()
        ' The Sum is taken over the old array while Select runs, since the field is reassigned
        ' only after ToArray.
        quadweight = quadweight.Select(Function(w) w / quadweight.Sum()).ToArray()
        IrtStart()
        IrtEstimate()

        ' Output grid of 81 points from -4 to 4 in steps of 0.1, finer than the quadrature.
        Dim thetas() As Double = Enumerable.Range(0, 81).Select(Function(t) -4 + t / 10).ToArray()
        Dim tif = Function(theta As Double) Enumerable.Range(0, nitem).Sum(Function(j) IrtInfo(j, theta))
        ' EAP ability: the posterior mean over the quadrature points.
        Dim eap() As Double = Enumerable.Range(0, nexam).Select(Function(i) Enumerable.Range(0, quadtheta.Length).Sum(Function(t) post(i, t) * quadtheta(t))).ToArray()
        BeginOutput()
        Dim names() As String = sheetnamelist
        'Test
        AddSimpleStats(names(0))
        ' Test response function: the sum of the expected item scores at each theta.
        AddTable(names(0), strtrf(0), {strtheta, strtrf(1)}, thetas.Select(Function(t) New Object() {t, Enumerable.Range(0, nitem).Sum(Function(j) IrtScore(j, t))}))
        AddTable(names(0), strtif(0), {strtheta, strtif(1)}, thetas.Select(Function(t) New Object() {t, tif(t)}))
        Dim fitrows()() As Double = Nothing
        If FitOutput = 1 Then
            ' Category probabilities at each quadrature point, computed once so the expectation
            ' below does not recompute them for every examinee.
            Dim probs = Enumerable.Range(0, nitem).Select(Function(j) quadtheta.Select(Function(t) IrtProb(j, t, irtpar(j))).ToArray()).ToArray()
            ' The expected probability of category k for examinee i is the posterior-weighted
            ' average over points, and the second argument is each item's count of free
            ' parameters. The returned rows run one per item, with the test row at index nitem.
            fitrows = FitIndices(Function(i, j, k) Enumerable.Range(0, quadtheta.Length).Sum(Function(t) post(i, t) * probs(j)(t)(k)), Function(j) irtfree(j).Count(Function(f) f))
            AddTable(names(0), strtestfit, New Object() {""}.Concat(Ifitlabel), {New Object() {"Test"}.Concat(fitrows(nitem).Cast(Of Object)).ToArray()})
        End If
        'Item
        AddTable(names(1), strparamest, IrtHeader(), itemorder.SelectMany(Function(j) IrtRows(j, irtshow(j))))
        ' Fixed parameters show NaN here, as IrtEstimate fills standard errors only for free ones.
        AddTable(names(1), strparamse, IrtHeader(), itemorder.SelectMany(Function(j) IrtRows(j, irtse(j))))
        AddItemStats(names(1))
        If FitOutput = 1 Then AddTable(names(1), stritemfit, ItemHeader(Ifitlabel), itemorder.Select(Function(j) New Object() {itemname(j)}.Concat(fitrows(j).Cast(Of Object)).ToArray()))
        If IRPgraph = 1 Then
            For Each j In itemorder
                ' Dichotomous plots show only the right-answer curve, so element 0 (wrong) is
                ' skipped below.
                Dim cats() As Object = If(model = 0, {strprob}, catname(j).Cast(Of Object).ToArray())
                AddTable(names(2), itemname(j), New Object() {strability}.Concat(cats), thetas.Select(Function(t) New Object() {t}.Concat(IrtProb(j, t, irtpar(j)).Skip(If(model = 0, 1, 0)).Cast(Of Object)).ToArray()))
                AddChart(names(2), thetas.Length, cats.Length + 1, itemname(j), strability, strprob)
            Next
        End If
        'Category
        If polytomous = 1 Then
            ' Nominal categories carry both A and B; graded categories carry only their threshold
            ' B (p = 1).
            Dim own() As Integer = If(model = 1, {0, 1}, {1})
            Dim header As New List(Of Object) From {stritem, strcat}
            header.AddRange(own.Select(Function(p) Iirtlabel(p)))
            header.AddRange(own.Select(Function(p) strparamse & " " & Iirtlabel(p)))
            ' Nominal rows run over categories 0..K-2, since the last is the reference with no
            ' parameters; graded rows run over the thresholds 1..K-1. Either way there are K-1
            ' rows.
            Dim first As Integer = If(model = 1, 0, 1)
            Dim catrow = Function(j As Integer, k As Integer) New Object() {If(k = first, itemname(j), Nothing), catname(j)(k)}.Concat(
                own.Select(Function(p) CObj(irtshow(j)(IrtIndex(j, p, k))))).Concat(own.Select(Function(p) CObj(irtse(j)(IrtIndex(j, p, k))))).ToArray()
            AddTable(names(3), strcat, header, itemorder.SelectMany(Function(j) Enumerable.Range(first, ncat(j) - 1).Select(Function(k) catrow(j, k))))
        End If
        'Examinee
        AddExaminees(names(5), Eirtlabel, Function(i) New Object() {eap(i), 1 / Math.Sqrt(tif(eap(i)))})
        'Summary
        AddSummary(names(6), {{stranalysismodel, ModelCombo_IRT.Text}, {paramcomboIRTtop, ParamCombo_IRT.Text}, {strequating, If(equating = 1, FixCombo_IRT.Text, "")}})
        WriteOutput("IRT")
    End Sub

    ''' <summary>Where parameter p (0 A .. 4 E) of category k stands in an item's parameter vector; -1 when the model has none there.</summary>
    Private Function IrtIndex(ByVal j As Integer, ByVal p As Integer, ByVal k As Integer) As Integer
        ' Layouts are: dichotomous [a, b, c, d, e]; nominal [a(0..K-2), intercept(0..K-2)]; graded
        ' [a, b(1..K-1), c, d, e], of length K + 3. Example, graded with K = 4: A at k = 0 is 0, B
        ' at k = 2 is 2, C at k = 0 is 4, E at k = 0 is 6. For nominal with K = 4, B of k = 2 is 3
        ' + 2 = 5.
        Dim nk As Integer = ncat(j)
        Select Case model
            Case 0
                Return p
            Case 1
                ' The last nominal category is the reference and has no slope or intercept, and
                ' this model has no C, D or E.
                If k >= nk - 1 OrElse p > 1 Then Return -1
                Return p * (nk - 1) + k
            Case Else
                ' Graded: the item-level a, c, d and e stand on category 0's row only, the
                ' thresholds on rows 1..K-1.
                If p = 1 Then Return If(k >= 1, k, -1)
                If p = 0 Then Return If(k = 0, 0, -1)
                Return If(k = 0, nk + p - 2, -1)
        End Select
    End Function

    Private Function IrtHeader() As Object()
        ' Only the first nparam labels, matching how many parameter columns IrtRows fills.
        Dim cols = Iirtlabel.Take(nparam).Cast(Of Object)
        If polytomous = 1 Then Return New Object() {stritem, strcat}.Concat(cols).ToArray()
        Return New Object() {stritem}.Concat(cols).ToArray()
    End Function

    ''' <summary>The rows of an item in the layout that FixCombo_IRT reads (values NaN where blank).</summary>
    Private Function IrtRows(ByVal j As Integer, ByVal v() As Double) As IEnumerable(Of Object())
        ' Nothing leaves a cell blank wherever IrtIndex says the model has no such parameter.
        Dim value = Function(p As Integer, k As Integer) If(IrtIndex(j, p, k) < 0, Nothing, CObj(v(IrtIndex(j, p, k))))
        If model = 0 Then Return {New Object() {itemname(j)}.Concat(Enumerable.Range(0, nparam).Select(Function(p) value(p, 0))).ToArray()}
        ' One row per category, with the item name only on the first so the rows read as one
        ' block.
        Return Enumerable.Range(0, ncat(j)).Select(Function(k) New Object() {If(k = 0, itemname(j), Nothing), catname(j)(k)}.Concat(Enumerable.Range(0, nparam).Select(Function(p) value(p, k))).ToArray())
    End Function

    Private Shared Function Logistic(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal e As Double, ByVal theta As Double) As Double
        ' Five-parameter logistic with scaling 1.7: c is the lower bound, d the upper, e an
        ' asymmetry exponent. At theta = b with c = 0, d = 1, e = 1 the value is 0.5; with c = 0.2
        ' it is 0.6.
        Return c + (d - c) / (1 + Math.Exp(-1.7 * a * (theta - b))) ^ e
    End Function

    ''' <summary>Category probabilities of item j at theta (dichotomous: wrong, right).</summary>
    Private Function IrtProb(ByVal j As Integer, ByVal theta As Double, ByVal p() As Double) As Double()
        Dim nk As Integer = ncat(j)
        Select Case model
            Case 0
                ' Element 0 is wrong and element 1 right, matching correctcat = 1.
                Dim v As Double = Logistic(p(0), p(1), p(2), p(3), p(4), theta)
                Return {1 - v, v}
            Case 1
                ' Softmax of a_k theta + intercept_k, with the last category pinned at exp(0) = 1
                ' to identify the model. Example: K = 2, a = 1, intercept 0 at theta 0 gives {0.5,
                ' 0.5}.
                Dim ex() As Double = Enumerable.Range(0, nk).Select(Function(k) If(k = nk - 1, 1.0, Math.Exp(p(k) * theta + p(nk - 1 + k)))).ToArray()
                Dim s As Double = ex.Sum()
                Return ex.Select(Function(x) x / s).ToArray()
            Case Else
                ' bound(k) is the chance of reaching category k or higher: 1 at k = 0, 0 past the
                ' top, otherwise the logistic with threshold b_k and the shared a, c, d, e.
                ' Category probabilities are adjacent differences, so thresholds out of order give
                ' negative values, which IrtObjective rejects.
                Dim bound() As Double = Enumerable.Range(0, nk + 1).Select(Function(k) If(k = 0, 1.0, If(k = nk, 0.0, Logistic(p(0), p(k), p(nk), p(nk + 1), p(nk + 2), theta)))).ToArray()
                Return Enumerable.Range(0, nk).Select(Function(k) bound(k) - bound(k + 1)).ToArray()
        End Select
    End Function

    ''' <summary>The item's expected score at theta (the correct category's probability, or the graded mean).</summary>
    Private Function IrtScore(ByVal j As Integer, ByVal theta As Double) As Double
        Dim pr = IrtProb(j, theta, irtpar(j))
        ' Graded: the mean of the category values under the category probabilities.
        If model = 2 Then Return Enumerable.Range(0, ncat(j)).Sum(Function(k) catvalue(j)(k) * pr(k))
        Return If(correctcat(j) < 0, 0, pr(correctcat(j)))
    End Function

    ''' <summary>Item information: the sum over categories of P'(theta)^2 / P(theta), by central differences.</summary>
    Private Function IrtInfo(ByVal j As Integer, ByVal theta As Double) As Double
        ' Central-difference step; each category's derivative is squared and divided by its
        ' probability, and categories at zero are skipped to avoid division by zero.
        Dim h As Double = 0.0001
        Dim p0 = IrtProb(j, theta, irtpar(j)), pm = IrtProb(j, theta - h, irtpar(j)), pp = IrtProb(j, theta + h, irtpar(j))
        Return Enumerable.Range(0, ncat(j)).Sum(Function(k) If(p0(k) > 0, ((pp(k) - pm(k)) / (2 * h)) ^ 2 / p0(k), 0))
    End Function

    ''' <summary>Start values, the parameters the model estimates, and the fixed ones from the fixing window.</summary>
    Private Sub IrtStart()
        ' Each item gets its own arrays, sized by model: 5 for dichotomous, 2(K-1) for nominal, K
        ' + 3 for graded.
        ReDim irtpar(nitem - 1), irtfree(nitem - 1), irtse(nitem - 1)
        For j = 0 To nitem - 1
            Dim nk As Integer = ncat(j)
            Dim counts() As Double = Enumerable.Range(0, nk).Select(Function(k) CDbl(Enumerable.Range(0, nexam).Count(Function(i) resp(i, j) = k))).ToArray()
            ' Half is added to each count so an empty category does not reach Thresholds as zero.
            Dim tau = Thresholds(counts.Select(Function(c) c + 0.5).ToArray())
            Select Case model
                Case 0
                    ' a = 1 and b comes from the first threshold; c and d stay at 0 and 1 unless
                    ' nparam frees them, in which case they start at 0.1 and 0.9.
                    irtpar(j) = {1, tau(1), If(nparam >= 3, 0.1, 0), If(nparam >= 4, 0.9, 1), 1}
                    irtfree(j) = Enumerable.Range(0, 5).Select(Function(p) p < nparam).ToArray()
                Case 1
                    ' Slopes start at 1 for the correct category and -0.5 for the others.
                    ' Intercepts are smoothed log odds against the last category: counts 30, 50,
                    ' 20 give log(30.5/20.5) ≈ 0.40 and log(50.5/20.5) ≈ 0.90.
                    irtpar(j) = Enumerable.Range(0, 2 * (nk - 1)).Select(Function(p) If(p < nk - 1, If(p = correctcat(j), 1.0, -0.5), Math.Log((counts(p - nk + 1) + 0.5) / (counts(nk - 1) + 0.5)))).ToArray()
                    irtfree(j) = Enumerable.Repeat(True, 2 * (nk - 1)).ToArray()
                Case Else
                    irtpar(j) = {1.0}.Concat(Enumerable.Range(1, nk - 1).Select(Function(k) tau(k))).Concat({If(nparam >= 3, 0.1, 0), If(nparam >= 4, 0.9, 1), 1}).ToArray()
                    ' a and every threshold (p < K) are always free; c, d and e at p = K, K+1, K+2
                    ' become free once nparam reaches 3, 4 and 5.
                    irtfree(j) = Enumerable.Range(0, nk + 3).Select(Function(p) p < nk OrElse p - nk + 2 < nparam).ToArray()
            End Select
            irtse(j) = Enumerable.Repeat(Double.NaN, irtpar(j).Length).ToArray()
        Next
        ' Without equating, every start value stays as set above.
        If equating = 0 Then Exit Sub
        ' The callback receives item, category and grid row; only white cells are read, and each
        ' value read replaces its start value and is fixed.
        ForEachFixRow(Sub(j, c, r)
                          ' A dichotomous item has one row, so category 0 holds the whole vector.
                          Dim k As Integer = If(polytomous = 0, 0, c)
                          For p = 0 To nparam - 1
                              Dim at As Integer = If(k >= 0, IrtIndex(j, p, k), -1)
                              ' Column offset: the item name column, plus a category column for
                              ' polytomous data, then the parameters in A..E order as IrtRows lays
                              ' them out.
                              With FixIRPForm.FixIRPGridView.Item(polytomous + 1 + p, r)
                                  If at >= 0 AndAlso .Style.BackColor = Color.White Then
                                      irtpar(j)(at) = CDbl(.Value)
                                      irtfree(j)(at) = False
                                  End If
                              End With
                          Next
                      End Sub)
        ' The fixing window takes all of an item's parameters or none.
        For j = 0 To nitem - 1
            ' The window holds nominal b, but irtpar stores the intercept -a b, so each fixed b is
            ' multiplied by minus its slope: a = 1.2 and b = 0.5 give -0.6. Checking slope 0 alone
            ' relies on the all-or-none rule.
            If model = 1 AndAlso Not irtfree(j)(0) Then
                For k = 0 To ncat(j) - 2
                    irtpar(j)(ncat(j) - 1 + k) *= -irtpar(j)(k)
                Next
            End If
        Next
    End Sub

    ''' <summary>Weak priors: slopes and locations near the scale, c and d inside (0, 1) with c &lt; d, e above 0.</summary>
    Private Function IrtPrior(ByVal j As Integer, ByVal p() As Double) As Double
        ' Log prior summed over free parameters only; fixed ones add nothing.
        Dim lp As Double = 0
        Dim nk As Integer = ncat(j)
        ' Index of c in the vector: 2 for dichotomous, K for graded; the nominal model has no c.
        Dim cd As Integer = If(model = 0, 2, nk)
        For m = 0 To p.Length - 1
            If Not irtfree(j)(m) Then Continue For
            If model <> 1 AndAlso m >= cd Then
                Select Case m - cd
                    ' c: Beta(2, 8) log density up to a constant. It returns minus infinity when c
                    ' leaves (0, d), so any Newton step there fails.
                    Case 0 : If p(m) <= 0 OrElse p(m) >= p(m + 1) Then Return Double.NegativeInfinity
                        lp += Math.Log(p(m)) + 7 * Math.Log(1 - p(m))
                    ' d: Beta(8, 2) log density, kept inside (c, 1).
                    Case 1 : If p(m) >= 1 OrElse p(m) <= p(m - 1) Then Return Double.NegativeInfinity
                        lp += 7 * Math.Log(p(m)) + Math.Log(1 - p(m))
                    ' e: a normal prior with sd 0.5 on log e, which requires e > 0.
                    Case 2 : If p(m) <= 0 Then Return Double.NegativeInfinity
                        lp -= Math.Log(p(m)) ^ 2 / (2 * 0.5 ^ 2)
                End Select
            Else
                ' Normal with sd 3, centred at 1 for a dichotomous or graded slope and at 0 for
                ' thresholds and every nominal parameter.
                lp -= (p(m) - If(model <> 1 AndAlso m = 0, 1, 0)) ^ 2 / (2 * 3 ^ 2)
            End If
        Next
        Return lp
    End Function

    ''' <summary>The M-step objective of item j: expected complete-data log-likelihood plus the prior.</summary>
    Private Function IrtObjective(ByVal j As Integer, ByVal p() As Double, ByVal r(,) As Double) As Double
        ' An impossible prior short-circuits before the likelihood loop.
        Dim lp As Double = IrtPrior(j, p)
        If Double.IsNegativeInfinity(lp) Then Return lp
        For t = 0 To quadtheta.Length - 1
            Dim pr = IrtProb(j, quadtheta(t), p)
            For k = 0 To ncat(j) - 1
                ' r(k, t) is the E-step's expected count of examinees at point t in category k;
                ' categories with no expected count are skipped, so their probability may be zero.
                If r(k, t) > 0 Then
                    ' Written as Not > 0 so that NaN, zero and negative probabilities all give
                    ' minus infinity.
                    If Not pr(k) > 0 Then Return Double.NegativeInfinity
                    lp += r(k, t) * Math.Log(pr(k))
                End If
            Next
        Next
        Return lp
    End Function

    ''' <summary>Gradient and Hessian of the objective over the free parameters, by central differences.</summary>
    Private Sub IrtDerivatives(ByVal j As Integer, ByVal p() As Double, ByVal r(,) As Double, ByVal free() As Integer, ByRef g() As Double, ByRef hm(,) As Double)
        Dim h As Double = 0.0001
        Dim n As Integer = free.Length
        ' The objective with up to two free parameters shifted, where index -1 means no shift; it
        ' works on a copy, so p is untouched.
        Dim f = Function(da As Integer, sa As Double, db As Integer, sb As Double) As Double
                    Dim q = CType(p.Clone(), Double())
                    If da >= 0 Then q(free(da)) += sa
                    If db >= 0 Then q(free(db)) += sb
                    Return IrtObjective(j, q, r)
                End Function
        ' Total objective evaluations are 1 + 2n + 4·n(n-1)/2, e.g. 51 for five free parameters.
        Dim f0 As Double = f(-1, 0, -1, 0)
        ReDim g(n - 1), hm(n - 1, n - 1)
        For a = 0 To n - 1
            Dim fp As Double = f(a, h, -1, 0), fm As Double = f(a, -h, -1, 0)
            g(a) = (fp - fm) / (2 * h)
            ' Diagonal from the three-point second difference, reusing f0, fp and fm.
            hm(a, a) = (fp - 2 * f0 + fm) / (h * h)
            For b = 0 To a - 1
                ' Mixed partials from the four-point cross difference; only the lower triangle is
                ' computed, then mirrored.
                hm(a, b) = (f(a, h, b, h) - f(a, h, b, -h) - f(a, -h, b, h) + f(a, -h, b, -h)) / (4 * h * h)
                hm(b, a) = hm(a, b)
            Next
        Next
    End Sub

    ''' <summary>Solves m x = v by Gaussian elimination with pivoting; Nothing when m is singular.</summary>
    Private Shared Function Solve(ByVal m(,) As Double, ByVal v() As Double) As Double()
        Dim n As Integer = v.Length
        ' The augmented copy [m | v] leaves the caller's m and v unchanged, so IrtEstimate can
        ' reuse hm for every column.
        Dim a(n - 1, n) As Double
        For r = 0 To n - 1
            For c = 0 To n - 1
                a(r, c) = m(r, c)
            Next
            a(r, n) = v(r)
        Next
        ' Gauss-Jordan: each column is cleared above and below its pivot, so the matrix ends
        ' diagonal and the answer is a(r, n) / a(r, r).
        For c = 0 To n - 1
            Dim piv As Integer = c
            For r = c + 1 To n - 1
                If Math.Abs(a(r, c)) > Math.Abs(a(piv, c)) Then piv = r
            Next
            ' A near-zero or NaN pivot means no usable solution; callers treat Nothing as a failed
            ' step or a missing standard error.
            If Math.Abs(a(piv, c)) < 1.0E-12 OrElse Double.IsNaN(a(piv, c)) Then Return Nothing
            For k = 0 To n
                Dim x As Double = a(c, k) : a(c, k) = a(piv, k) : a(piv, k) = x
            Next
            For r = 0 To n - 1
                If r <> c Then
                    Dim f As Double = a(r, c) / a(c, c)
                    For k = c To n
                        a(r, k) -= f * a(c, k)
                    Next
                End If
            Next
        Next
        Return Enumerable.Range(0, n).Select(Function(r) a(r, n) / a(r, r)).ToArray()
    End Function

    ''' <summary>
    ''' A few Newton steps on item j's free parameters, damped (H - lambda I) until the step
    ''' climbs, then halved until the objective rises.
    ''' </summary>
    Private Sub IrtNewton(ByVal j As Integer, ByVal r(,) As Double)
        ' Positions of the free parameters in the item's vector; derivatives and steps work in
        ' this compressed index.
        Dim free() As Integer = Enumerable.Range(0, irtpar(j).Length).Where(Function(m) irtfree(j)(m)).ToArray()
        If free.Length = 0 Then Exit Sub
        ' At most five Newton steps per item per EM cycle; each step only has to raise the
        ' objective.
        For it = 1 To 5
            Dim g() As Double = Nothing, hm(,) As Double = Nothing
            IrtDerivatives(j, irtpar(j), r, free, g, hm)
            Dim f0 As Double = IrtObjective(j, irtpar(j), r)
            Dim improved As Boolean = False
            Dim lambda As Double = 0
            ' lambda runs 0, 0.01, 0.1 and so on up to 1e7, eleven tries. Subtracting lambda makes
            ' the matrix more negative definite and bends the step toward the gradient.
            Do While Not improved AndAlso lambda < 100000000.0
                Dim damped = CType(hm.Clone(), Double(,))
                For a = 0 To free.Length - 1
                    damped(a, a) -= lambda
                Next
                ' Solving (H - lambda I) x = -g gives the Newton step toward a maximum; where the
                ' matrix is negative definite, x points uphill.
                Dim step1() As Double = Solve(damped, g.Select(Function(v) -v).ToArray())
                ' A positive dot product with the gradient means the step climbs; otherwise a
                ' larger lambda is tried.
                If step1 IsNot Nothing AndAlso Enumerable.Range(0, g.Length).Sum(Function(a) step1(a) * g(a)) > 0 Then
                    Dim s As Double = 1
                    ' Step factors run 1, 1/2, ..., 1/512, ten tries, and the first gain over f0
                    ' is kept.
                    Do While s > 0.001 AndAlso Not improved
                        Dim q = CType(irtpar(j).Clone(), Double())
                        For a = 0 To free.Length - 1
                            q(free(a)) += s * step1(a)
                        Next
                        If IrtObjective(j, q, r) > f0 Then
                            irtpar(j) = q
                            improved = True
                        End If
                        s /= 2
                    Loop
                End If
                lambda = If(lambda = 0, 0.01, lambda * 10)
            Loop
            ' No damping or shortening helped, so the item keeps its values for this cycle.
            If Not improved Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Marginal maximum likelihood by EM over the quadrature points, until the log-likelihood
    ''' changes by less than itcrit; standard errors from the M-step Hessians.
    ''' </summary>
    Private Sub IrtEstimate()
        Dim nq As Integer = quadtheta.Length
        Dim llold As Double = 0
        Dim r()(,) As Double = Nothing
        For itr = 1 To 500
            ShowPhase(strestimating, itr)
            ' ll is the marginal log-likelihood at the parameters of the previous M-step, so the
            ' test compares two successive E-steps.
            Dim ll As Double = IrtEStep(r)
            For j = 0 To nitem - 1
                IrtNewton(j, r(j))
            Next
            ' The first cycle has no earlier value to compare with.
            If itr > 1 AndAlso Math.Abs(ll - llold) < itcrit Then Exit For
            llold = ll
        Next
        ' A last E-step refreshes post and r at the final parameters, which the standard errors,
        ' EAP and fit use.
        IrtEStep(r)
        For j = 0 To nitem - 1
            Dim free() As Integer = Enumerable.Range(0, irtpar(j).Length).Where(Function(m) irtfree(j)(m)).ToArray()
            If free.Length = 0 Then Continue For
            Dim g() As Double = Nothing, hm(,) As Double = Nothing
            IrtDerivatives(j, irtpar(j), r(j), free, g, hm)
            ' A full-size matrix indexed like irtpar, so the delta method below can read slope and
            ' intercept entries directly; fixed entries stay 0.
            Dim cov(irtpar(j).Length - 1, irtpar(j).Length - 1) As Double
            For a = 0 To free.Length - 1
                Dim unit(free.Length - 1) As Double
                ' Solving H x = -e_a gives column a of -H^-1, the covariance estimate from the
                ' observed information.
                unit(a) = -1
                Dim col() As Double = Solve(hm, unit)
                ' A singular Hessian leaves this column's standard error at NaN, as does a
                ' non-positive variance below.
                If col Is Nothing Then Continue For
                For b = 0 To free.Length - 1
                    cov(free(b), free(a)) = col(b)
                Next
                If col(a) > 0 Then irtse(j)(free(a)) = Math.Sqrt(col(a))
            Next
            ' nominal: b = -intercept / a, its standard error by the delta method
            If model = 1 Then
                Dim nk As Integer = ncat(j)
                For k = 0 To nk - 2
                    Dim a As Double = irtpar(j)(k), c As Double = irtpar(j)(nk - 1 + k)
                    ' With db/da = c/a² and db/dc = -1/a: var b = (c/a²)² var a + var c / a² -
                    ' 2c/a³ cov(a, c). This replaces the intercept's standard error.
                    Dim v As Double = (c / a ^ 2) ^ 2 * cov(k, k) + cov(nk - 1 + k, nk - 1 + k) / a ^ 2 - 2 * c / a ^ 3 * cov(k, nk - 1 + k)
                    irtse(j)(nk - 1 + k) = If(v > 0, Math.Sqrt(v), Double.NaN)
                Next
            End If
        Next
        ' Nominal intercepts become b = -intercept / a for display, e.g. intercept -0.6 with a =
        ' 1.2 gives 0.5; all other values are copied as they are.
        irtshow = Enumerable.Range(0, nitem).Select(Function(j) Enumerable.Range(0, irtpar(j).Length).Select(Function(m) _
            If(model = 1 AndAlso m >= ncat(j) - 1, -irtpar(j)(m) / irtpar(j)(m - ncat(j) + 1), irtpar(j)(m))).ToArray()).ToArray()
    End Sub

    ''' <summary>Posteriors over the quadrature points and each item's expected category counts; returns the marginal log-likelihood.</summary>
    Private Function IrtEStep(ByRef r()(,) As Double) As Double
        Dim nq As Integer = quadtheta.Length
        ' Log category probabilities per item and point, computed once and shared by all
        ' examinees.
        Dim lp(nitem - 1)(,) As Double
        ReDim r(nitem - 1)
        For j = 0 To nitem - 1
            lp(j) = New Double(ncat(j) - 1, nq - 1) {}
            r(j) = New Double(ncat(j) - 1, nq - 1) {}
            For t = 0 To nq - 1
                Dim pr = IrtProb(j, quadtheta(t), irtpar(j))
                For k = 0 To ncat(j) - 1
                    ' Clamped at 1e-300 so a zero probability gives a large negative log rather
                    ' than minus infinity.
                    lp(j)(k, t) = Math.Log(Math.Max(pr(k), 1.0E-300))
                Next
            Next
        Next
        ' Reallocated on each call, so post always holds the latest E-step.
        ReDim post(nexam - 1, nq - 1)
        Dim ll As Double = 0
        For i = 0 To nexam - 1
            Dim lw(nq - 1) As Double
            For t = 0 To nq - 1
                lw(t) = Math.Log(quadweight(t))
                For j = 0 To nitem - 1
                    ' A negative response code leaves the item out of this examinee's likelihood
                    ' and out of r.
                    If resp(i, j) >= 0 Then lw(t) += lp(j)(resp(i, j), t)
                Next
            Next
            ' Log-sum-exp: shifting by the maximum keeps Exp from underflowing. Example: lw =
            ' {-100, -101} gives s = 1 + e^-1 ≈ 1.368, ll gains about -99.69, and the posteriors
            ' are 0.731 and 0.269.
            Dim mx As Double = lw.Max()
            Dim s As Double = lw.Sum(Function(v) Math.Exp(v - mx))
            ll += mx + Math.Log(s)
            For t = 0 To nq - 1
                post(i, t) = Math.Exp(lw(t) - mx) / s
                For j = 0 To nitem - 1
                    ' Each examinee's posterior mass goes to the category they chose, building the
                    ' expected counts that the M-step fits.
                    If resp(i, j) >= 0 Then r(j)(resp(i, j), t) += post(i, t)
                Next
            Next
        Next
        Return ll
    End Function

End Class
