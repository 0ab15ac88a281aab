' Rotates the map's stored coordinates 10 degrees in the plane of their second and third
' components, then repaints the whole map picture from the rotated values. Each array is rotated
' in two steps: both new components go into its t-prefixed partner array, then they are copied
' back. The results are written back into the form's arrays, so the rotation adds up over repeated
' clicks. Map type 0 paints rings, axes and per-item rays and dots. Map types 1 and up paint
' shaded boundaries, colored cells, edges and points. In those types the items are painted in
' ascending order of their last component, so items with higher values are painted over the
' others.
Partial Public Class ATSPicForm
    Inherits Form

    ''' <summary>
    ''' Does nothing when maptype is 2; for every other value it replaces the bitmap and redraws. A
    ''' negative maptype matches neither inner case, so the picture is only cleared to white.
    ''' </summary>
    Private Sub DownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapDownButton.Click

        Select Case maptype

            Case Is <> 2

                ' Ten degrees in radians, about 0.1745. Any value rotated on each click returns to
                ' its start after 36 clicks, apart from floating-point rounding.
                cam = Math.PI / 180 * 10

                ' These are 1-based component numbers, and every use subtracts 1. Components 1 and
                ' 2 (zero-based) rotate, while component 0, the horizontal screen axis, is left
                ' alone.
                lc(0) = 2
                lc(1) = 3

                ' Every rotation below computes new a = a·cos − b·sin and new b = a·sin + b·cos.
                ' For example, a = 1 and b = 0 become a ≈ 0.985 and b ≈ 0.174.
                cs(0) = Math.Cos(cam)
                cs(1) = Math.Sin(cam)

                With MapPicBox
                    ' Fits a wpic by hpic area into the box by the smaller ratio, so all of it
                    ' stays visible without stretching. A 400x300 box with wpic = hpic = 200 gives
                    ' 1.5.
                    picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
                    ' A fresh bitmap sized to the current box means each click draws from scratch
                    ' instead of over the previous picture.
                    .Image = New Bitmap(.Size.Width, .Size.Height)
                    ' The previous Graphics is disposed before radmap is pointed at the new image.
                    ' All drawing below goes through radmap.
                    If radmap IsNot Nothing Then radmap.Dispose()
                    radmap = Graphics.FromImage(.Image)
                End With


                With radmap

                    .Clear(Color.White)

                    ' Puts coordinate (0,0) of every array at the centre of the box.
                    .TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)

                    ' Picks the factor without a branch. For maptype 1, Sign(0) is 0, so c1 =
                    ' picscale·toporatio; for any other value, |Sign| is 1, so c1 = picscale. With
                    ' picscale 1.5 and toporatio 0.8, maptype 1 gives 1.2.
                    c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
                    ' The scaling follows the translation, so it acts about the box centre. Once
                    ' the transform is set, c1 is free to be reused as a counter further down.
                    .ScaleTransform(c1, c1)

                    Select Case maptype

                        Case 0 '3次元トポグラ

                            With radmap

                                ' Holds one outline point per ring entry plus a closing point at
                                ' index tlen. This outline is filled as the outer shading.
                                Dim newpoint(tlen) As Point

                                For ni = 1 To tlen

                                    ' The last index of cir and arc selects one of the two
                                    ' endpoints of a segment. Both endpoints are rotated, so each
                                    ' segment stays rigid.
                                    For asp = 1 To 2 'アスペクト

                                        For i1 = 1 To cirpi.Length

                                            ' The result goes to tcir first because the next
                                            ' statement still needs the unrotated first component.
                                            ' Writing cir in place would feed the already rotated
                                            ' value into the second formula.
                                            tcir(CInt(ni - 1), i1 - 1, lc(0) - 1, asp - 1) = cir(CInt(ni - 1), i1 - 1, lc(0) - 1, asp - 1) * cs(0) - cir(CInt(ni - 1), i1 - 1, lc(1) - 1, asp - 1) * cs(1)
                                            tcir(CInt(ni - 1), i1 - 1, lc(1) - 1, asp - 1) = cir(CInt(ni - 1), i1 - 1, lc(0) - 1, asp - 1) * cs(1) + cir(CInt(ni - 1), i1 - 1, lc(1) - 1, asp - 1) * cs(0)
                                            For i2 = 1 To 2
                                                cir(CInt(ni - 1), i1 - 1, lc(i2 - 1) - 1, asp - 1) = tcir(CInt(ni - 1), i1 - 1, lc(i2 - 1) - 1, asp - 1)
                                            Next

                                        Next

                                        ' Arcs get the same endpoint-by-endpoint rotation as
                                        ' rings, over arcpi.Length entries.
                                        For i1 = 1 To arcpi.Length

                                            tarc(CInt(ni - 1), i1 - 1, lc(0) - 1, asp - 1) = arc(CInt(ni - 1), i1 - 1, lc(0) - 1, asp - 1) * cs(0) - arc(CInt(ni - 1), i1 - 1, lc(1) - 1, asp - 1) * cs(1)
                                            tarc(CInt(ni - 1), i1 - 1, lc(1) - 1, asp - 1) = arc(CInt(ni - 1), i1 - 1, lc(0) - 1, asp - 1) * cs(1) + arc(CInt(ni - 1), i1 - 1, lc(1) - 1, asp - 1) * cs(0)
                                            For i2 = 1 To 2
                                                arc(CInt(ni - 1), i1 - 1, lc(i2 - 1) - 1, asp - 1) = tarc(CInt(ni - 1), i1 - 1, lc(i2 - 1) - 1, asp - 1)
                                            Next

                                        Next

                                    Next

                                    ' The outline uses the first endpoint of each ni's first ring
                                    ' entry. Y is negated because screen Y grows downward in GDI+,
                                    ' while the map's second component grows upward.
                                    newpoint(ni - 1) = New Point(cir(CInt(ni - 1), 0, 0, 0), -cir(CInt(ni - 1), 0, 1, 0))

                                Next

                                If dispshade = 1 Then
                                    ' The closing point is the far endpoint of the last entry. It
                                    ' is set only when shading is on, and the later refill runs
                                    ' only under that same condition.
                                    newpoint(tlen) = New Point(cir(CInt(tlen - 1), 0, 0, 1), -cir(CInt(tlen - 1), 0, 1, 1))
                                    ' Winding mode fills every enclosed region even where the
                                    ' outline crosses itself; trgbA0 is this outer fill's alpha.
                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), newpoint, Drawing2D.FillMode.Winding)
                                End If

                                If dispframe = 1 Then

                                    For ni = 1 To tlen
                                        For i1 = 1 To cirpi.Length
                                            ' Each ring and arc entry is drawn as one line between
                                            ' its two endpoints.
                                            .DrawLine(framepen, cir(CInt(ni - 1), i1 - 1, 0, 0), -cir(CInt(ni - 1), i1 - 1, 1, 0), cir(CInt(ni - 1), i1 - 1, 0, 1), -cir(CInt(ni - 1), i1 - 1, 1, 1))
                                        Next

                                        For i1 = 1 To arcpi.Length
                                            .DrawLine(framepen, arc(CInt(ni - 1), i1 - 1, 0, 0), -arc(CInt(ni - 1), i1 - 1, 1, 0), arc(CInt(ni - 1), i1 - 1, 0, 1), -arc(CInt(ni - 1), i1 - 1, 1, 1))
                                        Next
                                    Next
                                End If

                                ' Only endpoint slot 0 of axs is rotated and used in this map
                                ' type. Each axis is drawn from the origin to that point.
                                For i1 = 1 To arcpi.Length

                                    taxs(CInt(i1 - 1), 0, lc(0) - 1) = axs(CInt(i1 - 1), 0, lc(0) - 1) * cs(0) - axs(CInt(i1 - 1), 0, lc(1) - 1) * cs(1)
                                    taxs(CInt(i1 - 1), 0, lc(1) - 1) = axs(CInt(i1 - 1), 0, lc(0) - 1) * cs(1) + axs(CInt(i1 - 1), 0, lc(1) - 1) * cs(0)

                                    For i2 = 1 To 2
                                        axs(CInt(i1 - 1), 0, lc(i2 - 1) - 1) = taxs(CInt(i1 - 1), 0, lc(i2 - 1) - 1)
                                    Next

                                    If dispframe = 1 Then
                                        .DrawLine(framepen, 0, 0, axs(CInt(i1 - 1), 0, 0), -axs(CInt(i1 - 1), 0, 1))
                                    End If

                                Next

                                ' Four axis captions are rotated like the geometry, so each
                                ' caption follows its axis. DrawString puts the caption's top-left
                                ' corner at the rotated point.
                                For i1 = 1 To 4

                                    tstx(CInt(i1 - 1), lc(0) - 1) = stx(CInt(i1 - 1), lc(0) - 1) * cs(0) - stx(CInt(i1 - 1), lc(1) - 1) * cs(1)
                                    tstx(CInt(i1 - 1), lc(1) - 1) = stx(CInt(i1 - 1), lc(0) - 1) * cs(1) + stx(CInt(i1 - 1), lc(1) - 1) * cs(0)

                                    For i2 = 1 To 2
                                        stx(CInt(i1 - 1), lc(i2 - 1) - 1) = tstx(CInt(i1 - 1), lc(i2 - 1) - 1)
                                    Next

                                    If dispframe = 1 Then
                                        .DrawString(staxis(CInt(i1 - 1)), zahyofnt, framebrush, stx(CInt(i1 - 1), 0), -stx(CInt(i1 - 1), 1))
                                    End If

                                Next

                                ' Each item has three points: the label anchor lbl, the point ats
                                ' and the point dom. All three are rotated before anything for
                                ' that item is drawn.
                                For ni = 1 To nitem

                                    tlbl(CInt(ni - 1), lc(0) - 1) = lbl(CInt(ni - 1), lc(0) - 1) * cs(0) - lbl(CInt(ni - 1), lc(1) - 1) * cs(1)
                                    tlbl(CInt(ni - 1), lc(1) - 1) = lbl(CInt(ni - 1), lc(0) - 1) * cs(1) + lbl(CInt(ni - 1), lc(1) - 1) * cs(0)

                                    tats(CInt(ni - 1), lc(0) - 1) = ats(CInt(ni - 1), lc(0) - 1) * cs(0) - ats(CInt(ni - 1), lc(1) - 1) * cs(1)
                                    tats(CInt(ni - 1), lc(1) - 1) = ats(CInt(ni - 1), lc(0) - 1) * cs(1) + ats(CInt(ni - 1), lc(1) - 1) * cs(0)

                                    tdom(CInt(ni - 1), lc(0) - 1) = dom(CInt(ni - 1), lc(0) - 1) * cs(0) - dom(CInt(ni - 1), lc(1) - 1) * cs(1)
                                    tdom(CInt(ni - 1), lc(1) - 1) = dom(CInt(ni - 1), lc(0) - 1) * cs(1) + dom(CInt(ni - 1), lc(1) - 1) * cs(0)

                                    For i2 = 1 To 2
                                        lbl(CInt(ni - 1), lc(i2 - 1) - 1) = tlbl(CInt(ni - 1), lc(i2 - 1) - 1)
                                        ats(CInt(ni - 1), lc(i2 - 1) - 1) = tats(CInt(ni - 1), lc(i2 - 1) - 1)
                                        dom(CInt(ni - 1), lc(i2 - 1) - 1) = tdom(CInt(ni - 1), lc(i2 - 1) - 1)
                                    Next

                                    ' FillEllipse takes the bounding box's top-left corner, so
                                    ' half of circlesize is subtracted to centre the dot. A point
                                    ' at (10, −4) with circlesize 6 gives a box at (7, 1).
                                    redx = ats(CInt(ni - 1), 0) - circlesize / 2
                                    redy = -ats(CInt(ni - 1), 1) - circlesize / 2
                                    orax = dom(CInt(ni - 1), 0) - circlesize / 2
                                    oray = -dom(CInt(ni - 1), 1) - circlesize / 2

                                    ' The in-ray runs from the origin to ats, and the out-ray runs
                                    ' from ats to dom. Dots are filled after the label, so they
                                    ' paint over it.
                                    If dispinray = 1 Then
                                        .DrawLine(coordpen, 0, 0, ats(CInt(ni - 1), 0), -ats(CInt(ni - 1), 1))
                                    End If

                                    If dispoutray = 1 Then
                                        .DrawLine(domepen, ats(CInt(ni - 1), 0), -ats(CInt(ni - 1), 1), dom(CInt(ni - 1), 0), -dom(CInt(ni - 1), 1))
                                    End If

                                    If displabel = 1 Then
                                        .DrawString(itemlabel(CInt(ni - 1)), labelfnt, labelbrush, lbl(CInt(ni - 1), 0), -lbl(CInt(ni - 1), 1))
                                    End If

                                    If dispcoord = 1 Then
                                        .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                                    End If

                                    If dispdome = 1 Then
                                        .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
                                    End If

                                Next

                                '原点のアイテム数
                                tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
                                ' ax001 is rotated the same way. Its last component, index ndim −
                                ' 1, decides whether shading is painted again over the items.
                                tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
                                For i2 = 1 To 2
                                    ax001(lc(i2 - 1) - 1) = tax001(lc(i2 - 1) - 1)
                                Next

                                ' When that component is negative, the translucent outline is
                                ' filled a second time after the items, so it lies over them.
                                ' Otherwise the items stay above the single earlier fill.
                                If dispshade = 1 AndAlso ax001(ndim - 1) < 0 Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), newpoint, Drawing2D.FillMode.Winding)
                                End If

                            End With

                        ' Map types 1 and up; type 2 never gets here.
                        Case Is >= 1 '2次元トポ

                            With radmap


                                ' sortedfs starts as the item numbers 1 to nitem, and ar gets each
                                ' item's last component after rotation. Sorting ar then reorders
                                ' sortedfs into the painting order.
                                Dim sortedfs(nitem - 1) As Integer

                                Dim ar(nitem - 1) As Double


                                For ni = 1 To nitem

                                    sortedfs(ni - 1) = ni

                                    ttpg(CInt(ni - 1), lc(0) - 1) = tpg(CInt(ni - 1), lc(0) - 1) * cs(0) - tpg(CInt(ni - 1), lc(1) - 1) * cs(1)
                                    ttpg(CInt(ni - 1), lc(1) - 1) = tpg(CInt(ni - 1), lc(0) - 1) * cs(1) + tpg(CInt(ni - 1), lc(1) - 1) * cs(0)

                                    For i2 = 1 To 2
                                        tpg(CInt(ni - 1), lc(i2 - 1) - 1) = ttpg(CInt(ni - 1), lc(i2 - 1) - 1)
                                    Next

                                    ar(CInt(ni - 1)) = tpg(CInt(ni - 1), ndim - 1)


                                Next

                                ' Array.Sort with a keys array and an items array reorders both by
                                ' ascending key. For example, ar = {0.5, −0.2, 0.1} gives sortedfs
                                ' = {2, 3, 1}, so item 1 is painted last.
                                Array.Sort(ar, sortedfs)


                                For ni = 1 To nitem

                                    Dim nj As Integer

                                    ' nj is a 1-based item number, hence the −1 on every index.
                                    nj = sortedfs(ni - 1)


                                    ' Column 3 of jnvor is the count of seg quadrilaterals for
                                    ' this item.
                                    For ik = 1 To jnvor(CInt(nj - 1), 3)

                                        Dim segpoint(3) As Point '境界の4頂点

                                        For j2 = 1 To 2

                                            For j3 = 1 To 2

                                                ' This is the only place seg is rotated. The later
                                                ' edge pass and the refill only read it, so they
                                                ' depend on coming after this loop.
                                                tseg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(0) - 1, j3 - 1) = seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(0) - 1, j3 - 1) * cs(0) - seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(1) - 1, j3 - 1) * cs(1)
                                                tseg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(1) - 1, j3 - 1) = seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(0) - 1, j3 - 1) * cs(1) + seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(1) - 1, j3 - 1) * cs(0)

                                                For i2 = 1 To 2
                                                    seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(i2 - 1) - 1, j3 - 1) = tseg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), lc(i2 - 1) - 1, j3 - 1)
                                                Next

                                                ' Maps (j2, j3) to slots (1,1)→0, (2,1)→1, (2,2)→2,
                                                ' (1,2)→3. The corners then go around the
                                                ' quadrilateral instead of across it.
                                                segpoint((2 - j3) * (j2 - 1) + (j3 - 1) * (4 - j2)) = New Point(seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), 0, j3 - 1), -seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), 1, j3 - 1))

                                            Next

                                        Next

                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), segpoint, Drawing2D.FillMode.Winding)
                                        End If

                                    Next

                                    ' c1 now counts qualifying neighbours. It indexes gen's second
                                    ' dimension, so gen entries follow the running count of
                                    ' qualifying pairs, not ib.
                                    c1 = 0

                                    ''項点ごとの重心 導関数用
                                    For ib = 1 To nitem
                                        If ib <> nj Then

                                            ' jk stores each pair once with the smaller item
                                            ' number first, so Min and Max make the lookup
                                            ' order-free. A pair qualifies when entries 9 and 10
                                            ' sum to 2. Every pass over gen repeats this test in
                                            ' the same ib order, which keeps c1 on the same entry.
                                            If jk(Math.Min(nj, ib) - 1, Math.Max(nj, ib) - 1, 9) + jk(Math.Min(nj, ib) - 1, Math.Max(nj, ib) - 1, 10) = 2 Then
                                                c1 = c1 + 1

                                                Dim genpoint(3) As Point '境界の4頂点

                                                For j2 = 1 To 2

                                                    For j3 = 1 To 2
                                                        ' gen is rotated only here; the edge and refill
                                                        ' passes read the stored result.
                                                        tgen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(0) - 1, j3 - 1) = gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(0) - 1, j3 - 1) * cs(0) - gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(1) - 1, j3 - 1) * cs(1)
                                                        tgen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(1) - 1, j3 - 1) = gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(0) - 1, j3 - 1) * cs(1) + gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(1) - 1, j3 - 1) * cs(0)

                                                        For i2 = 1 To 2
                                                            gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(i2 - 1) - 1, j3 - 1) = tgen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), lc(i2 - 1) - 1, j3 - 1)
                                                        Next

                                                        genpoint((2 - j3) * (j2 - 1) + (j3 - 1) * (4 - j2)) = New Point(gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), 0, j3 - 1), -gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), 1, j3 - 1))

                                                    Next

                                                Next

                                                If dispshade = 1 Then
                                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), genpoint, Drawing2D.FillMode.Winding)
                                                End If

                                            End If
                                        End If
                                    Next

                                Next

                                ' The outline is built after the cells, and it serves both the
                                ' type-1 fill and the refill further down.
                                Dim newpoint(tlen) As Point

                                For ni = 1 To tlen
                                    For i7 = 1 To 2 'アスペクト

                                        ' Only the first two cir entries per ni are rotated and
                                        ' drawn here. Type 0 walks all cirpi.Length entries.
                                        For i1 = 1 To 2

                                            tcir(CInt(ni - 1), i1 - 1, lc(0) - 1, i7 - 1) = cir(CInt(ni - 1), i1 - 1, lc(0) - 1, i7 - 1) * cs(0) - cir(CInt(ni - 1), i1 - 1, lc(1) - 1, i7 - 1) * cs(1)
                                            tcir(CInt(ni - 1), i1 - 1, lc(1) - 1, i7 - 1) = cir(CInt(ni - 1), i1 - 1, lc(0) - 1, i7 - 1) * cs(1) + cir(CInt(ni - 1), i1 - 1, lc(1) - 1, i7 - 1) * cs(0)

                                            For i2 = 1 To 2
                                                cir(CInt(ni - 1), i1 - 1, lc(i2 - 1) - 1, i7 - 1) = tcir(CInt(ni - 1), i1 - 1, lc(i2 - 1) - 1, i7 - 1)
                                            Next

                                        Next

                                    Next

                                    If dispframe = 1 Then

                                        For i7 = 1 To 2
                                            .DrawLine(framepen, cir(CInt(ni - 1), i7 - 1, 0, 0), -cir(CInt(ni - 1), i7 - 1, 1, 0), cir(CInt(ni - 1), i7 - 1, 0, 1), -cir(CInt(ni - 1), i7 - 1, 1, 1))
                                        Next

                                    End If

                                    newpoint(ni - 1) = New Point(cir(CInt(ni - 1), 0, 0, 0), -cir(CInt(ni - 1), 0, 1, 0))

                                Next

                                ' Unlike type 0, the closing point is set whether or not shading
                                ' is on.
                                newpoint(tlen) = New Point(cir(CInt(tlen - 1), 0, 0, 1), -cir(CInt(tlen - 1), 0, 1, 1))

                                Select Case maptype

                                    ' The outer fill at this point is drawn for type 1 only.
                                    ' Higher types get it only in the refill, when ax001's last
                                    ' component is negative.
                                    Case 1

                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), newpoint, Drawing2D.FillMode.Winding)
                                        End If

                                End Select

                                tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
                                tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
                                For i2 = 1 To 2
                                    ax001(lc(i2 - 1) - 1) = tax001(lc(i2 - 1) - 1)
                                Next

                                ' Step 2 visits the odd entries 1, 3, 5 and so on. For each one,
                                ' both endpoint slots are rotated.
                                For i1 = 1 To arcpi.Length Step 2

                                    For si = 1 To 2
                                        taxs(CInt(i1 - 1), si - 1, lc(0) - 1) = axs(CInt(i1 - 1), si - 1, lc(0) - 1) * cs(0) - axs(CInt(i1 - 1), si - 1, lc(1) - 1) * cs(1)
                                        taxs(CInt(i1 - 1), si - 1, lc(1) - 1) = axs(CInt(i1 - 1), si - 1, lc(0) - 1) * cs(1) + axs(CInt(i1 - 1), si - 1, lc(1) - 1) * cs(0)

                                        For i2 = 1 To 2
                                            axs(CInt(i1 - 1), si - 1, lc(i2 - 1) - 1) = taxs(CInt(i1 - 1), si - 1, lc(i2 - 1) - 1)
                                        Next
                                    Next

                                    If dispframe = 1 Then
                                        ' Each axis gets a line from the origin to slot 0, a line
                                        ' from ax001 to slot 1 for type 1, and a line joining the
                                        ' two slots.
                                        .DrawLine(framepen, 0, 0, axs(CInt(i1 - 1), 0, 0), -axs(CInt(i1 - 1), 0, 1))

                                        Select Case maptype
                                            Case 1
                                                .DrawLine(framepen, ax001(0), -ax001(1), axs(CInt(i1 - 1), 1, 0), -axs(CInt(i1 - 1), 1, 1))
                                        End Select

                                        .DrawLine(framepen, axs(CInt(i1 - 1), 0, 0), -axs(CInt(i1 - 1), 0, 1), axs(CInt(i1 - 1), 1, 0), -axs(CInt(i1 - 1), 1, 1))
                                    End If


                                Next

                                For i1 = 1 To 4

                                    tstx(CInt(i1 - 1), lc(0) - 1) = stx(CInt(i1 - 1), lc(0) - 1) * cs(0) - stx(CInt(i1 - 1), lc(1) - 1) * cs(1)
                                    tstx(CInt(i1 - 1), lc(1) - 1) = stx(CInt(i1 - 1), lc(0) - 1) * cs(1) + stx(CInt(i1 - 1), lc(1) - 1) * cs(0)

                                    For i2 = 1 To 2
                                        stx(CInt(i1 - 1), lc(i2 - 1) - 1) = tstx(CInt(i1 - 1), lc(i2 - 1) - 1)
                                    Next

                                    If dispframe = 1 Then
                                        .DrawString(staxis(CInt(i1 - 1)), zahyofnt, framebrush, stx(CInt(i1 - 1), 0), -stx(CInt(i1 - 1), 1))
                                    End If

                                Next

                                For ni = 1 To nitem

                                    Dim nj As Integer
                                    nj = sortedfs(ni - 1)

                                    ' Column 0 of jnvor is the count of vpo vertices for this
                                    ' item.
                                    For i1 = 1 To jnvor(CInt(nj - 1), 0)
                                        tvpo(CInt(nj - 1), CInt(i1 - 1), lc(0) - 1) = vpo(CInt(nj - 1), CInt(i1 - 1), lc(0) - 1) * cs(0) - vpo(CInt(nj - 1), CInt(i1 - 1), lc(1) - 1) * cs(1)
                                        tvpo(CInt(nj - 1), CInt(i1 - 1), lc(1) - 1) = vpo(CInt(nj - 1), CInt(i1 - 1), lc(0) - 1) * cs(1) + vpo(CInt(nj - 1), CInt(i1 - 1), lc(1) - 1) * cs(0)
                                        For i2 = 1 To 2
                                            vpo(CInt(nj - 1), CInt(i1 - 1), lc(i2 - 1) - 1) = tvpo(CInt(nj - 1), CInt(i1 - 1), lc(i2 - 1) - 1)
                                        Next
                                    Next

                                    ' Fills triangles over vertex triples: ie1 < ie2 runs over
                                    ' pairs and ie3 over every vertex. Four vertices give 3 pairs
                                    ' × 4 = 12 fills, each in the item's jrgb color with alpha
                                    ' rgbA.
                                    If jnvor(CInt(nj - 1), 0) >= 3 Then

                                        '境界上の点
                                        For ie1 = 1 To jnvor(CInt(nj - 1), 0) - 2
                                            For ie2 = ie1 + 1 To jnvor(CInt(nj - 1), 0) - 1
                                                For ie3 = 1 To jnvor(CInt(nj - 1), 0)

                                                    Dim genpoint(2) As Point '境界の4頂点

                                                    genpoint(0) = New Point(vpo(CInt(nj - 1), CInt(ie1 - 1), 0), -vpo(CInt(nj - 1), CInt(ie1 - 1), 1))
                                                    genpoint(1) = New Point(vpo(CInt(nj - 1), CInt(ie2 - 1), 0), -vpo(CInt(nj - 1), CInt(ie2 - 1), 1))
                                                    genpoint(2) = New Point(vpo(CInt(nj - 1), CInt(ie3 - 1), 0), -vpo(CInt(nj - 1), CInt(ie3 - 1), 1))

                                                    If dispcell = 1 Then
                                                        .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(CInt(nj - 1), 0), jrgb(CInt(nj - 1), 1), jrgb(CInt(nj - 1), 2))), genpoint, Drawing2D.FillMode.Winding)
                                                    End If

                                                Next
                                            Next
                                        Next


                                    End If

                                    ' Columns 1 to maxmarjnpair give each vli polygon's point
                                    ' count. A zero count skips that polygon, and genpoint is
                                    ' sized to the count.
                                    For im = 1 To maxmarjnpair

                                        If jnvor(CInt(nj - 1), im) > 0 Then

                                            Dim genpoint(jnvor(CInt(nj - 1), im) - 1) As Point '境界の4頂点

                                            For i1 = 1 To jnvor(CInt(nj - 1), im)

                                                tvli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(0) - 1) = vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(0) - 1) * cs(0) - vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(1) - 1) * cs(1)
                                                tvli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(1) - 1) = vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(0) - 1) * cs(1) + vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(1) - 1) * cs(0)

                                                For i2 = 1 To 2
                                                    vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(i2 - 1) - 1) = tvli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), lc(i2 - 1) - 1)
                                                Next

                                                genpoint(i1 - 1) = New Point(vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), 0), -vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), 1))

                                            Next

                                            If dispcell = 1 Then
                                                .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(CInt(nj - 1), 0), jrgb(CInt(nj - 1), 1), jrgb(CInt(nj - 1), 2))), genpoint, Drawing2D.FillMode.Winding)
                                            End If

                                        End If

                                    Next

                                    ' Each vli polygon's edge is an open chain of count − 1 lines
                                    ' between consecutive points, not closed back to the first
                                    ' point.
                                    For im = 1 To maxmarjnpair
                                        If jnvor(CInt(nj - 1), im) > 0 Then
                                            For i1 = 1 To jnvor(CInt(nj - 1), im) - 1
                                                If dispedge = 1 Then
                                                    .DrawLine(voropen, vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), 0), -vli(CInt(nj - 1), CInt(im - 1), CInt(i1 - 1), 1), vli(CInt(nj - 1), CInt(im - 1), CInt(i1), 0), -vli(CInt(nj - 1), CInt(im - 1), CInt(i1), 1))
                                                End If
                                            Next
                                        End If
                                    Next

                                    ' Only side j2 = 1 of each already rotated quadrilateral is
                                    ' drawn as an edge, from endpoint slot 0 to slot 1.
                                    For ik = 1 To jnvor(CInt(nj - 1), 3)

                                        Dim segpoint(3) As Point '境界の4頂点

                                        For j2 = 1 To 2

                                            For j3 = 1 To 2
                                                segpoint((2 - j3) * (j2 - 1) + (j3 - 1) * (4 - j2)) = New Point(seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), 0, j3 - 1), -seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), 1, j3 - 1))
                                            Next

                                        Next


                                        If dispedge = 1 Then
                                            .DrawLine(voropen, seg(CInt(nj - 1), CInt(ik - 1), 1, 0, 0), -seg(CInt(nj - 1), CInt(ik - 1), 1, 1, 0), seg(CInt(nj - 1), CInt(ik - 1), 1, 0, 1), -seg(CInt(nj - 1), CInt(ik - 1), 1, 1, 1))
                                        End If

                                    Next

                                    ' Recounts qualifying pairs with the same test and order as
                                    ' the shading pass, so c1 again matches the stored gen
                                    ' entries. Only side 1 is drawn here too.
                                    c1 = 0
                                    For ib = 1 To nitem
                                        If ib <> nj Then

                                            If jk(Math.Min(nj, ib) - 1, Math.Max(nj, ib) - 1, 9) + jk(Math.Min(nj, ib) - 1, Math.Max(nj, ib) - 1, 10) = 2 Then
                                                c1 = c1 + 1

                                                If dispedge = 1 Then
                                                    .DrawLine(voropen, gen(CInt(nj - 1), CInt(c1 - 1), 1, 0, 0), -gen(CInt(nj - 1), CInt(c1 - 1), 1, 1, 0), gen(CInt(nj - 1), CInt(c1 - 1), 1, 0, 1), -gen(CInt(nj - 1), CInt(c1 - 1), 1, 1, 1))
                                                End If

                                            End If
                                        End If
                                    Next

                                    ' tpg was rotated before sorting. The dot is centred on it as
                                    ' in type 0 and is drawn after the label.
                                    redx = tpg(CInt(nj - 1), 0) - circlesize / 2
                                    redy = -tpg(CInt(nj - 1), 1) - circlesize / 2

                                    If displabel = 1 Then
                                        .DrawString(itemlabel(CInt(nj - 1)), labelfnt, labelbrush, tpg(CInt(nj - 1), 0), -tpg(CInt(nj - 1), 1))
                                    End If

                                    If disptopo = 1 Then
                                        .FillEllipse(topobrush, redx, redy, circlesize, circlesize)
                                    End If


                                Next

                                ' When ax001's last component is negative, the boundary shading is
                                ' repeated in the same sorted order over cells, edges and points.
                                ' The outer outline fill follows it.
                                If ax001(ndim - 1) < 0 Then

                                    For ni = 1 To nitem

                                        Dim nj As Integer
                                        nj = sortedfs(ni - 1)

                                        For ik = 1 To jnvor(CInt(nj - 1), 3)

                                            Dim segpoint(3) As Point '境界の4頂点

                                            For j2 = 1 To 2

                                                For j3 = 1 To 2
                                                    segpoint((2 - j3) * (j2 - 1) + (j3 - 1) * (4 - j2)) = New Point(seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), 0, j3 - 1), -seg(CInt(nj - 1), CInt(ik - 1), CInt(j2 - 1), 1, j3 - 1))
                                                Next

                                            Next


                                            ' The seg refill runs for type 1 only, while the gen
                                            ' refill below runs for every type from 1 up.
                                            Select Case maptype

                                                Case 1

                                                    If dispshade = 1 Then
                                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), segpoint, Drawing2D.FillMode.Winding)
                                                    End If

                                            End Select
                                        Next

                                        c1 = 0

                                        ''項点ごとの重心 導関数用
                                        For ib = 1 To nitem
                                            If ib <> nj Then

                                                If jk(Math.Min(nj, ib) - 1, Math.Max(nj, ib) - 1, 9) + jk(Math.Min(nj, ib) - 1, Math.Max(nj, ib) - 1, 10) = 2 Then
                                                    c1 = c1 + 1

                                                    Dim genpoint(3) As Point '境界の4頂点

                                                    For j2 = 1 To 2

                                                        For j3 = 1 To 2
                                                            genpoint((2 - j3) * (j2 - 1) + (j3 - 1) * (4 - j2)) = New Point(gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), 0, j3 - 1), -gen(CInt(nj - 1), CInt(c1 - 1), CInt(j2 - 1), 1, j3 - 1))
                                                        Next

                                                    Next

                                                    If dispshade = 1 Then
                                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), genpoint, Drawing2D.FillMode.Winding)
                                                    End If

                                                End If
                                            End If
                                        Next

                                    Next

                                    If dispshade = 1 Then
                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), newpoint, Drawing2D.FillMode.Winding)
                                    End If
                                End If

                                '外側にアスペクト軸
                                If dispframe = 1 Then

                                    Dim ms As Integer
                                    ' ms is 0 when ax001's last component is negative and 1
                                    ' otherwise. Sign(−k)+1 = 0, Sign(0)+1 = 1 and Sign(k)+1 = 2,
                                    ' whose signs are 0, 1 and 1.
                                    ms = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                                    For ni = 1 To tlen
                                        ' ms picks which of the first two cir entries gets
                                        ' outlined. The axes below start at the origin when ms is
                                        ' 0 and at ax001 when ms is 1, and end at slot ms.
                                        .DrawLine(framepen, cir(CInt(ni - 1), ms, 0, 0), -cir(CInt(ni - 1), ms, 1, 0), cir(CInt(ni - 1), ms, 0, 1), -cir(CInt(ni - 1), ms, 1, 1))
                                    Next

                                    For i1 = 1 To arcpi.Length Step 2
                                        .DrawLine(framepen, ms * ax001(0), ms * -ax001(1), axs(CInt(i1 - 1), ms, 0), -axs(CInt(i1 - 1), ms, 1))
                                    Next

                                    ' There are four slots, one per odd axis entry, so this part
                                    ' expects arcpi.Length to give exactly four odd indices (7 or
                                    ' 8).
                                    Dim sarr(3) As Integer
                                    Dim aarr(3) As Double

                                    c1 = 0
                                    For i1 = 1 To arcpi.Length Step 2
                                        c1 = c1 + 1
                                        sarr(CInt(c1 - 1)) = i1
                                        aarr(CInt(c1 - 1)) = 0

                                        For ia = 1 To 2
                                            ' The sort key is the sum of the last component over
                                            ' both endpoint slots of that axis.
                                            aarr(CInt(c1 - 1)) = aarr(CInt(c1 - 1)) + axs(CInt(i1 - 1), CInt(ia - 1), CInt(ndim - 1))
                                        Next


                                    Next

                                    ' Sorting aarr ascending carries the axis numbers in sarr
                                    ' along. Positions 2 and 3 then hold the two axes with the
                                    ' largest sums, and those are drawn.
                                    Array.Sort(aarr, sarr)

                                    For i1 = 3 To 4
                                        .DrawLine(framepen, axs(CInt(sarr(CInt(i1 - 1)) - 1), 0, 0), -axs(CInt(sarr(CInt(i1 - 1)) - 1), 0, 1), axs(CInt(sarr(CInt(i1 - 1)) - 1), 1, 0), -axs(CInt(sarr(CInt(i1 - 1)) - 1), 1, 1))
                                    Next

                                    ' On a tie between the two largest sums, the next axis down is
                                    ' drawn as well. Sums {−0.4, 0.1, 0.6, 0.6} draw the axes with
                                    ' 0.6, 0.6 and 0.1.
                                    If aarr(3) = aarr(2) Then
                                        .DrawLine(framepen, axs(CInt(sarr(1) - 1), 0, 0), -axs(CInt(sarr(1) - 1), 0, 1), axs(CInt(sarr(1) - 1), 1, 0), -axs(CInt(sarr(1) - 1), 1, 1))
                                    End If


                                End If

                            End With

                    End Select

                End With
        End Select

    End Sub

End Class
