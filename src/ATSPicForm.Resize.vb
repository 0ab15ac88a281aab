' Redraws the map picture after the form finishes a resize, using coordinate arrays and display
' flags that other code has already placed in form fields. It rebuilds the label font and fits a
' wpic-by-hpic drawing into the picture box at a uniform scale. It then gives the box a new bitmap
' and a Graphics whose origin is the box centre, negating every y value so that positive y points
' up. maptype 0 draws a frame, rays, labels and markers for each item. maptype 1 or higher draws
' shaded faces, cell fills and edges item by item, in ascending order of each item's last tpg
' coordinate. Each dispXXX flag equal to 1 switches one layer on.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ATSPicForm
    Inherits Form

    ''' <summary>
    ''' Nothing is redrawn unless MapCopyButton is enabled, so the arrays below are read only in
    ''' that state.
    ''' </summary>
    Private Sub ATSPicForm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        If MapCopyButton.Enabled Then
            ' The previous font is disposed before it is replaced so its GDI handle is released;
            ' labelfs is converted to Single because the Font constructor takes a Single size.
            labelfnt.Dispose()
            labelfnt = New Font(ffamily, CSng(labelfs))

            ' Integer division with / yields Double here, and the smaller ratio keeps the whole
            ' drawing inside the box without distortion; for example, a 600x400 box with wpic 300
            ' and hpic 400 gives min(2, 1) = 1.
            picscale = Math.Min(MapPicBox.Size.Width / wpic, MapPicBox.Size.Height / hpic)
            MapPicBox.Image = New Bitmap(MapPicBox.Size.Width, MapPicBox.Size.Height)
            ' The Graphics from the previous resize is disposed before a new one is bound to the
            ' new bitmap.
            If radmap IsNot Nothing Then radmap.Dispose()
            radmap = Graphics.FromImage(MapPicBox.Image)
            With radmap
                .Clear(Color.White)
                ' After this translation, the point (0, 0) in every array is drawn at the centre
                ' of the picture box.
                .TranslateTransform(CSng(MapPicBox.Size.Width / 2), CSng(MapPicBox.Size.Height / 2))
                ' This evaluates to picscale*toporatio when maptype is 1 and to picscale
                ' otherwise; with maptype 0, Sign(-1) gives Abs 1, so c1 = picscale*(1 + 0). c1 is
                ' reused later as a counter, so its value here matters only for ScaleTransform.
                c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
                .ScaleTransform(CSng(c1), CSng(c1))

                ' A negative maptype matches neither case and leaves only the white background.
                Select Case maptype
                    Case 0
                        With radmap
                            ' apoint1 holds tlen+1 points: the start point of ring 0 of each of
                            ' the tlen segments, plus the end point of the last segment, which
                            ' closes the outline.
                            Dim apoint1(tlen) As Point
                            For i = 1 To tlen
                                ' In cir, the third index selects x (0) or y (1) and the fourth
                                ' selects the segment's start (0) or end (1), as the DrawLine
                                ' calls below show.
                                apoint1(i - 1) = New Point(CInt(cir(i - 1, 0, 0, 0)), CInt(-cir(i - 1, 0, 1, 0)))
                            Next
                            ' This fill is painted first so that everything else lies over it; the
                            ' final point is set only here because apoint1 is filled only when
                            ' shading is on.
                            If dispshade = 1 Then
                                apoint1(tlen) = New Point(CInt(cir(tlen - 1, 0, 0, 1)), CInt(-cir(tlen - 1, 0, 1, 1)))
                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), apoint1, _
                                      System.Drawing.Drawing2D.FillMode.Winding)
                            End If

                            If dispframe = 1 Then
                                For i = 1 To tlen
                                    ' Every segment draws one line per cirpi entry and one per
                                    ' arcpi entry, so cir and arc must be sized at least tlen by
                                    ' those lengths.
                                    For k = 1 To cirpi.Length
                                        .DrawLine(framepen, cir(i - 1, k - 1, 0, 0), -cir(i - 1, k - 1, 1, 0), cir(i - 1, k - 1, 0, 1), -cir(i - 1, k - 1, 1, 1))
                                    Next
                                    For k = 1 To arcpi.Length
                                        .DrawLine(framepen, arc(i - 1, k - 1, 0, 0), -arc(i - 1, k - 1, 1, 0), arc(i - 1, k - 1, 0, 1), -arc(i - 1, k - 1, 1, 1))
                                    Next
                                Next
                            End If

                            ' One line runs from the origin to the first point of each axs entry.
                            For i = 1 To arcpi.Length
                                If dispframe = 1 Then
                                    .DrawLine(framepen, 0, 0, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                                End If
                            Next


                            For i = 1 To 4
                                ' Four strings from staxis are drawn at the stx positions in
                                ' zahyofnt, so both arrays need at least four entries.
                                If dispframe = 1 Then .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                            Next

                            Dim j As Integer
                            For j = 1 To nitem
                                ' Subtracting half of circlesize puts the marker's centre on the
                                ' point; with circlesize 6 and ats = (10, 20), the ellipse's
                                ' top-left corner is (7, -23).
                                redx = CSng(ats(j - 1, 0) - circlesize / 2)
                                redy = CSng(-ats(j - 1, 1) - circlesize / 2)
                                orax = CSng(dom(j - 1, 0) - circlesize / 2)
                                oray = CSng(-dom(j - 1, 1) - circlesize / 2)
                                ' Each layer paints over the ones before it in this order: the ray
                                ' from the origin, the ray from ats to dom, the label, the ats
                                ' marker and then the dom marker.
                                If dispinray = 1 Then .DrawLine(coordpen, 0, 0, ats(j - 1, 0), -ats(j - 1, 1))
                                If dispoutray = 1 Then .DrawLine(domepen, ats(j - 1, 0), -ats(j - 1, 1), dom(j - 1, 0), -dom(j - 1, 1))
                                If displabel = 1 Then .DrawString(itemlabel(j - 1), labelfnt, labelbrush, lbl(j - 1, 0), -lbl(j - 1, 1))
                                If dispcoord = 1 Then .FillEllipse(coordbrush, redx, redy, CSng(circlesize), CSng(circlesize))
                                If dispdome = 1 Then .FillEllipse(domebrush, orax, oray, CSng(circlesize), CSng(circlesize))
                            Next

                            ' When the last component of ax001 is negative, the translucent
                            ' outline fill is painted again on top, covering the rays and markers
                            ' drawn since the first fill.
                            If dispshade = 1 AndAlso ax001(ndim - 1) < 0 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), apoint1, _
                                      System.Drawing.Drawing2D.FillMode.Winding)
                            End If

                        End With


                    Case Is >= 1

                        With radmap


                            'カット面
                            Dim j As Integer

                            ' w holds 1-based item numbers and p holds each item's last tpg
                            ' coordinate; both are sized nitem.
                            Dim w() As Integer
                            Dim p() As Double
                            ReDim w(nitem - 1)
                            ReDim p(nitem - 1)
                            For i = 1 To nitem
                                w(i - 1) = i
                                p(i - 1) = tpg(i - 1, ndim - 1)
                            Next


                            ' Array.Sort reorders w in step with the ascending keys in p; for
                            ' example, p = {3, 1, 2} with w = {1, 2, 3} becomes w = {2, 3, 1}.
                            ' Items with larger values are therefore painted later, over earlier
                            ' ones.
                            Array.Sort(p, w)
                            For i = 1 To nitem
                                Dim m As Integer
                                m = w(i - 1)
                                ' jnvor(m-1, 3) is the number of seg quads stored for item m.
                                For j = 1 To jnvor(m - 1, 3)
                                    Dim apoint(3) As Point
                                    For a = 1 To 2
                                        For b = 1 To 2
                                            ' The index formula maps (a, b) = (1,1), (2,1), (2,2),
                                            ' (1,2) to 0, 1, 2, 3. The quad therefore runs from
                                            ' the start of edge 1 to the start of edge 2, then to
                                            ' the end of edge 2 and back to the end of edge 1, so
                                            ' its sides do not cross.
                                            apoint((2 - b) * (a - 1) + (b - 1) * (4 - a)) = _
                                            New Point(seg(m - 1, j - 1, a - 1, 0, b - 1), -seg(m - 1, j - 1, a - 1, 1, b - 1))
                                        Next
                                    Next
                                    If dispshade = 1 Then
                                        ' Faces use alpha trgbA, while the outline fill uses
                                        ' trgbA0.
                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), apoint, _
                                         System.Drawing.Drawing2D.FillMode.Winding)
                                    End If

                                Next
                                ' c1 counts qualifying partner items in ascending j. It is the
                                ' second index into gen, so gen entries must be stored for item m
                                ' in that same order.
                                c1 = 0
                                For j = 1 To nitem
                                    If j <> m Then
                                        ' Each pair is looked up with the smaller item number
                                        ' first, so one jk entry serves both orders of the pair.
                                        If jk(Math.Min(m, j) - 1, Math.Max(m, j) - 1, 9) + _
                                            jk(Math.Min(m, j) - 1, Math.Max(m, j) - 1, 10) = 2 Then
                                            c1 += 1
                                            Dim apoint(3) As Point
                                            For a = 1 To 2
                                                For b = 1 To 2
                                                    apoint((2 - b) * (a - 1) + (b - 1) * (4 - a)) = _
                                                    New Point(gen(m - 1, c1 - 1, a - 1, 0, b - 1), -gen(m - 1, c1 - 1, a - 1, 1, b - 1))
                                                Next
                                            Next
                                            If dispshade = 1 Then
                                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), apoint, _
                                                             System.Drawing.Drawing2D.FillMode.Winding)
                                            End If
                                        End If
                                    End If
                                Next
                            Next

                            ' The outline is rebuilt here from ring 0 of cir in the same way as in
                            ' case 0.
                            Dim apoint1(tlen) As Point

                            For k = 1 To tlen
                                If dispframe = 1 Then
                                    ' Both ring 0 and ring 1 of every segment are drawn.
                                    For a = 1 To 2
                                        .DrawLine(framepen, cir(k - 1, a - 1, 0, 0), -cir(k - 1, a - 1, 1, 0), cir(k - 1, a - 1, 0, 1), -cir(k - 1, a - 1, 1, 1))
                                    Next

                                End If
                                apoint1(k - 1) = New Point(CInt(cir(k - 1, 0, 0, 0)), CInt(-cir(k - 1, 0, 1, 0)))

                            Next
                            apoint1(tlen) = New Point(CInt(cir(tlen - 1, 0, 0, 1)), CInt(-cir(tlen - 1, 0, 1, 1)))
                            ' Only maptype 1 fills the outline at this point; maptype 2 leaves it
                            ' unfilled.
                            Select Case maptype
                                Case 1
                                    If dispshade = 1 Then
                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), apoint1, _
                                         System.Drawing.Drawing2D.FillMode.Winding)
                                    End If

                            End Select


                            ' Step 2 uses only the odd-numbered arcpi entries (1, 3, 5 and so on).
                            For i = 1 To arcpi.Length Step 2
                                If dispframe = 1 Then


                                    .DrawLine(framepen, 0, 0, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
                                    Select Case maptype
                                        Case 1
                                            ' For maptype 1, an extra line joins ax001 to the
                                            ' second point of the axs entry.
                                            .DrawLine(framepen, ax001(0), -ax001(1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))

                                    End Select
                                    .DrawLine(framepen, axs(i - 1, 0, 0), -axs(i - 1, 0, 1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
                                End If
                            Next


                            For i = 1 To 4
                                ' The same four strings are drawn as in case 0.
                                If dispframe = 1 Then .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
                            Next


                            ' Each item's cells, edges, label and marker are drawn together, in
                            ' the sorted order from w.
                            For j = 1 To nitem
                                Dim w1 As Integer
                                w1 = w(j - 1)
                                ' With at least three vpo points, a triangle is filled for every
                                ' pair m < k combined with every l1. Four points give 3 pairs × 4
                                ' = 12 triangles, and any triangle whose l1 repeats m or k is
                                ' degenerate and paints nothing.
                                If jnvor(w1 - 1, 0) >= 3 Then
                                    For m = 1 To jnvor(w1 - 1, 0) - 2
                                        For k = m + 1 To jnvor(w1 - 1, 0) - 1
                                            For l1 = 1 To jnvor(w1 - 1, 0)
                                                Dim apoint(2) As Point
                                                apoint(0) = New Point(CInt(vpo(w1 - 1, m - 1, 0)), CInt(-vpo(w1 - 1, m - 1, 1)))
                                                apoint(1) = New Point(CInt(vpo(w1 - 1, k - 1, 0)), CInt(-vpo(w1 - 1, k - 1, 1)))
                                                apoint(2) = New Point(CInt(vpo(w1 - 1, l1 - 1, 0)), CInt(-vpo(w1 - 1, l1 - 1, 1)))

                                                If dispcell = 1 Then
                                                    .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(w1 - 1, 0), jrgb(w1 - 1, 1), jrgb(w1 - 1, 2))), apoint, _
                                                                 System.Drawing.Drawing2D.FillMode.Winding)

                                                End If
                                            Next
                                        Next
                                    Next
                                End If


                                ' jnvor(w1-1, k) for k from 1 to maxmarjnpair is the point count
                                ' of polyline k in vli, so the second dimension of jnvor must
                                ' reach maxmarjnpair.
                                For k = 1 To maxmarjnpair
                                    If jnvor(w1 - 1, k) > 0 Then
                                        ' The array length is set to exactly that count, because
                                        ' FillPolygon uses every element.
                                        Dim apoint(jnvor(w1 - 1, k) - 1) As Point
                                        For m = 1 To jnvor(w1 - 1, k)
                                            apoint(m - 1) = New Point(CInt(vli(w1 - 1, k - 1, m - 1, 0)), CInt(-vli(w1 - 1, k - 1, m - 1, 1)))
                                        Next

                                        If dispcell = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(w1 - 1, 0), jrgb(w1 - 1, 1), jrgb(w1 - 1, 2))), apoint, _
                                                     System.Drawing.Drawing2D.FillMode.Winding)
                                        End If
                                    End If
                                Next
                                For k = 1 To maxmarjnpair
                                    If jnvor(w1 - 1, k) > 0 Then

                                        ' Edges join consecutive vli points only, so no line is
                                        ' drawn from the last point back to the first.
                                        For m = 1 To jnvor(w1 - 1, k) - 1

                                            If dispedge = 1 Then
                                                .DrawLine(voropen, vli(w1 - 1, k - 1, m - 1, 0), -vli(w1 - 1, k - 1, m - 1, 1), _
                                                          vli(w1 - 1, k - 1, m, 0), -vli(w1 - 1, k - 1, m, 1))
                                            End If
                                        Next
                                    End If
                                Next

                                For k = 1 To jnvor(w1 - 1, 3)
                                    Dim apoint(3) As Point
                                    For a = 1 To 2
                                        For b = 1 To 2
                                            apoint((2 - b) * (a - 1) + (b - 1) * (4 - a)) = _
                                New Point(seg(w1 - 1, k - 1, a - 1, 0, b - 1), -seg(w1 - 1, k - 1, a - 1, 1, b - 1))

                                        Next
                                    Next
                                    ' Only the second edge (a = 2) of each seg quad is stroked.
                                    If dispedge = 1 Then
                                        .DrawLine(voropen, seg(w1 - 1, k - 1, 1, 0, 0), -seg(w1 - 1, k - 1, 1, 1, 0), _
                                      seg(w1 - 1, k - 1, 1, 0, 1), -seg(w1 - 1, k - 1, 1, 1, 1))
                                    End If


                                Next
                                ' The counter restarts so that c1 walks the gen entries in the
                                ' same order as in the face pass above.
                                c1 = 0
                                For i = 1 To nitem
                                    If i <> w1 Then
                                        If jk(Math.Min(w1, i) - 1, Math.Max(w1, i) - 1, 9) + _
                                            jk(Math.Min(w1, i) - 1, Math.Max(w1, i) - 1, 10) = 2 Then
                                            c1 += 1
                                            If dispedge = 1 Then
                                                ' As with seg, only the second edge of each gen quad
                                                ' is drawn.
                                                .DrawLine(voropen, gen(w1 - 1, c1 - 1, 1, 0, 0), -gen(w1 - 1, c1 - 1, 1, 1, 0), _
                                      gen(w1 - 1, c1 - 1, 1, 0, 1), -gen(w1 - 1, c1 - 1, 1, 1, 1))
                                            End If
                                        End If
                                    End If
                                Next

                                ' The marker is centred on the item's tpg point, and the label's
                                ' top-left corner is placed at that point.
                                redx = CSng(tpg(w1 - 1, 0) - circlesize / 2)
                                redy = CSng(-tpg(w1 - 1, 1) - circlesize / 2)
                                If displabel = 1 Then
                                    .DrawString(itemlabel(w1 - 1), labelfnt, labelbrush, tpg(w1 - 1, 0), -tpg(w1 - 1, 1))
                                End If
                                If disptopo = 1 Then
                                    .FillEllipse(topobrush, redx, redy, CSng(circlesize), CSng(circlesize))
                                End If

                            Next

                            ' When the last component of ax001 is negative, shading is repainted
                            ' over the cells. seg faces are repainted only for maptype 1, while
                            ' gen faces and the outline are repainted for any maptype from 1 up.
                            If ax001(ndim - 1) < 0 Then
                                For j = 1 To nitem
                                    Dim w1 As Integer
                                    w1 = w(j - 1)
                                    For k = 1 To jnvor(w1 - 1, 3)
                                        Dim apoint(3) As Point
                                        For a = 1 To 2
                                            For b = 1 To 2
                                                apoint((2 - b) * (a - 1) + (b - 1) * (4 - a)) = _
                                    New Point(seg(w1 - 1, k - 1, a - 1, 0, b - 1), -seg(w1 - 1, k - 1, a - 1, 1, b - 1))

                                            Next
                                        Next

                                        Select Case maptype
                                            Case 1
                                                If dispshade = 1 Then
                                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), apoint, _
                                                                 System.Drawing.Drawing2D.FillMode.Winding)
                                                End If

                                        End Select

                                    Next
                                    c1 = 0
                                    For i = 1 To nitem
                                        If i <> w1 Then
                                            If jk(Math.Min(w1, i) - 1, Math.Max(w1, i) - 1, 9) + _
                                                jk(Math.Min(w1, i) - 1, Math.Max(w1, i) - 1, 10) = 2 Then
                                                c1 += 1
                                                Dim apoint(3) As Point
                                                For a = 1 To 2
                                                    For b = 1 To 2
                                                        apoint((2 - b) * (a - 1) + (b - 1) * (4 - a)) = _
                                                        New Point(gen(w1 - 1, c1 - 1, a - 1, 0, b - 1), -gen(w1 - 1, c1 - 1, a - 1, 1, b - 1))
                                                    Next
                                                Next
                                                If dispshade = 1 Then
                                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), apoint, _
                                                                 System.Drawing.Drawing2D.FillMode.Winding)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next


                                If dispshade = 1 Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), apoint1, _
                                    System.Drawing.Drawing2D.FillMode.Winding)
                                End If

                            End If

                            Dim ofs As Integer
                            If dispframe = 1 Then
                                ' Sign(Sign(x)+1) is 1 when x is positive or zero and 0 when x is
                                ' negative. It selects the ring of cir and the point of axs that
                                ' are drawn.
                                ofs = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                                For i = 1 To tlen
                                    .DrawLine(framepen, cir(i - 1, ofs, 0, 0), -cir(i - 1, ofs, 1, 0), cir(i - 1, ofs, 0, 1), -cir(i - 1, ofs, 1, 1))
                                Next

                                For i = 1 To arcpi.Length Step 2
                                    ' When ofs is 0, the start point becomes the origin because
                                    ' ax001 is multiplied by zero.
                                    .DrawLine(framepen, ofs * ax001(0), ofs * -ax001(1), axs(i - 1, ofs, 0), -axs(i - 1, ofs, 1))
                                Next

                                ' t and at hold four entries, one for each odd arcpi index, so
                                ' arcpi.Length must not exceed 8.
                                Dim t(3) As Integer
                                Dim at(3) As Double

                                c1 = 0
                                For j = 1 To arcpi.Length Step 2
                                    c1 += 1
                                    t(c1 - 1) = j
                                    at(c1 - 1) = 0
                                    For k = 1 To 2
                                        ' at sums the last coordinate of both points of each axs
                                        ' entry, and t remembers which arcpi index that sum came
                                        ' from.
                                        at(c1 - 1) = at(c1 - 1) + axs(j - 1, k - 1, ndim - 1)
                                    Next
                                Next
                                ' After the sort, positions 3 and 4 hold the two entries with the
                                ' largest sums, and those two edges are drawn.
                                Array.Sort(at, t)
                                For i = 3 To 4
                                    .DrawLine(framepen, axs(t(i - 1) - 1, 0, 0), -axs(t(i - 1) - 1, 0, 1), axs(t(i - 1) - 1, 1, 0), -axs(t(i - 1) - 1, 1, 1))
                                Next
                                ' If the two largest sums are equal, the entry in position 2 is
                                ' drawn as well; for example, at = {-2, 0, 1, 1} also draws the
                                ' entry whose sum is 0.
                                If at(3) = at(2) Then
                                    .DrawLine(framepen, axs(t(1) - 1, 0, 0), -axs(t(1) - 1, 0, 1), axs(t(1) - 1, 1, 0), -axs(t(1) - 1, 1, 1))

                                End If


                            End If

                            Select Case maptype
                                ' For maptype 2, every label is drawn again last, in item order,
                                ' so the labels sit above all the fills and edges.
                                Case 2
                                    For j = 1 To nitem
                                        If displabel = 1 Then
                                            .DrawString(itemlabel(j - 1), labelfnt, labelbrush, tpg(j - 1, 0), -tpg(j - 1, 1))
                                        End If
                                    Next

                            End Select
                        End With


                End Select


            End With
        End If
    End Sub

End Class
