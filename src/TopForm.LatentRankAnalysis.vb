Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

#Region "潜在ランク"
    ''' <summary>
    ''' For each item, a category-by-rank matrix of rates. StartProfiles builds each rank column
    ''' from observed rates that sum to one. The estimators, ApplyFixed and MakeMonotone then
    ''' rewrite it in place.
    ''' </summary>
    Dim prof()(,) As Double                 'item: (category, rank)
    ''' <summary>
    ''' Same shape as prof. ApplyFixed copies every non-NaN entry into prof and rescales the free
    ''' entries of that rank around it.
    ''' </summary>
    Dim fixprof()(,) As Double              'fixed elements, NaN when free
    ''' <summary>
    ''' EStep rebuilds this on every call. Each examinee's row is normalised to sum to one.
    ''' </summary>
    Dim memb(,) As Double                   'rank membership (examinee, rank)
    ''' <summary>
    ''' Starts uniform in LatentRank and is changed only by UpdateWeights. It enters as log prior
    ''' weights in EStep and in the SOM winner choice.
    ''' </summary>
    Dim rankw() As Double                   'rank weights
    ''' <summary>
    ''' When present, it is normalised to sum to one, and UpdateWeights then steers rankw toward it
    ''' instead of estimating it.
    ''' </summary>
    Dim targetw() As Double                 'target rank distribution, Nothing without one
    ''' <summary>
    ''' Index of the category whose profile ExpScore reports. It is -1 when the correct answer is
    ''' not among the item's category names.
    ''' </summary>
    Dim correctcat() As Integer
    ''' <summary>
    ''' Start and end values interpolated linearly over the epochs in SomEstimate. With the
    ''' defaults, alpha falls from 1.0 at epoch 1 to 0.01 at epoch 100.
    ''' </summary>
    Dim somalpha() As Double = {1.0, 0.01}  'alpha_1, alpha_T
    Dim somsigma() As Double = {1.0, 0.12}  'sigma_1, sigma_T
    Dim somepoch As Integer = 100
