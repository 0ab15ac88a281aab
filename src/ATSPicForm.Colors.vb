' Handles a change of the map colour combo box: it opens MapColorDialog for the chosen entry,
' replaces the matching pen or brush or recomputes shade colours, then repaints the whole map.
' Which entry means what depends on maptype: 0 uses the ats/dom point layout, and 1 or more uses
' the tpg cell layout. Every branch works on form-level fields (pens, brushes, geometry arrays
' such as cir, axs, seg, gen, vli, and the trgb/jrgb colour values) that other code must fill
' before this runs. After any selection other than index 0, the map is redrawn into a fresh bitmap
' through radmap, even when the dialog is cancelled.
Imports Microsoft.Office.Interop

Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    Private Sub MapColorComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MapColorComboBox.SelectedIndexChanged
        Dim index As Integer
        Dim i As Integer

        index = MapColorComboBox.SelectedIndex
        With MapColorDialog
            ' Index 0 leaves before the dialog and before the redraw, so choosing the first entry
            ' changes nothing on screen.
            If index = 0 Then Exit Sub
            ' The meaning of each combo index depends on maptype, so the same index picks a
            ' different object in the two branches.
            Select Case maptype
                Case 0
                    Select Case MapColorComboBox.SelectedIndex
                        Case 1 'coord brush
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                ' Dispose is called without a Nothing check, so every pen and
                                ' brush field must already hold an object before the user picks a
                                ' colour. The old object is released before the field is replaced.
                                coordbrush.Dispose()
                                coordbrush = New SolidBrush(.Color)
                            End If
                        Case 2 'dome brush
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                domebrush.Dispose()
                                domebrush = New SolidBrush(.Color)
                            End If
                        Case 3 'coord pen
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                coordpen.Dispose()
                                coordpen = New Pen(.Color, 2)
                            End If
                        Case 4 'dome pen
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                domepen.Dispose()
                                domepen = New Pen(.Color, 2)
                            End If
                        Case 5 'label brush
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                labelbrush.Dispose()
                                labelbrush = New SolidBrush(.Color)
                            End If
                        ' One colour choice feeds two objects: framepen draws the outline lines
                        ' and framebrush draws the axis captions.
                        Case 6 'frame brush, pen
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                framepen.Dispose()
                                framepen = New Pen(.Color, 2)
                                framebrush.Dispose()
                                framebrush = New SolidBrush(.Color)
                            End If
                        Case 7 'shade color
                            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                With .Color
                                    ' GetHue returns degrees from 0 to 360. GetSaturation and
                                    ' GetBrightness return HSL saturation and lightness from 0 to
                                    ' 1. They are turned back into RGB here so that the shade
                                    ' colour is stored as separate components. Its alpha, trgbA0
                                    ' or trgbA, is kept elsewhere.
                                    thsbH = .GetHue()
                                    thsbS = .GetSaturation()
                                    thsbB = .GetBrightness()

                                    ' M2 and M1 are the two HSL-to-RGB intermediates. For pure red
                                    ' (H=0, S=1, L=0.5), M2 = 0.5*(1+1) = 1 and M1 = 2*0.5-1 = 0.
                                    ' For L=0.75 and S=0.5, M2 = 0.75+0.5-0.375 = 0.875 and M1 =
                                    ' 1.5-0.875 = 0.625.
                                    If thsbB <= 0.5 Then
                                        M2 = thsbB * (1 + thsbS)
                                    Else
                                        M2 = thsbB + thsbS - thsbB * (thsbS)
                                    End If
                                    M1 = 2 * thsbB - M2

                                    ' With zero saturation all three channels equal the lightness,
                                    ' so pGetRGB is skipped for greys.
                                    If thsbS = 0 Then    'gray color
                                        rgbR = thsbB
                                        rgbG = thsbB
                                        rgbB = thsbB
                                    Else                'color
                                        ' The red and blue channels use the hue shifted by +120
                                        ' and -120 degrees around green. The shifted value is
                                        ' passed to pGetRGB as it is, even when it falls outside 0
                                        ' to 360.
                                        rgbR = pGetRGB(thsbH + 120, M1, M2)
                                        rgbG = pGetRGB(thsbH, M1, M2)
                                        rgbB = pGetRGB(thsbH - 120, M1, M2)
                                    End If

                                    ' Only the upper bound is clamped before scaling by 255. The
                                    ' trgbR/G/B results are read by every shade fill in the redraw
                                    ' below.
                                    If rgbR > 1 Then rgbR = 1
                                    If rgbG > 1 Then rgbG = 1
                                    If rgbB > 1 Then rgbB = 1

                                    'set current hslbrush && trgbA0
                                    trgbR = rgbR * 255
                                    trgbG = rgbG * 255
                                    trgbB = rgbB * 255
                                End With

                            End If
                    End Select
                Case Is >= 1
                    Select Case MapColorComboBox.SelectedIndex
                        Case 1 'node brush
                            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                topobrush.Dispose()
                                topobrush = New SolidBrush(.Color)
                            End If
                        Case 2 'edge pen
                            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                voropen.Dispose()
                                voropen = New Pen(.Color, 2)
                            End If
                        ' Unlike the single shade colour, this entry sets cellbrush and also a
                        ' separate RGB row in jrgb for every item. The cell fills later read those
                        ' rows.
                        Case 3 'shade brush
                            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                cellbrush.Dispose()
                                cellbrush = New SolidBrush(.Color)
                                With .Color
                                    hsbH = .GetHue()
                                    hsbS = .GetSaturation()
                                    ohsbB = .GetBrightness()
                                    ' Runs for items 1 to nitem, so jrgb and otpg need at least
                                    ' nitem rows. When nitem is 0, no row changes.
                                    For i = 1 To nitem
                                        ' Lightness is blended from half the picked lightness
                                        ' toward 1 by the item's otpg(i-1,2) value. With ohsbB=0.6
                                        ' and otpg=0.5, hsbB = 0.3 + 0.7*0.5 = 0.65. An otpg of 0
                                        ' gives 0.3 and an otpg of 1 gives white.
                                        hsbB = ohsbB / 2 + (1 - ohsbB / 2) * otpg(i - 1, 2)

                                        If hsbB <= 0.5 Then
                                            M2 = hsbB * (1 + hsbS)
                                        Else
                                            M2 = hsbB + hsbS - hsbB * (hsbS)
                                        End If
                                        M1 = 2 * hsbB - M2

                                        If hsbS = 0 Then    'gray color
                                            rgbR = hsbB
                                            rgbG = hsbB
                                            rgbB = hsbB
                                        Else                'color
                                            rgbR = pGetRGB(hsbH + 120, M1, M2)
                                            rgbG = pGetRGB(hsbH, M1, M2)
                                            rgbB = pGetRGB(hsbH - 120, M1, M2)
                                        End If

                                        If rgbR > 1 Then rgbR = 1
                                        If rgbG > 1 Then rgbG = 1
                                        If rgbB > 1 Then rgbB = 1

                                        'set current hslbrush && rgba0
                                        jrgb(i - 1, 0) = rgbR * 255
                                        jrgb(i - 1, 1) = rgbG * 255
                                        jrgb(i - 1, 2) = rgbB * 255
                                    Next
                                End With
                            End If
                        Case 4 'label brush
                            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                labelbrush.Dispose()
                                labelbrush = New SolidBrush(.Color)
                            End If
                        Case 5 'frame pen
                            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                                framepen.Dispose()
                                framepen = New Pen(.Color, 2)
                            End If
                        ' Repeats the shade-colour conversion of the maptype 0 branch. It writes
                        ' the same trgbR/G/B fields used by the shade fills of the cell layout.
                        Case 6 'rgba0
                            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                With .Color
                                    thsbH = .GetHue()
                                    thsbS = .GetSaturation()
                                    thsbB = .GetBrightness()

                                    If thsbB <= 0.5 Then
                                        M2 = thsbB * (1 + thsbS)
                                    Else
                                        M2 = thsbB + thsbS - thsbB * (thsbS)
                                    End If
                                    M1 = 2 * thsbB - M2

                                    If thsbS = 0 Then    'gray color
                                        rgbR = thsbB
                                        rgbG = thsbB
                                        rgbB = thsbB
                                    Else                'color
                                        rgbR = pGetRGB(thsbH + 120, M1, M2)
                                        rgbG = pGetRGB(thsbH, M1, M2)
                                        rgbB = pGetRGB(thsbH - 120, M1, M2)
                                    End If

                                    If rgbR > 1 Then rgbR = 1
                                    If rgbG > 1 Then rgbG = 1
                                    If rgbB > 1 Then rgbB = 1

                                    'set current hslbrush && trgbA0
                                    trgbR = rgbR * 255
                                    trgbG = rgbG * 255
                                    trgbB = rgbB * 255
                                End With
                            End If
                    End Select
            End Select
        End With

        ' The label font is rebuilt from ffamily and labelfs on every redraw, so size or family
        ' changes made elsewhere show up here.
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)
        With MapPicBox
            ' The wpic by hpic drawing extent is fitted into the picture box with its aspect kept.
            ' For a 400x300 box and wpic=hpic=200, min(2, 1.5) gives 1.5.
            picscale = Math.Min(.Size.Width / wpic, .Size.Height / hpic)
            ' A new bitmap matching the current box size is created each time, so resizing the box
            ' is picked up on the next redraw.
            .Image = New Bitmap(.Size.Width, .Size.Height)
            ' The previous Graphics is disposed before radmap is pointed at the new image.
            If radmap IsNot Nothing Then radmap.Dispose()
            radmap = Graphics.FromImage(.Image)
        End With
        With radmap   'Graphicsオブジェクト
            .Clear(Color.White)

            ' Moves the map origin to the centre of the box. Every y value below is negated, so
            ' positive map y points up on screen.
            .TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)
            ' Sign(maptype-1) is 0 only when maptype is 1, so the extra toporatio factor applies
            ' only there. With maptype 1, picscale 1.5 and toporatio 0.8, c1 = 1.2. With maptype 0
            ' or 2, c1 is just picscale.
            c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
            .ScaleTransform(c1, c1) 'resize

            Select Case maptype
                Case 0
                    ' Has tlen+1 slots: the start point of each of the tlen cir segments, plus the
                    ' end point of the last one so the outline closes.
                    Dim coordserie(tlen) As Point
                    For c = 1 To tlen
                        coordserie(c - 1) = New Point(cir(c - 1, 0, 0, 0), -cir(c - 1, 0, 1, 0))
                    Next
                    If dispshade = 1 Then
                        coordserie(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                        ' Winding fill mode paints overlapping parts of the outline completely.
                        radmap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), coordserie, Drawing2D.FillMode.Winding)
                    End If

                    ' For every outline index c, each cirpi and arcpi position j gives a line from
                    ' the endpoint stored in slot 0 to the one in slot 1. cir and arc therefore
                    ' need at least cirpi.Length and arcpi.Length rows in their second dimension.
                    If dispframe = 1 Then
                        For c = 1 To tlen
                            For j = 1 To cirpi.Length
                                .DrawLine(framepen, cir(c - 1, j - 1, 0, 0), -cir(c - 1, j - 1, 1, 0), cir(c - 1, j - 1, 0, 1), -cir(c - 1, j - 1, 1, 1))
                            Next

                            For j = 1 To arcpi.Length
                                .DrawLine(framepen, arc(c - 1, j - 1, 0, 0), -arc(c - 1, j - 1, 1, 0), arc(c - 1, j - 1, 0, 1), -arc(c - 1, j - 1, 1, 1))
                            Next
                        Next
                    End If

                    For j = 1 To arcpi.Length
                        If dispframe = 1 Then .DrawLine(framepen, 0.0!, 0.0!, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))
                    Next

                    For j = 1 To 4
                        ' Four axis captions are always drawn, so staxis and stx need at least
                        ' four entries.
                        If dispframe = 1 Then .DrawString(staxis(j - 1), zahyofnt, framebrush, stx(j - 1, 0), -stx(j - 1, 1))
                    Next

                    For i = 1 To nitem
                        ' FillEllipse takes the top-left corner, so half of circlesize is
                        ' subtracted to centre each dot on its point after y is negated.
                        redx = ats(i - 1, 0) - circlesize / 2
                        redy = -ats(i - 1, 1) - circlesize / 2
                        orax = dom(i - 1, 0) - circlesize / 2
                        oray = -dom(i - 1, 1) - circlesize / 2
                        If dispinray = 1 Then .DrawLine(coordpen, 0.0!, 0.0!, ats(i - 1, 0), -ats(i - 1, 1))
                        If dispoutray = 1 Then .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1))
                        If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))

                        If dispcoord = 1 Then .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                        If dispdome = 1 Then .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
                    Next

                    If dispshade = 1 Then
                        ' When the last component of ax001 is negative, the shade polygon is
                        ' painted a second time after the points and rays so it lies over them.
                        ' Its alpha is applied once more.
                        If ax001(ndim - 1) < 0 Then
                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), coordserie, Drawing2D.FillMode.Winding)
                        End If
                    End If

                Case Is >= 1
                    Dim cnxt As Integer
                    ' cvor starts as item numbers 1 to nitem and taxis holds each item's last tpg
                    ' coordinate.
                    Dim cvor(nitem - 1) As Integer
                    Dim taxis(nitem - 1) As Double
                    For i = 1 To nitem
                        cvor(i - 1) = i
                        taxis(i - 1) = tpg(i - 1, ndim - 1)
                    Next
                    ' Sorting taxis carries cvor along. Items are then visited in ascending order
                    ' of that coordinate, so those with larger values are painted later, over
                    ' earlier ones.
                    Array.Sort(taxis, cvor)

                    For ni = 1 To nitem
                        i = cvor(ni - 1)
                        ' jnvor(i-1,3) is the number of seg entries for item i.
                        For cnxt = 1 To jnvor(i - 1, 3)
                            'draw segment
                            Dim dv(3) As Point
                            For cn = 1 To 2
                                For ci = 1 To 2
                                    ' The index formula maps (cn,ci) = (1,1), (2,1), (2,2), (1,2)
                                    ' to slots 0, 1, 2, 3. The quadrilateral therefore goes start
                                    ' of edge 1, start of edge 2, end of edge 2, end of edge 1,
                                    ' and its sides do not cross.
                                    dv((2 - ci) * (cn - 1) + (ci - 1) * (4 - cn)) = New Point(seg(i - 1, cnxt - 1, cn - 1, 0, ci - 1), -seg(i - 1, cnxt - 1, cn - 1, 1, ci - 1))
                                Next
                            Next
                            If dispshade = 1 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), dv, Drawing2D.FillMode.Winding)
                            End If
                        Next
                        ' c1 no longer holds the scale, which is already applied to radmap. Here
                        ' it counts qualifying partners, so gen's second index must follow the
                        ' same ascending j order in which those pairs were stored.
                        c1 = 0
                        For j = 1 To nitem
                            If j <> i Then
                                ' jk is read with the smaller item number first, so only one
                                ' triangle of the pair table is used. A pair qualifies when flags
                                ' 9 and 10 add up to 2.
                                If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                    c1 += 1
                                    Dim dv0(3) As Point
                                    For cn = 1 To 2
                                        For ci = 1 To 2
                                            dv0((2 - ci) * (cn - 1) + (ci - 1) * (4 - cn)) = New Point(gen(i - 1, c1 - 1, cn - 1, 0, ci - 1), -gen(i - 1, c1 - 1, cn - 1, 1, ci - 1))
                                        Next
                                    Next
                                    If dispshade = 1 Then
                                        .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), dv0, Drawing2D.FillMode.Winding)
                                    End If
                                End If
                            End If

                        Next
                    Next

                    Dim coordserie(tlen) As Point
                    For c = 1 To tlen
                        If dispframe = 1 Then
                            For j = 1 To 2
                                .DrawLine(framepen, cir(c - 1, j - 1, 0, 0), -cir(c - 1, j - 1, 1, 0), cir(c - 1, j - 1, 0, 1), -cir(c - 1, j - 1, 1, 1))
                            Next
                        End If

                        ' Only the outer rings j=1 and 2 are drawn here. coordserie takes the
                        ' slot-0 start points as in the maptype 0 branch.
                        coordserie(c - 1) = New Point(cir(c - 1, 0, 0, 0), -cir(c - 1, 0, 1, 0))
                    Next
                    coordserie(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
                    ' Only maptype 1 gets the base disk shade at this stage, with alpha trgbA0
                    ' rather than the trgbA used for the quadrilaterals.
                    If maptype = 1 AndAlso dispshade = 1 Then
                        radmap.FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), coordserie, Drawing2D.FillMode.Winding)
                    End If

                    ' Step 2 visits every other axs entry, for example j = 1, 3, 5 and 7 when
                    ' arcpi.Length is 8.
                    For j = 1 To arcpi.Length Step 2
                        If dispframe = 1 Then
                            .DrawLine(framepen, 0.0!, 0.0!, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))
                            Select Case maptype
                                Case 1
                                    ' Only maptype 1 also connects the ax001 point to the far end
                                    ' of each axis.
                                    .DrawLine(framepen, ax001(0), -ax001(1), axs(j - 1, 1, 0), -axs(j - 1, 1, 1))
                            End Select
                            .DrawLine(framepen, axs(j - 1, 0, 0), -axs(j - 1, 0, 1), axs(j - 1, 1, 0), -axs(j - 1, 1, 1))
                        End If
                    Next

                    For j = 1 To 4
                        If dispframe = 1 Then .DrawString(staxis(j - 1), zahyofnt, framebrush, stx(j - 1, 0), -stx(j - 1, 1))
                    Next

                    For ni = 1 To nitem
                        i = cvor(ni - 1)
                        If jnvor(i - 1, 0) >= 3 Then
                            ' Fills triangles from vertex triples of vpo whose first two indices
                            ' satisfy j<k. The third index l covers every vertex. With 4 vertices
                            ' this gives the pairs (1,2), (1,3), (2,3) times 4, which is 12 fills
                            ' in the item's jrgb colour.
                            For j = 1 To jnvor(i - 1, 0) - 2
                                For k = j + 1 To jnvor(i - 1, 0) - 1
                                    For l = 1 To jnvor(i - 1, 0)
                                        Dim dv0(2) As Point
                                        dv0(0) = New Point(vpo(i - 1, j - 1, 0), -vpo(i - 1, j - 1, 1))
                                        dv0(1) = New Point(vpo(i - 1, k - 1, 0), -vpo(i - 1, k - 1, 1))
                                        dv0(2) = New Point(vpo(i - 1, l - 1, 0), -vpo(i - 1, l - 1, 1))
                                        If dispcell = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(i - 1, 0), jrgb(i - 1, 1), jrgb(i - 1, 2))), dv0, Drawing2D.FillMode.Winding)
                                        End If
                                    Next
                                Next

                            Next
                        End If

                        ' Columns 1 to maxmarjnpair of jnvor give the vertex counts of the vli
                        ' polygons. A zero count skips the entry, and the point array is sized
                        ' exactly to the count.
                        For j = 1 To maxmarjnpair
                            If jnvor(i - 1, j) > 0 Then
                                Dim dv(jnvor(i - 1, j) - 1) As Point
                                For k = 1 To jnvor(i - 1, j)
                                    dv(k - 1) = New Point(vli(i - 1, j - 1, k - 1, 0), -vli(i - 1, j - 1, k - 1, 1))
                                Next
                                If dispcell = 1 Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(rgbA, jrgb(i - 1, 0), jrgb(i - 1, 1), jrgb(i - 1, 2))), dv, Drawing2D.FillMode.Winding)
                                End If
                            End If
                        Next

                        For j = 1 To maxmarjnpair
                            If jnvor(i - 1, j) > 0 Then
                                ' Consecutive vertices are joined as an open polyline. A count of
                                ' 1 draws nothing, and the last vertex is not joined back to the
                                ' first.
                                For k = 1 To jnvor(i - 1, j) - 1
                                    If dispedge = 1 Then
                                        .DrawLine(voropen, vli(i - 1, j - 1, k - 1, 0), -vli(i - 1, j - 1, k - 1, 1), vli(i - 1, j - 1, k, 0), -vli(i - 1, j - 1, k, 1))
                                    End If
                                Next
                            End If
                        Next

                        For cnxt = 1 To jnvor(i - 1, 3)
                            'draw segment
                            Dim dv(3) As Point
                            For cn = 1 To 2
                                For ci = 1 To 2
                                    dv((2 - ci) * (cn - 1) + (ci - 1) * (4 - cn)) = New Point(seg(i - 1, cnxt - 1, cn - 1, 0, ci - 1), -seg(i - 1, cnxt - 1, cn - 1, 1, ci - 1))
                                Next
                            Next
                            ' Only the second edge (cn index 1) of each seg entry is drawn as a
                            ' line, straight from seg.
                            If dispedge = 1 Then
                                .DrawLine(voropen, seg(i - 1, cnxt - 1, 1, 0, 0), -seg(i - 1, cnxt - 1, 1, 1, 0), seg(i - 1, cnxt - 1, 1, 0, 1), -seg(i - 1, cnxt - 1, 1, 1, 1))
                            End If
                        Next

                        c1 = 0
                        For j = 1 To nitem
                            If j <> i Then
                                If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                    c1 += 1
                                    If dispedge = 1 Then
                                        .DrawLine(voropen, gen(i - 1, c1 - 1, 1, 0, 0), -gen(i - 1, c1 - 1, 1, 1, 0), gen(i - 1, c1 - 1, 1, 0, 1), -gen(i - 1, c1 - 1, 1, 1, 1))
                                    End If
                                End If
                            End If
                        Next

                        ' Labels are placed at the item's tpg position and its dot is centred
                        ' there, as in the maptype 0 branch.
                        redx = tpg(i - 1, 0) - circlesize / 2
                        redy = -tpg(i - 1, 1) - circlesize / 2
                        If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                        If disptopo = 1 Then .FillEllipse(topobrush, redx, redy, circlesize, circlesize)

                    Next

                    ' A negative last component of ax001 repeats the shading after the cells,
                    ' edges and nodes so it covers them.
                    If ax001(ndim - 1) < 0 Then
                        For ni = 1 To nitem
                            i = cvor(ni - 1)
                            For cnxt = 1 To jnvor(i - 1, 3)
                                'draw segment
                                Dim dv(3) As Point
                                For cn = 1 To 2
                                    For ci = 1 To 2
                                        dv((2 - ci) * (cn - 1) + (ci - 1) * (4 - cn)) = New Point(seg(i - 1, cnxt - 1, cn - 1, 0, ci - 1), -seg(i - 1, cnxt - 1, cn - 1, 1, ci - 1))
                                    Next
                                Next
                                ' The seg quadrilaterals are shaded again only for maptype 1. The
                                ' gen quadrilaterals below are shaded again for every maptype of 1
                                ' or more.
                                Select Case maptype
                                    Case 1
                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), dv, Drawing2D.FillMode.Winding)
                                        End If
                                End Select
                            Next
                            c1 = 0
                            For j = 1 To nitem
                                If j <> i Then
                                    If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                        c1 += 1
                                        Dim dv0(3) As Point
                                        For cn = 1 To 2
                                            For ci = 1 To 2
                                                dv0((2 - ci) * (cn - 1) + (ci - 1) * (4 - cn)) = New Point(gen(i - 1, c1 - 1, cn - 1, 0, ci - 1), -gen(i - 1, c1 - 1, cn - 1, 1, ci - 1))
                                            Next
                                        Next
                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA, trgbR, trgbG, trgbB)), dv0, Drawing2D.FillMode.Winding)
                                        End If
                                    End If
                                End If

                            Next
                        Next

                        If dispshade = 1 Then
                            .FillPolygon(New SolidBrush(Color.FromArgb(trgbA0, trgbR, trgbG, trgbB)), coordserie, Drawing2D.FillMode.Winding)
                        End If
                    End If

                    If dispframe = 1 Then
                        Dim nego As Integer
                        ' nego is 0 when the last component of ax001 is negative and 1 when it is
                        ' zero or positive. For example, -0.3 gives Sign(-1+1) = 0 and 0.3 gives
                        ' Sign(2) = 1. nego selects which cir ring is drawn and whether axes start
                        ' at the origin or at ax001.
                        nego = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                        For c = 1 To tlen
                            .DrawLine(framepen, cir(c - 1, nego, 0, 0), -cir(c - 1, nego, 1, 0), cir(c - 1, nego, 0, 1), -cir(c - 1, nego, 1, 1))
                        Next

                        For j = 1 To arcpi.Length Step 2
                            .DrawLine(framepen, nego * ax001(0), nego * -ax001(1), axs(j - 1, nego, 0), -axs(j - 1, nego, 1))
                        Next

                        Dim idx(3) As Integer
                        Dim io(3) As Double
                        '軸の順序
                        c1 = 0
                        ' idx and io have four slots, so this loop must run at most four times,
                        ' which means arcpi.Length of at most 8. Fewer runs leave idx entries at
                        ' 0, and the lookups below then read index -1.
                        For j = 1 To arcpi.Length Step 2
                            c1 += 1
                            idx(c1 - 1) = j
                            io(c1 - 1) = 0
                            For k = 1 To 2
                                ' io sums the last coordinate of both endpoints of each visited
                                ' axis, giving one value per axis to rank them.
                                io(c1 - 1) = io(c1 - 1) + axs(j - 1, k - 1, ndim - 1)
                            Next
                        Next

                        ' Sorts io ascending and permutes idx with it, so idx(3) is the axis with
                        ' the largest sum.
                        Array.Sort(io, idx)
                        ' Draws the two axes with the largest summed last coordinate.
                        For j = 3 To 4
                            .DrawLine(framepen, axs(idx(j - 1) - 1, 0, 0), -axs(idx(j - 1) - 1, 0, 1), axs(idx(j - 1) - 1, 1, 0), -axs(idx(j - 1) - 1, 1, 1))
                        Next
                        ' When the two largest sums are equal, the third-ranked axis is also
                        ' drawn.
                        If io(3) = io(2) Then .DrawLine(framepen, axs(idx(1) - 1, 0, 0), -axs(idx(1) - 1, 0, 1), axs(idx(1) - 1, 1, 0), -axs(idx(1) - 1, 1, 1))
                    End If

                    ' For maptype 2, labels are drawn once more after the frame so they stay on
                    ' top of the lines.
                    Select Case maptype
                        Case 2
                            For i = 1 To nitem
                                If displabel = 1 Then .DrawString(itemlabel(i - 1), labelfnt, labelbrush, tpg(i - 1, 0), -tpg(i - 1, 1))
                            Next
                    End Select

            End Select
        End With

    End Sub

End Class
