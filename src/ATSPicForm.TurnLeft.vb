' Rotates the stored map geometry by a fixed 10 degrees on each click and redraws it onto a fresh
' bitmap in MapPicBox. Every coordinate array is a class-level field that is overwritten in place,
' so successive clicks add up and any other code reading these arrays sees the turned coordinates.
' Each point is rotated in the plane of its components 0 and 2. It is then plotted around the box
' centre with component 0 as screen x and the negated component 1 as screen y. maptype 0 draws
' circles, arc spokes, axis labels and items with their rays. maptype 1 and above sort items by
' depth and draw shading quads, cells, edges and the frame, while maptype 2 returns before
' touching anything.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each click turns the picture by one more 10 degree step, so N clicks give 10*N degrees in
    ''' total. Within each mode the drawing order decides what ends up on top, because later fills
    ''' and lines paint over earlier ones.
    ''' </summary>
    Private Sub ToLeftButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapToLeftButton.Click

        Dim i, j As Integer
        Dim pg As Graphics

        'Graphics初期化
        If maptype = 2 Then Exit Sub

        ' The label font is rebuilt from ffamily and labelfs on every redraw, so a changed family
        ' or size takes effect here. The old font is disposed first to release its handle.
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, CSng(labelfs))

        ' 10 degrees in radians, about 0.1745; cs caches cos ≈ 0.9848 and sin ≈ 0.1736.
        cam = 10.0# * Math.PI / 180.0#

        ' lc holds 1-based component numbers for the rotation plane, and every index below
        ' subtracts 1, giving components 0 and 2. Component 1, which is drawn as vertical, is
        ' never changed, so the picture turns about the vertical screen axis. For example, a point
        ' with component 0 = 1 and component 2 = 0 becomes 0.9848 and 0.1736 after one click.
        lc(0) = 1
        lc(1) = 3
        cs(0) = Math.Cos(cam)
        cs(1) = Math.Sin(cam)
        With MapPicBox
            ' Fits a wpic by hpic area into the box using the tighter ratio; a 400x300 box with
            ' wpic = hpic = 200 gives min(2, 1.5) = 1.5.
            picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
            ' A new bitmap is made at the current box size, so a resized box is redrawn at its new
            ' size. The previous Graphics is disposed before radmap is pointed at the new image.
            .Image = New Bitmap(.Size.Width, .Size.Height)
            If radmap IsNot Nothing Then radmap.Dispose()
            radmap = Graphics.FromImage(.Image)
        End With


        With radmap
            .Clear(Color.White)
            ' Moves the data origin to the box centre. Every draw call below negates component 1,
            ' so positive values go up the screen.
            .TranslateTransform(CSng(MapPicBox.Size.Width / 2), CSng(MapPicBox.Size.Height / 2))
            ' For maptype 1, Sign(0) = 0, so c1 = picscale * toporatio. For any other maptype the
            ' absolute sign is 1, so c1 = picscale. After the transform is set, c1 is reused below
            ' as a plain counter.
            c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
            .ScaleTransform(CSng(c1), CSng(c1))
            Select Case maptype
                Case 0

                    ' pg is only an alias for radmap; both name the same Graphics.
                    pg = radmap
                    'ATS/CIR
                    Dim pots(tlen) As Point

                    ' Each circle or arc segment stores two endpoints, selected by the last index
                    ' k, and both are rotated. tcir and tarc hold the new pair so that the second
                    ' formula still reads the unrotated component 0. Writing straight into cir or
                    ' arc would rotate the second component using an already-changed first one.
                    For t As Object = 1 To tlen
                        For k = 1 To 2
                            For j = 1 To cirpi.Length 'Circle
                                tcir(t - 1, j - 1, lc(0) - 1, k - 1) = cir(t - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - cir(t - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                tcir(t - 1, j - 1, lc(1) - 1, k - 1) = cir(t - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + cir(t - 1, j - 1, lc(1) - 1, k - 1) * cs(0)
                                For n = 1 To 2
                                    cir(t - 1, j - 1, lc(n - 1) - 1, k - 1) = tcir(t - 1, j - 1, lc(n - 1) - 1, k - 1)
                                Next
                            Next
                            For j = 1 To arcpi.Length 'Arc
                                tarc(t - 1, j - 1, lc(0) - 1, k - 1) = arc(t - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - arc(t - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                tarc(t - 1, j - 1, lc(1) - 1, k - 1) = arc(t - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + arc(t - 1, j - 1, lc(1) - 1, k - 1) * cs(0)
                                For q = 1 To 2
                                    arc(t - 1, j - 1, lc(q - 1) - 1, k - 1) = tarc(t - 1, j - 1, lc(q - 1) - 1, k - 1)
                                Next
                            Next
                        Next

                        ' The first endpoint of segment 0 of each circle t becomes one vertex of
                        ' the shade outline. pots has tlen + 1 slots, and the last slot is filled
                        ' only when shading is on.
                        pots(t - 1) = New Point(CInt(cir(t - 1, 0, 0, 0)), CInt(-cir(t - 1, 0, 1, 0)))
                    Next
                    If dispshade = 1 Then
                        ' The closing vertex is the far endpoint of the last circle's first
                        ' segment, which completes the tlen + 1 points.
                        pots(tlen) = New Point(CInt(cir(tlen - 1, 0, 0, 1)), CInt(-cir(tlen - 1, 0, 1, 1)))
                        ' This fill is drawn before the frame and items, so they appear over it.
                        pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), pots, Drawing2D.FillMode.Winding)
                    End If

                    If dispframe = 1 Then
                        For t As Object = 1 To tlen
                            For j = 1 To cirpi.Length 'Circle
                                pg.DrawLine(framepen, cir(t - 1, j - 1, 0, 0), -cir(t - 1, j - 1, 1, 0), cir(t - 1, j - 1, 0, 1), -cir(t - 1, j - 1, 1, 1))
                            Next j
                            For j = 1 To arcpi.Length 'Arc
                                pg.DrawLine(framepen, arc(t - 1, j - 1, 0, 0), -arc(t - 1, j - 1, 1, 0), arc(t - 1, j - 1, 0, 1), -arc(t - 1, j - 1, 1, 1))
                            Next j
                        Next t
                    End If

                    ' In this mode only endpoint 0 of each arc spoke is rotated, and it is drawn
                    ' as a line from the origin.
                    For j = 1 To arcpi.Length 'Arc
                        taxs(j - 1, 0, lc(0) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(0) - axs(j - 1, 0, lc(1) - 1) * cs(1)
                        taxs(j - 1, 0, lc(1) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(1) + axs(j - 1, 0, lc(1) - 1) * cs(0)
                        For k = 1 To 2
                            axs(j - 1, 0, lc(k - 1) - 1) = taxs(j - 1, 0, lc(k - 1) - 1)
                        Next
                        If dispframe = 1 Then
                            pg.DrawLine(framepen, 0.0!, 0.0!, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))
                        End If

                    Next j

                    ' The four axis-label anchors in stx are rotated along with everything else
                    ' and carry the staxis texts.
                    For i = 1 To 4
                        tstx(i - 1, lc(0) - 1) = stx(i - 1, lc(0) - 1) * cs(0) - stx(i - 1, lc(1) - 1) * cs(1)
                        tstx(i - 1, lc(1) - 1) = stx(i - 1, lc(0) - 1) * cs(1) + stx(i - 1, lc(1) - 1) * cs(0)
                        For k = 1 To 2
                            stx(i - 1, lc(k - 1) - 1) = tstx(i - 1, lc(k - 1) - 1)
                        Next k
                        If dispframe = 1 Then
                            pg.DrawString(CStr(staxis(i - 1)), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                        End If
                    Next i

                    ' The label point, item point (ats) and dome point (dom) of each item are
                    ' rotated together, so the ray from ats to dom keeps its shape. The results
                    ' are narrowed with CSng when they are stored back.
                    For i = 1 To nitem

                        tlbl(i - 1, lc(0) - 1) = lbl(i - 1, lc(0) - 1) * cs(0) - lbl(i - 1, lc(1) - 1) * cs(1)
                        tlbl(i - 1, lc(1) - 1) = lbl(i - 1, lc(0) - 1) * cs(1) + lbl(i - 1, lc(1) - 1) * cs(0)
                        tats(i - 1, lc(0) - 1) = ats(i - 1, lc(0) - 1) * cs(0) - ats(i - 1, lc(1) - 1) * cs(1)
                        tats(i - 1, lc(1) - 1) = ats(i - 1, lc(0) - 1) * cs(1) + ats(i - 1, lc(1) - 1) * cs(0)
                        tdom(i - 1, lc(0) - 1) = dom(i - 1, lc(0) - 1) * cs(0) - dom(i - 1, lc(1) - 1) * cs(1)
                        tdom(i - 1, lc(1) - 1) = dom(i - 1, lc(0) - 1) * cs(1) + dom(i - 1, lc(1) - 1) * cs(0)
                        For k = 1 To 2
                            lbl(i - 1, lc(k - 1) - 1) = CSng(tlbl(i - 1, lc(k - 1) - 1))
                            ats(i - 1, lc(k - 1) - 1) = CSng(tats(i - 1, lc(k - 1) - 1))
                            dom(i - 1, lc(k - 1) - 1) = CSng(tdom(i - 1, lc(k - 1) - 1))
                        Next k

                        ' Top-left corners for circles of diameter circlesize centred on the
                        ' plotted points, with component 1 negated as in every draw call.
                        redx = ats(i - 1, 0) - circlesize / 2
                        redy = -ats(i - 1, 1) - circlesize / 2
                        orax = dom(i - 1, 0) - circlesize / 2
                        oray = -dom(i - 1, 1) - circlesize / 2

                        ' The inner ray runs from the origin to the item point; the outer ray runs
                        ' from the item point to its dome point.
                        If dispinray = 1 Then
                            pg.DrawLine(coordpen, 0.0!, 0.0!, ats(i - 1, 0), -ats(i - 1, 1))
                        End If

                        If dispoutray = 1 Then
                            pg.DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1))
                        End If

                        If displabel = 1 Then
                            pg.DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                        End If

                        If dispcoord = 1 Then
                            pg.FillEllipse(coordbrush, redx, redy, CSng(circlesize), CSng(circlesize))
                        End If

                        If dispdome = 1 Then
                            pg.FillEllipse(domebrush, orax, oray, CSng(circlesize), CSng(circlesize))
                        End If

                    Next i

                    ' ax001 is a single reference vector rotated like the rest. Its component at
                    ' ndim - 1 decides whether the shade is painted again.
                    tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
                    tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
                    For k = 1 To 2
                        ax001(lc(k - 1) - 1) = tax001(lc(k - 1) - 1)
                    Next k

                    ' When that component is negative, the outline is filled a second time, now on
                    ' top of the items, rays and labels, using the pots vertices set earlier. The
                    ' fill also requires dispshade = 1, which is the same condition that filled
                    ' pots(tlen).
                    If dispshade = 1 AndAlso ax001(ndim - 1) < 0 Then
                        pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), pots, Drawing2D.FillMode.Winding)
                    End If

                    '-------SelectmapType = 0 End

                Case Is >= 1

                    '-------SelectmapType >=1 Start
                    ' Sort
                    pg = radmap

                    Dim objs(nitem - 1) As Integer
                    Dim dsum(nitem - 1) As Double

                    ' Each item point tpg is rotated exactly once here, and its component at ndim
                    ' - 1 becomes its sort key.
                    For j = 1 To nitem
                        objs(j - 1) = j
                        ttpg(j - 1, lc(0) - 1) = tpg(j - 1, lc(0) - 1) * cs(0) - tpg(j - 1, lc(1) - 1) * cs(1)
                        ttpg(j - 1, lc(1) - 1) = tpg(j - 1, lc(0) - 1) * cs(1) + tpg(j - 1, lc(1) - 1) * cs(0)
                        For k = 1 To 2
                            tpg(j - 1, lc(k - 1) - 1) = CSng(ttpg(j - 1, lc(k - 1) - 1))
                        Next k
                        dsum(j - 1) = tpg(j - 1, ndim - 1)
                    Next j
                    ' Array.Sort orders dsum ascending and moves objs in step with it, giving a
                    ' drawing order from lowest key to highest. For example, keys {0.5, -0.2, 0.1}
                    ' give objs {2, 3, 1}. Equal keys may come out in any order.
                    Array.Sort(dsum, objs)

                    For j = 1 To nitem

                        ' i is the 1-based item number at sorted position j. seg and gen are
                        ' rotated here once per item, because each item appears once in objs. The
                        ' later loops reuse these rotated values without turning them again, so
                        ' this pass must come first.
                        i = objs(j - 1)
                        ' jnvor(i - 1, 3) is the number of seg quads for item i.
                        For k = 1 To jnvor(i - 1, 3)
                            Dim pots(3) As Point
                            For q = 1 To 2
                                For p = 1 To 2
                                    tseg(i - 1, k - 1, q - 1, lc(0) - 1, p - 1) = seg(i - 1, k - 1, q - 1, lc(0) - 1, p - 1) * cs(0) - seg(i - 1, k - 1, q - 1, lc(1) - 1, p - 1) * cs(1)
                                    tseg(i - 1, k - 1, q - 1, lc(1) - 1, p - 1) = seg(i - 1, k - 1, q - 1, lc(0) - 1, p - 1) * cs(1) + seg(i - 1, k - 1, q - 1, lc(1) - 1, p - 1) * cs(0)
                                    For r = 1 To 2
                                        seg(i - 1, k - 1, q - 1, lc(r - 1) - 1, p - 1) = CSng(tseg(i - 1, k - 1, q - 1, lc(r - 1) - 1, p - 1))
                                    Next

                                    ' The index formula maps (q, p) = (1,1), (2,1), (2,2), (1,2)
                                    ' to slots 0, 1, 2, 3. This walks the four corners around the
                                    ' quad instead of across it.
                                    pots((2 - p) * (q - 1) + (p - 1) * (4 - q)) = New Point(CInt(seg(i - 1, k - 1, q - 1, 0, p - 1)), CInt(-seg(i - 1, k - 1, q - 1, 1, p - 1)))
                                Next
                            Next
                            If dispshade = 1 Then
                                pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), pots, Drawing2D.FillMode.Winding)
                            End If
                        Next

                        c1 = 0
                        For m = 1 To nitem
                            ' A neighbour m counts when jk flags 9 and 10 of the pair sum to 2,
                            ' with jk always read smaller index first. The c-th such m, in
                            ' ascending order, uses gen slot c - 1, so the two later loops that
                            ' read gen must visit m in the same order.
                            If m <> i AndAlso jk(Math.Min(i, m) - 1, Math.Max(i, m) - 1, 9) + jk(Math.Min(i, m) - 1, Math.Max(i, m) - 1, 10) = 2 Then
                                c1 += 1
                                Dim pots(3) As Point
                                For q = 1 To 2
                                    For p = 1 To 2
                                        tgen(i - 1, CInt(c1 - 1), q - 1, lc(0) - 1, p - 1) = gen(i - 1, CInt(c1 - 1), q - 1, lc(0) - 1, p - 1) * cs(0) - gen(i - 1, CInt(c1 - 1), q - 1, lc(1) - 1, p - 1) * cs(1)
                                        tgen(i - 1, CInt(c1 - 1), q - 1, lc(1) - 1, p - 1) = gen(i - 1, CInt(c1 - 1), q - 1, lc(0) - 1, p - 1) * cs(1) + gen(i - 1, CInt(c1 - 1), q - 1, lc(1) - 1, p - 1) * cs(0)
                                        For r = 1 To 2
                                            gen(i - 1, CInt(c1 - 1), q - 1, lc(r - 1) - 1, p - 1) = CSng(tgen(i - 1, CInt(c1 - 1), q - 1, lc(r - 1) - 1, p - 1))
                                        Next
                                        pots((2 - p) * (q - 1) + (p - 1) * (4 - q)) = New Point(CInt(gen(i - 1, CInt(c1 - 1), q - 1, 0, p - 1)), CInt(-gen(i - 1, CInt(c1 - 1), q - 1, 1, p - 1)))
                                    Next
                                Next

                                If dispshade = 1 Then
                                    pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), pots, Drawing2D.FillMode.Winding)
                                End If
                            End If
                        Next m
                    Next j 'j

                    ' pots1 collects the circle outline for this mode and is kept for the second
                    ' outline fill near the end.
                    Dim pots1(tlen) As Point

                    For t As Object = 1 To tlen
                        For k = 1 To 2
                            ' Only the first two segments of each circle are rotated and drawn in
                            ' this mode. i is reused as the loop variable here, replacing the item
                            ' number it held above.
                            For i = 1 To 2 'Circle
                                tcir(t - 1, i - 1, lc(0) - 1, k - 1) = cir(t - 1, i - 1, lc(0) - 1, k - 1) * cs(0) - cir(t - 1, i - 1, lc(1) - 1, k - 1) * cs(1)
                                tcir(t - 1, i - 1, lc(1) - 1, k - 1) = cir(t - 1, i - 1, lc(0) - 1, k - 1) * cs(1) + cir(t - 1, i - 1, lc(1) - 1, k - 1) * cs(0)
                                For m = 1 To 2
                                    cir(t - 1, i - 1, lc(m - 1) - 1, k - 1) = tcir(t - 1, i - 1, lc(m - 1) - 1, k - 1)
                                Next
                            Next
                        Next
                        If dispframe = 1 Then
                            For i = 1 To 2
                                pg.DrawLine(framepen, cir(t - 1, i - 1, 0, 0), -cir(t - 1, i - 1, 1, 0), cir(t - 1, i - 1, 0, 1), -cir(t - 1, i - 1, 1, 1))
                            Next i
                        End If

                        pots1(t - 1) = New Point(CInt(cir(t - 1, 0, 0, 0)), CInt(-cir(t - 1, 0, 1, 0)))

                    Next t

                    ' Unlike mode 0, the closing vertex is always set, because pots1 may be filled
                    ' again later.
                    pots1(tlen) = New Point(CInt(cir(tlen - 1, 0, 0, 1)), CInt(-cir(tlen - 1, 0, 1, 1)))

                    ' Before the cells are drawn, the outline fill happens only for maptype 1.
                    If maptype = 1 AndAlso dispshade = 1 Then
                        pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), pots1, Drawing2D.FillMode.Winding)
                    End If

                    tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
                    tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
                    For k = 1 To 2
                        ax001(lc(k - 1) - 1) = tax001(lc(k - 1) - 1)
                    Next k

                    ' Step 2 takes odd j only, and both endpoints of each such spoke are rotated.
                    For j = 1 To arcpi.Length Step 2 'Arc
                        For k = 1 To 2
                            taxs(j - 1, k - 1, lc(0) - 1) = axs(j - 1, k - 1, lc(0) - 1) * cs(0) - axs(j - 1, k - 1, lc(1) - 1) * cs(1)
                            taxs(j - 1, k - 1, lc(1) - 1) = axs(j - 1, k - 1, lc(0) - 1) * cs(1) + axs(j - 1, k - 1, lc(1) - 1) * cs(0)
                            For m = 1 To 2
                                axs(j - 1, k - 1, lc(m - 1) - 1) = taxs(j - 1, k - 1, lc(m - 1) - 1)
                            Next
                        Next
                        If dispframe = 1 Then
                            pg.DrawLine(framepen, 0.0!, 0.0!, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))

                            ' For maptype 1, an extra line joins the ax001 tip to the far endpoint
                            ' of each spoke.
                            Select Case maptype
                                Case 1
                                    pg.DrawLine(framepen, ax001(0), -ax001(1), axs(j - 1, 1, 0), -axs(j - 1, 1, 1))
                            End Select
                            pg.DrawLine(framepen, axs(j - 1, 0, 0), -axs(j - 1, 0, 1), axs(j - 1, 1, 0), -axs(j - 1, 1, 1))
                        End If
                    Next j

                    For i = 1 To 4
                        tstx(i - 1, lc(0) - 1) = stx(i - 1, lc(0) - 1) * cs(0) - stx(i - 1, lc(1) - 1) * cs(1)
                        tstx(i - 1, lc(1) - 1) = stx(i - 1, lc(0) - 1) * cs(1) + stx(i - 1, lc(1) - 1) * cs(0)
                        For k = 1 To 2
                            stx(i - 1, lc(k - 1) - 1) = tstx(i - 1, lc(k - 1) - 1)
                        Next k
                        If dispframe = 1 Then
                            pg.DrawString(CStr(staxis(i - 1)), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                        End If
                    Next i

                    ' This second pass uses the same sorted order, so items with larger keys paint
                    ' their cells and edges over those with smaller keys.
                    For l = 1 To nitem
                        i = objs(l - 1)

                        ' jnvor(i - 1, 0) is the number of vpo vertices of item i.
                        For j = 1 To jnvor(i - 1, 0)
                            tvpo(i - 1, j - 1, lc(0) - 1) = vpo(i - 1, j - 1, lc(0) - 1) * cs(0) - vpo(i - 1, j - 1, lc(1) - 1) * cs(1)
                            tvpo(i - 1, j - 1, lc(1) - 1) = vpo(i - 1, j - 1, lc(0) - 1) * cs(1) + vpo(i - 1, j - 1, lc(1) - 1) * cs(0)
                            For k = 1 To 2
                                vpo(i - 1, j - 1, lc(k - 1) - 1) = tvpo(i - 1, j - 1, lc(k - 1) - 1)
                            Next k
                        Next
                        If jnvor(i - 1, 0) >= 3 Then

                            ' Triangles are formed from every pair j < k (k up to count - 1)
                            ' together with every m. Together they cover the area spanned by the
                            ' vertices whatever their stored order. With 4 vertices, the pairs
                            ' (1,2), (1,3) and (2,3), each with m = 1..4, give 12 triangles.
                            For j = 1 To jnvor(i - 1, 0) - 2
                                For k = j + 1 To jnvor(i - 1, 0) - 1
                                    For m = 1 To jnvor(i - 1, 0)
                                        Dim pots(2) As Point
                                        pots(0) = New Point(CInt(vpo(i - 1, j - 1, 0)), CInt(-vpo(i - 1, j - 1, 1)))
                                        pots(1) = New Point(CInt(vpo(i - 1, k - 1, 0)), CInt(-vpo(i - 1, k - 1, 1)))
                                        pots(2) = New Point(CInt(vpo(i - 1, m - 1, 0)), CInt(-vpo(i - 1, m - 1, 1)))
                                        If dispcell = 1 Then
                                            pg.FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(i - 1, 0), jrgb(i - 1, 1), jrgb(i - 1, 2))), pots, Drawing2D.FillMode.Winding)
                                        End If
                                    Next
                                Next
                            Next
                        End If

                        ' For each slot jp with a positive count jnvor(i - 1, jp), vli holds that
                        ' many points. They are rotated and then filled as one polygon in stored
                        ' order.
                        For jp As Object = 1 To maxmarjnpair
                            If jnvor(i - 1, jp) > 0 Then
                                Dim pots(jnvor(i - 1, jp) - 1) As Point
                                For k = 1 To jnvor(i - 1, jp)
                                    tvli(i - 1, jp - 1, k - 1, lc(0) - 1) = vli(i - 1, jp - 1, k - 1, lc(0) - 1) * cs(0) - vli(i - 1, jp - 1, k - 1, lc(1) - 1) * cs(1)
                                    tvli(i - 1, jp - 1, k - 1, lc(1) - 1) = vli(i - 1, jp - 1, k - 1, lc(0) - 1) * cs(1) + vli(i - 1, jp - 1, k - 1, lc(1) - 1) * cs(0)
                                    For m = 1 To 2
                                        vli(i - 1, jp - 1, k - 1, lc(m - 1) - 1) = CSng(tvli(i - 1, jp - 1, k - 1, lc(m - 1) - 1))
                                    Next
                                    pots(k - 1) = New Point(CInt(vli(i - 1, jp - 1, k - 1, 0)), CInt(-vli(i - 1, jp - 1, k - 1, 1)))
                                Next
                                If dispcell = 1 Then
                                    pg.FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(i - 1, 0), jrgb(i - 1, 1), jrgb(i - 1, 2))), pots, Drawing2D.FillMode.Winding)
                                End If
                            End If
                        Next

                        ' Edges join consecutive vli points only; the last point is not joined
                        ' back to the first.
                        For jp As Object = 1 To maxmarjnpair
                            If jnvor(i - 1, jp) > 0 Then
                                For k = 1 To jnvor(i - 1, jp) - 1
                                    If dispedge = 1 Then
                                        pg.DrawLine(voropen, vli(i - 1, jp - 1, k - 1, 0), -vli(i - 1, jp - 1, k - 1, 1), vli(i - 1, jp - 1, k, 0), -vli(i - 1, jp - 1, k, 1))
                                    End If
                                Next
                            End If

                        Next

                        ' The seg corners were already rotated in the first pass. Here only the q
                        ' index 1 side of each quad is drawn as an edge.
                        For j = 1 To jnvor(i - 1, 3)
                            Dim pots(3) As Point
                            For q = 1 To 2
                                For p = 1 To 2
                                    pots((2 - p) * (q - 1) + (p - 1) * (4 - q)) = New Point(CInt(seg(i - 1, j - 1, q - 1, 0, p - 1)), CInt(-seg(i - 1, j - 1, q - 1, 1, p - 1)))
                                Next
                            Next
                            If dispedge = 1 Then
                                pg.DrawLine(voropen, seg(i - 1, j - 1, 1, 0, 0), -seg(i - 1, j - 1, 1, 1, 0), seg(i - 1, j - 1, 1, 0, 1), -seg(i - 1, j - 1, 1, 1, 1))
                            End If
                        Next

                        ' c1 restarts at 0, so the same gen slots are matched to the same
                        ' neighbours as in the first pass.
                        c1 = 0
                        For m = 1 To nitem
                            If m <> i AndAlso jk(Math.Min(i, m) - 1, Math.Max(i, m) - 1, 9) + jk(Math.Min(i, m) - 1, Math.Max(i, m) - 1, 10) = 2 Then
                                c1 += 1
                                If dispedge = 1 Then
                                    pg.DrawLine(voropen, gen(i - 1, CInt(c1 - 1), 1, 0, 0), -gen(i - 1, CInt(c1 - 1), 1, 1, 0), gen(i - 1, CInt(c1 - 1), 1, 0, 1), -gen(i - 1, CInt(c1 - 1), 1, 1, 1))
                                End If
                            End If
                        Next m

                        ' The dot and label are placed at the rotated item point tpg.
                        redx = tpg(i - 1, 0) - circlesize / 2
                        redy = -tpg(i - 1, 1) - circlesize / 2

                        If displabel = 1 Then
                            pg.DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                        End If
                        If disptopo = 1 Then
                            pg.FillEllipse(topobrush, redx, redy, CSng(circlesize), CSng(circlesize))
                        End If

                    Next l 'l

                    ' When ax001's component at ndim - 1 is negative, the seg and gen quads and
                    ' then the outline are filled again after the cells and edges, so the shade
                    ' lies over them.
                    If ax001(ndim - 1) < 0 Then
                        For l = 1 To nitem
                            i = objs(l - 1)

                            For j = 1 To jnvor(i - 1, 3)
                                Dim pots(3) As Point
                                For q = 1 To 2
                                    For p = 1 To 2
                                        pots((2 - p) * (q - 1) + (p - 1) * (4 - q)) = New Point(CInt(seg(i - 1, j - 1, q - 1, 0, p - 1)), CInt(-seg(i - 1, j - 1, q - 1, 1, p - 1)))
                                    Next
                                Next

                                ' The repeated seg fill is limited to maptype 1. The gen fill and
                                ' the outline fill below apply to every maptype from 1 up.
                                Select Case maptype
                                    Case 1
                                        If dispshade = 1 Then
                                            pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), pots, Drawing2D.FillMode.Winding)
                                        End If
                                End Select
                            Next

                            c1 = 0
                            For m = 1 To nitem
                                If m <> i AndAlso jk(Math.Min(i, m) - 1, Math.Max(i, m) - 1, 9) + jk(Math.Min(i, m) - 1, Math.Max(i, m) - 1, 10) = 2 Then
                                    c1 += 1
                                    Dim pots(3) As Point
                                    For q = 1 To 2
                                        For p = 1 To 2
                                            pots((2 - p) * (q - 1) + (p - 1) * (4 - q)) = New Point(CInt(gen(i - 1, CInt(c1 - 1), q - 1, 0, p - 1)), CInt(-gen(i - 1, CInt(c1 - 1), q - 1, 1, p - 1)))
                                        Next
                                    Next
                                    If dispshade = 1 Then
                                        pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), pots, Drawing2D.FillMode.Winding)
                                    End If
                                End If
                            Next m
                        Next

                        If dispshade = 1 Then
                            pg.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), pots1, Drawing2D.FillMode.Winding)
                        End If
                    End If

                    If dispframe = 1 Then
                        ' p0 is 1 when that component is zero or positive (Sign(1) or Sign(2)) and
                        ' 0 when it is negative (Sign(0)). It picks which circle segment and which
                        ' spoke endpoint are redrawn on top. With p0 = 0, the spoke line starts at
                        ' the origin instead of at ax001.
                        Dim p0 As Integer = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)

                        For t As Object = 1 To tlen
                            pg.DrawLine(framepen, cir(t - 1, p0 + 0, 0, 0), -cir(t - 1, p0 + 0, 1, 0), cir(t - 1, p0 + 0, 0, 1), -cir(t - 1, p0 + 0, 1, 1))
                        Next

                        For j = 1 To arcpi.Length Step 2
                            pg.DrawLine(framepen, p0 * ax001(0), p0 * (-ax001(1)), axs(j - 1, p0 + 0, 0), -axs(j - 1, p0 + 0, 1))
                        Next

                        ' jaxs takes the odd spoke numbers in order, and zpaxs takes the sum of
                        ' both endpoints' components at ndim - 1. There are four slots, so the
                        ' step-2 loop can fill at most four entries.
                        Dim jaxs(3) As Integer
                        Dim zpaxs(3) As Double

                        c1 = 0
                        For j = 1 To arcpi.Length Step 2
                            c1 += 1
                            jaxs(CInt(c1 - 1)) = j
                            zpaxs(CInt(c1 - 1)) = 0

                            For k = 1 To 2
                                zpaxs(CInt(c1 - 1)) = zpaxs(CInt(c1 - 1)) + axs(j - 1, k - 1, ndim - 1)
                            Next
                        Next
                        ' Sorting ascending leaves the two spokes with the largest sums in slots 2
                        ' and 3, and those are redrawn. If those two sums tie, the spoke in slot 1
                        ' is drawn as well.
                        Array.Sort(zpaxs, jaxs)

                        For j = 3 To 4
                            pg.DrawLine(framepen, axs(jaxs(j - 1) - 1, 0, 0), -axs(jaxs(j - 1) - 1, 0, 1), axs(jaxs(j - 1) - 1, 1, 0), -axs(jaxs(j - 1) - 1, 1, 1))
                        Next
                        If zpaxs(3) = zpaxs(2) Then
                            pg.DrawLine(framepen, axs(jaxs(1) - 1, 0, 0), -axs(jaxs(1) - 1, 0, 1), axs(jaxs(1) - 1, 1, 0), -axs(jaxs(1) - 1, 1, 1))
                        End If

                    End If
            End Select

            ' Clears only the alias. radmap keeps the Graphics until it is disposed at the start
            ' of the next redraw.
            pg = Nothing

        End With

    End Sub

End Class
