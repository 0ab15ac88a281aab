Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class TopForm
    Inherits System.Windows.Forms.Form

#Region "選択データ"
    Dim nexam As Integer                    'number of examinees
    Dim examid() As String
    Dim itemname() As String
    Dim rawncat() As Integer                'categories found by the item selection
    Dim ncat() As Integer                   'categories analysed (dichotomous: 2)
    ''' <summary>
    ''' Category labels: "0" and "1" for dichotomous data, and the kept categories sorted by value
    ''' for graded data.
    ''' </summary>
    Dim catname()() As String
    Dim catvalue()() As Double              'graded: the value of each category
    Dim correctans() As String
    Dim resp(,) As Integer                  'category from 0 (dichotomous: score), -1: missing
    Dim iscore(,) As Double                 'item score
    Dim tscore() As Double                  'total score over the observed items
    Dim nobs() As Integer                   'observed items of each examinee
    Dim itemorder() As Integer              'order of the item rows
#End Region

#Region "出力"
    ''' <summary>
    ''' One entry per output sheet, in the order the sheets are first used. Each entry holds that
    ''' sheet's rows, and the rows may differ in length.
    ''' </summary>
    Dim outsheets As List(Of KeyValuePair(Of String, List(Of Object())))
    Dim outpaint As List(Of Object())       'sheet, row, column, color
    Dim outcharts As List(Of Object())      'sheet, header row, rows, columns, title, y title
