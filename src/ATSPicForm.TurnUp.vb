' Rotates the stored 3-D map geometry by a fixed −π/18 radian (−10°) step in the plane of the
' second and third coordinates, then repaints the whole map on a new bitmap. The rotated values
' are written back into the form-level arrays, so every click builds on the orientation left by
' the one before, and any other drawing code reading these arrays sees the new view. Map type 0
' draws per-item rays, labels and markers. Other map types except 2 sort items by depth and paint
' shaded segments, coloured cells and edges in that order. Every point is projected with its first
' coordinate as screen x and its negated second coordinate as screen y, about the picture box's
' centre.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Drawing.Drawing2D

Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On each click, every rotatable array below is turned once and drawn in the same pass, so
    ''' rotation and drawing stay in step. Arrays that are turned in one pass and only read in a
    ''' later pass (seg, gen) must not be turned again, or they would move twice per click.
    ''' </summary>
    Private Sub UpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MapUpButton.Click
        Dim i As Integer, k As Integer, j As Integer, l As Integer
        Dim ip As Integer, jitemo As Integer, sign1 As Integer

        ' Map type 2 falls through with no work: nothing is rotated and the picture is left as it
        ' was.
        Select Case maptype
            Case 2

            Case Else

                ' The label font is rebuilt from the current family and size on every redraw, and
                ' the old one is disposed first to release its GDI handle. labelfnt must already
                ' exist, because Dispose is called without a null check.
                labelfnt.Dispose()
                labelfnt = New Font(ffamily, CSng(labelfs))

                ' cam = −0.5·π/9 = −π/18, so cs holds cos(−10°) ≈ 0.985 and sin(−10°) ≈ −0.174.
                cam = -0.5 * Math.PI / 9

                ' lc holds 1-based coordinate numbers 2 and 3. Every rotation below reads and
                ' writes index lc(0)−1 = 1 and lc(1)−1 = 2, leaving the first (screen x)
                ' coordinate unchanged.
                lc(0) = 2
                lc(1) = 3
                cs(0) = Math.Cos(cam)
                cs(1) = Math.Sin(cam)

                With MapPicBox
                    ' The smaller of the two ratios is used so the model's wpic × hpic extent fits
                    ' inside the box in both directions without distortion.
                    picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
                    ' A fresh bitmap sized to the current box is made on each click, so resizing
                    ' the box is picked up here. radmap is re-created on that bitmap after the old
                    ' Graphics is disposed.
                    .Image = New Bitmap(.Size.Width, .Size.Height)
                    If radmap IsNot Nothing Then radmap.Dispose()
                    radmap = Graphics.FromImage(.Image)
                End With

                With radmap
                    .Clear(Color.White)
                    ' After this translation, model coordinate (0,0) lands at the centre of the
                    ' picture box. All later coordinates are drawn relative to it.
                    .TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)
                    ' |Sign(maptype − 1)| is 0 only when maptype = 1, so the factor is
                    ' picscale·toporatio for type 1 and plain picscale otherwise. For example,
                    ' maptype 0 gives |Sign(−1)| = 1 and c1 = picscale.
                    c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
                    .ScaleTransform(c1, c1)

                    Select Case maptype
                        Case 0
                            With radmap

                                ' triag has tlen + 1 slots. The first tlen hold the first endpoint
                                ' of each cir line, and the last slot closes the outline with the
                                ' far endpoint of the last line.
                                Dim triag(tlen) As Point

                                ' For each cir line and each of its two endpoints k, every cir and
                                ' arc point is turned. The tcir/tarc temporaries keep the old
                                ' second coordinate available while the third is computed. Writing
                                ' straight back would feed an already-rotated value into the
                                ' second formula.
                                For ict = 1 To tlen

                                    For k = 1 To 2

                                        For j = 1 To cirpi.Length
                                            ' Standard 2-D rotation: new a = a·cos − b·sin and new
                                            ' b = a·sin + b·cos, where a and b are the second and
                                            ' third coordinates.
                                            tcir(ict - 1, j - 1, lc(0) - 1, k - 1) = cir(ict - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - cir(ict - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                            tcir(ict - 1, j - 1, lc(1) - 1, k - 1) = cir(ict - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + cir(ict - 1, j - 1, lc(1) - 1, k - 1) * cs(0)
                                            For i = 1 To 2
                                                cir(ict - 1, j - 1, lc(i - 1) - 1, k - 1) = tcir(ict - 1, j - 1, lc(i - 1) - 1, k - 1)
                                            Next
                                        Next

                                        For j = 1 To arcpi.Length
                                            tarc(ict - 1, j - 1, lc(0) - 1, k - 1) = arc(ict - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - arc(ict - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                            tarc(ict - 1, j - 1, lc(1) - 1, k - 1) = arc(ict - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + arc(ict - 1, j - 1, lc(1) - 1, k - 1) * cs(0)
                                            For i = 1 To 2
                                                arc(ict - 1, j - 1, lc(i - 1) - 1, k - 1) = tarc(ict - 1, j - 1, lc(i - 1) - 1, k - 1)
                                            Next
                                        Next
                                    Next

                                    ' Point takes integers, so the rotated model coordinates are
                                    ' converted to whole units before the scale transform enlarges
                                    ' them.
                                    triag(ict - 1) = New Point(cir(ict - 1, 0, 0, 0), -cir(ict - 1, 0, 1, 0))
                                Next

                                ' Shading is drawn here, before the items, so later rays and
                                ' markers paint over it. The last triag slot is filled only when
                                ' shading is on, which is the only case that reads it.
                                If dispshade = 1 Then
                                    triag(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), triag, FillMode.Winding)
                                End If

                                ' Each frame line joins endpoint index 0 to endpoint index 1 of a
                                ' cir or arc entry, using the values just rotated above.
                                If dispframe = 1 Then
                                    For ict = 1 To tlen
                                        For j = 1 To cirpi.Length
                                            .DrawLine(framepen, cir(ict - 1, j - 1, 0, 0), -cir(ict - 1, j - 1, 1, 0), cir(ict - 1, j - 1, 0, 1), -cir(ict - 1, j - 1, 1, 1))
                                        Next
                                        For j = 1 To arcpi.Length
                                            .DrawLine(framepen, arc(ict - 1, j - 1, 0, 0), -arc(ict - 1, j - 1, 1, 0), arc(ict - 1, j - 1, 0, 1), -arc(ict - 1, j - 1, 1, 1))
                                        Next
                                    Next
                                End If

                                ' Only the first end (index 0) of each axs entry is rotated in
                                ' this map type, and each axis is drawn from the origin to that
                                ' end.
                                For j = 1 To arcpi.Length

                                    taxs(j - 1, 0, lc(0) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(0) - axs(j - 1, 0, lc(1) - 1) * cs(1)
                                    taxs(j - 1, 0, lc(1) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(1) + axs(j - 1, 0, lc(1) - 1) * cs(0)

                                    For i = 1 To 2
                                        axs(j - 1, 0, lc(i - 1) - 1) = taxs(j - 1, 0, lc(i - 1) - 1)
                                    Next

                                    If dispframe = 1 Then .DrawLine(framepen, 0, 0, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))
                                Next

                                ' The four axis captions in staxis are moved with the frame, and
                                ' each is drawn with its top-left corner at the rotated stx
                                ' position.
                                For j = 1 To 4
                                    tstx(j - 1, lc(0) - 1) = stx(j - 1, lc(0) - 1) * cs(0) - stx(j - 1, lc(1) - 1) * cs(1)
                                    tstx(j - 1, lc(1) - 1) = stx(j - 1, lc(0) - 1) * cs(1) + stx(j - 1, lc(1) - 1) * cs(0)

                                    For i = 1 To 2
                                        stx(j - 1, lc(i - 1) - 1) = tstx(j - 1, lc(i - 1) - 1)
                                    Next

                                    If dispframe = 1 Then .DrawString(staxis(j - 1), zahyofnt, framebrush, stx(j - 1, 0), -stx(j - 1, 1))
                                Next

                                ' Each item has three rotated points: lbl for its label, ats for
                                ' its coordinate marker and dom for its outer marker. The results
                                ' are stored back as Single.
                                For l = 0 To nitem - 1
                                    tlbl(l, lc(0) - 1) = lbl(l, lc(0) - 1) * cs(0) - lbl(l, lc(1) - 1) * cs(1)
                                    tlbl(l, lc(1) - 1) = lbl(l, lc(0) - 1) * cs(1) + lbl(l, lc(1) - 1) * cs(0)

                                    tats(l, lc(0) - 1) = ats(l, lc(0) - 1) * cs(0) - ats(l, lc(1) - 1) * cs(1)
                                    tats(l, lc(1) - 1) = ats(l, lc(0) - 1) * cs(1) + ats(l, lc(1) - 1) * cs(0)

                                    tdom(l, lc(0) - 1) = dom(l, lc(0) - 1) * cs(0) - dom(l, lc(1) - 1) * cs(1)
                                    tdom(l, lc(1) - 1) = dom(l, lc(0) - 1) * cs(1) + dom(l, lc(1) - 1) * cs(0)

                                    For i = 1 To 2
                                        lbl(l, lc(i - 1) - 1) = CSng(tlbl(l, lc(i - 1) - 1))
                                        ats(l, lc(i - 1) - 1) = CSng(tats(l, lc(i - 1) - 1))
                                        dom(l, lc(i - 1) - 1) = CSng(tdom(l, lc(i - 1) - 1))
                                    Next

                                    ' Markers are drawn as circlesize-wide ellipses whose bounding
                                    ' box starts half a size up and left, so each circle is
                                    ' centred on its point.
                                    redx = ats(l, 0) - circlesize / 2
                                    redy = -ats(l, 1) - circlesize / 2

                                    orax = dom(l, 0) - circlesize / 2
                                    oray = -dom(l, 1) - circlesize / 2

                                    ' The in-ray runs from the origin to ats, and the out-ray
                                    ' continues from ats to dom. Each part is switched by its own
                                    ' display flag.
                                    If dispinray = 1 Then .DrawLine(coordpen, 0, 0, ats(l, 0), -ats(l, 1))
                                    If dispoutray = 1 Then .DrawLine(domepen, ats(l, 0), -ats(l, 1), dom(l, 0), -dom(l, 1))
                                    If displabel = 1 Then .DrawString(itemlabel(l), labelfnt, labelbrush, lbl(l, 0), -lbl(l, 1))

                                    If dispcoord = 1 Then .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                                    If dispdome = 1 Then .FillEllipse(domebrush, orax, oray, circlesize, circlesize)

                                Next

                                ' ax001 is a single reference direction rotated with the rest. Its
                                ' last coordinate decides below whether shading must also be
                                ' painted over the items.
                                tax001(lc(0) - 1) = CSng(ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1))
                                tax001(lc(1) - 1) = CSng(ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0))

                                For j = 1 To 2
                                    ax001(lc(j - 1) - 1) = tax001(lc(j - 1) - 1)
                                Next

                                ' When the depth component of ax001 is negative, the same shading
                                ' polygon is painted a second time after the items, so it covers
                                ' them. Otherwise the earlier fill stays underneath.
                                If dispshade = 1 AndAlso ax001(ndim - 1) < 0.0F Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), triag, FillMode.Winding)
                                End If
                            End With
                        ' This branch runs for every maptype of 1 or more except 2, which was
                        ' excluded earlier.
                        Case Is >= 1
                            With radmap

                                ' jnord starts as item numbers 1..nitem, and temp2t gets each
                                ' item's depth (its ndim-th coordinate after rotation). Sorting
                                ' them together yields the drawing order.
                                Dim jnord(nitem - 1) As Integer
                                Dim temp2t(nitem - 1) As Double

                                For l = 1 To nitem
                                    jnord(l - 1) = l

                                    ttpg(l - 1, lc(0) - 1) = tpg(l - 1, lc(0) - 1) * cs(0) - tpg(l - 1, lc(1) - 1) * cs(1)
                                    ttpg(l - 1, lc(1) - 1) = tpg(l - 1, lc(0) - 1) * cs(1) + tpg(l - 1, lc(1) - 1) * cs(0)

                                    For j = 1 To 2
                                        tpg(l - 1, lc(j - 1) - 1) = CSng(ttpg(l - 1, lc(j - 1) - 1))
                                    Next

                                    temp2t(l - 1) = tpg(l - 1, ndim - 1)

                                Next


                                ' Array.Sort reorders jnord by ascending depth key, so items are
                                ' painted from the smallest last coordinate to the largest, and
                                ' later ones cover earlier ones. For example, depths (0.4, −0.2,
                                ' 0.1) give jnord = (2, 3, 1).
                                Array.Sort(temp2t, jnord)

                                For jitemo1 = 1 To nitem

                                    jitemo = jnord(jitemo1 - 1)

                                    ' jnvor(item, 3) is the count of seg quadrilaterals for that
                                    ' item. Each one is rotated here, once per click, and the
                                    ' later edge and overlay passes only read the result.
                                    For im = 1 To jnvor(jitemo - 1, 3)
                                        Dim triag(3) As Point
                                        For ic = 1 To 2
                                            For ip = 1 To 2
                                                tseg(jitemo - 1, im - 1, ic - 1, lc(0) - 1, ip - 1) = seg(jitemo - 1, im - 1, ic - 1, lc(0) - 1, ip - 1) * cs(0) - seg(jitemo - 1, im - 1, ic - 1, lc(1) - 1, ip - 1) * cs(1)
                                                tseg(jitemo - 1, im - 1, ic - 1, lc(1) - 1, ip - 1) = seg(jitemo - 1, im - 1, ic - 1, lc(0) - 1, ip - 1) * cs(1) + seg(jitemo - 1, im - 1, ic - 1, lc(1) - 1, ip - 1) * cs(0)

                                                For j = 1 To 2
                                                    seg(jitemo - 1, im - 1, ic - 1, lc(j - 1) - 1, ip - 1) = CSng(tseg(jitemo - 1, im - 1, ic - 1, lc(j - 1) - 1, ip - 1))
                                                Next

                                                ' The index formula orders the four corners into a
                                                ' loop that does not cross itself: (ic,ip) =
                                                ' (1,1)→0, (2,1)→1, (2,2)→2, (1,2)→3.
                                                triag((2 - ip) * (ic - 1) + (ip - 1) * (4 - ic)) = New Point(seg(jitemo - 1, im - 1, ic - 1, 0, ip - 1), -seg(jitemo - 1, im - 1, ic - 1, 1, ip - 1))
                                            Next
                                        Next
                                        If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), triag, FillMode.Winding)
                                    Next

                                    ' c1 is reused here as a running count of qualifying
                                    ' neighbours. It selects the slot in gen's second dimension,
                                    ' so the k-th neighbour that passes the jk test uses gen slot
                                    ' k−1.
                                    c1 = 0.0R

                                    For jitemp = 1 To nitem

                                        If jitemp <> jitemo Then
                                            ' jk is read with the smaller item number first, so
                                            ' each unordered pair maps to one entry. A pair
                                            ' qualifies only when flags 9 and 10 add up to 2.
                                            If jk(Math.Min(jitemo, jitemp) - 1, Math.Max(jitemo, jitemp) - 1, 9) + jk(Math.Min(jitemo, jitemp) - 1, Math.Max(jitemo, jitemp) - 1, 10) = 2 Then

                                                c1 = c1 + 1

                                                Dim triag(3) As Point

                                                For ic = 1 To 2
                                                    For ip = 1 To 2
                                                        ' gen quadrilaterals are rotated only in this pass.
                                                        ' The later passes at the edge and overlay stages
                                                        ' rebuild c1 with the same loop and test, so they
                                                        ' reach the same already-rotated slots.
                                                        tgen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(0) - 1, ip - 1) = gen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(0) - 1, ip - 1) * cs(0) - gen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(1) - 1, ip - 1) * cs(1)
                                                        tgen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(1) - 1, ip - 1) = gen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(0) - 1, ip - 1) * cs(1) + gen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(1) - 1, ip - 1) * cs(0)

                                                        For j = 1 To 2
                                                            gen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(j - 1) - 1, ip - 1) = CSng(tgen(jitemo - 1, CInt(c1 - 1), ic - 1, lc(j - 1) - 1, ip - 1))
                                                        Next

                                                        triag((2 - ip) * (ic - 1) + (ip - 1) * (4 - ic)) = New Point(gen(jitemo - 1, CInt(c1 - 1), ic - 1, 0, ip - 1), -gen(jitemo - 1, CInt(c1 - 1), ic - 1, 1, ip - 1))
                                                    Next
                                                Next

                                                If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), triag, FillMode.Winding)
                                            End If
                                        End If
                                    Next

                                Next

                                ' triag2 mirrors triag in map type 0. It holds the first endpoint
                                ' of each cir line plus the far endpoint of the last line, and is
                                ' reused for the shading overlay further down.
                                Dim triag2(tlen) As Point

                                For ict = 1 To tlen

                                    For k = 1 To 2

                                        ' Unlike map type 0, only the first two cir entries per
                                        ' line are rotated and drawn here.
                                        For j = 1 To 2
                                            tcir(ict - 1, j - 1, lc(0) - 1, k - 1) = cir(ict - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - cir(ict - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                            tcir(ict - 1, j - 1, lc(1) - 1, k - 1) = cir(ict - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + cir(ict - 1, j - 1, lc(1) - 1, k - 1) * cs(0)

                                            For i = 1 To 2
                                                cir(ict - 1, j - 1, lc(i - 1) - 1, k - 1) = tcir(ict - 1, j - 1, lc(i - 1) - 1, k - 1)
                                            Next
                                        Next
                                    Next

                                    If dispframe = 1 Then
                                        For j = 1 To 2
                                            .DrawLine(framepen, cir(ict - 1, j - 1, 0, 0), -cir(ict - 1, j - 1, 1, 0), cir(ict - 1, j - 1, 0, 1), -cir(ict - 1, j - 1, 1, 1))
                                        Next
                                    End If

                                    triag2(ict - 1) = New Point(cir(ict - 1, 0, 0, 0), -cir(ict - 1, 0, 1, 0))
                                Next

                                ' The closing vertex is set unconditionally, because triag2 may be
                                ' filled later in either the type 1 fill or the overlay pass.
                                triag2(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))

                                Select Case maptype
                                    Case 1
                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), triag2, FillMode.Winding)
                                        End If
                                End Select

                                ' ax001 is rotated before the axes are drawn, because type 1 draws
                                ' lines starting at ax001, and the overlay test and sign1 below
                                ' depend on its rotated depth.
                                tax001(lc(0) - 1) = CSng(ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1))
                                tax001(lc(1) - 1) = CSng(ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0))

                                For j = 1 To 2
                                    ax001(lc(j - 1) - 1) = tax001(lc(j - 1) - 1)
                                Next

                                ' Only odd-numbered axs entries are used. Both ends (i = 1, 2) of
                                ' each are rotated, since lines run between them as well as from
                                ' the origin.
                                For j = 1 To arcpi.Length Step 2

                                    For i = 1 To 2
                                        taxs(j - 1, i - 1, lc(0) - 1) = axs(j - 1, i - 1, lc(0) - 1) * cs(0) - axs(j - 1, i - 1, lc(1) - 1) * cs(1)
                                        taxs(j - 1, i - 1, lc(1) - 1) = axs(j - 1, i - 1, lc(0) - 1) * cs(1) + axs(j - 1, i - 1, lc(1) - 1) * cs(0)

                                        For k = 1 To 2
                                            axs(j - 1, i - 1, lc(k - 1) - 1) = taxs(j - 1, i - 1, lc(k - 1) - 1)
                                        Next
                                    Next
                                    ' For type 1, each axis gets three lines: origin to near end,
                                    ' ax001 to far end, and near end to far end.
                                    If dispframe = 1 Then
                                        .DrawLine(framepen, 0, 0, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))
                                        Select Case maptype
                                            Case 1
                                                .DrawLine(framepen, ax001(0), -ax001(1), axs(j - 1, 1, 0), -axs(j - 1, 1, 1))
                                        End Select
                                        .DrawLine(framepen, axs(j - 1, 0, 0), -axs(j - 1, 0, 1), axs(j - 1, 1, 0), -axs(j - 1, 1, 1))
                                    End If
                                Next
                                For j = 1 To 4
                                    tstx(j - 1, lc(0) - 1) = stx(j - 1, lc(0) - 1) * cs(0) - stx(j - 1, lc(1) - 1) * cs(1)
                                    tstx(j - 1, lc(1) - 1) = stx(j - 1, lc(0) - 1) * cs(1) + stx(j - 1, lc(1) - 1) * cs(0)

                                    For i = 1 To 2
                                        stx(j - 1, lc(i - 1) - 1) = tstx(j - 1, lc(i - 1) - 1)
                                    Next

                                    If dispframe = 1 Then .DrawString(staxis(j - 1), zahyofnt, framebrush, stx(j - 1, 0), -stx(j - 1, 1))
                                Next

                                ' poly is re-dimensioned for each shape, because triangles, vli
                                ' polylines and seg quadrilaterals need different point counts.
                                Dim poly As Point()
                                For jitemo1 = 1 To nitem
                                    jitemo = jnord(jitemo1 - 1)

                                    For k = 1 To jnvor(jitemo - 1, 0)
                                        tvpo(jitemo - 1, k - 1, lc(0) - 1) = vpo(jitemo - 1, k - 1, lc(0) - 1) * cs(0) - vpo(jitemo - 1, k - 1, lc(1) - 1) * cs(1)
                                        tvpo(jitemo - 1, k - 1, lc(1) - 1) = vpo(jitemo - 1, k - 1, lc(0) - 1) * cs(1) + vpo(jitemo - 1, k - 1, lc(1) - 1) * cs(0)

                                        For i = 1 To 2
                                            vpo(jitemo - 1, k - 1, lc(i - 1) - 1) = CSng(tvpo(jitemo - 1, k - 1, lc(i - 1) - 1))
                                        Next
                                    Next

                                    ' With at least three vertices, triangles are filled for every
                                    ' pair iponto < iponto1 against every vertex iponto2. Their
                                    ' union covers the region spanned by the item's vpo points, in
                                    ' the item's jrgb colour at alpha rgbA.
                                    If jnvor(jitemo - 1, 0) >= 3 Then
                                        For iponto = 1 To jnvor(jitemo - 1, 0) - 2
                                            For iponto1 = iponto + 1 To jnvor(jitemo - 1, 0) - 1
                                                For iponto2 = 1 To jnvor(jitemo - 1, 0)
                                                    ReDim poly(2)
                                                    poly(0) = New Point(vpo(jitemo - 1, iponto - 1, 0), -vpo(jitemo - 1, iponto - 1, 1))
                                                    poly(1) = New Point(vpo(jitemo - 1, iponto1 - 1, 0), -vpo(jitemo - 1, iponto1 - 1, 1))
                                                    poly(2) = New Point(vpo(jitemo - 1, iponto2 - 1, 0), -vpo(jitemo - 1, iponto2 - 1, 1))
                                                    If dispcell = 1 Then
                                                        .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(jitemo - 1, 0), jrgb(jitemo - 1, 1), jrgb(jitemo - 1, 2))), poly, FillMode.Winding)
                                                    End If
                                                Next
                                            Next
                                        Next
                                    End If

                                    ' Columns 1..maxmarjnpair of jnvor give the point count of
                                    ' each vli polyline. A count of 0 means that polyline is
                                    ' absent and is skipped. Each present one is rotated once and
                                    ' filled as a polygon.
                                    For jcp = 1 To maxmarjnpair
                                        If jnvor(jitemo - 1, jcp) > 0 Then
                                            ReDim poly(jnvor(jitemo - 1, jcp) - 1)
                                            For jpo = 1 To jnvor(jitemo - 1, jcp)
                                                tvli(jitemo - 1, jcp - 1, jpo - 1, lc(0) - 1) = vli(jitemo - 1, jcp - 1, jpo - 1, lc(0) - 1) * cs(0) - vli(jitemo - 1, jcp - 1, jpo - 1, lc(1) - 1) * cs(1)
                                                tvli(jitemo - 1, jcp - 1, jpo - 1, lc(1) - 1) = vli(jitemo - 1, jcp - 1, jpo - 1, lc(0) - 1) * cs(1) + vli(jitemo - 1, jcp - 1, jpo - 1, lc(1) - 1) * cs(0)

                                                For i = 1 To 2
                                                    vli(jitemo - 1, jcp - 1, jpo - 1, lc(i - 1) - 1) = CSng(tvli(jitemo - 1, jcp - 1, jpo - 1, lc(i - 1) - 1))
                                                Next
                                                poly(jpo - 1) = New Point(vli(jitemo - 1, jcp - 1, jpo - 1, 0), -vli(jitemo - 1, jcp - 1, jpo - 1, 1))
                                            Next

                                            If dispcell = 1 Then
                                                .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(jitemo - 1, 0), jrgb(jitemo - 1, 1), jrgb(jitemo - 1, 2))), poly, FillMode.Winding)
                                            End If
                                        End If
                                    Next

                                    ' Edges join consecutive vli points, so a polyline of n points
                                    ' gives n−1 segments and is not closed back to its start.
                                    For jcp = 1 To maxmarjnpair
                                        If jnvor(jitemo - 1, jcp) > 0 Then
                                            For j1 = 1 To jnvor(jitemo - 1, jcp) - 1
                                                If dispedge = 1 Then
                                                    .DrawLine(voropen, vli(jitemo - 1, jcp - 1, j1 - 1, 0), -vli(jitemo - 1, jcp - 1, j1 - 1, 1), vli(jitemo - 1, jcp - 1, j1, 0), -vli(jitemo - 1, jcp - 1, j1, 1))
                                                End If
                                            Next
                                        End If
                                    Next

                                    ' Only the ic = 1 side of each seg quadrilateral is stroked as
                                    ' an edge.
                                    For k = 1 To jnvor(jitemo - 1, 3)

                                        ReDim poly(3)

                                        For i = 1 To 2
                                            For j = 1 To 2
                                                poly((2 - j) * (i - 1) + (j - 1) * (4 - i)) = New Point(seg(jitemo - 1, k - 1, i - 1, 0, j - 1), -seg(jitemo - 1, k - 1, i - 1, 1, j - 1))
                                            Next
                                        Next

                                        If dispedge = 1 Then
                                            .DrawLine(voropen, seg(jitemo - 1, k - 1, 1, 0, 0), -seg(jitemo - 1, k - 1, 1, 1, 0), seg(jitemo - 1, k - 1, 1, 0, 1), -seg(jitemo - 1, k - 1, 1, 1, 1))
                                        End If
                                    Next

                                    ' The neighbour count is rebuilt in the same order as in the
                                    ' first pass, so c1 − 1 points at the same gen slot that was
                                    ' rotated there.
                                    c1 = 0.0R
                                    For jitemp = 1 To nitem
                                        If (jitemp <> jitemo) Then
                                            If jk(Math.Min(jitemo, jitemp) - 1, Math.Max(jitemo, jitemp) - 1, 9) + jk(Math.Min(jitemo, jitemp) - 1, Math.Max(jitemo, jitemp) - 1, 10) = 2 Then

                                                c1 = c1 + 1
                                                If dispedge = 1 Then
                                                    .DrawLine(voropen, gen(jitemo - 1, CInt(c1 - 1), 1, 0, 0), -gen(jitemo - 1, CInt(c1 - 1), 1, 1, 0), gen(jitemo - 1, CInt(c1 - 1), 1, 0, 1), -gen(jitemo - 1, CInt(c1 - 1), 1, 1, 1))
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' The topological marker is centred on the item's tpg point,
                                    ' as in map type 0, and the label is drawn with its top-left
                                    ' corner at that point.
                                    redx = tpg(jitemo - 1, 0) - circlesize / 2
                                    redy = -tpg(jitemo - 1, 1) - circlesize / 2

                                    If displabel = 1 Then
                                        .DrawString(itemlabel(jitemo - 1), labelfnt, labelbrush, tpg(jitemo - 1, 0), -tpg(jitemo - 1, 1))
                                    End If

                                    If disptopo = 1 Then
                                        .FillEllipse(topobrush, redx, redy, circlesize, circlesize)
                                    End If

                                Next

                                ' When the rotated reference direction has negative depth, the seg
                                ' and gen shading and the triag2 polygon are painted again after
                                ' the cells, so they cover them. The items are redone in the same
                                ' depth order.
                                If ax001(ndim - 1) < 0.0F Then

                                    For jitemo1 = 1 To nitem
                                        jitemo = jnord(jitemo1 - 1)
                                        For k = 1 To jnvor(jitemo - 1, 3)
                                            Dim triag(3) As Point
                                            For i = 1 To 2
                                                For j = 1 To 2
                                                    triag((2 - j) * (i - 1) + (j - 1) * (4 - i)) = New Point(seg(jitemo - 1, k - 1, i - 1, 0, j - 1), -seg(jitemo - 1, k - 1, i - 1, 1, j - 1))
                                                Next
                                            Next
                                            Select Case maptype
                                                Case 1
                                                    If dispshade = 1 Then
                                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), triag, FillMode.Winding)
                                                    End If
                                            End Select
                                        Next

                                        ' Same neighbour count as before, so the overlay reaches
                                        ' the gen slots that match the first pass.
                                        c1 = 0.0R

                                        For jitemp = 1 To nitem

                                            If jitemp <> jitemo Then
                                                If jk(Math.Min(jitemo, jitemp) - 1, Math.Max(jitemo, jitemp) - 1, 9) + jk(Math.Min(jitemo, jitemp) - 1, Math.Max(jitemo, jitemp) - 1, 10) = 2 Then

                                                    c1 = c1 + 1

                                                    Dim triag(3) As Point

                                                    For ic = 1 To 2
                                                        For ip = 1 To 2
                                                            triag((2 - ip) * (ic - 1) + (ip - 1) * (4 - ic)) = New Point(gen(jitemo - 1, CInt(c1 - 1), ic - 1, 0, ip - 1), -gen(jitemo - 1, CInt(c1 - 1), ic - 1, 1, ip - 1))

                                                        Next
                                                    Next

                                                    If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), triag, FillMode.Winding)
                                                End If
                                            End If
                                        Next
                                    Next

                                    ' triag2 is filled here whatever the map type, whereas the
                                    ' fill before the cells applied only to type 1.
                                    If dispshade = 1 Then
                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), triag2, FillMode.Winding)
                                    End If
                                End If


                                If dispframe = 1 Then
                                    ' sign1 maps depth to an index: negative gives Sign(−1 + 1) =
                                    ' 0, while zero or positive gives Sign(1) or Sign(2) = 1. It
                                    ' picks which cir entry and which axs end to draw, and whether
                                    ' axis lines start at the origin (0) or at ax001 (1).
                                    sign1 = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                                    For ict = 1 To tlen
                                        .DrawLine(framepen, cir(ict - 1, sign1, 0, 0), -cir(ict - 1, sign1, 1, 0), cir(ict - 1, sign1, 0, 1), -cir(ict - 1, sign1, 1, 1))
                                    Next

                                    For j = 1 To arcpi.Length Step 2
                                        .DrawLine(framepen, sign1 * ax001(0), sign1 * -ax001(1), axs(j - 1, sign1, 0), -axs(j - 1, sign1, 1))
                                    Next

                                    ' Each odd-numbered axis gets a depth key equal to the sum of
                                    ' the ndim-th coordinates of its two ends. jnordarc carries
                                    ' the axis index through the sort, and there are four slots
                                    ' for four axes.
                                    Dim jnordarc(3) As Integer
                                    ReDim temp2t(3)

                                    c1 = 0
                                    For j = 1 To arcpi.Length Step 2
                                        c1 = c1 + 1
                                        jnordarc(CInt(c1 - 1)) = j
                                        temp2t(CInt(c1 - 1)) = 0.0R

                                        For i = 1 To 2
                                            temp2t(CInt(c1 - 1)) = temp2t(CInt(c1 - 1)) + axs(j - 1, i - 1, ndim - 1)
                                        Next
                                    Next

                                    ' After the ascending sort, slots 2 and 3 hold the two axes
                                    ' with the largest depth sums. Their end-to-end lines are
                                    ' redrawn on top.
                                    Array.Sort(temp2t, jnordarc)

                                    For jj = 3 To 4
                                        .DrawLine(framepen, axs(jnordarc(jj - 1) - 1, 0, 0), -axs(jnordarc(jj - 1) - 1, 0, 1), axs(jnordarc(jj - 1) - 1, 1, 0), -axs(jnordarc(jj - 1) - 1, 1, 1))
                                    Next

                                    ' If the two largest keys tie, the third is drawn as well. For
                                    ' example, sums (−2, −1, 1, 1) draw the axes in slots 1, 2 and
                                    ' 3.
                                    If temp2t(3) = temp2t(2) Then
                                        .DrawLine(framepen, axs(jnordarc(1) - 1, 0, 0), -axs(jnordarc(1) - 1, 0, 1), axs(jnordarc(1) - 1, 1, 0), -axs(jnordarc(1) - 1, 1, 1))
                                    End If
                                End If

                            End With
                    End Select
                End With
        End Select
    End Sub

End Class
