' Lowers the label font size by one point, down to a floor of 5, and then redraws the whole map
' from scratch into a fresh bitmap on MapPicBox, using the form's shared coordinate arrays,
' display flags, pens, brushes and colours. The drawing path depends on maptype. Case 0 draws a
' sample space of rays and dots for each item. Case 1 and above draw each item's cells in depth
' order, with shading, frame and axes layered around them. Depth is always the last coordinate
' (index ndim - 1), and the sign of ax001(ndim - 1) decides which pieces are painted again on top.
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    Private Sub FSDownButton_Click(sender As Object, e As EventArgs) Handles FSDownButton.Click
        ' The size never drops below 5: at 6 it becomes 5, at 5 it stays 5, but the font is still
        ' rebuilt and the map redrawn either way.
        If labelfs > 5 Then
            labelfs -= 1
        End If
        ' Every label drawn below uses labelfnt, so the old font is disposed before the font with
        ' the new size takes its place.
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        Dim gMap As Graphics
        Dim ptsp() As Point
        Dim i As Integer, j As Integer, k As Integer
        Dim m As Integer, n As Integer
        ' kt and jp are Object, so under Option Strict Off their loop arithmetic such as kt - 1 is
        ' late bound.
        Dim kt As Object
        Dim jp As Object
        Dim rps() As Integer
        Dim dst() As Double
        Dim gvertj() As Point

        '*** S2007/12/13
        '*** S2007/11/8
        picscale = Math.Min(MapPicBox.Size.Width / wpic, MapPicBox.Size.Height / hpic)
        ' A new bitmap sized to the box is made on every click; the old radmap is disposed first
        ' because it draws into the previous image.
        MapPicBox.Image = New Bitmap(MapPicBox.Size.Width, MapPicBox.Size.Height)
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(MapPicBox.Image)
        gMap = radmap
        gMap.Clear(Color.White)
        ' Moving the origin to the centre of the box lets model coordinates be drawn around (0,
        ' 0); every y value below is negated so that positive y points up on screen.
        gMap.TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)
        ' Example: maptype 1 gives Sign(0) = 0, so c1 = picscale * toporatio, while maptype 0 or 2
        ' gives Abs(Sign) = 1 and c1 = picscale. ScaleTransform consumes c1 here, which is why it
        ' can be reused as a counter further down.
        c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
        gMap.ScaleTransform(c1, c1)
        '*** E2007/11/8

        Select Case maptype
            Case 0
                '***サンプル空間の描画
                ReDim ptsp(CInt(tlen))
                ' ptsp holds tlen + 1 points: the start of ring segment kt - 1 for each kt, then
                ' at index tlen the end of the last segment, which closes the outline.
                For kt = 1 To tlen
                    ptsp(kt - 1) = New Point(cir(kt - 1, 0, 0, 0), -cir(kt - 1, 0, 1, 0))
                Next kt
                If dispshade = 1 Then
                    ' The closing point is set only when shading is on, and ptsp is only filled
                    ' under the same flag.
                    ptsp(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                    gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), ptsp, FillMode.Winding)
                End If
                If dispframe = 1 Then
                    For kt = 1 To tlen
                        ' For every ring both the circle segments and the arc segments are
                        ' stroked, their counts given by cirpi.Length and arcpi.Length.
                        For i = 1 To cirpi.Length
                            Call gMap.DrawLine(framepen, cir(kt - 1, i - 1, 0, 0), -cir(kt - 1, i - 1, 1, 0), cir(kt - 1, i - 1, 0, 1), -cir(kt - 1, i - 1, 1, 1))
                        Next i
                        For i = 1 To arcpi.Length
                            Call gMap.DrawLine(framepen, arc(kt - 1, i - 1, 0, 0), -arc(kt - 1, i - 1, 1, 0), arc(kt - 1, i - 1, 0, 1), -arc(kt - 1, i - 1, 1, 1))
                        Next i
                    Next kt
                End If
                For i = 1 To arcpi.Length
                    If dispframe = 1 Then
                        Call gMap.DrawLine(framepen, 0.0!, 0.0!, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                    End If
                Next i

                For i = 1 To 4
                    If dispframe = 1 Then
                        Call gMap.DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                    End If
                Next

                For k = 1 To nitem
                    ' FillEllipse takes a top-left corner, so half of circlesize is subtracted to
                    ' centre each dot on its ats or dom point.
                    redx = ats(k - 1, 0) - circlesize / 2
                    redy = -ats(k - 1, 1) - circlesize / 2
                    orax = dom(k - 1, 0) - circlesize / 2
                    oray = -dom(k - 1, 1) - circlesize / 2
                    ' Per item the rays are drawn first, then the label, then the dots, so the
                    ' dots sit over the item's own lines.
                    If dispinray = 1 Then
                        Call gMap.DrawLine(coordpen, 0.0!, 0.0!, CSng(ats(k - 1, 0)), CSng(-ats(k - 1, 1)))
                    End If
                    If dispoutray = 1 Then
                        Call gMap.DrawLine(domepen, CSng(ats(k - 1, 0)), CSng(-ats(k - 1, 1)), CSng(dom(k - 1, 0)), CSng(-dom(k - 1, 1)))
                    End If
                    If displabel = 1 Then
                        Call gMap.DrawString(itemlabel(k - 1), labelfnt, labelbrush, lbl(k - 1, 0), -lbl(k - 1, 1))
                    End If
                    If dispcoord = 1 Then
                        Call gMap.FillEllipse(coordbrush, redx, redy, CSng(circlesize), CSng(circlesize))
                    End If
                    If dispdome = 1 Then
                        Call gMap.FillEllipse(domebrush, orax, oray, CSng(circlesize), CSng(circlesize))
                    End If
                Next k
                '*** S2008/6/2
                If dispshade = 1 Then
                    ' When the last component of ax001 is negative, the translucent shade is
                    ' painted a second time after the items, so it lies over them as well as under
                    ' them.
                    If ax001(ndim - 1) < 0 Then
                        Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), ptsp, FillMode.Winding)
                    End If
                End If
                '*** E2008/6/2
            Case Is >= 1
                ' rps starts as 1 to nitem and is sorted together with dst, the last coordinate of
                ' tpg, so items are drawn from smallest to largest depth and later ones cover
                ' earlier ones. Example: depths 0.3, -0.2, 0.1 give rps = 2, 3, 1.
                ReDim rps(nitem - 1)
                ReDim dst(nitem - 1)
                For k = 1 To nitem
                    rps(k - 1) = k
                    dst(k - 1) = tpg(k - 1, ndim - 1)
                Next k
                Array.Sort(dst, rps)
                For k = 1 To nitem
                    i = rps(k - 1)
                    ' jnvor(i - 1, 3) is the number of seg quads for item i.
                    For j = 1 To jnvor(i - 1, 3)
                        ReDim gvertj(3)
                        For m = 1 To 2
                            For n = 1 To 2
                                ' The index formula puts the four corners in outline order.
                                ' Tracing (m, n): (1,1) gives 0, (2,1) gives 1, (2,2) gives 2,
                                ' (1,2) gives 3, so the second segment is walked backwards and the
                                ' quad does not cross itself.
                                gvertj((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(seg(i - 1, j - 1, m - 1, 0, n - 1), -seg(i - 1, j - 1, m - 1, 1, n - 1))
                            Next n
                        Next m
                        If dispshade = 1 Then
                            Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), gvertj, FillMode.Winding)
                        End If
                    Next j
                    ' c1 counts only those neighbours j whose jk flags 9 and 10 sum to 2, and the
                    ' c1-th such neighbour selects the matching gen quad. jk is read with the
                    ' smaller index first, so each pair is looked up in one place whichever item
                    ' comes first.
                    c1 = 0
                    For j = 1 To nitem
                        If j <> i Then
                            If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                c1 = c1 + 1
                                ReDim gvertj(3)
                                For m = 1 To 2
                                    For n = 1 To 2
                                        gvertj((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(gen(i - 1, c1 - 1, m - 1, 0, n - 1), -gen(i - 1, c1 - 1, m - 1, 1, n - 1))
                                    Next n
                                Next m
                                If dispshade = 1 Then
                                    Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), gvertj, FillMode.Winding)
                                End If
                            End If
                        End If
                    Next j
                Next k
                ' The ring outline is rebuilt here from cir index 0; the frame also strokes cir
                ' indices 0 and 1 for every ring.
                ReDim ptsp(CInt(tlen))
                For kt = 1 To tlen
                    If dispframe = 1 Then
                        For m = 1 To 2
                            Call gMap.DrawLine(framepen, cir(kt - 1, m - 1, 0, 0), -cir(kt - 1, m - 1, 1, 0), cir(kt - 1, m - 1, 0, 1), -cir(kt - 1, m - 1, 1, 1))
                        Next m
                    End If
                    ptsp(kt - 1) = New Point(cir(kt - 1, 0, 0, 0), -cir(kt - 1, 0, 1, 0))
                Next kt
                ptsp(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                ' The outer shade polygon is filled only for maptype 1.
                If maptype = 1 AndAlso dispshade = 1 Then
                    Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), ptsp, FillMode.Winding)
                End If
                ' Step 2 takes every other axs entry (1, 3, 5, ...). Each one gets a line from the
                ' origin, a line between its two endpoints and, for maptype 1, a line from ax001
                ' to its second endpoint.
                For i = 1 To arcpi.Length Step 2
                    If dispframe = 1 Then
                        Call gMap.DrawLine(framepen, 0.0!, 0.0!, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                        If maptype = 1 Then
                            Call gMap.DrawLine(framepen, ax001(0), -ax001(1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                        End If
                        Call gMap.DrawLine(framepen, axs(i - 1, 0, 0), -axs(i - 1, 0, 1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                    End If
                Next i
                For i = 1 To 4
                    If dispframe = 1 Then
                        Call gMap.DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                    End If
                Next i
                '*** S2007/11/08
                For k = 1 To nitem
                    i = rps(k - 1)
                    '*** S2007/12/13
                    If jnvor(i - 1, 0) >= 3 Then
                        For m = 1 To jnvor(i - 1, 0) - 2
                            For n = m + 1 To jnvor(i - 1, 0) - 1
                                For j = 1 To jnvor(i - 1, 0)
                                    ReDim gvertj(2)
                                    gvertj(0) = New Point(vpo(i - 1, m - 1, 0), -vpo(i - 1, m - 1, 1))
                                    gvertj(1) = New Point(vpo(i - 1, n - 1, 0), -vpo(i - 1, n - 1, 1))
                                    gvertj(2) = New Point(vpo(i - 1, j - 1, 0), -vpo(i - 1, j - 1, 1))
                                    If dispcell = 1 Then
                                        Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(i - 1, 0), jrgb(i - 1, 1), jrgb(i - 1, 2))), gvertj, FillMode.Winding)
                                    End If
                                Next j
                            Next n
                        Next m
                    End If
                    '*** E2007/12/13
                    '*** S2010/12/13 対称な点の対応は反対称点ごとに考える必要があり頂点の列も個別に定まる。
                    For jp = 1 To maxmarjnpair
                        If jnvor(i - 1, jp) > 0 Then
                            ReDim gvertj(jnvor(i - 1, jp) - 1)
                            For m = 1 To jnvor(i - 1, jp)
                                gvertj(m - 1) = New Point(vli(i - 1, jp - 1, m - 1, 0), -vli(i - 1, jp - 1, m - 1, 1))
                            Next m
                            If dispcell = 1 Then
                                Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(i - 1, 0), jrgb(i - 1, 1), jrgb(i - 1, 2))), gvertj, FillMode.Winding)
                            End If
                        End If
                    Next jp
                    ' Edges join consecutive vli points only; the last point is not joined back to
                    ' the first.
                    For jp = 1 To maxmarjnpair
                        If jnvor(i - 1, jp) > 0 Then
                            For m = 1 To jnvor(i - 1, jp) - 1
                                If dispedge = 1 Then
                                    Call gMap.DrawLine(voropen, vli(i - 1, jp - 1, m - 1, 0), -vli(i - 1, jp - 1, m - 1, 1), vli(i - 1, jp - 1, m, 0), -vli(i - 1, jp - 1, m, 1))
                                End If
                            Next m
                        End If
                    Next jp
                    ' The corners built here are not drawn; only the second segment (m index 1) of
                    ' each seg quad is stroked as an edge.
                    For j = 1 To jnvor(i - 1, 3)
                        ReDim gvertj(3)
                        For m = 1 To 2
                            For n = 1 To 2
                                gvertj((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(seg(i - 1, j - 1, m - 1, 0, n - 1), -seg(i - 1, j - 1, m - 1, 1, n - 1))
                            Next n
                        Next m
                        If dispedge = 1 Then
                            Call gMap.DrawLine(voropen, seg(i - 1, j - 1, 1, 0, 0), -seg(i - 1, j - 1, 1, 1, 0), seg(i - 1, j - 1, 1, 0, 1), -seg(i - 1, j - 1, 1, 1, 1))
                        End If
                    Next j
                    ' The neighbour count repeats the shading pass, so c1 reaches the same gen
                    ' entries that were filled there.
                    c1 = 0
                    For j = 1 To nitem
                        If j <> i Then
                            If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                c1 = c1 + 1
                                If dispedge = 1 Then
                                    Call gMap.DrawLine(voropen, gen(i - 1, c1 - 1, 1, 0, 0), -gen(i - 1, c1 - 1, 1, 1, 0), gen(i - 1, c1 - 1, 1, 0, 1), -gen(i - 1, c1 - 1, 1, 1, 1))
                                End If
                            End If
                        End If
                    Next j
                    ' The label and topology dot are drawn last for each item, so they sit above
                    ' that item's cells and edges, though later items can still cover them.
                    redx = tpg(i - 1, 0) - circlesize / 2
                    redy = -tpg(i - 1, 1) - circlesize / 2
                    If displabel = 1 Then
                        Call gMap.DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                    End If
                    If disptopo = 1 Then
                        Call gMap.FillEllipse(topobrush, redx, redy, CSng(circlesize), CSng(circlesize))
                    End If
                Next k
                '*** E2007/11/08
                If ax001(ndim - 1) < 0 Then
                    For k = 1 To nitem
                        i = rps(k - 1)
                        '*** S2007/12/13
                        For j = 1 To jnvor(i - 1, 3)
                            ReDim gvertj(3)
                            For m = 1 To 2
                                For n = 1 To 2
                                    gvertj((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(seg(i - 1, j - 1, m - 1, 0, n - 1), -seg(i - 1, j - 1, m - 1, 1, n - 1))
                                Next n
                            Next m
                            If maptype = 1 AndAlso dispshade = 1 Then
                                Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), gvertj, FillMode.Winding)
                            End If
                        Next j
                        '*** E2007/12/13
                        c1 = 0
                        For j = 1 To nitem
                            If j <> i Then
                                If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                    c1 = c1 + 1
                                    ReDim gvertj(3)
                                    For m = 1 To 2
                                        For n = 1 To 2
                                            gvertj((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(gen(i - 1, c1 - 1, m - 1, 0, n - 1), -gen(i - 1, c1 - 1, m - 1, 1, n - 1))
                                        Next n
                                    Next m
                                    If dispshade = 1 Then
                                        Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), gvertj, FillMode.Winding)
                                    End If
                                End If
                            End If
                        Next j
                    Next k
                    If maptype = 1 AndAlso dispshade = 1 Then
                        Call gMap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), ptsp, FillMode.Winding)
                    '*** E2007/11/8
                    End If
                End If
                If dispframe = 1 Then
                    '*** S2007/11/25
                    n = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                    For kt = 1 To tlen
                        Call gMap.DrawLine(framepen, cir(kt - 1, n, 0, 0), -cir(kt - 1, n, 1, 0), cir(kt - 1, n, 0, 1), -cir(kt - 1, n, 1, 1))
                    Next kt
                    '*** E2007/11/25
                    For i = 1 To arcpi.Length Step 2
                        ' With n = 0 these lines start at the origin, with n = 1 at ax001.
                        Call gMap.DrawLine(framepen, n * ax001(0), n * -ax001(1), axs(i - 1, n, 0), -axs(i - 1, n, 1))
                    Next i
                    ' arcl and arca have four slots, one for each odd axs index, so this block
                    ' expects arcpi.Length to be 7 or 8.
                    Dim arcl(3) As Integer, arca(3) As Double
                    c1 = 0
                    '*** S2007/11/25
                    For i = 1 To arcpi.Length Step 2
                        c1 = c1 + 1
                        arcl(c1 - 1) = i
                        arca(c1 - 1) = 0
                        For j = 1 To 2
                            ' Each axis gets the sum of the depth coordinate of both its
                            ' endpoints.
                            arca(c1 - 1) = arca(c1 - 1) + axs(i - 1, j - 1, ndim - 1)
                        Next j
                    Next i
                    '***ソーティング
                    Array.Sort(arca, arcl)
                    For i = 3 To 4
                        Call gMap.DrawLine(framepen, axs(arcl(i - 1) - 1, 0, 0), -axs(arcl(i - 1) - 1, 0, 1), axs(arcl(i - 1) - 1, 1, 0), -axs(arcl(i - 1) - 1, 1, 1))
                    Next i
                    ' When the top two sums tie, the third axis is drawn as well; in the example
                    ' above that is axis 7.
                    If arca(3) = arca(2) Then
                        Call gMap.DrawLine(framepen, axs(arcl(1) - 1, 0, 0), -axs(arcl(1) - 1, 0, 1), axs(arcl(1) - 1, 1, 0), -axs(arcl(1) - 1, 1, 1))
                    End If
                    '*** E2007/11/25
                End If
                '*** S2007/11/8
                Select Case maptype
                    ' For maptype 2 the labels are drawn once more after everything else, so no
                    ' cell, shade or frame line covers them.
                    Case 2
                        For k = 1 To nitem
                            If displabel = 1 Then
                                Call gMap.DrawString(itemlabel(k - 1), labelfnt, labelbrush, tpg(k - 1, 0), -tpg(k - 1, 1))
                            End If
                        Next k
                End Select
        End Select
        ' Only the local reference is dropped; radmap keeps the Graphics until the next redraw
        ' disposes it.
        gMap = Nothing
    End Sub

End Class