#End Region

    ''' <summary>
    ''' Reads the selected items' answers from the data sheet as the item selection defined them.
    ''' datatype: 0 dichotomous, 1 nominal, 2 graded.
    ''' </summary>
    Private Sub ReadData(ByVal datatype As Integer)
        model = datatype
        polytomous = Math.Sign(datatype)
        ' Maps datatype 0, 1, 2 to polytomous 0, 1, 1 and graded Sign(-2)+1 = 0, Sign(-1)+1 = 0,
        ' Sign(0)+1 = 1.
        graded = Math.Sign(datatype - 2) + 1
        With ItemSelectionForm
            skycol = .skycol
            skyrow = .skyrow
            bluecol = .bluecol
            scoring = .scoring
        End With
        Dim miss As String = ItemSelectionForm.missindex

        ' Holds the zero-based grid row of each ticked item. Grid row r is column r + 1 of the
        ' answer block read below.
        Dim cols As New List(Of Integer)
        With ItemSelectionForm.ItemSelectionGridView
            testlength = .RowCount
            For i = 1 To testlength
                If .Item(0, i - 1).Value = True Then cols.Add(i - 1)
            Next
            nitem = cols.Count
            ReDim itemname(nitem - 1), rawncat(nitem - 1), ncat(nitem - 1), catname(nitem - 1), catvalue(nitem - 1), correctans(nitem - 1)
            Dim c1 As Integer = .Columns("C1Column").Index
            For j = 1 To nitem
                Dim r As Integer = cols(j - 1)
                itemname(j - 1) = CStr(.Item(1, r).Value)
                rawncat(j - 1) = .Item(3, r).Value
                ' The key is read only when scoring = 1; otherwise it stays empty and nominal
                ' items never score 1.
                correctans(j - 1) = If(scoring = 1, CStr(.Item(4, r).Value), "")
                Dim names As New List(Of String)
                For k = 1 To rawncat(j - 1)
                    ' Graded data keeps only the categories shown in blue; other types keep all
                    ' rawncat categories.
                    If graded = 0 OrElse .Item(c1 + k - 1, r).Style.ForeColor = Color.Blue Then names.Add(CStr(.Item(c1 + k - 1, r).Value))
                Next
                Select Case model
                    Case 0
                        names = New List(Of String) From {"0", "1"}
                    Case 2
                        ' Sorts numerically, so "10", "2", "5" become 2, 5, 10 rather than the
                        ' string order 10, 2, 5. Any label that is not a number makes CDbl throw.
                        names = names.OrderBy(Function(s) CDbl(s)).ToList()
                End Select
                catname(j - 1) = names.ToArray()
                catvalue(j - 1) = names.Select(Function(s) If(model = 2, CDbl(s), 0.0)).ToArray()
                ncat(j - 1) = names.Count
            Next
        End With

        Dim xlApp As New Excel.Application
        Dim xlBook As Excel.Workbook = xlApp.Workbooks.Open(FilePathText.Text)
        xlApp.Visible = False
        Dim xlSheet As Excel.Worksheet = xlBook.Worksheets(DataSheetNameCombo.Text)
        Dim block(,) As Object
        Dim ids(,) As Object
        With xlSheet
            ' Counts the rows from skyrow down the ID column to the last cell before the first
            ' blank. For example, skyrow 2 and a last ID in row 101 give 100 examinees.
            nexam = .Cells(skyrow, bluecol).End(Excel.XlDirection.xlDown).Row - skyrow + 1
            ' Reads the full testlength columns from skycol, so that cols indexes into the block
            ' directly.
            block = .Range(.Cells(skyrow, skycol), .Cells(skyrow + nexam - 1, skycol + testlength - 1)).Value
            ids = .Range(.Cells(skyrow, bluecol), .Cells(skyrow + nexam - 1, bluecol)).Value
        End With
        xlBook.Close(False)
        xlApp.Quit()

        ' ReDim without Preserve zeroes tscore and nobs. This matters because they are accumulated
        ' with += below.
        ReDim examid(nexam - 1), resp(nexam - 1, nitem - 1), iscore(nexam - 1, nitem - 1), tscore(nexam - 1), nobs(nexam - 1)
        For i = 1 To nexam
            examid(i - 1) = CStr(ids(i, 1))
            For j = 1 To nitem
                Dim s As String = If(block(i, cols(j - 1) + 1) Is Nothing, "", CStr(block(i, cols(j - 1) + 1)))
                ' k = -1 means missing. It also stays -1 for an answer that matches no kept
                ' category.
                Dim k As Integer = -1
                Dim v As Double = 0
                If s <> miss Then
                    Select Case model
                        Case 0
                            If scoring = 1 Then
                                k = If(s = correctans(j - 1), 1, 0)
                            Else
                                ' Without a key, only a numeric 1 scores 1; anything else that is
                                ' not the missing code, blanks included, scores 0.
                                k = If(IsNumeric(s) AndAlso CDbl(s) = 1, 1, 0)
                            End If
                            v = k
                        Case 1
                            ' Blank and "." answers are matched under the labels "(blank)" and
                            ' "(dot)". An answer found in no category gives -1.
                            k = Array.IndexOf(catname(j - 1), If(s = "", "(blank)", If(s = ".", "(dot)", s)))
                            If k >= 0 AndAlso catname(j - 1)(k) = correctans(j - 1) Then v = 1
                        Case 2
                            If IsNumeric(s) Then
                                v = CDbl(s)
                                ' A numeric value that is not among the kept category values gives
                                ' k = -1, so it is stored as missing despite v.
                                k = Array.IndexOf(catvalue(j - 1), v)
                            End If
                    End Select
                End If
                resp(i - 1, j - 1) = k
                ' Only observed answers add to the total score and the observed count; missing
                ' ones are stored as NaN.
                If k >= 0 Then
                    iscore(i - 1, j - 1) = v
                    tscore(i - 1) += v
                    nobs(i - 1) += 1
                Else
                    iscore(i - 1, j - 1) = Double.NaN
                End If
            Next
        Next
    End Sub

    ''' <summary>Item rows by correct response rate (mean score for graded data), highest first, or in selection order.</summary>
    Private Sub OrderItems(ByVal sort As Boolean)
        itemorder = Enumerable.Range(0, nitem).ToArray()
        ' OrderByDescending is stable, so items with equal means keep their selection order.
        If sort Then itemorder = itemorder.OrderByDescending(Function(j) MeanOf(ItemColumn(j))).ToArray()
    End Sub

    ''' <summary>
    ''' Column j of iscore in examinee order, with NaN where the answer is missing.
    ''' </summary>
    Private Function ItemColumn(ByVal j As Integer) As Double()
        Return Enumerable.Range(0, nexam).Select(Function(i) iscore(i, j)).ToArray()
    End Function

    Private Sub ShowPhase(ByVal phase As String, Optional ByVal itr As Integer = -1)
        EstPhaseLabel.Text = phase
        IterationLabel.Text = If(itr < 0, "", stritr & " " & itr)
        ' Repaints the labels at once, since a long computation on this thread would otherwise
        ' leave them unchanged.
        EstPhaseLabel.Refresh()
        IterationLabel.Refresh()
    End Sub

    Private Sub BeginOutput()
        outsheets = New List(Of KeyValuePair(Of String, List(Of Object())))
        outpaint = New List(Of Object())
        outcharts = New List(Of Object())
    End Sub

    Private Function OutSheet(ByVal sheet As String) As List(Of Object())
        For Each s In outsheets
            ' Matches on the exact sheet key. An unknown key creates an empty sheet at the end,
            ' which fixes the order in which sheets are written.
            If s.Key = sheet Then Return s.Value
        Next
        outsheets.Add(New KeyValuePair(Of String, List(Of Object()))(sheet, New List(Of Object())))
        Return outsheets.Last().Value
    End Function

    ''' <summary>
    ''' Adds a table (title row, header row, body rows) to a sheet, one blank row after the table
    ''' before it, and returns the sheet row of its first body row.
    ''' </summary>
    Private Function AddTable(ByVal sheet As String, ByVal title As Object, ByVal header As IEnumerable(Of Object), ByVal rows As IEnumerable(Of Object())) As Integer
        Dim s = OutSheet(sheet)
        ' A blank separator is added only when the sheet already has rows.
        If s.Count > 0 Then s.Add(New Object() {})
        s.Add(New Object() {title})
        s.Add(header.ToArray())
        ' Sheet rows are one-based. On an empty sheet the title is row 1 and the header row 2, so
        ' first = 3. On a sheet with 5 rows, the blank, title and header take rows 6 to 8, so
        ' first = 9.
        Dim first As Integer = s.Count + 1
        s.AddRange(rows)
        Return first
    End Function

    ''' <summary>Colours a cell by its value: red at or above 0.8/0.6/0.4, yellow at or below 0.2/0.1/0.05 (correlations: red by absolute value only).</summary>
    Private Sub PaintValue(ByVal sheet As String, ByVal row As Integer, ByVal col As Integer, ByVal value As Double, ByVal correlation As Boolean)
        If Double.IsNaN(value) Then Exit Sub
        If correlation Then value = Math.Abs(value)
        Dim c As Integer = -1
        ' The first matching case wins. For example, 0.5 gives Rcoloring1 and 0.07 gives
        ' Ycoloring2. For correlations the yellow cases leave c at -1, so |r| = 0.03 gets no
        ' colour.
        Select Case value
            Case Is >= 0.8 : c = Rcoloring3
            Case Is >= 0.6 : c = Rcoloring2
            Case Is >= 0.4 : c = Rcoloring1
            Case Is <= 0.05 : If Not correlation Then c = Ycoloring3
            Case Is <= 0.1 : If Not correlation Then c = Ycoloring2
            Case Is <= 0.2 : If Not correlation Then c = Ycoloring1
        End Select
        ' Marks are only recorded here; WriteOutput paints them onto the sheet with the same key.
        If c >= 0 Then outpaint.Add(New Object() {sheet, row, col, c})
    End Sub

    ''' <summary>A line chart over ranks (or abilities) of the table just added: its header row and the rows below it.</summary>
    Private Sub AddChart(ByVal sheet As String, ByVal rows As Integer, ByVal cols As Integer, ByVal title As String, ByVal xtitle As String, ByVal ytitle As String)
        ' rows is the number of body rows of the table just added. With 12 rows on the sheet and
        ' 10 body rows, the header is sheet row 2.
        outcharts.Add(New Object() {sheet, OutSheet(sheet).Count - rows, rows, cols, title, xtitle, ytitle})
    End Sub

    Private Function ItemHeader(ByVal ParamArray labels() As Object) As Object()
        Return New Object() {stritem}.Concat(labels).ToArray()
    End Function

    Private Sub AddSimpleStats(ByVal sheet As String)
        Dim t = tscore.OrderBy(Function(x) x).ToArray()
        ' Averages the two middle sorted scores. For example, with 4 scores this averages t(1) and
        ' t(2); with 5, both indices are 2, giving the single middle score.
        Dim median As Double = (t((nexam - 1) \ 2) + t(nexam \ 2)) / 2
        ' The order of these values must match Tstatlabelpre, which supplies their row labels.
        Dim values As Object() = {nexam, nitem, t.First(), t.Last(), median, MeanOf(tscore), VarianceOf(tscore), Math.Sqrt(VarianceOf(tscore))}
        AddTable(sheet, strsimplestat, {"", strest}, Enumerable.Range(0, values.Length).Select(Function(k) New Object() {Tstatlabelpre(k), values(k)}))
    End Sub

    ''' <summary>Item statistics rows in item order (Istatlabel, Istatlabelg for graded data).</summary>
    Private Sub AddItemStats(ByVal sheet As String)
        Dim rows As New List(Of Object())
        For Each j In itemorder
            Dim x = ItemColumn(j)
            Dim n As Integer = x.Count(Function(v) Not Double.IsNaN(v))
            Dim total As Double = x.Where(Function(v) Not Double.IsNaN(v)).Sum()
            ' n / nexam is the response rate, and total is the sum of observed scores only. Graded
            ' items report the kept category count instead of rawncat.
            rows.Add(New Object() {itemname(j), If(model = 2, ncat(j), rawncat(j)), correctans(j), n, n / nexam, total, MeanOf(x),
                                   Math.Sqrt(VarianceOf(x)), Pearson(x, tscore)})
        Next
        AddTable(sheet, strsimplestat, ItemHeader(If(model = 2, Istatlabelg, Istatlabel)), rows)
    End Sub

    ''' <summary>The examinee rows: ID, Estatlabel (Estatlabelg for graded data), then the analysis' own columns.</summary>
    Private Sub AddExaminees(ByVal sheet As String, ByVal labels() As String, ByVal own As Func(Of Integer, Object()))
        ' An examinee with no observed items gets 0/0 = NaN as the mean score, which WriteOutput
        ' writes as an empty cell.
        Dim rows = Enumerable.Range(0, nexam).Select(Function(i) New Object() {examid(i), nobs(i), nobs(i) / nitem, tscore(i), tscore(i) / nobs(i)}.Concat(own(i)).ToArray())
        AddTable(sheet, sheet, New Object() {"ID"}.Concat(If(model = 2, Estatlabelg, Estatlabel)).Concat(labels), rows)
    End Sub

    ''' <summary>Slabel1 with the execution date and time, then the run's settings.</summary>
    Private Sub AddSummary(ByVal sheet As String, ByVal settings(,) As Object)
        Dim s = OutSheet(sheet)
        For k = 0 To Slabel1.GetLength(0) - 1
            s.Add(New Object() {Slabel1(k, 0), Slabel1(k, 1)})
        Next
        ' Overwrites the second column of the third and fourth rows. This relies on Slabel1 having
        ' at least four rows and on this sheet being empty before the call.
        s(2)(1) = DateTime.Now.ToString("yyyy/MM/dd")
        s(3)(1) = DateTime.Now.ToString("HH:mm:ss")
        s.Add(New Object() {})
        For k = 0 To settings.GetLength(0) - 1
            s.Add(New Object() {settings(k, 0), settings(k, 1)})
        Next
    End Sub

    ''' <summary>
    ''' Adds the sheets after the last sheet of the workbook, named by the tab's prefix (" (2)", " (3)", ...
    ''' when the name is taken), saves the workbook in place and closes it.
    ''' </summary>
    Private Sub WriteOutput(ByVal prefix As String)
        Dim xlApp As New Excel.Application
        Dim xlBook As Excel.Workbook = xlApp.Workbooks.Open(FilePathText.Text)
        xlApp.Visible = False
        Dim names As New List(Of String)
        For i = 1 To xlBook.Sheets.Count
            names.Add(xlBook.Sheets(i).Name)
        Next
        For Each s In outsheets
            Dim name As String = prefix & " " & s.Key
            Dim n As Integer = 1
            ' Names added earlier in this run also count as taken. For example, if "CDA Item"
            ' exists, this tries "CDA Item (2)", then "CDA Item (3)".
            Do While names.Contains(name)
                n += 1
                name = prefix & " " & s.Key & " (" & n & ")"
            Loop
            names.Add(name)
            ' Each new sheet is added after the current last one, so the output sheets keep the
            ' order of outsheets.
            Dim ws As Excel.Worksheet = xlBook.Sheets.Add(After:=xlBook.Sheets(xlBook.Sheets.Count))
            ws.Name = name
            ' Uses the widest row, at least 1 column. Cells past the end of shorter rows stay
            ' Nothing.
            Dim ncol As Integer = Math.Max(1, s.Value.Max(Function(r) r.Length))
            Dim cells(s.Value.Count - 1, ncol - 1) As Object
            For r = 0 To s.Value.Count - 1
                For c = 0 To s.Value(r).Length - 1
                    Dim v As Object = s.Value(r)(c)
                    ' NaN and infinite values are written as empty cells.
                    If TypeOf v Is Double AndAlso (Double.IsNaN(v) OrElse Double.IsInfinity(v)) Then v = Nothing
                    cells(r, c) = v
                Next
            Next
            ' Writes the whole sheet with one Range assignment.
            ws.Range(ws.Cells(1, 1), ws.Cells(s.Value.Count, ncol)).Value = cells
            For Each p In outpaint.Where(Function(q) q(0) = s.Key)
                ws.Cells(p(1), p(2)).Interior.Color = p(3)
            Next
            For Each g In outcharts.Where(Function(q) q(0) = s.Key)
                ' The chart goes to the right of the table's columns. For example, 5 columns and
                ' header row 2 give left 240 and top 15 points, with a size of 360 by 216.
                With ws.ChartObjects().Add(40 * (g(3) + 1), 15 * (g(1) - 1), 360, 216).Chart
                    .ChartType = Excel.XlChartType.xlLineMarkers
                    ' The source covers the header row and the body rows below it, from column 1
                    ' to the chart's column count.
                    .SetSourceData(ws.Range(ws.Cells(g(1), 1), ws.Cells(g(1) + g(2), g(3))))
                    .HasTitle = True
                    .ChartTitle.Text = g(4)
                    .Axes(Excel.XlAxisType.xlCategory).HasTitle = True
                    .Axes(Excel.XlAxisType.xlCategory).AxisTitle.Text = g(5)
                    .Axes(Excel.XlAxisType.xlValue).HasTitle = True
                    .Axes(Excel.XlAxisType.xlValue).AxisTitle.Text = g(6)
                End With
            Next
        Next
        ' Saves in place. The Close(False) that follows discards nothing, since the save has
        ' already been made.
        xlBook.Save()
        xlBook.Close(False)
        xlApp.Quit()
        ShowPhase("")
        MsgBox(endcmt)
    End Sub

End Class
