Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

    '○統計量（欠測値は NaN、ペアごとに除く）

    Private Shared Function MeanOf(ByVal x() As Double) As Double
        ' Missing values are coded as NaN and left out, so an array with no observed value gives
        ' NaN rather than an exception from Average.
        Dim v = x.Where(Function(a) Not Double.IsNaN(a)).ToArray()
        Return If(v.Length = 0, Double.NaN, v.Average())
    End Function

    ''' <summary>Unbiased variance over the observed values.</summary>
    Private Shared Function VarianceOf(ByVal x() As Double) As Double
        Dim v = x.Where(Function(a) Not Double.IsNaN(a)).ToArray()
        ' The n - 1 denominator needs at least two observed values, so one or none gives NaN.
        If v.Length < 2 Then Return Double.NaN
        Dim m As Double = v.Average()
        Return v.Sum(Function(a) (a - m) ^ 2) / (v.Length - 1)
    End Function

    ''' <summary>Unbiased covariance over the pairs where both are observed.</summary>
    Private Shared Function Covariance(ByVal x() As Double, ByVal y() As Double) As Double
        ' Keeps only the indices where both x and y are observed, so both means and the sum use
        ' the same cases.
        Dim idx = Enumerable.Range(0, x.Length).Where(Function(i) Not Double.IsNaN(x(i)) AndAlso Not Double.IsNaN(y(i))).ToArray()
        If idx.Length < 2 Then Return Double.NaN
        Dim mx As Double = idx.Average(Function(i) x(i))
        Dim my As Double = idx.Average(Function(i) y(i))
        Return idx.Sum(Function(i) (x(i) - mx) * (y(i) - my)) / (idx.Length - 1)
    End Function

    Private Shared Function Pearson(ByVal x() As Double, ByVal y() As Double) As Double
        ' Filters the pairs first so that both variances and the covariance come from the same
        ' cases. VarianceOf and Covariance then find no NaN left to drop.
        Dim idx = Enumerable.Range(0, x.Length).Where(Function(i) Not Double.IsNaN(x(i)) AndAlso Not Double.IsNaN(y(i))).ToArray()
        Dim xs = idx.Select(Function(i) x(i)).ToArray()
        Dim ys = idx.Select(Function(i) y(i)).ToArray()
        Dim d As Double = Math.Sqrt(VarianceOf(xs) * VarianceOf(ys))
        ' A constant variable gives d = 0, and the result is NaN rather than a division by zero.
        ' With fewer than two pairs d is NaN and so is the result.
        If d = 0 Then Return Double.NaN
        Return Covariance(xs, ys) / d
    End Function

    '○正規分布

    Private Shared Function NormPdf(ByVal x As Double) As Double
        If Double.IsInfinity(x) Then Return 0
        Return Math.Exp(-x * x / 2) / Math.Sqrt(2 * Math.PI)
    End Function

    ''' <summary>Standard normal distribution function, by the complementary error function (error below 1.2e-7).</summary>
    Private Shared Function NormCdf(ByVal x As Double) As Double
        If Double.IsPositiveInfinity(x) Then Return 1
        If Double.IsNegativeInfinity(x) Then Return 0
        ' Uses the symmetry Phi(-x) = 1 - Phi(x), so erfc is only evaluated at the nonnegative z =
        ' |x| / sqrt 2.
        Dim z As Double = Math.Abs(x) / Math.Sqrt(2)
        Dim t As Double = 1 / (1 + 0.5 * z)
        Dim erfc As Double = t * Math.Exp(-z * z - 1.26551223 + t * (1.00002368 + t * (0.37409196 + t * (0.09678418 + t * (-0.18628806 + t * (0.27886807 + t * (-1.13520398 + t * (1.48851587 + t * (-0.82215223 + t * 0.17087277)))))))))
        ' At x = 0, z = 0 and t = 1, and the coefficients nearly cancel the constant in the
        ' exponent, so erfc is about 1 and the result is about 0.5.
        Return If(x >= 0, 1 - erfc / 2, erfc / 2)
    End Function

    ''' <summary>Inverse of the standard normal distribution function, by bisection on NormCdf.</summary>
    Private Shared Function NormInv(ByVal p As Double) As Double
        If p <= 0 Then Return Double.NegativeInfinity
        If p >= 1 Then Return Double.PositiveInfinity
        ' Sixty halvings of the width 18 leave an interval far narrower than double precision can
        ' tell apart near the root. Results beyond plus or minus 9 are clamped to that range.
        Dim lo As Double = -9, hi As Double = 9
        For k = 1 To 60
            Dim m As Double = (lo + hi) / 2
            If NormCdf(m) < p Then lo = m Else hi = m
        Next
        Return (lo + hi) / 2
    End Function

    ''' <summary>
    ''' Bivariate standard normal distribution function P(X &lt; h, Y &lt; k) with correlation r:
    ''' Phi(h)Phi(k) plus the integral over t from 0 to asin(r) of
    ''' exp(-(h^2 - 2hk sin t + k^2) / (2 cos^2 t)) / (2 pi), by Simpson's rule.
    ''' </summary>
    Private Shared Function Bvn(ByVal h As Double, ByVal k As Double, ByVal r As Double) As Double
        ' The infinite thresholds from Thresholds reach this point, so the rectangle corners in
        ' Polychoric need these limits instead of the integral.
        If Double.IsNegativeInfinity(h) OrElse Double.IsNegativeInfinity(k) Then Return 0
        If Double.IsPositiveInfinity(h) Then Return NormCdf(k)
        If Double.IsPositiveInfinity(k) Then Return NormCdf(h)
        ' For negative r the angle a is negative, so the step a / n is negative and the integral
        ' carries the right sign.
        Dim a As Double = Math.Asin(r)
        Dim n As Integer = 100
        Dim s As Double = 0
        For m = 0 To n
            Dim t As Double = a * m / n
            Dim c As Double = Math.Cos(t)
            ' As cos t nears zero, at r close to plus or minus 1, the exponent goes to minus
            ' infinity. The integrand is set to 0 there instead of dividing by zero.
            Dim f As Double = If(c < 0.000000000001, 0, Math.Exp(-(h * h - 2 * h * k * Math.Sin(t) + k * k) / (2 * c * c)))
            ' Simpson weights over the n = 100 even intervals are 1, 4, 2, 4, ..., 2, 4, 1.
            s += f * If(m = 0 OrElse m = n, 1, If(m Mod 2 = 1, 4, 2))
        Next
        ' The step is a / n, and Simpson's rule multiplies the weighted sum by step / 3.
        Return NormCdf(h) * NormCdf(k) + s * a / n / 3 / (2 * Math.PI)
    End Function

    ''' <summary>Thresholds from the margins of a contingency table: -inf, then Phi^-1 of each cumulative proportion, then +inf.</summary>
    Private Shared Function Thresholds(ByVal counts() As Double) As Double()
        Dim total As Double = counts.Sum()
        Dim tau(counts.Length) As Double
        tau(0) = Double.NegativeInfinity
        Dim cum As Double = 0
        For k = 1 To counts.Length
            cum += counts(k - 1)
            ' The array has counts.Length + 1 entries. For counts {1, 2, 1}, total 4 gives tau =
            ' {-inf, Phi^-1(0.25) = -0.674, Phi^-1(0.75) = 0.674, +inf}.
            tau(k) = If(k = counts.Length, Double.PositiveInfinity, NormInv(cum / total))
        Next
        Return tau
    End Function

    ''' <summary>
    ''' Polychoric (tetrachoric for two by two) correlation of a contingency table by maximum
    ''' likelihood, the thresholds taken from the margins; golden-section search over r.
    ''' </summary>
    Private Shared Function Polychoric(ByVal table(,) As Double) As Double
        Dim nr As Integer = table.GetLength(0), nc As Integer = table.GetLength(1)
        ' Row sums give the thresholds of the row variable, and column sums give those of the
        ' column variable.
        Dim a = Thresholds(Enumerable.Range(0, nr).Select(Function(i) Enumerable.Range(0, nc).Sum(Function(j) table(i, j))).ToArray())
        Dim b = Thresholds(Enumerable.Range(0, nc).Select(Function(j) Enumerable.Range(0, nr).Sum(Function(i) table(i, j))).ToArray())
        ' Fewer than three thresholds means one row or one column, so there is nothing to
        ' correlate.
        If a.Length < 3 OrElse b.Length < 3 Then Return Double.NaN
        Dim loglike = Function(r As Double) As Double
                          Dim ll As Double = 0
                          For i = 0 To nr - 1
                              For j = 0 To nc - 1
                                  If table(i, j) > 0 Then
                                      ' The probability of a cell is the bivariate mass of its
                                      ' rectangle of thresholds, by inclusion and exclusion over
                                      ' its four corners.
                                      Dim p As Double = Bvn(a(i + 1), b(j + 1), r) - Bvn(a(i), b(j + 1), r) - Bvn(a(i + 1), b(j), r) + Bvn(a(i), b(j), r)
                                      ' Empty cells add nothing to the log likelihood and are
                                      ' skipped. The floor keeps Log finite when a cell
                                      ' probability underflows.
                                      ll += table(i, j) * Math.Log(Math.Max(p, 1.0E-300))
                                  End If
                              Next
                          Next
                          Return ll
                      End Function
        ' Golden-section search for the maximum of loglike, assumed unimodal on (-0.9999, 0.9999).
        ' Each step shrinks the interval by g, about 0.618, so reaching a width of 1e-6 takes
        ' about 31 evaluations.
        Dim g As Double = (Math.Sqrt(5) - 1) / 2
        Dim lo As Double = -0.9999, hi As Double = 0.9999
        Dim x1 As Double = hi - g * (hi - lo), x2 As Double = lo + g * (hi - lo)
        Dim f1 As Double = loglike(x1), f2 As Double = loglike(x2)
        Do While hi - lo > 0.000001
            If f1 < f2 Then
                lo = x1 : x1 = x2 : f1 = f2 : x2 = lo + g * (hi - lo) : f2 = loglike(x2)
            Else
                hi = x2 : x2 = x1 : f2 = f1 : x1 = hi - g * (hi - lo) : f1 = loglike(x1)
            End If
        Loop
        Return (lo + hi) / 2
    End Function

    ''' <summary>
    ''' Polyserial correlation of a continuous x and an ordered y coded 0..K-1 (biserial for two
    ''' categories): r(x, y) sd(y) / sum of phi(tau_k) over the K-1 thresholds of y.
    ''' </summary>
    Private Shared Function Polyserial(ByVal x() As Double, ByVal y() As Double) As Double
        Dim idx = Enumerable.Range(0, x.Length).Where(Function(i) Not Double.IsNaN(x(i)) AndAlso Not Double.IsNaN(y(i))).ToArray()
        Dim ys = idx.Select(Function(i) y(i)).ToArray()
        If ys.Length = 0 Then Return Double.NaN
        Dim k As Integer = CInt(ys.Max()) + 1
        Dim tau = Thresholds(Enumerable.Range(0, k).Select(Function(c) CDbl(ys.Count(Function(v) v = c))).ToArray())
        Dim s As Double = tau.Sum(Function(t) NormPdf(t))
        If s = 0 Then Return Double.NaN
        Return Pearson(idx.Select(Function(i) x(i)).ToArray(), ys) * Math.Sqrt(VarianceOf(ys) * (ys.Length - 1) / ys.Length) / s
    End Function

    '○適合度（ベンチマークモデル：総得点群ごとのカテゴリ比率，ヌルモデル：項目ごとのカテゴリ比率）

    ''' <summary>
    ''' Item fit rows (Ifitlabel order) and, last, the test fit row. predict(i, j, k) is the model's
    ''' probability of category k of item j for examinee i; nparam(j) the model's parameters of item j.
    ''' </summary>
    Private Function FitIndices(ByVal predict As Func(Of Integer, Integer, Integer, Double), ByVal nparam As Func(Of Integer, Double)) As Double()()
        ' Examinees are grouped by total score. Within a group the benchmark model uses the
        ' observed category proportions.
        Dim groups = Enumerable.Range(0, nexam).GroupBy(Function(i) tscore(i)).Select(Function(g) g.ToArray()).ToArray()
        Dim rows(nitem)() As Double
        Dim sum(3) As Double
        For j = 0 To nitem - 1
            Dim llb As Double = 0, llm As Double = 0, lln As Double = 0, pb As Double = 0
            Dim all(ncat(j) - 1) As Double
            For Each g In groups
                ' Negative responses count as missing, and a group with no observed response to
                ' the item is skipped.
                Dim obs = g.Where(Function(i) resp(i, j) >= 0).ToArray()
                If obs.Length = 0 Then Continue For
                ' The benchmark has ncat - 1 free proportions in each nonempty group. For example,
                ' 3 categories in 5 groups give pb = 10.
                pb += ncat(j) - 1
                For k = 0 To ncat(j) - 1
                    Dim n As Integer = obs.Count(Function(i) resp(i, j) = k)
                    all(k) += n
                    If n > 0 Then
                        llb += n * Math.Log(n / obs.Length)
                        ' The model's probability for a group is the mean of its predictions over
                        ' the group's observed examinees. It is floored so the log stays finite.
                        llm += n * Math.Log(Math.Max(obs.Average(Function(i) predict(i, j, k)), 1.0E-300))
                    End If
                Next
            Next
            For k = 0 To ncat(j) - 1
                ' The null model uses one set of category proportions for the item, pooled over
                ' all groups.
                If all(k) > 0 Then lln += all(k) * Math.Log(all(k) / all.Sum())
            Next
            ' The fit array holds {model chi-square, model df, null chi-square, null df}. In the
            ' example above, a model with 2 parameters gives df 10 - 2 = 8, and the null gets 10 -
            ' 2 = 8.
            Dim fit() As Double = {2 * (llb - llm), pb - nparam(j), 2 * (llb - lln), pb - (ncat(j) - 1)}
            rows(j) = Indices(fit)
            For m = 0 To 3
                sum(m) += fit(m)
            Next
        Next
        ' The test row applies Indices to the chi-squares and dfs summed over items, not to
        ' averages of the item indices.
        rows(nitem) = Indices(sum)
        Return rows
    End Function

    ''' <summary>{chi-square, df, P, NFI, RFI, IFI, TLI, CFI, RMSEA, AIC, CAIC, BIC} from the model's and the null model's chi-squares and dfs.</summary>
    Private Function Indices(ByVal fit() As Double) As Double()
        ' RMSEA divides by nexam - 1. The last three values are the chi-square forms of the
        ' information criteria, with 2, ln N + 1 and ln N as the penalty for each degree of
        ' freedom.
        Dim cm As Double = fit(0), dm As Double = fit(1), cn As Double = fit(2), dn As Double = fit(3)
        Return {cm, dm, ChisqUpper(cm, dm),
                1 - cm / cn,
                1 - (cm / dm) / (cn / dn),
                (cn - cm) / (cn - dm),
                (cn / dn - cm / dm) / (cn / dn - 1),
                1 - Math.Max(cm - dm, 0) / Math.Max(Math.Max(cn - dn, cm - dm), 0),
                Math.Sqrt(Math.Max(cm - dm, 0) / (dm * (nexam - 1))),
                cm - 2 * dm,
                cm - dm * (Math.Log(nexam) + 1),
                cm - dm * Math.Log(nexam)}
    End Function

    Private Shared Function LogGamma(ByVal x As Double) As Double
        ' Series approximation of ln Gamma(x) for x > 0, used by ChisqUpper.
        Dim c() As Double = {76.180091729471457, -86.505320329416776, 24.014098240830911, -1.231739572450155, 0.001208650973866179, -0.000005395239384953}
        Dim t As Double = x + 5.5
        Dim s As Double = 1.000000000190015
        For k = 0 To 5
            s += c(k) / (x + k + 1)
        Next
        Return (x + 0.5) * Math.Log(t) - t + Math.Log(2.5066282746310007 * s / x)
    End Function

    ''' <summary>Upper tail probability of the chi-square distribution: the regularized gamma Q(df/2, x/2).</summary>
    Private Shared Function ChisqUpper(ByVal x As Double, ByVal df As Double) As Double
        If df <= 0 OrElse Double.IsNaN(x) Then Return Double.NaN
        If x <= 0 Then Return 1
        Dim a As Double = df / 2, z As Double = x / 2
        ' lg is the log of z^a e^-z / Gamma(a), the factor shared by both branches below.
        Dim lg As Double = a * Math.Log(z) - z - LogGamma(a)
        ' Below a + 1 the series for the lower probability P converges fast, and the result is 1 -
        ' P. For df = 2 and x = 2 it sums to e - 1, giving Q = e^-1, about 0.368.
        If z < a + 1 Then
            Dim term As Double = 1 / a, total As Double = term
            For n = 1 To 1000
                term *= z / (a + n)
                total += term
                If term < total * 0.000000000000001 Then Exit For
            Next
            Return 1 - total * Math.Exp(lg)
        End If
        ' Otherwise Q is computed directly from its continued fraction. Tiny denominators are
        ' replaced by 1e-300 to avoid division by zero.
        Dim b As Double = z + 1 - a, c As Double = 1.0E+300, d As Double = 1 / b, h As Double = d
        For n = 1 To 1000
            Dim an As Double = -n * (n - a)
            b += 2
            d = an * d + b : If Math.Abs(d) < 1.0E-300 Then d = 1.0E-300
            c = b + an / c : If Math.Abs(c) < 1.0E-300 Then c = 1.0E-300
            d = 1 / d
            h *= d * c
            If Math.Abs(d * c - 1) < 0.000000000000001 Then Exit For
        Next
        Return Math.Exp(lg) * h
    End Function

    ''' <summary>Weighted pool-adjacent-violators: the nondecreasing sequence nearest to y.</summary>
    Private Shared Function Monotone(ByVal y() As Double, ByVal w() As Double) As Double()
        Dim vals As New List(Of Double), wts As New List(Of Double), lens As New List(Of Integer)
        For q = 0 To y.Length - 1
            ' Weights are floored at 1e-12 so a block of zero weight does not give 0/0 when
            ' merged.
            vals.Add(y(q)) : wts.Add(Math.Max(w(q), 1.0E-12)) : lens.Add(1)
            ' Merges the last two blocks into their weighted mean while they break the order. For
            ' y = {3, 1, 2} with unit weights, 3 and 1 merge to 2 with weight 2, and the later 2
            ' stays, giving {2, 2, 2}.
            Do While vals.Count > 1 AndAlso vals(vals.Count - 2) > vals(vals.Count - 1)
                Dim n As Integer = vals.Count - 1
                Dim ws As Double = wts(n - 1) + wts(n)
                vals(n - 1) = (vals(n - 1) * wts(n - 1) + vals(n) * wts(n)) / ws
                wts(n - 1) = ws : lens(n - 1) += lens(n)
                vals.RemoveAt(n) : wts.RemoveAt(n) : lens.RemoveAt(n)
            Loop
        Next
        ' Each block is expanded back to its length, so the result has as many entries as y.
        Dim r As New List(Of Double)
        For b = 0 To vals.Count - 1
            r.AddRange(Enumerable.Repeat(vals(b), lens(b)))
        Next
        Return r.ToArray()
    End Function

End Class
