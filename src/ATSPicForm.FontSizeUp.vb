' Redraws the whole map after enlarging the item-label font by one point, up to 20. The handler
' rebuilds the picture box bitmap and its Graphics object, then sets up a centred, scaled
' coordinate system in which every y value is negated so that up is positive. It then paints
' either the plain layout (maptype 0) or the cell layout (maptype 1 or more) from geometry arrays
' held as fields of the form. Each drawing step runs only when its disp* flag equals 1. Drawing
' order decides what covers what, so shades and cells are layered by the last coordinate of the
' items and of ax001.
Imports System.Drawing.Drawing2D

Partial Public Class ATSPicForm
    Inherits Form

    ''' <summary>
    ''' At the limit of 20 the size stays put, but the map is still rebuilt in full with the current
    ''' font.
    ''' </summary>
    Private Sub FSUpButton_Click(sender As Object, e As EventArgs) Handles FSUpButton.Click

        If labelfs < 20 Then labelfs += 1
        ' The old font is released before it is replaced, so labelfnt must hold a font on entry.
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)
        With MapPicBox
            ' Fits a wpic by hpic drawing into the box while keeping its aspect. For example, a
            ' 400x300 box with wpic=200 and hpic=100 gives min(2, 3) = 2.
            picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
            .Image = New Bitmap(.Size.Width, .Size.Height)
            ' radmap draws onto the new bitmap, so the Graphics object tied to the previous image
            ' is released and recreated.
            If radmap IsNot Nothing Then radmap.Dispose()
            radmap = Graphics.FromImage(.Image)
        End With
        With radmap
            .Clear(Color.White)
            ' Moves the origin to the centre of the box, so geometry coordinates are relative to
            ' the map centre.
            .TranslateTransform(MapPicBox.Size.Width / 2.0, MapPicBox.Size.Height / 2.0)
            ' Sign(maptype-1) is 0 only when maptype is 1, so the factor is picscale*toporatio for
            ' maptype 1 and plain picscale for any other value. The variable c1 is reused as a
            ' counter further down.
            c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
            .ScaleTransform(c1, c1)
            Select Case maptype
                Case Is = 0
                    With radmap
                        ' The array holds tlen+1 points: the start of each of the tlen boundary
                        ' segments, plus the end of the last one, which closes the outline.
                        Dim cirpoint(tlen) As Point
                        For i = 1 To tlen
                            ' Screen y grows downward, so each y is negated here and in every
                            ' later drawing call.
                            cirpoint(i - 1) = New Point(cir(i - 1, 0, 0, 0), -cir(i - 1, 0, 1, 0))
                        Next
                        If dispshade = 1 Then
                            ' The closing point is only set when shading is on, which is the only
                            ' case in which this polygon is filled here.
                            cirpoint(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), cirpoint, FillMode.Winding)
                        End If

                        ' Each of the tlen steps draws one segment per entry of cirpi from the cir
                        ' table and one per entry of arcpi from the arc table.
                        If dispframe = 1 Then
                            For i = 1 To tlen
                                For jn = 1 To cirpi.Length
                                    .DrawLine(framepen, cir(i - 1, jn - 1, 0, 0), -cir(i - 1, jn - 1, 1, 0), cir(i - 1, jn - 1, 0, 1), -cir(i - 1, jn - 1, 1, 1))
                                Next jn
                                For jn = 1 To arcpi.Length
                                    .DrawLine(framepen, arc(i - 1, jn - 1, 0, 0), -arc(i - 1, jn - 1, 1, 0), arc(i - 1, jn - 1, 0, 1), -arc(i - 1, jn - 1, 1, 1))
                                Next jn
                            Next i
                        End If

                        For i = 1 To arcpi.Length
                            If dispframe = 1 Then
                                .DrawLine(framepen, 0.0!, 0.0!, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                            End If
                        Next i

                        ' Exactly four axis captions are drawn with zahyofnt, which the size
                        ' change does not touch.
                        For i = 1 To 4
                            If dispframe = 1 Then .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                        Next i

                        For i = 1 To nitem
                            ' Subtracting half of circlesize centres each dot on its point,
                            ' because FillEllipse takes the top-left corner.
                            redx = ats(i - 1, 0) - circlesize / 2
                            redy = -ats(i - 1, 1) - circlesize / 2
                            orax = dom(i - 1, 0) - circlesize / 2
                            oray = -dom(i - 1, 1) - circlesize / 2

                            If dispinray = 1 Then .DrawLine(coordpen, 0.0!, 0.0!, ats(i - 1, 0), -ats(i - 1, 1))
                            If dispoutray = 1 Then .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1))
                            'terminal points
                            If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                            If dispcoord = 1 Then .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                            If dispdome = 1 Then .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
                        Next i

                        ' When the last component of ax001 is negative, the translucent disk is
                        ' filled a second time on top of the rays, labels and dots, so they appear
                        ' behind it.
                        If dispshade = 1 Then
                            If ax001(ndim - 1) < 0.0 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), cirpoint, FillMode.Winding)
                            End If
                        End If
                    End With
                ' Negative maptype values match neither case, so only the white background is
                ' drawn.
                Case Is >= 1
                    With radmap
                        ' ord holds 1-based item numbers, and zval holds each item's last tpg
                        ' coordinate.
                        Dim ord(nitem - 1) As Integer
                        Dim zval(nitem - 1) As Double
                        For i = 1 To nitem
                            ord(i - 1) = i
                            zval(i - 1) = tpg(i - 1, ndim - 1)
                        Next i
                        ' Sorts ord by zval in ascending order, so later items paint over earlier
                        ' ones. For example, zval {0.5, -1, 0.2} turns ord {1,2,3} into {2,3,1}.
                        Array.Sort(zval, ord)

                        For i = 1 To nitem
                            Dim itm As Integer = ord(i - 1)
                            ' jnvor(item, 3) gives the number of seg quadrilaterals for the item.
                            For j = 1 To jnvor(itm - 1, 3)
                                Dim segpoint(3) As Point
                                For m = 1 To 2
                                    For n = 1 To 2
                                        ' The index formula maps (m,n) = (1,1),(2,1),(2,2),(1,2)
                                        ' to slots 0,1,2,3. The polygon therefore runs from the
                                        ' first line's start to the second line's start, then the
                                        ' second line's end and the first line's end, so its edges
                                        ' do not cross.
                                        segpoint((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(seg(itm - 1, j - 1, m - 1, 0, n - 1), -seg(itm - 1, j - 1, m - 1, 1, n - 1))
                                    Next n
                                Next m
                                If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), segpoint, FillMode.Winding)
                            Next j
                            ' c1 counts the qualifying neighbours, and that count is the slot used
                            ' in gen. The same pair test must be repeated wherever gen is read, so
                            ' the slots stay aligned.
                            c1 = 0
                            For j = 1 To nitem
                                ' jk is always read with the smaller item number first. A pair
                                ' qualifies when its fields 9 and 10 add up to 2.
                                If j <> itm AndAlso jk(Math.Min(itm, j) - 1, Math.Max(itm, j) - 1, 9) + jk(Math.Min(itm, j) - 1, Math.Max(itm, j) - 1, 10) = 2 Then
                                    c1 += 1
                                    Dim genpoint(3) As Point
                                    For m = 1 To 2
                                        For n = 1 To 2
                                            genpoint((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(gen(itm - 1, c1 - 1, m - 1, 0, n - 1), -gen(itm - 1, c1 - 1, m - 1, 1, n - 1))
                                        Next n
                                    Next m
                                    If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), genpoint, FillMode.Winding)
                                End If
                            Next j
                        Next i

                        Dim cirpoint(tlen) As Point
                        For i = 1 To tlen
                            If dispframe = 1 Then
                                ' Only the first two cir layers are drawn as frame, unlike the
                                ' cirpi.Length layers in case 0.
                                For jn = 1 To 2
                                    .DrawLine(framepen, cir(i - 1, jn - 1, 0, 0), -cir(i - 1, jn - 1, 1, 0), cir(i - 1, jn - 1, 0, 1), -cir(i - 1, jn - 1, 1, 1))
                                Next jn
                            End If
                            cirpoint(i - 1) = New Point(cir(i - 1, 0, 0, 0), -cir(i - 1, 0, 1, 0))
                        Next i
                        ' The outline is closed here, unconditionally, because the fill at the end
                        ' of this case may reuse it.
                        cirpoint(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                        If maptype = 1 Then
                            If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), cirpoint, FillMode.Winding)
                        End If

                        ' Step 2 visits every other axis entry. Each axis gets a line from the
                        ' origin to its first end and a line between its two ends, and maptype 1
                        ' also joins ax001 to its second end.
                        For i = 1 To arcpi.Length Step 2
                            If dispframe = 1 Then
                                .DrawLine(framepen, 0.0!, 0.0!, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                                If maptype = 1 Then
                                    .DrawLine(framepen, ax001(0), -ax001(1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                                End If
                                .DrawLine(framepen, axs(i - 1, 0, 0), -axs(i - 1, 0, 1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                            End If
                        Next i

                        For i = 1 To 4
                            If dispframe = 1 Then .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                        Next i

                        For i = 1 To nitem
                            Dim itm As Integer = ord(i - 1)
                            If jnvor(itm - 1, 0) >= 3 Then
                                ' Fills every triangle of three vertices (j < jn, any m) from vpo.
                                ' Together they cover the region spanned by those vertices in the
                                ' item's jrgb colour.
                                For j = 1 To jnvor(itm - 1, 0) - 2
                                    For jn = j + 1 To jnvor(itm - 1, 0) - 1
                                        For m = 1 To jnvor(itm - 1, 0)
                                            Dim tripoint(2) As Point
                                            tripoint(0) = New Point(vpo(itm - 1, j - 1, 0), -vpo(itm - 1, j - 1, 1))
                                            tripoint(1) = New Point(vpo(itm - 1, jn - 1, 0), -vpo(itm - 1, jn - 1, 1))
                                            tripoint(2) = New Point(vpo(itm - 1, m - 1, 0), -vpo(itm - 1, m - 1, 1))
                                            If dispcell = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(itm - 1, 0), jrgb(itm - 1, 1), jrgb(itm - 1, 2))), tripoint, FillMode.Winding)
                                        Next m
                                    Next jn
                                Next j
                            End If

                            ' For each j, jnvor(item, j) gives the number of points in the outline
                            ' vli(item, j). Outlines with zero points are skipped.
                            For j = 1 To maxmarjnpair
                                If jnvor(itm - 1, j) > 0 Then
                                    Dim linpoint(jnvor(itm - 1, j) - 1) As Point
                                    For jn = 1 To jnvor(itm - 1, j)
                                        linpoint(jn - 1) = New Point(vli(itm - 1, j - 1, jn - 1, 0), -vli(itm - 1, j - 1, jn - 1, 1))
                                    Next jn
                                    If dispcell = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(itm - 1, 0), jrgb(itm - 1, 1), jrgb(itm - 1, 2))), linpoint, FillMode.Winding)
                                End If
                            Next j

                            ' Edges join consecutive vli points, so the last point is not joined
                            ' back to the first.
                            For j = 1 To maxmarjnpair
                                If jnvor(itm - 1, j) > 0 Then
                                    For jn = 1 To jnvor(itm - 1, j) - 1
                                        If dispedge = 1 Then .DrawLine(voropen, vli(itm - 1, j - 1, jn - 1, 0), -vli(itm - 1, j - 1, jn - 1, 1), vli(itm - 1, j - 1, jn, 0), -vli(itm - 1, j - 1, jn, 1))
                                    Next jn
                                End If
                            Next j

                            ' The corners are rebuilt, but only the second line of each
                            ' quadrilateral (m index 1) is drawn as an edge.
                            For j = 1 To jnvor(itm - 1, 3)
                                Dim segpoint(3) As Point
                                For m = 1 To 2
                                    For n = 1 To 2
                                        segpoint((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(seg(itm - 1, j - 1, m - 1, 0, n - 1), -seg(itm - 1, j - 1, m - 1, 1, n - 1))
                                    Next n
                                Next m
                                If dispedge = 1 Then .DrawLine(voropen, seg(itm - 1, j - 1, 1, 0, 0), -seg(itm - 1, j - 1, 1, 1, 0), seg(itm - 1, j - 1, 1, 0, 1), -seg(itm - 1, j - 1, 1, 1, 1))
                            Next j

                            ' Recounts the neighbours with the same pair test, so that c1 again
                            ' matches the slots in gen.
                            c1 = 0
                            For j = 1 To nitem
                                If j <> itm AndAlso jk(Math.Min(itm, j) - 1, Math.Max(itm, j) - 1, 9) + jk(Math.Min(itm, j) - 1, Math.Max(itm, j) - 1, 10) = 2 Then
                                    c1 += 1
                                    If dispedge = 1 Then .DrawLine(voropen, gen(itm - 1, c1 - 1, 1, 0, 0), -gen(itm - 1, c1 - 1, 1, 1, 0), gen(itm - 1, c1 - 1, 1, 0, 1), -gen(itm - 1, c1 - 1, 1, 1, 1))
                                End If
                            Next j

                            ' Each item's dot and label are drawn at its tpg position right after
                            ' its cells, so items later in depth order can cover them.
                            redx = tpg(itm - 1, 0) - circlesize / 2
                            redy = -tpg(itm - 1, 1) - circlesize / 2
                            If displabel = 1 Then .DrawString(itemlabel(itm - 1), labelfnt, labelbrush, tpg(itm - 1, 0), -tpg(itm - 1, 1))
                            If disptopo = 1 Then .FillEllipse(topobrush, redx, redy, circlesize, circlesize)
                        Next i

                        ' A negative last component of ax001 lays the shading over all the cells.
                        ' The seg parts are shaded only for maptype 1, the gen parts for every
                        ' maptype of 1 or more, and then the disk is filled.
                        If ax001(ndim - 1) < 0.0 Then
                            For i = 1 To nitem
                                Dim itm As Integer = ord(i - 1)
                                For j = 1 To jnvor(itm - 1, 3)
                                    Dim segpoint(3) As Point
                                    For m = 1 To 2
                                        For n = 1 To 2
                                            segpoint((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(seg(itm - 1, j - 1, m - 1, 0, n - 1), -seg(itm - 1, j - 1, m - 1, 1, n - 1))
                                        Next n
                                    Next m
                                    If maptype = 1 Then
                                        If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), segpoint, FillMode.Winding)
                                    End If
                                Next j
                                c1 = 0
                                For j = 1 To nitem
                                    If j <> itm AndAlso jk(Math.Min(itm, j) - 1, Math.Max(itm, j) - 1, 9) + jk(Math.Min(itm, j) - 1, Math.Max(itm, j) - 1, 10) = 2 Then
                                        c1 += 1
                                        Dim genpoint(3) As Point
                                        For m = 1 To 2
                                            For n = 1 To 2
                                                genpoint((2 - n) * (m - 1) + (n - 1) * (4 - m)) = New Point(gen(itm - 1, c1 - 1, m - 1, 0, n - 1), -gen(itm - 1, c1 - 1, m - 1, 1, n - 1))
                                            Next n
                                        Next m
                                        If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), genpoint, FillMode.Winding)
                                    End If
                                Next j
                            Next i
                            If dispshade = 1 Then .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), cirpoint, FillMode.Winding)
                        End If

                        If dispframe = 1 Then
                            ' side is 0 when the last component of ax001 is negative and 1 when it
                            ' is zero or positive. For example, -0.3 gives Sign(-1+1) = 0, and 0.3
                            ' gives Sign(2) = 1.
                            Dim side As Integer = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                            For i = 1 To tlen
                                .DrawLine(framepen, cir(i - 1, side, 0, 0), -cir(i - 1, side, 1, 0), cir(i - 1, side, 0, 1), -cir(i - 1, side, 1, 1))
                            Next i
                            For i = 1 To arcpi.Length Step 2
                                ' When side is 0 the multiplier puts the start at the origin.
                                ' Otherwise the line starts at ax001.
                                .DrawLine(framepen, side * ax001(0), side * -ax001(1), axs(i - 1, side, 0), -axs(i - 1, side, 1))
                            Next i
                            ' Four slots are used, so the Step 2 loop over arcpi.Length must run
                            ' at most four times.
                            Dim axord(3) As Integer
                            Dim axdep(3) As Double
                            c1 = 0
                            For i = 1 To arcpi.Length Step 2
                                c1 += 1
                                axord(c1 - 1) = i
                                axdep(c1 - 1) = 0
                                For j = 1 To 2
                                    axdep(c1 - 1) = axdep(c1 - 1) + axs(i - 1, j - 1, ndim - 1)
                                Next j
                            Next i
                            ' The depth of each axis is the sum of the last coordinates of its two
                            ' ends, and sorting puts the deepest axes in the last two slots.
                            Array.Sort(axdep, axord)
                            ' Redraws the two axes with the largest depth sum so they sit on top
                            ' of the shading and cells.
                            For i = 3 To 4
                                .DrawLine(framepen, axs(axord(i - 1) - 1, 0, 0), -axs(axord(i - 1) - 1, 0, 1), axs(axord(i - 1) - 1, 1, 0), -axs(axord(i - 1) - 1, 1, 1))
                            Next i
                            ' If the two largest depth sums are equal, the axis in the second slot
                            ' is redrawn as well, making three axes drawn on top.
                            If axdep(3) = axdep(2) Then
                                .DrawLine(framepen, axs(axord(1) - 1, 0, 0), -axs(axord(1) - 1, 0, 1), axs(axord(1) - 1, 1, 0), -axs(axord(1) - 1, 1, 1))
                            End If
                        End If

                        ' For maptype 2 every label is drawn again, in item order rather than
                        ' depth order, so that no cell covers it.
                        If maptype = 2 Then
                            For i = 1 To nitem
                                If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                            Next i
                        End If
                    End With
            End Select
        End With
    End Sub

End Class
