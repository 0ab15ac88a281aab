' Turns the display-option checkboxes into on/off flags and repaints the whole map into a fresh
' bitmap on MapPicBox. The checkbox layout depends on maptype: 0 reads seven options for a ray and
' dome plot, and 1 or more reads five or six options for a cell map. Drawing uses geometry already
' held in class arrays (cir, arc, axs, ats, dom, tpg, seg, gen, vpo, vli, jnvor), so they must be
' filled before this handler runs. The map is painted back to front: shading and cells first, then
' frame and items in ascending depth. When the last component of ax001 is negative, the shading is
' painted again over the items.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Any change to the list redraws everything from scratch, so the flags it sets are the only
    ''' state that carries over between redraws.
    ''' </summary>
    Private Sub DisplayCheckedListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayCheckedListBox.SelectedIndexChanged
        With DisplayCheckedListBox
            Select Case maptype
                Case 0
                    ' In VB a checked item converts to -1, so Math.Abs maps checked to 1 and
                    ' unchecked to 0, which is what the later "= 1" tests expect.
                    dispcoord = Math.Abs(CType(.GetItemChecked(0), Integer))
                    dispdome = Math.Abs(CType(.GetItemChecked(1), Integer))
                    dispinray = Math.Abs(CType(.GetItemChecked(2), Integer))
                    dispoutray = Math.Abs(CType(.GetItemChecked(3), Integer))
                    displabel = Math.Abs(CType(.GetItemChecked(4), Integer))
                    dispframe = Math.Abs(CType(.GetItemChecked(5), Integer))
                    dispshade = Math.Abs(CType(.GetItemChecked(6), Integer))
                Case Is >= 1
                    ' The list layout is different for map types of 1 and above: item 0 is topo,
                    ' and shade sits at index 5 but is read only when maptype is 1.
                    disptopo = Math.Abs(CType(.GetItemChecked(0), Integer))
                    dispedge = Math.Abs(CType(.GetItemChecked(1), Integer))
                    dispcell = Math.Abs(CType(.GetItemChecked(2), Integer))
                    displabel = Math.Abs(CType(.GetItemChecked(3), Integer))
                    dispframe = Math.Abs(CType(.GetItemChecked(4), Integer))
                    Select Case maptype
                        Case 1
                            dispshade = Math.Abs(CType(.GetItemChecked(5), Integer))
                    End Select
            End Select
        End With
        ' The label font is rebuilt from ffamily and labelfs on every redraw, so a changed label
        ' size takes effect here; the old font is disposed first.
        labelfnt.Dispose()
        labelfnt = New System.Drawing.Font(ffamily, CType(labelfs, Single))
        With MapPicBox
            ' Picks the smaller of the two ratios so the whole wpic by hpic area fits the box
            ' without distortion, e.g. a 400x300 box with wpic 200 and hpic 100 gives min(2, 3) =
            ' 2.
            picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
            .Image = New Bitmap(.Size.Width, .Size.Height)
            If radmap IsNot Nothing Then radmap.Dispose()
            ' The previous Graphics is disposed before a new one is bound to the new bitmap, so
            ' radmap always draws into the current image.
            radmap = System.Drawing.Graphics.FromImage(.Image)
        End With
        With radmap
            .Clear(System.Drawing.Color.White)
            ' Moves the origin to the centre of the box, so model coordinates around (0,0) are
            ' drawn centred.
            .TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)
            ' The sign terms pick toporatio only when maptype is 1: maptype 1 gives Sign(0) = 0
            ' and a scale of picscale*toporatio, while 0 or 2 gives |Sign| = 1 and plain picscale.
            ' c1 is reused as a counter later, after the transform is set.
            c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
            .ScaleTransform(c1, c1)
        End With
        Select Case maptype
            Case 0
                With radmap
                    ' The tlen+1 points are the start of each segment on the first circle plus the
                    ' end of the last segment, which closes the outline. All y values are negated
                    ' because screen y grows downward.
                    Dim polypoint(tlen) As Point
                    For i = 1 To tlen
                        polypoint(i - 1) = New Point(cir(i - 1, 0, 0, 0), -cir(i - 1, 0, 1, 0))
                    Next
                    If dispshade = 1 Then
                        polypoint(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                        ' The first fill goes under the rays and dots. A second fill further down
                        ' covers them too when the depth sign is negative.
                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), polypoint, System.Drawing.Drawing2D.FillMode.Winding)
                    End If
                    If dispframe = 1 Then
                        For i = 1 To tlen
                            ' Each frame step draws every segment of every cir circle and every
                            ' arc curve, which builds the wire sphere outline.
                            For j = 1 To cirpi.Length
                                .DrawLine(framepen, cir(i - 1, j - 1, 0, 0), -cir(i - 1, j - 1, 1, 0), cir(i - 1, j - 1, 0, 1), -cir(i - 1, j - 1, 1, 1))
                            Next
                            For j = 1 To arcpi.Length
                                .DrawLine(framepen, arc(i - 1, j - 1, 0, 0), -arc(i - 1, j - 1, 1, 0), arc(i - 1, j - 1, 0, 1), -arc(i - 1, j - 1, 1, 1))
                            Next
                        Next
                    End If
                    ' One line runs from the origin to the first end of each axis in axs, and the
                    ' four axis captions follow.
                    For i = 1 To arcpi.Length
                        If dispframe = 1 Then
                            .DrawLine(framepen, 0, 0, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                        End If
                    Next
                    For i = 1 To 4
                        If dispframe = 1 Then
                            .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                        End If
                    Next
                    For i = 1 To nitem
                        ' redx/redy and orax/oray are the top-left corners that centre a
                        ' circlesize dot on the ats and dom points.
                        redx = ats(i - 1, 0) - circlesize / 2
                        redy = -ats(i - 1, 1) - circlesize / 2
                        orax = dom(i - 1, 0) - circlesize / 2
                        oray = -dom(i - 1, 1) - circlesize / 2
                        ' Within each item, rays and the label are drawn before the dots, so the
                        ' dots sit on top of the lines.
                        If dispinray = 1 Then
                            .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1))
                        End If
                        If dispoutray = 1 Then
                            .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1))
                        End If
                        If displabel = 1 Then
                            .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                        End If
                        If dispcoord = 1 Then
                            .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                        End If
                        If dispdome = 1 Then
                            .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
                        End If
                    Next
                    ' polypoint(tlen) was set only when dispshade is 1, and this fill needs
                    ' dispshade too, so the closing point is always present here.
                    If (dispshade = 1) AndAlso (ax001(ndim - 1) < 0) Then
                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), polypoint, System.Drawing.Drawing2D.FillMode.Winding)
                    End If
                End With
            Case Is >= 1
                With radmap
                    ' itemorder holds 1-based item numbers and tpgarm holds each item's last tpg
                    ' coordinate, which is used as its depth key.
                    Dim itemorder(nitem - 1) As Integer
                    Dim tpgarm(nitem - 1) As Double
                    For i = 1 To nitem
                        itemorder(i - 1) = i
                        tpgarm(i - 1) = tpg(i - 1, ndim - 1)
                    Next
                    ' Array.Sort reorders itemorder with the keys, so items are visited from
                    ' smallest to largest depth and nearer ones paint over farther ones.
                    System.Array.Sort(tpgarm, itemorder)
                    For kk = 1 To nitem
                        Dim t As Integer = itemorder(kk - 1)
                        ' Column 3 of jnvor is read as the number of seg strips for item t, and
                        ' each strip is built from two segments.
                        For i1 = 1 To jnvor(t - 1, 3)
                            Dim polygon(3) As Point
                            For j = 1 To 2
                                For k = 1 To 2
                                    ' The index formula maps (j,k) = (1,1),(2,1),(2,2),(1,2) to
                                    ' 0,1,2,3. This gives the ring start of segment 1, start of 2,
                                    ' end of 2, end of 1, a quad that does not cross itself.
                                    polygon((2 - k) * (j - 1) + (k - 1) * (4 - j)) = New Point(seg(t - 1, i1 - 1, j - 1, 0, k - 1), -seg(t - 1, i1 - 1, j - 1, 1, k - 1))
                                Next
                            Next
                            If dispshade = 1 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), polygon, System.Drawing.Drawing2D.FillMode.Winding)
                            End If
                        Next
                        ' c1 counts the qualifying neighbours of t in order of i, so the c1-th
                        ' match selects the matching gen strip.
                        c1 = 0
                        For i = 1 To nitem
                            ' jk is read in its upper triangle (smaller index first), and a pair
                            ' counts only when flags 10 and 11 are both set, so that they sum to
                            ' 2.
                            If (i <> t) AndAlso (jk(Math.Min(t, i) - 1, Math.Max(t, i) - 1, 10 - 1) + jk(Math.Min(t, i) - 1, Math.Max(t, i) - 1, 11 - 1) = 2) Then
                                c1 = c1 + 1
                                Dim polygon(3) As Point
                                For j = 1 To 2
                                    For k = 1 To 2
                                        polygon((2 - k) * (j - 1) + (k - 1) * (4 - j)) = New Point(gen(t - 1, c1 - 1, j - 1, 0, k - 1), -gen(t - 1, c1 - 1, j - 1, 1, k - 1))
                                    Next
                                Next
                                If dispshade = 1 Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), polygon, System.Drawing.Drawing2D.FillMode.Winding)
                                End If
                            End If
                        Next
                    Next
                    ' The outline is rebuilt from the first circle. In this branch the frame draws
                    ' circle indexes 0 and 1, and the depth-facing one is redrawn later.
                    Dim polypoint(tlen) As Point
                    For i = 1 To tlen
                        If dispframe = 1 Then
                            For j = 1 To 2
                                .DrawLine(framepen, cir(i - 1, j - 1, 0, 0), -cir(i - 1, j - 1, 1, 0), cir(i - 1, j - 1, 0, 1), -cir(i - 1, j - 1, 1, 1))
                            Next
                        End If
                        polypoint(i - 1) = New Point(cir(i - 1, 0, 0, 0), -cir(i - 1, 0, 1, 0))
                    Next
                    ' Unlike maptype 0, the closing point is always set here, because the later
                    ' overlay fill can run whatever dispshade was at this point.
                    polypoint(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                    Select Case maptype
                        Case 1
                            If dispshade = 1 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), polypoint, System.Drawing.Drawing2D.FillMode.Winding)
                            End If
                    End Select
                    ' Only odd axis entries are drawn. For maptype 1 the second end is also joined
                    ' to ax001 instead of the origin.
                    For i = 1 To arcpi.Length Step 2
                        If dispframe = 1 Then
                            .DrawLine(framepen, 0, 0, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                            Select Case maptype
                                Case 1
                                    .DrawLine(framepen, ax001(0), -ax001(1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                            End Select
                            .DrawLine(framepen, axs(i - 1, 0, 0), -axs(i - 1, 0, 1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                        End If
                    Next
                    For i = 1 To 4
                        If dispframe = 1 Then
                            .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                        End If
                    Next
                    For kk = 1 To nitem
                        Dim t As Integer = itemorder(kk - 1)
                        ' A cell needs at least three vertices. Filling the triangle of every pair
                        ' i<j with every k covers the area spanned by the vpo points without
                        ' needing them in boundary order.
                        If jnvor(t - 1, 0) >= 3 Then
                            For i = 1 To jnvor(t - 1, 0) - 2
                                For j = i + 1 To jnvor(t - 1, 0) - 1
                                    For k = 1 To jnvor(t - 1, 0)
                                        Dim trppoly(2) As Point
                                        trppoly(0) = New Point(vpo(t - 1, i - 1, 0), -vpo(t - 1, i - 1, 1))
                                        trppoly(1) = New Point(vpo(t - 1, j - 1, 0), -vpo(t - 1, j - 1, 1))
                                        trppoly(2) = New Point(vpo(t - 1, k - 1, 0), -vpo(t - 1, k - 1, 1))
                                        If dispcell = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(t - 1, 0), jrgb(t - 1, 1), jrgb(t - 1, 2))), trppoly, System.Drawing.Drawing2D.FillMode.Winding)
                                        End If
                                    Next
                                Next
                            Next
                        End If
                        ' jnvor columns 1 to maxmarjnpair give vertex counts of the item's vli
                        ' polylines. A count of 0 means no polyline, and each polyline is filled
                        ' in the item's jrgb colour.
                        For i = 1 To maxmarjnpair
                            If jnvor(t - 1, i) > 0 Then
                                Dim polygon(jnvor(t - 1, i) - 1) As Point
                                For j = 1 To jnvor(t - 1, i)
                                    polygon(j - 1) = New Point(vli(t - 1, i - 1, j - 1, 0), -vli(t - 1, i - 1, j - 1, 1))
                                Next
                                If dispcell = 1 Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(t - 1, 0), jrgb(t - 1, 1), jrgb(t - 1, 2))), polygon, System.Drawing.Drawing2D.FillMode.Winding)
                                End If
                            End If
                        Next
                        For i = 1 To maxmarjnpair
                            If jnvor(t - 1, i) > 0 Then
                                ' Edges join consecutive vertices only, so the polyline is drawn
                                ' open and its closing edge is not drawn.
                                For j = 1 To jnvor(t - 1, i) - 1
                                    If dispedge = 1 Then
                                        .DrawLine(voropen, vli(t - 1, i - 1, j - 1, 0), -vli(t - 1, i - 1, j - 1, 1), vli(t - 1, i - 1, j, 0), -vli(t - 1, i - 1, j, 1))
                                    End If
                                Next
                            End If
                        Next
                        For i1 = 1 To jnvor(t - 1, 3)
                            Dim polygon(3) As Point
                            For j = 1 To 2
                                For k = 1 To 2
                                    polygon((2 - k) * (j - 1) + (k - 1) * (4 - j)) = New Point(seg(t - 1, i1 - 1, j - 1, 0, k - 1), -seg(t - 1, i1 - 1, j - 1, 1, k - 1))
                                Next
                            Next
                            If dispedge = 1 Then
                                ' Only the second segment (j index 1) of each strip is outlined as
                                ' an edge.
                                .DrawLine(voropen, seg(t - 1, i1 - 1, 1, 0, 0), -seg(t - 1, i1 - 1, 1, 1, 0), seg(t - 1, i1 - 1, 1, 0, 1), -seg(t - 1, i1 - 1, 1, 1, 1))
                            End If
                        Next

                        ' The neighbour counter restarts so the c1-th qualifying partner again
                        ' lines up with the gen strip used for shading above.
                        c1 = 0
                        For i = 1 To nitem
                            If (i <> t) AndAlso (jk(Math.Min(t, i) - 1, Math.Max(t, i) - 1, 10 - 1) + jk(Math.Min(t, i) - 1, Math.Max(t, i) - 1, 11 - 1) = 2) Then
                                c1 = c1 + 1
                                If dispedge = 1 Then
                                    .DrawLine(voropen, gen(t - 1, c1 - 1, 1, 0, 0), -gen(t - 1, c1 - 1, 1, 1, 0), gen(t - 1, c1 - 1, 1, 0, 1), -gen(t - 1, c1 - 1, 1, 1, 1))
                                End If
                            End If
                        Next
                        ' The topo dot and label go last for each item, so a nearer item's cells
                        ' can cover a farther item's marker.
                        redx = tpg(t - 1, 0) - circlesize / 2
                        redy = -tpg(t - 1, 1) - circlesize / 2
                        If displabel = 1 Then
                            .DrawString(itemlabel(t - 1), labelfnt, labelbrush, tpg(t - 1, 0), -tpg(t - 1, 1))
                        End If
                        If disptopo = 1 Then
                            .FillEllipse(topobrush, redx, redy, circlesize, circlesize)
                        End If
                    Next
                    ' A negative last component of ax001 repeats all strip shading and the outline
                    ' fill after the items, so the translucent layer then lies in front of them.
                    If ax001(ndim - 1) < 0 Then
                        For kk = 1 To nitem
                            Dim t As Integer = itemorder(kk - 1)
                            For i1 = 1 To jnvor(t - 1, 3)
                                Dim polygon(3) As Point
                                For j = 1 To 2
                                    For k = 1 To 2
                                        polygon((2 - k) * (j - 1) + (k - 1) * (4 - j)) = New Point(seg(t - 1, i1 - 1, j - 1, 0, k - 1), -seg(t - 1, i1 - 1, j - 1, 1, k - 1))
                                    Next
                                Next
                                Select Case maptype
                                    Case 1
                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), polygon, System.Drawing.Drawing2D.FillMode.Winding)
                                        End If
                                End Select
                            Next

                            ' Strip shading by gen is repeated here for any maptype of 1 or above,
                            ' while the seg strips above are repeated only for maptype 1.
                            c1 = 0
                            For i = 1 To nitem
                                If (i <> t) AndAlso (jk(Math.Min(t, i) - 1, Math.Max(t, i) - 1, 10 - 1) + jk(Math.Min(t, i) - 1, Math.Max(t, i) - 1, 11 - 1) = 2) Then
                                    c1 = c1 + 1
                                    Dim polygon2(3) As Point
                                    For j = 1 To 2
                                        For k = 1 To 2
                                            polygon2((2 - k) * (j - 1) + (k - 1) * (4 - j)) = New Point(gen(t - 1, c1 - 1, j - 1, 0, k - 1), -gen(t - 1, c1 - 1, j - 1, 1, k - 1))
                                        Next
                                    Next
                                    If dispshade = 1 Then
                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), polygon2, System.Drawing.Drawing2D.FillMode.Winding)
                                    End If
                                End If
                            Next
                        Next
                        If dispshade = 1 Then
                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), polypoint, System.Drawing.Drawing2D.FillMode.Winding)
                        End If
                    End If
                    If dispframe = 1 Then
                        ' sign is 0 when the last component of ax001 is negative and 1 otherwise:
                        ' Sign(-1+1) = 0, Sign(0+1) = 1, Sign(1+1) = 1. It chooses which circle
                        ' and axis end to redraw, and turns sign*ax001 into either the origin or
                        ' ax001.
                        Dim sign As Integer = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                        For i = 1 To tlen
                            .DrawLine(framepen, cir(i - 1, sign, 0, 0), -cir(i - 1, sign, 1, 0), cir(i - 1, sign, 0, 1), -cir(i - 1, sign, 1, 1))
                        Next
                        For i = 1 To arcpi.Length Step 2
                            .DrawLine(framepen, sign * ax001(0), sign * -ax001(1), axs(i - 1, sign, 0), -axs(i - 1, sign, 1))
                        Next
                        ' horarctype stores the odd axis index, and arctpgarm stores the sum of
                        ' the last coordinates of its two ends.
                        Dim horarctype(3) As Integer
                        Dim arctpgarm(3) As Double
                        c1 = 0
                        For i = 1 To arcpi.Length Step 2
                            c1 = c1 + 1
                            horarctype(c1 - 1) = i
                            arctpgarm(c1 - 1) = 0
                            For j = 1 To 2
                                arctpgarm(c1 - 1) = arctpgarm(c1 - 1) + axs(i - 1, j - 1, (ndim - 1))
                            Next
                        Next
                        ' After sorting in ascending order, entries 3 and 4 are the two axis arcs
                        ' with the largest depth sums, and they are redrawn over the cells.
                        System.Array.Sort(arctpgarm, horarctype)
                        For i = 3 To 4
                            .DrawLine(framepen, axs(horarctype(i - 1) - 1, 0, 0), -axs(horarctype(i - 1) - 1, 0, 1), axs(horarctype(i - 1) - 1, 1, 0), -axs(horarctype(i - 1) - 1, 1, 1))
                        Next

                        ' On a tie between the two largest sums, the next one is drawn as well;
                        ' for example, sums -2, 1, 3, 3 redraw the arcs with sums 3, 3 and 1.
                        If arctpgarm(3) = arctpgarm(2) Then
                            .DrawLine(framepen, axs(horarctype(1) - 1, 0, 0), -axs(horarctype(1) - 1, 0, 1), axs(horarctype(1) - 1, 1, 0), -axs(horarctype(1) - 1, 1, 1))
                        End If
                    End If
                    Select Case maptype
                        Case 2
                            ' For maptype 2 every label is drawn once more in item order, so no
                            ' cell fill hides them.
                            For i = 1 To nitem
                                If displabel = 1 Then
                                    .DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                                End If
                            Next
                    End Select
                End With
        End Select
    End Sub
End Class
