' Renders one mastery map for each chosen response row into MapPicBox and saves each map as a PNG;
' two key handlers keep the row-range boxes numeric. The save handler first checks the map type
' and the From/To range against the response grid. Then, for each row, it rebuilds the bitmap and
' its Graphics and colours each item's region, polylines and edges by that row's responses, adding
' segments, labels and dots. It overlays the frame and writes the image into a masterymaps folder
' beside the file named in TopForm. All geometry (jnvor, vli, vpo, seg, gen, tpg, cir, axs) and
' the brushes and display flags are class state that is only read here.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D


Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Drops every key except the digits 0–9 and backspace, so typing can only leave digits or an
    ''' empty box.
    ''' </summary>
    Private Sub FromTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FromTextBox.KeyPress
        If (e.KeyChar < "0" Or e.KeyChar > "9") And e.KeyChar <> vbBack Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Same filter as the From box, applied to the last row number.
    ''' </summary>
    Private Sub ToTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToTextBox.KeyPress
        If (e.KeyChar < "0" Or e.KeyChar > "9") And e.KeyChar <> vbBack Then
            e.Handled = True
        End If
    End Sub


    Private Sub MasterySaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MasterySaveButton.Click
        Dim nres As Integer
        Dim fromnum, tonum As Integer
        Dim dirname As String
        Dim alpha As Integer
        Dim vliobj As Object
        Dim cirobj As Object
        Dim ptvpor() As Point
        Dim ptvli() As Point
        Dim ptseg() As Point
        Dim i, j, k, m, ic As Integer
        Dim label As String
        Dim labelletters() As Char
        Dim narrange As Integer
        Dim sorceindex() As Integer
        Dim absrad() As Double

        ' Only maptype 2 is drawn, which also fixes the scale formula below to plain picscale.
        If maptype <> 2 Then
            MsgBox(maptypeconfirmcmt)
            Exit Sub
        End If

        ' The grid's last row is left out of the count, so valid row numbers run from 1 to
        ' RowCount-1; a grid reporting 11 rows allows 1 to 10.
        nres = ResponseForm.ResponseGridView.RowCount - 1
        ' Val reads an emptied box as 0, which is out of range below.
        fromnum = Val(FromTextBox.Text)
        tonum = Val(ToTextBox.Text)
        ' An out-of-range start is reset to 1 and focused, and nothing is drawn.
        Select Case fromnum
            Case Is < 1, Is > nres
                MsgBox(nfromcmt(0) & nres & nfromcmt(1))
                With FromTextBox
                    .Text = 1
                    .Focus()
                End With
                Exit Sub
            Case Else
        End Select

        ' An out-of-range end is reset to the largest valid row number.
        Select Case tonum
            Case Is < 1, Is > nres
                MsgBox(ntocmt(0) & nres & ntocmt(1))
                With ToTextBox
                    .Text = nres
                    .Focus()
                End With
                Exit Sub
            Case Else
        End Select

        If fromnum > tonum Then
            MsgBox(nfromtocmt)
            FromTextBox.Focus()
            Exit Sub
        End If
        MsgBox(nfromtoOKcmt(0) & fromnum & nfromtoOKcmt(1) & tonum & nfromtoOKcmt(2))
        dirname = Path.GetDirectoryName(TopForm.FilePathText.Text)
        ' CreateDirectory does nothing when the folder already exists, so repeated saves reuse it.
        Directory.CreateDirectory(Path.Combine(dirname, "masterymaps"))


        ' narrange is a grid row index, and each pass draws and saves one map from that row's
        ' responses.
        For narrange = fromnum To tonum

            labelfnt.Dispose()
            labelfnt = New System.Drawing.Font(ffamily, labelfs)

            With MapPicBox
                ' Taking the smaller ratio keeps the whole wpic by hpic drawing inside the box
                ' with its aspect kept; an 800×600 box with a 400×400 drawing gives min(2, 1.5) =
                ' 1.5.
                picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
                .Image = New Bitmap(.Size.Width, .Size.Height)
                ' The previous row's Graphics is released before a new one is bound to the fresh
                ' bitmap.
                If radmap IsNot Nothing Then radmap.Dispose()
                radmap = System.Drawing.Graphics.FromImage(.Image)
            End With

            With radmap
                .Clear(System.Drawing.Color.White)
                ' The origin moves to the box centre, and every y value below is negated because
                ' screen y grows downward.
                .TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)
                ' Sign(maptype-1) picks the factor: maptype 1 gives picscale*toporatio and any
                ' other value gives picscale, so here c1 = picscale.
                c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
                .ScaleTransform(c1, c1)

                'フレームの描画 -frame frameindstr
                For i = 1 To 4
                    If dispframe = 1 Then
                        .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                    End If
                Next

                'Voronoi region ,generational segment,タイリンググラフの描画

                For i = 1 To nitem
                    ' nres is reused as the response in column i of the current row. A value of 0
                    ' paints the item's shapes gray and 1 paints them with cellbrush. Any other
                    ' value leaves them unfilled, while edges, labels and dots are still drawn.
                    nres = ResponseForm.ResponseGridView.Item(i, narrange).Value

                    'ドット
                    If jnvor(i - 1, 0) >= 3 Then
                        'Voronoi レジョンの描画 -vor vorindstr
                        For j = 1 To jnvor(i - 1, 0) - 2
                            ' Every triangle made from two distinct vertices j<k and any vertex m
                            ' is filled, so the region is built from overlapping triangles rather
                            ' than one polygon path.
                            For k = j + 1 To jnvor(i - 1, 0) - 1
                                For m = 1 To jnvor(i - 1, 0)
                                    ptvpor = {New Point(vpo(i - 1, j - 1, 0), -vpo(i - 1, j - 1, 1)), New Point(vpo(i - 1, k - 1, 0), -vpo(i - 1, k - 1, 1)), New Point(vpo(i - 1, m - 1, 0), -vpo(i - 1, m - 1, 1))}
                                    Select Case nres
                                        Case 0
                                            .FillPolygon(New System.Drawing.SolidBrush(Color.Gray), ptvpor, FillMode.Winding)
                                        Case 1
                                            .FillPolygon(cellbrush, ptvpor, FillMode.Winding)
                                    End Select
                                Next
                            Next
                        Next

                    End If

                    ' Columns 1 to maxmarjnpair of jnvor hold the point counts of the item's
                    ' polylines in vli; a zero count skips that polyline.
                    For vliobj = 1 To maxmarjnpair
                        If jnvor(i - 1, vliobj) > 0 Then
                            ReDim ptvli(0 To jnvor(i - 1, vliobj) - 1)
                            For k = 1 To jnvor(i - 1, vliobj)
                                ptvli(k - 1) = New Point(vli(i - 1, vliobj - 1, k - 1, 0), -vli(i - 1, vliobj - 1, k - 1, 1))
                            Next

                            Select Case nres
                                Case 0
                                    .FillPolygon(New System.Drawing.SolidBrush(Color.Gray), ptvli, FillMode.Winding)
                                Case 1
                                    .FillPolygon(cellbrush, ptvli, FillMode.Winding)
                            End Select
                        End If
                    Next


                    For vliobj = 1 To maxmarjnpair
                        If jnvor(i - 1, vliobj) > 0 Then
                            ' Only consecutive points are joined, so the last point is not closed
                            ' back to the first.
                            For k = 1 To jnvor(i - 1, vliobj) - 1
                                If dispedge = 1 Then .DrawLine(voropen, vli(i - 1, vliobj - 1, k - 1, 0), -vli(i - 1, vliobj - 1, k - 1, 1), vli(i - 1, vliobj - 1, k, 0), -vli(i - 1, vliobj - 1, k, 1))
                            Next
                        End If
                    Next


                    ' 生成分節の描画 -gen genindstr

                    For k = 1 To jnvor(i - 1, 3)
                        ReDim ptseg(0 To 3)
                        For j = 1 To 2
                            For ic = 1 To 2
                                ' The index expression orders the four endpoints as 0 (first
                                ' segment, end 1), 1 (second, end 1), 2 (second, end 2), 3 (first,
                                ' end 2), going round the quadrilateral.
                                ptseg((2 - ic) * (j - 1) + (ic - 1) * (4 - j)) = New Point(seg(i - 1, k - 1, j - 1, 0, ic - 1), -seg(i - 1, k - 1, j - 1, 1, ic - 1))
                            Next
                        Next
                        ' Only the second segment of each pair is stroked.
                        If dispedge = 1 Then .DrawLine(voropen, seg(i - 1, k - 1, 1, 0, 0), -seg(i - 1, k - 1, 1, 1, 0), seg(i - 1, k - 1, 1, 0, 1), -seg(i - 1, k - 1, 1, 1, 1))

                    Next

                    ' c1 now counts qualifying partners and indexes the item's entries in gen; the
                    ' scale already applied to radmap is unaffected.
                    c1 = 0
                    For j = 1 To nitem
                        ' jk is read with the smaller item index first, so both orders of a pair
                        ' share one entry; a partner counts when flags 9 and 10 sum to 2.
                        If j <> i AndAlso jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                            c1 = c1 + 1
                            If dispedge = 1 Then .DrawLine(voropen, gen(i - 1, c1 - 1, 1, 0, 0), -gen(i - 1, c1 - 1, 1, 1, 0), gen(i - 1, c1 - 1, 1, 0, 1), -gen(i - 1, c1 - 1, 1, 1, 1))
                        End If
                    Next


                    ' The bounding box is shifted by half the circle size so the dot is centred on
                    ' the item's point.
                    redx = tpg(i - 1, 0) - circlesize / 2
                    redy = -tpg(i - 1, 1) - circlesize / 2
                    'ラベル -label
                    If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                    If disptopo = 1 Then .FillEllipse(topobrush, redx, redy, circlesize, circlesize) 'topplot
                Next


                If dispframe = 1 Then

                    ' alpha is 1 when the last component of ax001 is zero or positive and 0 when
                    ' it is negative; for example, -0.3 gives Sign(-1+1) = 0. It selects which
                    ' half of cir and axs is drawn, and as a multiplier it moves the ax001 start
                    ' point to the origin when 0.
                    alpha = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                    For cirobj = 1 To tlen
                        .DrawLine(framepen, cir(cirobj - 1, alpha, 0, 0), -cir(cirobj - 1, alpha, 1, 0), cir(cirobj - 1, alpha, 0, 1), -cir(cirobj - 1, alpha, 1, 1))
                    Next
                    For i = 1 To arcpi.Length Step 2
                        .DrawLine(framepen, alpha * ax001(0), alpha * -ax001(1), axs(i - 1, alpha, 0), -axs(i - 1, alpha, 1))
                    Next

                    sorceindex = {0, 0, 0, 0}
                    absrad = {0, 0, 0, 0}
                    c1 = 0
                    ' For each axis at an odd position of arcpi, absrad sums the last coordinate
                    ' of its two ends, and the sort keeps the axis indices paired with those sums.
                    For i = 1 To arcpi.Length Step 2
                        c1 = c1 + 1
                        sorceindex(c1 - 1) = i
                        absrad(c1 - 1) = 0
                        For j = 1 To 2
                            absrad(c1 - 1) = absrad(c1 - 1) + axs(i - 1, j - 1, ndim - 1)
                        Next
                    Next
                    Array.Sort(Of Double, Integer)(absrad, sorceindex)
                    ' After the ascending sort, slots 3 and 4 hold the two axes with the largest
                    ' sums, and only these are stroked.
                    For j = 3 To 4
                        .DrawLine(framepen, axs(sorceindex(j - 1) - 1, 0, 0), -axs(sorceindex(j - 1) - 1, 0, 1), axs(sorceindex(j - 1) - 1, 1, 0), -axs(sorceindex(j - 1) - 1, 1, 1))
                    Next
                    ' When the two largest sums tie, the third largest axis is drawn as well.
                    If absrad(3) = absrad(2) Then
                        .DrawLine(framepen, axs(sorceindex(1) - 1, 0, 0), -axs(sorceindex(1) - 1, 0, 1), axs(sorceindex(1) - 1, 1, 0), -axs(sorceindex(1) - 1, 1, 1))
                    End If


                End If

                ' Labels are drawn a second time after the frame so they sit above its lines.
                Select Case maptype
                    Case 2
                        For i = 1 To nitem
                            'ラベル -label
                            If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                        Next
                    Case Else
                End Select

            End With

            label = ResponseForm.ResponseGridView.Item(0, narrange).Value
            labelletters = Path.GetInvalidFileNameChars()
            ' A label containing any character that is illegal in file names ends the whole run:
            ' earlier rows stay saved and later rows are not drawn.
            If label.IndexOfAny(labelletters) < 0 Then
                MapPicBox.Image.Save(Path.Combine(dirname, "masterymaps", label & ".png"), ImageFormat.Png)
            Else
                MsgBox(mapnamecmt(0) & narrange & mapnamecmt(1) & label & mapnamecmt(2))
                Exit Sub
            End If
            ' Lets the form repaint and handle pending messages between rows of a long run.
            Application.DoEvents()
        Next


    End Sub

End Class