#End Region

    ''' <summary>
    ''' analysis_tab must be set before LatentRank runs, because it picks the estimator, the
    ''' small-sample warning and the extra SOM summary rows.
    ''' </summary>
    Private Sub AnalysisButton_GTM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AnalysisButton_GTM.Click
        analysis_tab = 0
        LatentRank("GTM", ModelCombo_GTM, NRankTextBox_GTM, PriorCheckBox_GTM, MonoIncCheckBox_GTM, TargetCombo_GTM, FixCombo_GTM,
                   FitCheckBox_GTM, ORPCheckBox_GTM, GraphCheckBox_GTM, ColoringCheckBox_GTM, ItemSortCheckBox_GTM)
    End Sub

    Private Sub AnalysisButton_SOM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AnalysisButton_SOM.Click
        analysis_tab = 1
        LatentRank("SOM", ModelCombo_SOM, NRankTextBox_SOM, PriorCheckBox_SOM, MonoIncCheckBox_SOM, TargetCombo_SOM, FixCombo_SOM,
                   FitCheckBox_SOM, ORPCheckBox_SOM, GraphCheckBox_SOM, ColoringCheckBox_SOM, ItemSortCheckBox_SOM)
    End Sub

    ''' <summary>Latent rank analysis by GTM (analysis_tab 0) or SOM (1) with one tab's settings; the sheets of sheetnamelist.</summary>
    Private Sub LatentRank(ByVal prefix As String, ByVal modelcombo As ComboBox, ByVal nrankbox As TextBox, ByVal prior As CheckBox, ByVal monoinc As CheckBox,
                           ByVal target As ComboBox, ByVal fix As ComboBox, ByVal fit As CheckBox, ByVal orp As CheckBox, ByVal graph As CheckBox,
                           ByVal color As CheckBox, ByVal sort As CheckBox)
        ReadData(modelcombo.SelectedIndex)
        nrank = Val(nrankbox.Text)
        ' Dichotomous items allow at most nitem ranks, and polytomous ones the sum of (categories
        ' - 1). Example: items with 3, 2 and 4 categories give 9 - 3 = 6.
        Dim upper As Integer = If(polytomous = 0, nitem, ncat.Sum() - nitem)
        ' Val returns 0 for non-numeric text, so such input fails the nrank < 2 test and the
        ' analysis stops with the limits shown.
        If nrank < 2 OrElse nrank > ubnrank OrElse nrank > upper Then
            If polytomous = 0 Then
                MsgBox(nrankcmt1(0) & ubnrank & nrankcmt1(1) & nitem & nrankcmt1(2))
            Else
                MsgBox(nrankcmt2(0) & ubnrank & nrankcmt2(1) & upper & nrankcmt2(2) & ncat.Sum() & nrankcmt2(3) & nitem & nrankcmt2(4))
            End If
            Exit Sub
        End If
        ' Only a warning for GTM; the analysis still proceeds.
        If analysis_tab = 0 AndAlso nexam < 100 Then MsgBox(nobscmt)
        ' Index 0 of the fix combo is the no-fixing entry, so any other choice turns on equating.
        equating = If(fix.SelectedIndex > 0, 1, 0)
        FitOutput = If(fit.Checked, 1, 0)
        ORPOutput = If(orp.Checked AndAlso orp.Enabled, 1, 0)
        IRPgraph = If(graph.Checked, 1, 0)
        coloring = If(color.Checked, 1, 0)
        OrderItems(sort.Checked)
        targetdist = target.SelectedIndex
        targetw = Nothing
        If targetdist > 0 Then
            ' Choice 1 gives equal weights. Otherwise ranks are placed evenly on [-2, 2] and
            ' weighted by a normal curve. Example with nrank 5: x = -2, -1, 0, 1, 2 give exp(-2),
            ' exp(-0.5), 1, exp(-0.5), exp(-2) before normalising.
            targetw = Enumerable.Range(0, nrank).Select(Function(q) If(targetdist = 1, 1.0, Math.Exp(-(-2 + 4 * q / (nrank - 1)) ^ 2 / 2))).ToArray()
            targetw = targetw.Select(Function(v) v / targetw.Sum()).ToArray()
        End If
        rankw = Enumerable.Repeat(1.0 / nrank, nrank).ToArray()
        ' Model 0 treats category 1 as correct. Other models look up the correct answer's position
        ' among the category names.
        correctcat = Enumerable.Range(0, nitem).Select(Function(j) If(model = 0, 1, Array.IndexOf(catname(j), correctans(j)))).ToArray()

        ShowPhase(strestimating)
        ' Needs nrank, equating and the total scores in place, since it cuts examinees into rank
        ' groups by score.
        StartProfiles()
        If analysis_tab = 0 Then
            GtmEstimate(monoinc.Checked, prior.Checked)
        Else
            SomEstimate(monoinc.Checked, prior.Checked)
        End If

        Dim ranks() As String = Enumerable.Range(1, nrank).Select(Function(q) "Rank " & q).ToArray()
        ' For each rank, the sum over items of the expected item score.
        Dim trp() As Double = Enumerable.Range(0, nrank).Select(Function(q) Enumerable.Range(0, nitem).Sum(Function(j) ExpScore(j, q))).ToArray()
        ' If this rank total falls anywhere from one rank to the next, the run ends before any
        ' output. Example: 3.1, 4.0, 3.8 stops at the third rank.
        For q = 1 To nrank - 1
            If trp(q) < trp(q - 1) Then
                ShowPhase("")
                MsgBox(woaccmt(0))
                Exit Sub
            End If
        Next
        ' 1 only when every item's expected score is nondecreasing across ranks, not just the test
        ' total.
        SOAC = If(Enumerable.Range(0, nitem).All(Function(j) Enumerable.Range(1, nrank - 1).All(Function(q) ExpScore(j, q) >= ExpScore(j, q - 1))), 1, 0)
        ' Each examinee's rank is the one with the largest membership. OrderByDescending is stable
        ' and First takes the head, so ties go to the lowest rank.
        Dim estrank() As Integer = Enumerable.Range(0, nexam).Select(Function(i) Enumerable.Range(0, nrank).OrderByDescending(Function(q) memb(i, q)).First()).ToArray()
        ' lrd counts examinees per estimated rank, while rmd sums memberships, giving fractional
        ' counts.
        Dim lrd() As Double = Enumerable.Range(0, nrank).Select(Function(q) CDbl(estrank.Count(Function(r) r = q))).ToArray()
        Dim rmd() As Double = Enumerable.Range(0, nrank).Select(Function(q) Enumerable.Range(0, nexam).Sum(Function(i) memb(i, q))).ToArray()
        ' Builds one table row: the label followed by the values boxed as Object.
        Dim rankrow = Function(label As Object, v As IEnumerable(Of Double)) New Object() {label}.Concat(v.Cast(Of Object)).ToArray()
        ' Category k's rates across all ranks for item j.
        Dim profile = Function(j As Integer, k As Integer) Enumerable.Range(0, nrank).Select(Function(q) prof(j)(k, q))

        ' Output is collected from here and written by WriteOutput at the end, so every Add call
        ' must come between the two.
        BeginOutput()
        ' Positions used below: 0 test, 1 items, 2 item graphs, 3 categories, 4 category graphs, 5
        ' examinees, 6 summary.
        Dim names() As String = sheetnamelist
        'Test
        AddSimpleStats(names(0))
        ' Three rank distributions, then the same three as shares: the rank total divided by
        ' nitem, and the two counts divided by nexam.
        AddTable(names(0), strlrank, New Object() {""}.Concat(ranks), {rankrow(Tdistlabelpre(0), trp), rankrow(Tdistlabelpre(1), lrd), rankrow(Tdistlabelpre(2), rmd),
                 rankrow(Tdistlabelpre(3), trp.Select(Function(v) v / nitem)), rankrow(Tdistlabelpre(4), lrd.Select(Function(v) v / nexam)), rankrow(Tdistlabelpre(5), rmd.Select(Function(v) v / nexam))})
        Dim fitrows()() As Double = Nothing
        If FitOutput = 1 Then
            ' The predicted probability of category k for examinee i is the membership-weighted
            ' mean of the profiles. Each item is counted as nrank*(ncat-1) parameters. Entry nitem
            ' of the result holds the test row, and entries 0 to nitem-1 hold the item rows.
            fitrows = FitIndices(Function(i, j, k) Enumerable.Range(0, nrank).Sum(Function(q) memb(i, q) * prof(j)(k, q)), Function(j) nrank * (ncat(j) - 1))
            AddTable(names(0), strtestfit, New Object() {""}.Concat(Ifitlabel), {rankrow("Test", fitrows(nitem))})
        End If
        ' The first row needs no test because reaching this point means the rank totals never
        ' fell. SOAC picks the second row's text.
        AddTable(names(0), strwoac, {"", strest}, {New Object() {strwoac, woaccmt(1)}, New Object() {strsoac, soaccmt(SOAC)}})

        'Item
        Dim first As Integer = AddTable(names(1), strirp, ItemHeader(ranks), itemorder.Select(Function(j) rankrow(itemname(j), Enumerable.Range(0, nrank).Select(Function(q) ExpScore(j, q)))))
        ' first is the table's first data row. The profile values start at column 2, after the
        ' item label, in itemorder.
        If coloring = 1 AndAlso polytomous = 0 Then PaintRows(names(1), first, 2, itemorder.Select(Function(j) profile(j, 1)))
        AddItemStats(names(1))
        ' The indices are computed from category 1's rates, which for dichotomous items are the
        ' correct-answer rates.
        If polytomous = 0 Then AddTable(names(1), strindex, ItemHeader(Iindexlabel), itemorder.Select(Function(j) IrpIndex(itemname(j), profile(j, 1).ToArray())))
        If FitOutput = 1 Then AddTable(names(1), stritemfit, ItemHeader(Ifitlabel), itemorder.Select(Function(j) rankrow(itemname(j), fitrows(j))))
        If ORPOutput = 1 Then
            ' For each rank, the share of that rank's membership mass that falls on examinees who
            ' answered item j. Missing answers are coded below 0.
            AddTable(names(1), strorp, ItemHeader(ranks), itemorder.Select(Function(j) rankrow(itemname(j), Enumerable.Range(0, nrank).Select(Function(q) _
                Enumerable.Range(0, nexam).Where(Function(i) resp(i, j) >= 0).Sum(Function(i) memb(i, q)) / rmd(q)))))
        End If
        If IRPgraph = 1 Then
            For Each j In itemorder
                ' One small table per item, then a chart over its single data row and nrank + 1
                ' columns (label plus ranks).
                AddTable(names(2), itemname(j), New Object() {""}.Concat(ranks), {rankrow(If(polytomous = 0, strprob, strscore), Enumerable.Range(0, nrank).Select(Function(q) ExpScore(j, q)))})
                AddChart(names(2), 1, nrank + 1, itemname(j), strlrank, If(polytomous = 0, strprob, strscore))
            Next
        End If

        'Category
        If polytomous = 1 Then
            ' Yields category rows from kfrom onward. The item name appears only on the first row
            ' and the rest stay blank, and value receives (category, rank).
            Dim catrows = Function(j As Integer, kfrom As Integer, value As Func(Of Integer, Integer, Double)) Enumerable.Range(kfrom, ncat(j) - kfrom).Select(Function(k) New Object() {If(k = kfrom, itemname(j), Nothing), catname(j)(k)}.Concat(Enumerable.Range(0, nrank).Select(Function(q) CObj(value(k, q)))).ToArray())
            Dim header = New Object() {stritem, strcat}.Concat(ranks)
            first = AddTable(names(3), stricrp, header, itemorder.SelectMany(Function(j) catrows(j, 0, Function(k, q) prof(j)(k, q))))
            If coloring = 1 Then PaintRows(names(3), first, 3, itemorder.SelectMany(Function(j) Enumerable.Range(0, ncat(j)).Select(Function(k) profile(j, k))))
            ' Graded boundary rows start at category 1 and sum prof over categories m >= k.
            ' Example: rates 0.2, 0.5, 0.3 give 0.8 and 0.3.
            If model = 2 Then AddTable(names(3), strbcrp, header, itemorder.SelectMany(Function(j) catrows(j, 1, Function(k, q) Enumerable.Range(k, ncat(j) - k).Sum(Function(m) prof(j)(m, q)))))
            If IRPgraph = 1 Then
                For Each j In itemorder
                    AddTable(names(4), itemname(j), New Object() {strcat}.Concat(ranks), Enumerable.Range(0, ncat(j)).Select(Function(k) rankrow(catname(j)(k), profile(j, k))))
                    AddChart(names(4), ncat(j), nrank + 1, itemname(j), strlrank, strprob)
                Next
            End If
        End If

        'Examinee
        AddExaminees(names(5), ranks.Concat({strlrank}).ToArray(), Function(i) Enumerable.Range(0, nrank).Select(Function(q) CObj(memb(i, q))).Concat({CObj(estrank(i) + 1)}).ToArray())

        'Summary
        Dim settings As New List(Of Object()) From {New Object() {stranalysismodel, modelcombo.Text}, New Object() {strnrank, nrank}, New Object() {strprior, prior.Checked},
            New Object() {strmonoinc, monoinc.Checked}, New Object() {strequating, If(equating = 1, fix.Text, "")}, New Object() {strtarget, target.Text}}
        ' The SOM run also records its learning-rate and neighbourhood settings.
        If analysis_tab = 1 Then
            settings.AddRange({New Object() {stralpha1, somalpha(0)}, New Object() {stralphat, somalpha(1)}, New Object() {strsigma1, somsigma(0)}, New Object() {strsigmat, somsigma(1)}})
        End If
        ' Flattens the label/value pairs into the two-column array that AddSummary takes.
        Dim s(settings.Count - 1, 1) As Object
        For k = 0 To settings.Count - 1
            s(k, 0) = settings(k)(0)
            s(k, 1) = settings(k)(1)
        Next
        AddSummary(names(6), s)
        WriteOutput(prefix)
    End Sub

    ''' <summary>Colours the profile cells of a table, one row per profile, from the given column.</summary>
    Private Sub PaintRows(ByVal sheet As String, ByVal first As Integer, ByVal col As Integer, ByVal rows As IEnumerable(Of IEnumerable(Of Double)))
        ' Rows advance with each profile and columns with each value, so rows must come in the
        ' same order as the table's rows starting at first.
        Dim r As Integer = first
        For Each row In rows
            Dim c As Integer = col
            For Each v In row
                PaintValue(sheet, r, c, v, False)
                c += 1
            Next
            r += 1
        Next
    End Sub

    ''' <summary>Alpha, A: the rank of the largest rise to the next and that rise; Beta, B: the rank nearest 0.5 and its value; Gamma, C: the share of falls and their sum.</summary>
    Private Function IrpIndex(ByVal name As String, ByVal p() As Double) As Object()
        ' Largest step up between neighbouring ranks; ties go to the lower rank. Example: p = 0.1,
        ' 0.4, 0.5, 0.45 gives steps 0.3, 0.1, -0.05, so rank 1 and 0.3.
        Dim rise = Enumerable.Range(0, nrank - 1).OrderByDescending(Function(q) p(q + 1) - p(q)).First()
        ' Same example: the rank with the rate nearest 0.5 is the third, value 0.5.
        Dim beta = Enumerable.Range(0, nrank).OrderBy(Function(q) Math.Abs(p(q) - 0.5)).First()
        ' Same example: one fall out of three steps, giving 1/3 and a sum of -0.05.
        Dim falls = Enumerable.Range(0, nrank - 1).Where(Function(q) p(q + 1) < p(q)).ToArray()
        Return {name, rise + 1, p(rise + 1) - p(rise), beta + 1, p(beta), falls.Length / (nrank - 1), falls.Sum(Function(q) p(q + 1) - p(q))}
    End Function

    ''' <summary>The item's expected score at a rank: P(correct) for dichotomous and nominal items, the mean value for graded ones.</summary>
    Private Function ExpScore(ByVal j As Integer, ByVal q As Integer) As Double
        ' Graded items weight category values by their rates. Example: values 0, 1, 2 with rates
        ' 0.2, 0.5, 0.3 give 1.1.
        If model = 2 Then Return Enumerable.Range(0, ncat(j)).Sum(Function(k) catvalue(j)(k) * prof(j)(k, q))
        ' With no known correct category, the expected score is 0 at every rank.
        If correctcat(j) < 0 Then Return 0
        Return prof(j)(correctcat(j), q)
    End Function

    ''' <summary>Examinees sorted by total score and cut into equal rank groups; the profiles are the groups' rates. Fixed elements from the fixing window.</summary>
    Private Sub StartProfiles()
        Dim sorted = Enumerable.Range(0, nexam).OrderBy(Function(i) tscore(i)).ToArray()
        Dim grp(nexam - 1) As Integer
        For r = 0 To nexam - 1
            ' Integer division cuts the sorted order into nearly equal groups. Example: nexam 10
            ' and nrank 3 put sorted positions 0-3 in group 0, 4-6 in group 1 and 7-9 in group 2.
            grp(sorted(r)) = r * nrank \ nexam
        Next
        ReDim prof(nitem - 1), fixprof(nitem - 1)
        For j = 0 To nitem - 1
            prof(j) = New Double(ncat(j) - 1, nrank - 1) {}
            fixprof(j) = New Double(ncat(j) - 1, nrank - 1) {}
            For q = 0 To nrank - 1
                Dim obs = Enumerable.Range(0, nexam).Where(Function(i) grp(i) = q AndAlso resp(i, j) >= 0).ToArray()
                For k = 0 To ncat(j) - 1
                    ' Rates use only answered responses. A group with no answers to this item
                    ' starts uniform.
                    prof(j)(k, q) = If(obs.Length = 0, 1 / ncat(j), obs.Count(Function(i) resp(i, j) = k) / obs.Length)
                    fixprof(j)(k, q) = Double.NaN
                Next
            Next
        Next
        ' Without equating, every fixprof entry stays NaN and ApplyFixed leaves prof alone.
        If equating = 0 Then Exit Sub
        ' Grid column polytomous + 1 + q holds rank q, and a white background marks a fixed value.
        ' For dichotomous items the value is the correct-category rate, and category 0 gets the
        ' complement. Rows with an unknown category name (k = -1) are skipped.
        ForEachFixRow(Sub(j, c, r)
                          Dim k As Integer = If(polytomous = 0, 1, c)
                          For q = 0 To nrank - 1
                              With FixIRPForm.FixIRPGridView.Item(polytomous + 1 + q, r)
                                  If k >= 0 AndAlso .Style.BackColor = Color.White Then
                                      fixprof(j)(k, q) = CDbl(.Value)
                                      If polytomous = 0 Then fixprof(j)(0, q) = 1 - fixprof(j)(1, q)
                                  End If
                              End With
                          Next
                      End Sub)
        For j = 0 To nitem - 1
            ApplyFixed(j)
        Next
    End Sub

    ''' <summary>
    ''' Calls visit(item, category, grid row) for each row of the fixing window: one row per item,
    ''' or one per category (found by name, -1 when unknown) for polytomous models.
    ''' </summary>
    Private Sub ForEachFixRow(ByVal visit As Action(Of Integer, Integer, Integer))
        With FixIRPForm.FixIRPGridView
            ' Row 0 is the header. Grid rows must follow the item order 0 to nitem-1, and
            ' polytomous items continue over rows whose item cell is blank.
            Dim r As Integer = 1
            For j = 0 To nitem - 1
                Do
                    visit(j, If(polytomous = 0, -1, Array.IndexOf(catname(j), CStr(.Item(1, r).Value))), r)
                    r += 1
                Loop While polytomous = 1 AndAlso r < .RowCount AndAlso CStr(.Item(0, r).Value) = ""
            Next
        End With
    End Sub

    ''' <summary>Fixed elements keep their values; the free categories of the rank share the rest.</summary>
    Private Sub ApplyFixed(ByVal j As Integer)
        For q = 0 To nrank - 1
            Dim sumfix As Double = 0, sumfree As Double = 0, nfix As Integer = 0
            For k = 0 To ncat(j) - 1
                If Double.IsNaN(fixprof(j)(k, q)) Then
                    sumfree += prof(j)(k, q)
                Else
                    sumfix += fixprof(j)(k, q)
                    nfix += 1
                End If
            Next
            ' A rank with nothing fixed keeps its rates unchanged.
            If nfix = 0 Then Continue For
            For k = 0 To ncat(j) - 1
                If Not Double.IsNaN(fixprof(j)(k, q)) Then
                    prof(j)(k, q) = fixprof(j)(k, q)
                ElseIf sumfree > 0 Then
                    ' Free rates are scaled to share what the fixed ones leave. Example: fixed 0.3
                    ' with free 0.4 and 0.4 gives a factor of 0.7/0.8, so 0.35 each. Free rates
                    ' that sum to zero stay zero.
                    prof(j)(k, q) *= (1 - sumfix) / sumfree
                End If
            Next
        Next
    End Sub

    ''' <summary>Nondecreasing profiles over the ranks: dichotomous P(correct), the nominal correct category (the others rescaled to the rest), graded boundaries P(X >= k).</summary>
    Private Sub MakeMonotone(ByVal j As Integer, ByVal w() As Double)
        Dim row = Function(k As Integer) Enumerable.Range(0, nrank).Select(Function(q) prof(j)(k, q)).ToArray()
        Select Case model
            Case 0, 1
                Dim c As Integer = correctcat(j)
                If c < 0 Then Exit Sub
                Dim old = row(c)
                ' Monotone is given the rank weights w alongside the correct-category rates.
                Dim p = Monotone(old, w)
                For q = 0 To nrank - 1
                    For k = 0 To ncat(j) - 1
                        If k = c Then
                            prof(j)(k, q) = p(q)
                        ElseIf old(q) < 1 Then
                            prof(j)(k, q) *= (1 - p(q)) / (1 - old(q))
                        Else
                            ' If the old correct rate was 1, the others were all zero, so the
                            ' remainder is split evenly. Example: 3 categories and p = 0.9 give
                            ' 0.05 each.
                            prof(j)(k, q) = (1 - p(q)) / (ncat(j) - 1)
                        End If
                    Next
                Next
            Case 2
                ' bound(k)(q) is the sum of rates for categories k and up. bound(ncat) is all
                ' zeros so the cumulative sum can start from it.
                Dim bound(ncat(j))() As Double
                bound(ncat(j)) = New Double(nrank - 1) {}
                For k = ncat(j) - 1 To 1 Step -1
                    bound(k) = Enumerable.Range(0, nrank).Select(Function(q) bound(k + 1)(q) + prof(j)(k, q)).ToArray()
                Next
                For k = 1 To ncat(j) - 1
                    bound(k) = Monotone(bound(k), w)
                    ' Clipping each boundary under the previous one keeps P(X >= k) <= P(X >=
                    ' k-1), so the category rates rebuilt below are not negative.
                    If k > 1 Then bound(k) = Enumerable.Range(0, nrank).Select(Function(q) Math.Min(bound(k)(q), bound(k - 1)(q))).ToArray()
                Next
                For q = 0 To nrank - 1
                    ' Rates are rebuilt as differences of boundaries. Example: bounds 0.8 and 0.3
                    ' give 0.2, 0.5, 0.3.
                    prof(j)(0, q) = 1 - bound(1)(q)
                    For k = 1 To ncat(j) - 1
                        prof(j)(k, q) = bound(k)(q) - If(k + 1 < ncat(j), bound(k + 1)(q), 0)
                    Next
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Log-likelihood of examinee i's answers at rank q. Missing answers are skipped, and rates are
    ''' floored at 1e-10 so a zero rate cannot give log(0).
    ''' </summary>
    Private Function LogLike(ByVal i As Integer, ByVal q As Integer) As Double
        Dim ll As Double = 0
        For j = 0 To nitem - 1
            If resp(i, j) >= 0 Then ll += Math.Log(Math.Max(prof(j)(resp(i, j), q), 0.0000000001))
        Next
        Return ll
    End Function

    ''' <summary>Memberships proportional to the rank weight times the likelihood; returns the log-likelihood.</summary>
    Private Function EStep() As Double
        ReDim memb(nexam - 1, nrank - 1)
        Dim ll As Double = 0
        For i = 0 To nexam - 1
            ' Works in logs: subtracting the maximum before exponentiating keeps the largest term
            ' at exp(0) = 1. Example: -800 and -801 would both underflow directly, but after the
            ' shift they become 1 and e^-1.
            Dim lw() As Double = Enumerable.Range(0, nrank).Select(Function(q) Math.Log(rankw(q)) + LogLike(i, q)).ToArray()
            Dim mx As Double = lw.Max()
            Dim s As Double = lw.Sum(Function(v) Math.Exp(v - mx))
            For q = 0 To nrank - 1
                memb(i, q) = Math.Exp(lw(q) - mx) / s
            Next
            ' mx + log(s) is the log of the examinee's summed weighted likelihood, so the return
            ' value is the total log-likelihood.
            ll += mx + Math.Log(s)
        Next
        Return ll
    End Function

    ''' <summary>Rank weights after a cycle: scaled toward the target distribution, or estimated as the mean membership.</summary>
    Private Sub UpdateWeights(ByVal prior As Boolean)
        Dim rmd() As Double = Enumerable.Range(0, nrank).Select(Function(q) Enumerable.Range(0, nexam).Sum(Function(i) memb(i, q)) / nexam).ToArray()
        If targetw IsNot Nothing Then
            ' Each weight is multiplied by how far the target exceeds the current mean membership,
            ' then all are renormalised. Example: target 0.5 and mean 0.25 double that weight
            ' before normalising.
            rankw = Enumerable.Range(0, nrank).Select(Function(q) rankw(q) * targetw(q) / Math.Max(rmd(q), 0.000000000001)).ToArray()
            rankw = rankw.Select(Function(v) v / rankw.Sum()).ToArray()
        ElseIf prior Then
            ' The estimated weights are the mean memberships, floored so that Math.Log(rankw)
            ' stays finite. With neither option, the weights stay uniform.
            rankw = rmd.Select(Function(v) Math.Max(v, 0.000000000001)).ToArray()
        End If
    End Sub

    ''' <summary>EM with memberships smoothed over the ranks by a Gaussian filter, until the log-likelihood changes by less than itcrit relatively.</summary>
    Private Sub GtmEstimate(ByVal mono As Boolean, ByVal prior As Boolean)
        Dim filter(nrank - 1, nrank - 1) As Double
        For q = 0 To nrank - 1
            Dim s As Double = 0
            For r = 0 To nrank - 1
                ' Gaussian kernel one rank wide, each row normalised to sum to one. Example: nrank
                ' 3, row 0: 1, e^-0.5, e^-2 become about 0.574, 0.348, 0.078.
                filter(q, r) = Math.Exp(-(q - r) ^ 2 / 2)
                s += filter(q, r)
            Next
            For r = 0 To nrank - 1
                filter(q, r) /= s
            Next
        Next
        Dim llold As Double = 0
        Dim smooth(nexam - 1, nrank - 1) As Double
        For itr = 1 To 1000
            ShowPhase(strestimating, itr)
            ' Memberships come from the current profiles. The smoothed copy spreads each
            ' examinee's weight to neighbouring ranks, which ties the rank profiles together.
            Dim ll As Double = EStep()
            For i = 0 To nexam - 1
                For q = 0 To nrank - 1
                    smooth(i, q) = 0
                    For r = 0 To nrank - 1
                        smooth(i, q) += filter(q, r) * memb(i, r)
                    Next
                Next
            Next
            For j = 0 To nitem - 1
                Dim w(nrank - 1) As Double
                For q = 0 To nrank - 1
                    Dim num(ncat(j) - 1) As Double
                    For i = 0 To nexam - 1
                        If resp(i, j) < 0 Then Continue For
                        ' Each answered category collects the smoothed weight of its examinees,
                        ' and w(q) collects the total, so the new rate is a weighted proportion.
                        num(resp(i, j)) += smooth(i, q)
                        w(q) += smooth(i, q)
                    Next
                    ' A rank with no weight keeps its previous profile.
                    If w(q) > 0 Then
                        For k = 0 To ncat(j) - 1
                            prof(j)(k, q) = num(k) / w(q)
                        Next
                    End If
                Next
                ' Monotone smoothing uses the ranks' weights. The fixed values are put back
                ' afterwards so they hold after smoothing.
                If mono Then MakeMonotone(j, w)
                ApplyFixed(j)
            Next
            UpdateWeights(prior)
            ' Relative change test. llold is 0 before the first pass, so the test starts from the
            ' second iteration; the loop stops after 1000 passes at most.
            If itr > 1 AndAlso Math.Abs(ll - llold) < itcrit * Math.Abs(llold) Then Exit For
            llold = ll
        Next
        ' Recomputes memberships so the output matches the final profiles and weights.
        EStep()
    End Sub

    ''' <summary>
    ''' Self-organizing map learning: somepoch epochs over the examinees in a fixed-seed random
    ''' order; every rank's profile moves toward the answer by alpha_t times the neighbourhood of
    ''' the winner rank, alpha_t and sigma_t falling linearly. The ranks stand evenly on [0, 1], so
    ''' sigma_t is a share of the rank scale.
    ''' </summary>
    Private Sub SomEstimate(ByVal mono As Boolean, ByVal prior As Boolean)
        ' The fixed seed makes the shuffled order, and so the result, repeat across runs.
        Dim rnd As New Random(1)
        Dim order() As Integer = Enumerable.Range(0, nexam).ToArray()
        Dim ones() As Double = Enumerable.Repeat(1.0, nrank).ToArray()
        For t = 1 To somepoch
            ShowPhase(strestimating, t)
            ' Linear interpolation from the first value at t = 1 to the last at t = somepoch.
            ' Example with the defaults at t = 51: alpha is about 0.5 and sigma about 0.556.
            Dim alpha As Double = somalpha(0) + (somalpha(1) - somalpha(0)) * (t - 1) / (somepoch - 1)
            Dim sigma As Double = somsigma(0) + (somsigma(1) - somsigma(0)) * (t - 1) / (somepoch - 1)
            ' Fisher-Yates shuffle of the order kept from the previous epoch.
            For n = nexam - 1 To 1 Step -1
                Dim m As Integer = rnd.Next(n + 1)
                Dim x As Integer = order(n) : order(n) = order(m) : order(m) = x
            Next
            For Each i In order
                ' Winner is the rank with the highest log weight plus log-likelihood; ties go to
                ' the lowest rank.
                Dim winner As Integer = Enumerable.Range(0, nrank).OrderByDescending(Function(q) Math.Log(rankw(q)) + LogLike(i, q)).First()
                For q = 0 To nrank - 1
                    ' Distance is measured on the [0, 1] rank scale. Example: nrank 5, winner 2, q
                    ' 4, sigma 0.12 gives exp(-0.25/0.0288), about 1.7e-4, times alpha.
                    Dim h As Double = alpha * Math.Exp(-((q - winner) / (nrank - 1)) ^ 2 / (2 * sigma ^ 2))
                    For j = 0 To nitem - 1
                        If resp(i, j) < 0 Then Continue For
                        For k = 0 To ncat(j) - 1
                            ' Moves each rate toward 1 for the given answer and 0 otherwise. When
                            ' h is at most 1, as with the default alphas, each rank column still
                            ' sums to one.
                            prof(j)(k, q) += h * (If(resp(i, j) = k, 1, 0) - prof(j)(k, q))
                        Next
                    Next
                Next
                ' With equating, the fixed values are restored after every examinee so updates
                ' never drift them.
                If equating = 1 Then
                    For j = 0 To nitem - 1
                        ApplyFixed(j)
                    Next
                End If
            Next
            For j = 0 To nitem - 1
                ' Monotone gets equal weights for every rank here.
                If mono Then MakeMonotone(j, ones)
                ApplyFixed(j)
            Next
            ' Memberships and weights are refreshed each epoch so the next epoch's winners use the
            ' updated rankw.
            EStep()
            UpdateWeights(prior)
        Next
        ' Final memberships for the output, computed from the last profiles.
        EStep()
    End Sub

End Class
