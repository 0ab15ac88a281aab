' Draws the map in MapPicBox from the item coordinates in ATScoordForm's grid, all inside one
' click handler. Each click re-reads the grid, rebuilds every per-item array, and derives for each
' item a unit direction, a height of 1 minus its vector length, and a colour from that height. It
' then renders one of two views. Maptype 0 is a tilted sphere with rays to each item. Maptype 1
' and above is a cylinder holding a Voronoi diagram of the items' planar positions inside the unit
' circle, with each cell lifted to its item's height. Every 3-D point passes through the same tilt
' of its second and third coordinates, and the steps must run in order because arrays are tilted
' in place once and later drawing reads the tilted values.
Imports System.Drawing.Drawing2D
Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    Private Sub MapDrawButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapDrawButton.Click

        ' Items are grid rows 1 through RowCount − 1, and row 0 is never read below. Column 0 of a
        ' row is the label and columns 1 to ndim are the coordinates.
        nitem = ATScoordForm.ATScoordGridView.RowCount - 1
        ' b holds unscaled planar Voronoi vertices, one per column. Column nvor is always the
        ' spare slot where the next candidate is computed before it is accepted or overwritten.
        Dim b(ndim - 1, 0) As Double
        ' c holds the same vertices times punit in rows 0 to ndim − 2. Row ndim holds how many
        ' items share the vertex, and rows ndim + 1 onward hold their 1-based item numbers, so
        ' ndim + nitem + 1 rows fit every possible member.
        Dim c(ndim + nitem, 0) As Single
        ReDim lensq(nitem - 1)
        ' jk(i, j, ·) is filled only for i < j (0-based) and is read back through
        ' Math.Min/Math.Max. Slot 0 is the squared planar distance, 1–2 the bisector's slope and
        ' intercept, 3–6 its two crossings with the unit circle, 7–8 their angles, and 9–10 flags
        ' that each crossing is nearest to i and j.
        ReDim jk(nitem - 1, nitem - 1, jklen - 1)
        ReDim itemlabel(nitem - 1)
        ReDim vt(nitem - 1)
        ' ReDim without Preserve zeroes every array on each click. jnvor column 0 counts a cell's
        ' vertices, columns 1 to maxmarjnpair its arc point counts, and column 3 its wall
        ' segments. Column 3 is only ever incremented, so it depends on starting at 0 here.
        ReDim jnvor(nitem - 1, maxmarjnpair + 1)
        ReDim jrgb(nitem - 1, 2)
        ' The o-prefixed arrays hold unscaled values and the plain ones the same values times
        ' punit. The t-prefixed ones are scratch space for the tilt, so each plain array ends up
        ' holding its tilted copy.
        ReDim oats(nitem - 1, ndim - 1)
        ReDim tats(nitem - 1, ndim - 1)
        ReDim ats(nitem - 1, ndim - 1)
        ReDim odom(nitem - 1, ndim - 1)
        ReDim tdom(nitem - 1, ndim - 1)
        ReDim dom(nitem - 1, ndim - 1)
        ReDim otpg(nitem - 1, ndim - 1)
        ReDim ttpg(nitem - 1, ndim - 1)
        ReDim tpg(nitem - 1, ndim - 1)
        ReDim olbl(nitem - 1, ndim - 1)
        ReDim tlbl(nitem - 1, ndim - 1)
        ReDim lbl(nitem - 1, ndim - 1)
        ' vli holds points along the arcs where a cell meets the unit circle, one row per arc, at
        ' most maxmarjnpair arcs per item.
        ReDim ovli(nitem - 1, maxmarjnpair - 1, tlen - 1, ndim - 1)
        ReDim tvli(nitem - 1, maxmarjnpair - 1, tlen - 1, ndim - 1)
        ReDim vli(nitem - 1, maxmarjnpair - 1, tlen - 1, ndim - 1)
        ' gen holds walls along chords whose two ends both lie on the circle: level index 0 at
        ' height 0, 1 at the item's height, and last index for the two ends.
        ReDim ogen(nitem - 1, maxmarjnpair - 1, 1, ndim - 1, 1)
        ReDim tgen(nitem - 1, maxmarjnpair - 1, 1, ndim - 1, 1)
        ReDim gen(nitem - 1, maxmarjnpair - 1, 1, ndim - 1, 1)

        ' Evenly spaced azimuths over a full turn starting at 0. With arcpilen = 8 the values are
        ' 0, π/4, …, 7π/4.
        For i = 1 To arcpilen
            arcpi(i - 1) = (i - 1) * 2 * Math.PI / arcpilen
        Next

        ' Latitudes from 0 up to, but not including, π/2. cirpi(0) = 0 is the equator, and the
        ' cylinder view also uses it as its radius because cos 0 = 1.
        For i = 1 To cirpilen
            cirpi(i - 1) = (i - 1) * Math.PI / 2 / cirpilen
        Next

        With ATScoordForm.ATScoordGridView
            For i = 1 To nitem
                itemlabel(i - 1) = .Item(0, i).Value
                lensq(i - 1) = 0
                For j = 1 To ndim
                    oats(i - 1, j - 1) = .Item(j, i).value
                    ' lensq accumulates the squared length over all ndim coordinates, while ats
                    ' keeps the raw coordinates scaled by punit for the sphere view.
                    lensq(i - 1) = lensq(i - 1) + oats(i - 1, j - 1) ^ 2
                    ats(i - 1, j - 1) = oats(i - 1, j - 1) * punit
                Next
                For j = 1 To ndim
                    ' An item at the origin has no direction, so its dome point stays there.
                    odom(i - 1, j - 1) = If(lensq(i - 1) = 0, 0, oats(i - 1, j - 1) / Math.Sqrt(lensq(i - 1)))
                    ' For j < ndim the first Sign is 1 and the second term is 0, so otpg copies
                    ' the unit direction. For j = ndim the first is 0 and the second is 1, so the
                    ' last coordinate becomes 1 − length. Example with ndim = 3 and coordinates
                    ' (0.3, 0, 0.4): length 0.5, direction (0.6, 0, 0.8), otpg (0.6, 0, 0.5). A
                    ' length-1 item sits at height 0 and an item at the origin at height 1.
                    otpg(i - 1, j - 1) = Math.Sign(ndim - j) * odom(i - 1, j - 1) + (Math.Sign(j - ndim) + 1) * (1 - Math.Sqrt(lensq(i - 1)))
                    ' The factor is 1.05 for maptype below 2 (1.05 − 1 + 1), exactly 1 for maptype
                    ' 2 (0 + 0 + 1), and 0.95 above 2. lbl is drawn only in the maptype 0 branch,
                    ' where it places each label slightly beyond its point on the unit sphere.
                    olbl(i - 1, j - 1) = odom(i - 1, j - 1) * (Math.Sign(2 - maptype) * 1.05 + Math.Sign(maptype - 2) + 1)
                    dom(i - 1, j - 1) = odom(i - 1, j - 1) * punit
                    tpg(i - 1, j - 1) = otpg(i - 1, j - 1) * punit
                    lbl(i - 1, j - 1) = olbl(i - 1, j - 1) * punit
                Next

                ' With MapCopyButton disabled, hue, saturation and base brightness are forced to
                ' 0, 1 and 0.5 for every item. Otherwise the current hsbH, hsbS and ohsbB values
                ' are used unchanged.
                If MapCopyButton.Enabled = False Then
                    hsbH = 0
                    hsbS = 1
                    ohsbB = 0.5
                End If

                ' Brightness rises linearly with otpg's coordinate index 2 (the height when ndim =
                ' 3), from ohsbB/2 at 0 to 1 at 1. With ohsbB = 0.5, height 0 gives 0.25 and
                ' height 0.5 gives 0.625.
                hsbB = ohsbB / 2 + (1 - ohsbB / 2) * otpg(i - 1, 2)

                ' M2 and M1 are the upper and lower levels of the usual lightness-based conversion
                ' to RGB. For example, brightness 0.25 with saturation 1 gives M2 = 0.5 and M1 =
                ' 0, while brightness 1 gives M2 = M1 = 1.
                If hsbB <= 0.5 Then
                    M2 = hsbB * (1 + hsbS)
                Else
                    M2 = hsbB + hsbS - hsbB * hsbS
                End If

                M1 = 2 * hsbB - M2

                ' Zero saturation sets all three channels to the brightness. Otherwise pGetRGB
                ' receives the hue shifted by +120, 0 and −120 for red, green and blue, with the
                ' same M1 and M2.
                If hsbS = 0 Then
                    rgbR = hsbB
                    rgbG = hsbB
                    rgbB = hsbB
                Else
                    rgbR = pGetRGB(hsbH + 120, M1, M2)
                    rgbG = pGetRGB(hsbH, M1, M2)
                    rgbB = pGetRGB(hsbH - 120, M1, M2)
                End If

                ' Channels are capped at 1 before scaling to 0–255, so jrgb passed through CInt to
                ' Color.FromArgb later never exceeds 255.
                If rgbR > 1 Then rgbR = 1
                If rgbG > 1 Then rgbG = 1
                If rgbB > 1 Then rgbB = 1

                jrgb(i - 1, 0) = rgbR * 255
                jrgb(i - 1, 1) = rgbG * 255
                jrgb(i - 1, 2) = rgbB * 255
            Next
        End With

        ' The label font is rebuilt on each click from ffamily and labelfs. The old one is
        ' disposed first, so labelfnt must already hold a font when the handler runs.
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)
        ' The tilt angle is −π/6 for maptype 0 and 1, and +π/6 above 2. Maptype 2 gets 0, so cs =
        ' (1, 0) and every tilt block becomes an identity, giving a straight top-down view.
        cam = Math.Sign(2 - maptype) * (-Math.PI / 6)
        ' lc picks the 1-based coordinates the tilt mixes, 2 and 3, which are array indices 1 and
        ' 2. Each tilt block computes y' = y·cos − z·sin and z' = y·sin + z·cos into a t-array and
        ' then copies both back. Updating y in place would feed the new y into z.
        lc(0) = 2
        lc(1) = 3
        cs(0) = Math.Cos(cam)
        cs(1) = Math.Sin(cam)
        ' picscale fits a wpic × hpic design area into the box along its tighter axis. For
        ' example, a 600 × 400 box with wpic = hpic = 400 gives Math.Min(1.5, 1) = 1.
        picscale = Math.Min(MapPicBox.Size.Width / wpic, MapPicBox.Size.Height / hpic)
        MapPicBox.Image = New Bitmap(MapPicBox.Size.Width, MapPicBox.Size.Height)
        ' A new bitmap of the box size is made on each click. The Graphics kept in radmap is
        ' disposed and replaced so it draws on the new image.
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(MapPicBox.Image)
        With radmap
            .Clear(Color.White)
            ' The origin moves to the box centre. Every point drawn below passes −y because screen
            ' y grows downward while model y grows upward.
            .TranslateTransform(MapPicBox.Size.Width / 2, MapPicBox.Size.Height / 2)
            ' |Sign(maptype − 1)| is 0 only when maptype = 1, so the scale is picscale·toporatio
            ' for maptype 1 and picscale for every other type.
            c1 = picscale * (Math.Abs(Math.Sign(maptype - 1)) + (1 - Math.Abs(Math.Sign(maptype - 1))) * toporatio)
            .ScaleTransform(c1, c1)
            ' Maptype 0 draws the sphere view and every maptype of 1 or more draws the cylinder
            ' view. A negative maptype matches no case and leaves the cleared white bitmap.
            Select Case maptype
                Case 0
                    With radmap
                        ' pa gets tlen + 1 points: the start of each equator segment plus the end
                        ' of the last one, so it traces the equator as a closed polygon.
                        Dim pa(tlen) As Point
                        For i = 1 To tlen
                            For k = 1 To 2
                                For j = 1 To cirpi.Length
                                    ' cir(i, j, ·, k) is the start (k = 1) or end (k = 2) of the
                                    ' i-th segment of the parallel at latitude cirpi(j). The
                                    ' azimuth advances by ss·2π per segment, the radius is
                                    ' cos(latitude) and the height sin(latitude), all times punit.
                                    cir(i - 1, j - 1, 0, k - 1) = Math.Cos((i - 2 + k) * ss * 2 * Math.PI) * Math.Cos(cirpi(j - 1)) * punit
                                    cir(i - 1, j - 1, 1, k - 1) = Math.Sin((i - 2 + k) * ss * 2 * Math.PI) * Math.Cos(cirpi(j - 1)) * punit
                                    cir(i - 1, j - 1, 2, k - 1) = Math.Sin(cirpi(j - 1)) * punit
                                    tcir(i - 1, j - 1, lc(0) - 1, k - 1) = cir(i - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - cir(i - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                    tcir(i - 1, j - 1, lc(1) - 1, k - 1) = cir(i - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + cir(i - 1, j - 1, lc(1) - 1, k - 1) * cs(0)
                                    For m = 1 To 2
                                        cir(i - 1, j - 1, lc(m - 1) - 1, k - 1) = tcir(i - 1, j - 1, lc(m - 1) - 1, k - 1)
                                    Next
                                Next
                                For j = 1 To arcpi.Length
                                    ' arc holds meridian segments at each azimuth arcpi(j). Here
                                    ' the elevation angle advances by ss·π per segment, half the
                                    ' azimuth step used for the parallels.
                                    arc(i - 1, j - 1, 0, k - 1) = Math.Cos((i - 2 + k) * ss * Math.PI) * Math.Cos(arcpi(j - 1)) * punit
                                    arc(i - 1, j - 1, 1, k - 1) = Math.Cos((i - 2 + k) * ss * Math.PI) * Math.Sin(arcpi(j - 1)) * punit
                                    arc(i - 1, j - 1, 2, k - 1) = Math.Sin((i - 2 + k) * ss * Math.PI) * punit
                                    tarc(i - 1, j - 1, lc(0) - 1, k - 1) = arc(i - 1, j - 1, lc(0) - 1, k - 1) * cs(0) - arc(i - 1, j - 1, lc(1) - 1, k - 1) * cs(1)
                                    tarc(i - 1, j - 1, lc(1) - 1, k - 1) = arc(i - 1, j - 1, lc(0) - 1, k - 1) * cs(1) + arc(i - 1, j - 1, lc(1) - 1, k - 1) * cs(0)
                                    For m = 1 To 2
                                        arc(i - 1, j - 1, lc(m - 1) - 1, k - 1) = tarc(i - 1, j - 1, lc(m - 1) - 1, k - 1)
                                    Next
                                Next
                            Next
                            pa(i - 1) = (New Point(cir(i - 1, 0, 0, 0), -cir(i - 1, 0, 1, 0)))
                        Next
                        ' The equator disk is shaded with alpha trgbA0 before any item is drawn,
                        ' so rays, dots and labels painted later lie over it.
                        If dispshade = 1 Then
                            pa(tlen) = (New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1)))
                            .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pa, FillMode.Winding)
                        End If
                        If dispframe = 1 Then
                            For i = 1 To tlen
                                For j = 1 To cirpi.Length
                                    .DrawLine(framepen, (cir(i - 1, j - 1, 0, 0)), (-cir(i - 1, j - 1, 1, 0)), (cir(i - 1, j - 1, 0, 1)), (-cir(i - 1, j - 1, 1, 1)))
                                Next
                                For j = 1 To arcpi.Length
                                    .DrawLine(framepen, (arc(i - 1, j - 1, 0, 0)), (-arc(i - 1, j - 1, 1, 0)), (arc(i - 1, j - 1, 0, 1)), (-arc(i - 1, j - 1, 1, 1)))
                                Next
                            Next
                        End If
                        For j = 1 To arcpi.Length
                            ' Spokes from the centre to the equator at each azimuth arcpi(j) are
                            ' tilted like every other point but drawn only when the frame is
                            ' shown.
                            axs(j - 1, 0, 0) = Math.Cos(arcpi(j - 1)) * punit
                            axs(j - 1, 0, 1) = Math.Sin(arcpi(j - 1)) * punit
                            axs(j - 1, 0, 2) = 0
                            taxs(j - 1, 0, lc(0) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(0) - axs(j - 1, 0, lc(1) - 1) * cs(1)
                            taxs(j - 1, 0, lc(1) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(1) + axs(j - 1, 0, lc(1) - 1) * cs(0)
                            For k = 1 To 2
                                axs(j - 1, 0, lc(k - 1) - 1) = taxs(j - 1, 0, lc(k - 1) - 1)
                            Next
                            If dispframe = 1 Then
                                .DrawLine(framepen, (0), (0), (axs(j - 1, 0, 0)), (-axs(j - 1, 0, 1)))
                            End If
                        Next
                        ' stx receives the four axis ends (punit, 0, 0), (0, punit, 0), (−punit,
                        ' 0, 0) and (0, −punit, 0). After tilting, staxis(0) to staxis(3) are
                        ' written at them.
                        For i = 1 To 4
                            For j = 1 To 3
                                If (i = 1 And j = 1) Or (i = 2 And j = 2) Then
                                    stx(i - 1, j - 1) = punit
                                ElseIf (i = 3 And j = 1) Or (i = 4 And j = 2) Then
                                    stx(i - 1, j - 1) = -punit
                                Else
                                    stx(i - 1, j - 1) = 0
                                End If
                            Next
                            tstx(i - 1, lc(0) - 1) = stx(i - 1, lc(0) - 1) * cs(0) - stx(i - 1, lc(1) - 1) * cs(1)
                            tstx(i - 1, lc(1) - 1) = stx(i - 1, lc(0) - 1) * cs(1) + stx(i - 1, lc(1) - 1) * cs(0)
                            For j = 1 To 2
                                stx(i - 1, lc(j - 1) - 1) = tstx(i - 1, lc(j - 1) - 1)
                            Next
                            If dispframe = 1 Then
                                .DrawString(staxis(i - 1), zahyofnt, framebrush, (stx(i - 1, 0)), (-stx(i - 1, 1)))
                            End If
                        Next

                        ' Each item's label point, data point ats and unit-sphere point dom are
                        ' tilted in place. These arrays are rebuilt from olbl, oats and odom on
                        ' the next click, so the tilt is never applied twice.
                        For i = 1 To nitem
                            tlbl(i - 1, lc(0) - 1) = lbl(i - 1, lc(0) - 1) * cs(0) - lbl(i - 1, lc(1) - 1) * cs(1)
                            tlbl(i - 1, lc(1) - 1) = lbl(i - 1, lc(0) - 1) * cs(1) + lbl(i - 1, lc(1) - 1) * cs(0)
                            tats(i - 1, lc(0) - 1) = ats(i - 1, lc(0) - 1) * cs(0) - ats(i - 1, lc(1) - 1) * cs(1)
                            tats(i - 1, lc(1) - 1) = ats(i - 1, lc(0) - 1) * cs(1) + ats(i - 1, lc(1) - 1) * cs(0)
                            tdom(i - 1, lc(0) - 1) = dom(i - 1, lc(0) - 1) * cs(0) - dom(i - 1, lc(1) - 1) * cs(1)
                            tdom(i - 1, lc(1) - 1) = dom(i - 1, lc(0) - 1) * cs(1) + dom(i - 1, lc(1) - 1) * cs(0)
                            For j = 1 To 2
                                lbl(i - 1, lc(j - 1) - 1) = tlbl(i - 1, lc(j - 1) - 1)
                                ats(i - 1, lc(j - 1) - 1) = tats(i - 1, lc(j - 1) - 1)
                                dom(i - 1, lc(j - 1) - 1) = tdom(i - 1, lc(j - 1) - 1)
                            Next
                            ' FillEllipse takes the top-left corner of the bounding box, so half
                            ' of circlesize is subtracted to centre each dot on its point.
                            redx = ats(i - 1, 0) - circlesize / 2
                            redy = -ats(i - 1, 1) - circlesize / 2
                            orax = dom(i - 1, 0) - circlesize / 2
                            oray = -dom(i - 1, 1) - circlesize / 2
                            ' The inner ray runs from the origin to the data point. The outer ray
                            ' runs from the data point out to its unit-sphere point, and each
                            ' layer has its own display flag.
                            If dispinray = 1 Then
                                .DrawLine(coordpen, (0), (0), (ats(i - 1, 0)), (-ats(i - 1, 1)))
                            End If
                            If dispoutray = 1 Then
                                .DrawLine(domepen, (ats(i - 1, 0)), (-ats(i - 1, 1)), (dom(i - 1, 0)), (-dom(i - 1, 1)))
                            End If
                            If displabel = 1 Then
                                .DrawString(itemlabel(i - 1), labelfnt, labelbrush, (lbl(i - 1, 0)), (-lbl(i - 1, 1)))
                            End If
                            If dispcoord = 1 Then
                                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                            End If
                            If dispdome = 1 Then
                                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
                            End If
                        Next
                        For j = 1 To ndim
                            ' 1 − Sign(ndim − j) is 1 only for j = ndim, so ax001 is the pole (0,
                            ' …, 0, punit). Once tilted, the sign of its last coordinate decides
                            ' the extra drawing passes.
                            ax001(j - 1) = (1 - Math.Sign(ndim - j)) * punit
                        Next
                        tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
                        tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
                        For j = 1 To 2
                            ax001(lc(j - 1) - 1) = tax001(lc(j - 1) - 1)
                        Next
                        If dispshade = 1 Then
                            ' The equator disk is shaded a second time, after the items and so
                            ' over them, only when the tilted pole's last coordinate is negative.
                            If ax001(ndim - 1) < 0 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pa, FillMode.Winding)
                            End If
                        End If
                    End With
                Case Is >= 1
                    'make global data & line segments to represent outlines of space filling local cells formed by Voronoi digram
                    For i = 1 To nitem - 1
                        For j = i + 1 To nitem
                            ' The squared distance uses only the first ndim − 1 otpg coordinates,
                            ' which equal those of the unit direction. Every projected point
                            ' therefore lies in the closed unit disk, and an item at the origin
                            ' projects to its centre.
                            c1 = 0
                            For k = 1 To ndim - 1
                                c1 = c1 + (otpg(i - 1, k - 1) - otpg(j - 1, k - 1)) ^ 2
                            Next
                            jk(i - 1, j - 1, 0) = c1

                            ' When both points share y, the bisector is vertical (x = mid-x) and
                            ' meets the circle at (mid, ∓√(1 − mid²)). Slots 1–2 then stay at 0.
                            ' Two items with identical projected positions also take this branch.
                            If otpg(j - 1, 1) - otpg(i - 1, 1) = 0 Then
                                jk(i - 1, j - 1, 3) = (otpg(j - 1, 0) + otpg(i - 1, 0)) / 2
                                jk(i - 1, j - 1, 4) = -Math.Sqrt(1 - jk(i - 1, j - 1, 3) ^ 2)
                                jk(i - 1, j - 1, 5) = (otpg(j - 1, 0) + otpg(i - 1, 0)) / 2
                                jk(i - 1, j - 1, 6) = Math.Sqrt(1 - jk(i - 1, j - 1, 3) ^ 2)
                            Else
                                ' Otherwise the bisector is y = a·x + b with a = −dx/dy through
                                ' the midpoint. Substituting into x² + y² = 1 gives x = (−ab ∓ √(1
                                ' + a² − b²)) / (1 + a²). Example: (0.6, 0) and (0, 0.6) give a =
                                ' 1 and b = 0, with crossings (−0.7071, −0.7071) and (0.7071,
                                ' 0.7071). Because the midpoint lies in the disk, the line reaches
                                ' the circle.
                                jk(i - 1, j - 1, 1) = -(otpg(j - 1, 0) - otpg(i - 1, 0)) / (otpg(j - 1, 1) - otpg(i - 1, 1))
                                jk(i - 1, j - 1, 2) = -jk(i - 1, j - 1, 1) * (otpg(j - 1, 0) + otpg(i - 1, 0)) / 2 + (otpg(j - 1, 1) + otpg(i - 1, 1)) / 2
                                jk(i - 1, j - 1, 3) = (-jk(i - 1, j - 1, 1) * jk(i - 1, j - 1, 2) - Math.Sqrt(1 + jk(i - 1, j - 1, 1) ^ 2 - jk(i - 1, j - 1, 2) ^ 2)) / (1 + jk(i - 1, j - 1, 1) ^ 2)
                                jk(i - 1, j - 1, 4) = jk(i - 1, j - 1, 1) * jk(i - 1, j - 1, 3) + jk(i - 1, j - 1, 2)
                                jk(i - 1, j - 1, 5) = (-jk(i - 1, j - 1, 1) * jk(i - 1, j - 1, 2) + Math.Sqrt(1 + jk(i - 1, j - 1, 1) ^ 2 - jk(i - 1, j - 1, 2) ^ 2)) / (1 + jk(i - 1, j - 1, 1) ^ 2)
                                jk(i - 1, j - 1, 6) = jk(i - 1, j - 1, 1) * jk(i - 1, j - 1, 5) + jk(i - 1, j - 1, 2)
                            End If

                            ' Sign(Sign(y) + 1) is 1 for y ≥ 0, which keeps acos(x), and 0 for y <
                            ' 0, which gives 2π − acos(x). Both angles thus fall in [0, 2π); for
                            ' (−0.7071, −0.7071) the angle is 2π − 3π/4 = 5π/4.
                            c1 = Math.Sign(Math.Sign(jk(i - 1, j - 1, 4)) + 1)
                            jk(i - 1, j - 1, 7) = c1 * Math.Acos(jk(i - 1, j - 1, 3)) + (1 - c1) * (2 * Math.PI - Math.Acos(jk(i - 1, j - 1, 3)))
                            c1 = Math.Sign(Math.Sign(jk(i - 1, j - 1, 6)) + 1)
                            jk(i - 1, j - 1, 8) = c1 * Math.Acos(jk(i - 1, j - 1, 5)) + (1 - c1) * (2 * Math.PI - Math.Acos(jk(i - 1, j - 1, 5)))

                            ' Slots 9 and 10 start at 1. A crossing is equidistant from i and j by
                            ' construction, and it keeps its flag only if no third item is
                            ' strictly closer, so a flagged crossing is where the cells of i and j
                            ' meet the circle. Ties keep the flag.
                            jk(i - 1, j - 1, 9) = 1
                            jk(i - 1, j - 1, 10) = 1
                            c1 = 0
                            c2 = 0
                            For k = 1 To ndim - 1
                                ' c1 and c2 are item i's squared distances to the first crossing
                                ' (slots 3–4) and to the second (slots 5–6).
                                c1 = c1 + (jk(i - 1, j - 1, 2 + k) - otpg(i - 1, k - 1)) ^ 2
                                c2 = c2 + (jk(i - 1, j - 1, 4 + k) - otpg(i - 1, k - 1)) ^ 2
                            Next

                            For m = 1 To nitem
                                Dim h As Integer = m
                                If h <> i And h <> j Then
                                    c3 = 0
                                    For k = 1 To ndim - 1
                                        c3 = c3 + (jk(i - 1, j - 1, 2 + k) - otpg(m - 1, k - 1)) ^ 2
                                    Next
                                    If c3 < c1 Then
                                        jk(i - 1, j - 1, 9) = 0
                                        Exit For
                                    End If
                                End If
                            Next
                            For m = 1 To nitem
                                Dim h As Integer = m
                                If h <> i And h <> j Then
                                    c3 = 0
                                    For k = 1 To ndim - 1
                                        c3 = c3 + (jk(i - 1, j - 1, 4 + k) - otpg(m - 1, k - 1)) ^ 2
                                    Next
                                    If c3 < c2 Then
                                        jk(i - 1, j - 1, 10) = 0
                                        Exit For
                                    End If
                                End If
                            Next

                        Next
                    Next

                    ' Each triple of items yields its circumcentre as a candidate vertex. With
                    ' fewer than three items nvor stays 0, and cells are then bounded only by
                    ' bisector crossings and arcs.
                    nvor = 0
                    If nitem >= 3 Then
                        For i = 1 To nitem - 2
                            For jtem = i + 1 To nitem - 1
                                For k = jtem + 1 To nitem
                                    ' c1 is the semi-perimeter and c2 the Heron area of the
                                    ' triangle whose squared sides are stored in jk slot 0.
                                    c1 = (Math.Sqrt(jk(i - 1, jtem - 1, 0)) + Math.Sqrt(jk(i - 1, k - 1, 0)) + Math.Sqrt(jk(jtem - 1, k - 1, 0))) / 2
                                    c2 = Math.Sqrt(c1 * (c1 - Math.Sqrt(jk(i - 1, jtem - 1, 0))) * (c1 - Math.Sqrt(jk(i - 1, k - 1, 0))) * (c1 - Math.Sqrt(jk(jtem - 1, k - 1, 0))))
                                    ' c3–c5 are the circumcentre's barycentric weights a²(b² + c²
                                    ' − a²) and its rotations, where a is the side opposite that
                                    ' vertex. Dividing their weighted sum by 16·area² gives the
                                    ' centre. Example: (1, 0), (0, 1), (−1, 0) have squared sides
                                    ' 2, 4, 2 and area 1, giving weights 8, 0, 8 and centre (0,
                                    ' 0).
                                    c3 = jk(jtem - 1, k - 1, 0) * (jk(i - 1, k - 1, 0) + jk(i - 1, jtem - 1, 0) - jk(jtem - 1, k - 1, 0))
                                    c4 = jk(i - 1, k - 1, 0) * (jk(i - 1, jtem - 1, 0) + jk(jtem - 1, k - 1, 0) - jk(i - 1, k - 1, 0))
                                    c5 = jk(i - 1, jtem - 1, 0) * (jk(jtem - 1, k - 1, 0) + jk(i - 1, k - 1, 0) - jk(i - 1, jtem - 1, 0))
                                    c1 = 0
                                    For j = 1 To ndim - 1
                                        ' The candidate is written into spare column nvor of b,
                                        ' and c1 is then rebuilt as the squared circumradius,
                                        ' measured from item i.
                                        b(j - 1, nvor) = (c3 * otpg(i - 1, j - 1) + c4 * otpg(jtem - 1, j - 1) + c5 * otpg(k - 1, j - 1)) / 2 ^ 4 / c2 ^ 2
                                        c1 = c1 + (b(j - 1, nvor) - otpg(i - 1, j - 1)) ^ 2
                                    Next
                                    c2 = 1
                                    c3 = 3
                                    ' In the empty-circle test, any other item strictly inside the
                                    ' circumcircle rejects the candidate. An item exactly on it,
                                    ' compared with floating-point equality, is counted in c3, and
                                    ' its number is stored in vt from index 3 on.
                                    For m = 1 To nitem
                                        Dim h As Integer = m
                                        If h <> i And h <> jtem And h <> k Then
                                            c4 = 0
                                            For j = 1 To ndim - 1
                                                c4 = c4 + (b(j - 1, nvor) - otpg(m - 1, j - 1)) ^ 2
                                            Next
                                            Select Case c4
                                                Case Is < c1
                                                    c2 = 0
                                                    Exit For
                                                Case Is = c1
                                                    c3 = c3 + 1
                                                    vt(c3 - 1) = h
                                            End Select
                                        End If
                                    Next
                                    ' An accepted vertex must also lie in the closed unit disk.
                                    ' Then nvor advances and b and c each gain a column, which
                                    ' keeps the filled column and opens a new spare. A rejected
                                    ' candidate is overwritten by the next triple.
                                    If c2 = 1 Then
                                        c1 = 0
                                        For j = 1 To ndim - 1
                                            c1 = c1 + (b(j - 1, nvor)) ^ 2
                                        Next
                                        If c1 <= 1 Then
                                            nvor = nvor + 1
                                            ReDim Preserve b(ndim - 1, nvor)
                                            ReDim Preserve c(ndim + nitem, nvor - 1)
                                            For j = 1 To ndim - 1
                                                c(j - 1, nvor - 1) = b(j - 1, nvor - 1) * punit
                                            Next
                                            ' Row ndim stores the member count c3 (3 plus any
                                            ' co-circular items), rows ndim + 1 to ndim + 3 the
                                            ' triple, and rows ndim + 4 onward the extra members
                                            ' copied from vt(3) upward.
                                            c(ndim, nvor - 1) = c3
                                            c(ndim + 1, nvor - 1) = i
                                            c(ndim + 2, nvor - 1) = jtem
                                            c(ndim + 3, nvor - 1) = k
                                            If c3 > 3 Then
                                                For j = 4 To c(ndim, nvor - 1)
                                                    c(ndim + j, nvor - 1) = vt(j - 1)
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        Next
                    End If

                    ' Each item has room for every vertex plus maxmarjnvor circle crossings.
                    ReDim ovpo(nitem - 1, nvor + maxmarjnvor - 1, ndim - 1)
                    ReDim tvpo(nitem - 1, nvor + maxmarjnvor - 1, ndim - 1)
                    ReDim vpo(nitem - 1, nvor + maxmarjnvor - 1, ndim - 1)
                    ReDim oseg(nitem - 1, nvor + maxmarjnvor - 1, 1, ndim - 1, 1)
                    ReDim tseg(nitem - 1, nvor + maxmarjnvor - 1, 1, ndim - 1, 1)
                    ReDim seg(nitem - 1, nvor + maxmarjnvor - 1, 1, ndim - 1, 1)
                    ' For each item the loop collects the vertices it belongs to and lifts them to
                    ' its height. It then adds circle crossings, wall segments, boundary arcs and
                    ' full-chord walls.
                    For i = 1 To nitem
                        ' cm lists, in collection order, the 1-based numbers of the vertices that
                        ' have item i among their members.
                        Dim cm(nvor - 1) As Integer
                        c1 = 0
                        For j = 1 To nvor
                            For k = 1 To c(ndim, j - 1)
                                If c(ndim + k, j - 1) = i Then
                                    c1 = c1 + 1
                                    cm(c1 - 1) = j
                                    For h = 1 To ndim - 1
                                        ovpo(i - 1, c1 - 1, h - 1) = b(h - 1, j - 1)
                                        vpo(i - 1, c1 - 1, h - 1) = c(h - 1, j - 1)
                                    Next
                                    ' Each vertex's planar coordinates are paired with item i's
                                    ' own height, so the cell is drawn as a flat plate at that
                                    ' height.
                                    ovpo(i - 1, c1 - 1, ndim - 1) = otpg(i - 1, ndim - 1)
                                    vpo(i - 1, c1 - 1, ndim - 1) = tpg(i - 1, ndim - 1)
                                End If
                            Next
                        Next
                        jnvor(i - 1, 0) = c1
                        ' Two of i's vertices bound a shared edge when some member other than i
                        ' appears in both, and each such match adds a segment. Level h = 1 sits at
                        ' height 0 and h = 2 at the item's height, so a segment describes a
                        ' vertical wall whose top edge is the cell boundary.
                        For j = 1 To jnvor(i - 1, 0) - 1
                            For k = j + 1 To jnvor(i - 1, 0)
                                For ml = 1 To c(ndim, cm(j - 1) - 1)
                                    For mk = 1 To c(ndim, cm(k - 1) - 1)
                                        Dim mc As Single = c(ndim + ml, cm(j - 1) - 1)
                                        If mc <> i Then
                                            If mc = c(ndim + mk, cm(k - 1) - 1) Then
                                                jnvor(i - 1, 3) = jnvor(i - 1, 3) + 1
                                                For h = 1 To 2
                                                    For m = 1 To ndim - 1
                                                        oseg(i - 1, jnvor(i - 1, 3) - 1, h - 1, m - 1, 0) = b(m - 1, cm(j - 1) - 1)
                                                        seg(i - 1, jnvor(i - 1, 3) - 1, h - 1, m - 1, 0) = oseg(i - 1, jnvor(i - 1, 3) - 1, 0, m - 1, 0) * punit
                                                        oseg(i - 1, jnvor(i - 1, 3) - 1, h - 1, m - 1, 1) = b(m - 1, cm(k - 1) - 1)
                                                        seg(i - 1, jnvor(i - 1, 3) - 1, h - 1, m - 1, 1) = oseg(i - 1, jnvor(i - 1, 3) - 1, 0, m - 1, 1) * punit
                                                    Next
                                                    For m = 1 To 2
                                                        oseg(i - 1, jnvor(i - 1, 3) - 1, h - 1, ndim - 1, m - 1) = (h - 1) * otpg(i - 1, ndim - 1)
                                                        seg(i - 1, jnvor(i - 1, 3) - 1, h - 1, ndim - 1, m - 1) = (h - 1) * tpg(i - 1, ndim - 1)
                                                    Next
                                                Next
                                            End If
                                        End If
                                    Next
                                Next
                            Next
                        Next
                        ' ag collects the angles of i's circle crossings. Unused slots hold 3π,
                        ' larger than any angle in [0, 2π), so after sorting the real angles come
                        ' first in ascending order.
                        Dim ag(maxmarjnvor - 1) As Double
                        For j = 1 To maxmarjnvor
                            ag(j - 1) = 3 * Math.PI
                        Next
                        c1 = 0
                        For j = 1 To nitem
                            If j <> i Then
                                For k = 1 To 2
                                    ' Each crossing flagged for the pair is appended to i's vertex
                                    ' list after its polygon vertices, again at i's height, and
                                    ' its angle is recorded in ag.
                                    If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 8 + k) = 1 Then
                                        c1 = c1 + 1
                                        ag(c1 - 1) = jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 6 + k)
                                        jnvor(i - 1, 0) = jnvor(i - 1, 0) + 1
                                        For m = 1 To ndim - 1
                                            ovpo(i - 1, jnvor(i - 1, 0) - 1, m - 1) = jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 2 + m + 2 * (k - 1))
                                            vpo(i - 1, jnvor(i - 1, 0) - 1, m - 1) = ovpo(i - 1, jnvor(i - 1, 0) - 1, m - 1) * punit
                                        Next
                                        ovpo(i - 1, jnvor(i - 1, 0) - 1, ndim - 1) = otpg(i - 1, ndim - 1)
                                        vpo(i - 1, jnvor(i - 1, 0) - 1, ndim - 1) = tpg(i - 1, ndim - 1)
                                    End If
                                Next
                                ' When exactly one end of the i–j bisector reaches the circle, the
                                ' edge runs from that crossing to a vertex having both i and j as
                                ' members. A wall segment is added from the crossing to each such
                                ' vertex.
                                If (jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10)) = 1 Then
                                    For k = 1 To 2
                                        If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 8 + k) = 1 Then
                                            For h = 1 To nvor
                                                c2 = 0
                                                For ml = 1 To c(ndim, h - 1)
                                                    If c(ndim + ml, h - 1) = i Then
                                                        c2 = c2 + 1
                                                    End If
                                                    If c(ndim + ml, h - 1) = j Then
                                                        c2 = c2 + 1
                                                    End If
                                                Next
                                                If c2 = 2 Then
                                                    jnvor(i - 1, 3) = jnvor(i - 1, 3) + 1
                                                    For m = 1 To 2
                                                        For mk = 1 To ndim - 1
                                                            oseg(i - 1, jnvor(i - 1, 3) - 1, m - 1, mk - 1, 0) = jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 2 + mk + 2 * (k - 1))
                                                            seg(i - 1, jnvor(i - 1, 3) - 1, m - 1, mk - 1, 0) = oseg(i - 1, jnvor(i - 1, 3) - 1, m - 1, mk - 1, 0) * punit
                                                            oseg(i - 1, jnvor(i - 1, 3) - 1, m - 1, mk - 1, 1) = b(mk - 1, h - 1)
                                                            seg(i - 1, jnvor(i - 1, 3) - 1, m - 1, mk - 1, 1) = c(mk - 1, h - 1)
                                                        Next
                                                        For ml = 1 To 2
                                                            oseg(i - 1, jnvor(i - 1, 3) - 1, m - 1, ndim - 1, ml - 1) = (m - 1) * otpg(i - 1, ndim - 1)
                                                            seg(i - 1, jnvor(i - 1, 3) - 1, m - 1, ndim - 1, ml - 1) = (m - 1) * tpg(i - 1, ndim - 1)
                                                        Next
                                                    Next
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        'modified star graph for i
                        Array.Sort(ag)
                        ' Two crossings mean the cell meets the circle along one arc, either
                        ' directly from ag(0) to ag(1) or wrapping through 2π. The circle point at
                        ' their mean angle decides. If no other item is nearer to it than i, c3 =
                        ' 1 and the arc runs ag(0) → ag(1); otherwise it runs ag(1) → ag(0) + 2π.
                        ' Any crossing count other than 2 or 4 leaves all arc counts at 0.
                        Select Case c1
                            Case 2
                                Dim omt(ndim - 1) As Double
                                omt(0) = Math.Cos((ag(0) + ag(1)) / 2)
                                omt(1) = Math.Sin((ag(0) + ag(1)) / 2)
                                c1 = 0
                                For j = 1 To ndim - 1
                                    c1 = c1 + (omt(j - 1) - otpg(i - 1, j - 1)) ^ 2
                                Next
                                c3 = 1
                                For j = 1 To nitem
                                    If j <> i Then
                                        c2 = 0
                                        For k = 1 To ndim - 1
                                            c2 = c2 + (omt(k - 1) - otpg(j - 1, k - 1)) ^ 2
                                        Next
                                        If c2 < c1 Then
                                            c3 = 0
                                            Exit For
                                        End If
                                    End If
                                Next
                                c4 = c3 * ag(0) + (1 - c3) * ag(1)
                                c5 = c3 * ag(1) + (1 - c3) * (ag(0) + 2 * Math.PI)
                                ' Arcs use about 50 steps per π and at least one step. A span of
                                ' π/2 gives Floor(25) = 25 steps and 26 points, whose count is
                                ' stored in jnvor(i, 1).
                                c6 = Math.Max(1, Math.Floor((c5 - c4) / Math.PI * 50))
                                c7 = (c5 - c4) / c6
                                jnvor(i - 1, 1) = c6 + 1
                                For k = 1 To jnvor(i - 1, 1)
                                    ' Arc points lie on the unit circle at the item's height,
                                    ' taken from otpg coordinate index 2.
                                    ovli(i - 1, 0, k - 1, 0) = Math.Cos(c4 + c7 * (k - 1))
                                    ovli(i - 1, 0, k - 1, 1) = Math.Sin(c4 + c7 * (k - 1))
                                    ovli(i - 1, 0, k - 1, 2) = otpg(i - 1, 2)
                                    For m = 1 To ndim
                                        vli(i - 1, 0, k - 1, m - 1) = ovli(i - 1, 0, k - 1, m - 1) * punit
                                    Next
                                Next
                            ' Four crossings give two arcs. With c3 = 1 the index formulas give
                            ' ag(0) → ag(1) and ag(2) → ag(3). With c3 = 0 they give ag(1) → ag(2)
                            ' and, for m = 2, ag(3) → ag(0) + 2π. Ownership is tested only at the
                            ' midpoint of ag(0) and ag(1).
                            Case 4
                                Dim omt(ndim - 1) As Single
                                omt(0) = Math.Cos((ag(0) + ag(1)) / 2)
                                omt(1) = Math.Sin((ag(0) + ag(1)) / 2)
                                c1 = 0
                                For j = 1 To ndim - 1
                                    c1 = c1 + (omt(j - 1) - otpg(i - 1, j - 1)) ^ 2
                                Next
                                c3 = 1
                                For j = 1 To nitem
                                    If j <> i Then
                                        c2 = 0
                                        For k = 1 To ndim - 1
                                            c2 = c2 + (omt(k - 1) - otpg(j - 1, k - 1)) ^ 2
                                        Next
                                        If c2 < c1 Then
                                            c3 = 0
                                            Exit For
                                        End If
                                    End If
                                Next
                                For m = 1 To maxmarjnpair
                                    c4 = ag(2 * m - 2 + 1 - c3)
                                    c5 = ag(2 * m - 1 + 1 - c3 - (1 - c3) * (m - 1) * 4) + (1 - c3) * (m - 1) * 2 * Math.PI
                                    c6 = Math.Max(1, Math.Floor((c5 - c4) / Math.PI * 50))
                                    c7 = (c5 - c4) / c6
                                    jnvor(i - 1, m) = c6 + 1
                                    For k = 1 To jnvor(i - 1, m)
                                        ovli(i - 1, m - 1, k - 1, 0) = Math.Cos(c4 + c7 * (k - 1))
                                        ovli(i - 1, m - 1, k - 1, 1) = Math.Sin(c4 + c7 * (k - 1))
                                        ovli(i - 1, m - 1, k - 1, 2) = otpg(i - 1, 2)
                                        For ml = 1 To ndim
                                            vli(i - 1, m - 1, k - 1, ml - 1) = ovli(i - 1, m - 1, k - 1, ml - 1) * punit
                                        Next
                                    Next
                                Next
                        End Select

                        'modified generator for i
                        Dim ng As Integer = 0
                        For j = 1 To nitem
                            If j <> i Then
                                ' When both ends of the i–j bisector reach the circle, the whole
                                ' chord between them is a cell edge, stored as a wall from height
                                ' 0 to i's height. ng numbers these walls in the same j order that
                                ' the drawing loops later repeat.
                                If jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 9) + jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 10) = 2 Then
                                    ng = ng + 1
                                    For k = 1 To 2
                                        For h = 1 To 2
                                            For m = 1 To ndim - 1
                                                ogen(i - 1, ng - 1, h - 1, m - 1, k - 1) = jk(Math.Min(i, j) - 1, Math.Max(i, j) - 1, 2 + m + 2 * (k - 1))
                                                gen(i - 1, ng - 1, h - 1, m - 1, k - 1) = ogen(i - 1, ng - 1, h - 1, m - 1, k - 1) * punit
                                            Next
                                            ogen(i - 1, ng - 1, h - 1, ndim - 1, k - 1) = (h - 1) * otpg(i - 1, ndim - 1)
                                            gen(i - 1, ng - 1, h - 1, ndim - 1, k - 1) = (h - 1) * tpg(i - 1, ndim - 1)
                                        Next
                                    Next
                                End If
                            End If
                        Next

                    Next

                    With radmap
                        ' Items are drawn in ascending order of tpg's tilted last coordinate.
                        ' Array.Sort reorders jorder together with the jdepth keys.
                        Dim jorder(nitem - 1) As Integer
                        Dim jdepth(nitem - 1) As Double
                        For j = 1 To nitem
                            jorder(j - 1) = j
                            ' tpg is tilted in place here and keeps the tilted values for the
                            ' labels and dots drawn later in this click.
                            ttpg(j - 1, lc(0) - 1) = tpg(j - 1, lc(0) - 1) * cs(0) - tpg(j - 1, lc(1) - 1) * cs(1)
                            ttpg(j - 1, lc(1) - 1) = tpg(j - 1, lc(0) - 1) * cs(1) + tpg(j - 1, lc(1) - 1) * cs(0)
                            For k = 1 To 2
                                tpg(j - 1, lc(k - 1) - 1) = ttpg(j - 1, lc(k - 1) - 1)
                            Next
                            jdepth(j - 1) = tpg(j - 1, ndim - 1)
                        Next
                        Array.Sort(jdepth, jorder)

                        For j = 1 To nitem
                            Dim pl As Integer = jorder(j - 1)
                            For m = 1 To jnvor(pl - 1, 3)
                                Dim qa(3) As Point
                                For h = 1 To 2
                                    For mm = 1 To 2
                                        ' seg is tilted in place only in this pass. The edge lines
                                        ' and the second shading pass below read these tilted
                                        ' values, so this loop must run before them.
                                        tseg(pl - 1, m - 1, h - 1, lc(0) - 1, mm - 1) = seg(pl - 1, m - 1, h - 1, lc(0) - 1, mm - 1) * cs(0) - seg(pl - 1, m - 1, h - 1, lc(1) - 1, mm - 1) * cs(1)
                                        tseg(pl - 1, m - 1, h - 1, lc(1) - 1, mm - 1) = seg(pl - 1, m - 1, h - 1, lc(0) - 1, mm - 1) * cs(1) + seg(pl - 1, m - 1, h - 1, lc(1) - 1, mm - 1) * cs(0)
                                        For k = 1 To 2
                                            seg(pl - 1, m - 1, h - 1, lc(k - 1) - 1, mm - 1) = tseg(pl - 1, m - 1, h - 1, lc(k - 1) - 1, mm - 1)
                                        Next
                                        ' The index formula places (h 1, end 1) at 0, (h 2, end 1)
                                        ' at 1, (h 2, end 2) at 2 and (h 1, end 2) at 3. The
                                        ' corners therefore run bottom, up, across the top and
                                        ' down, forming a simple quadrilateral instead of a
                                        ' crossed one.
                                        qa((2 - mm) * (h - 1) + (mm - 1) * (4 - h)) = (New Point(seg(pl - 1, m - 1, h - 1, 0, mm - 1), -seg(pl - 1, m - 1, h - 1, 1, mm - 1)))
                                    Next
                                Next
                                If dispshade = 1 Then
                                    ' Wall shading uses alpha trgbA, while the base disk uses
                                    ' trgbA0, so the two can differ in opacity.
                                    .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), qa, FillMode.Winding)
                                End If
                            Next
                            c1 = 0
                            For k = 1 To nitem
                                If k <> pl Then
                                    If jk(Math.Min(pl, k) - 1, Math.Max(pl, k) - 1, 9) + jk(Math.Min(pl, k) - 1, Math.Max(pl, k) - 1, 10) = 2 Then
                                        c1 = c1 + 1
                                        Dim qa(3) As Point
                                        For h = 1 To 2
                                            For m = 1 To 2
                                                ' gen is also tilted only here, and c1 is counted
                                                ' with the same test that built ng, so c1 − 1
                                                ' selects the matching wall.
                                                tgen(pl - 1, c1 - 1, h - 1, lc(0) - 1, m - 1) = gen(pl - 1, c1 - 1, h - 1, lc(0) - 1, m - 1) * cs(0) - gen(pl - 1, c1 - 1, h - 1, lc(1) - 1, m - 1) * cs(1)
                                                tgen(pl - 1, c1 - 1, h - 1, lc(1) - 1, m - 1) = gen(pl - 1, c1 - 1, h - 1, lc(0) - 1, m - 1) * cs(1) + gen(pl - 1, c1 - 1, h - 1, lc(1) - 1, m - 1) * cs(0)
                                                For mm = 1 To 2
                                                    gen(pl - 1, c1 - 1, h - 1, lc(mm - 1) - 1, m - 1) = tgen(pl - 1, c1 - 1, h - 1, lc(mm - 1) - 1, m - 1)
                                                Next
                                                qa((2 - m) * (h - 1) + (m - 1) * (4 - h)) = (New Point(gen(pl - 1, c1 - 1, h - 1, 0, m - 1), -gen(pl - 1, c1 - 1, h - 1, 1, m - 1)))
                                            Next
                                        Next

                                        If dispshade = 1 Then
                                            .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), qa, FillMode.Winding)
                                        End If
                                    End If
                                End If
                            Next
                        Next

                        ' The cylinder outline is two circles of radius cos(cirpi(0)) = 1 times
                        ' punit, at height 0 (m = 1) and at punit (m = 2). pa traces the base
                        ' circle.
                        Dim pa(tlen) As Point
                        For j = 1 To tlen
                            For k = 1 To 2
                                For m = 1 To 2
                                    cir(j - 1, m - 1, 0, k - 1) = Math.Cos((j - 2 + k) * ss * 2 * Math.PI) * Math.Cos(cirpi(0)) * punit
                                    cir(j - 1, m - 1, 1, k - 1) = Math.Sin((j - 2 + k) * ss * 2 * Math.PI) * Math.Cos(cirpi(0)) * punit
                                    cir(j - 1, m - 1, 2, k - 1) = (m - 1) * 1.0 * punit
                                    tcir(j - 1, m - 1, lc(0) - 1, k - 1) = cir(j - 1, m - 1, lc(0) - 1, k - 1) * cs(0) - cir(j - 1, m - 1, lc(1) - 1, k - 1) * cs(1)
                                    tcir(j - 1, m - 1, lc(1) - 1, k - 1) = cir(j - 1, m - 1, lc(0) - 1, k - 1) * cs(1) + cir(j - 1, m - 1, lc(1) - 1, k - 1) * cs(0)
                                    For mm = 1 To 2
                                        cir(j - 1, m - 1, lc(mm - 1) - 1, k - 1) = tcir(j - 1, m - 1, lc(mm - 1) - 1, k - 1)
                                    Next
                                Next
                            Next
                            If dispframe = 1 Then
                                For m = 1 To 2
                                    .DrawLine(framepen, (cir(j - 1, m - 1, 0, 0)), (-cir(j - 1, m - 1, 1, 0)), (cir(j - 1, m - 1, 0, 1)), (-cir(j - 1, m - 1, 1, 1)))
                                Next
                            End If
                            pa(j - 1) = (New Point(cir(j - 1, 0, 0, 0), -cir(j - 1, 0, 1, 0)))
                        Next
                        pa(tlen) = (New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1)))

                        ' Only maptype 1 shades the base disk at this point, before the cells.
                        Select Case maptype
                            Case 1
                                If dispshade = 1 Then
                                    .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pa, FillMode.Winding)
                                End If
                        End Select

                        For j = 1 To ndim
                            ax001(j - 1) = (1 - Math.Sign(ndim - j)) * punit
                        Next
                        tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
                        tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
                        For k = 1 To 2
                            ax001(lc(k - 1) - 1) = tax001(lc(k - 1) - 1)
                        Next

                        ' Every other azimuth in arcpi gets a rim post made of a bottom point and
                        ' a top point one punit higher, both tilted.
                        For j = 1 To arcpi.Length Step 2
                            For mj = 1 To 2
                                axs(j - 1, mj - 1, 0) = Math.Cos(arcpi(j - 1)) * punit
                                axs(j - 1, mj - 1, 1) = Math.Sin(arcpi(j - 1)) * punit
                                axs(j - 1, mj - 1, 2) = (mj - 1) * punit
                                taxs(j - 1, mj - 1, lc(0) - 1) = axs(j - 1, mj - 1, lc(0) - 1) * cs(0) - axs(j - 1, mj - 1, lc(1) - 1) * cs(1)
                                taxs(j - 1, mj - 1, lc(1) - 1) = axs(j - 1, mj - 1, lc(0) - 1) * cs(1) + axs(j - 1, mj - 1, lc(1) - 1) * cs(0)
                                For k = 1 To 2
                                    axs(j - 1, mj - 1, lc(k - 1) - 1) = taxs(j - 1, mj - 1, lc(k - 1) - 1)
                                Next
                            Next
                            ' With the frame shown, three lines are drawn. The first is a spoke
                            ' from the centre to the base rim, the second (maptype 1 only) a spoke
                            ' from the top centre ax001 to the top rim, and the third the vertical
                            ' post.
                            If dispframe = 1 Then
                                .DrawLine(framepen, (0), (0), (axs(j - 1, 0, 0)), (-axs(j - 1, 0, 1)))

                                Select Case maptype
                                    Case 1
                                        .DrawLine(framepen, (ax001(0)), (-ax001(1)), (axs(j - 1, 1, 0)), (-axs(j - 1, 1, 1)))
                                End Select

                                .DrawLine(framepen, (axs(j - 1, 0, 0)), (-axs(j - 1, 0, 1)), (axs(j - 1, 1, 0)), (-axs(j - 1, 1, 1)))
                            End If
                        Next

                        ' Only maptypes 1 and 2 set the label points here. For maptype 2 the fixed
                        ' offsets place the four axis labels beside the rim, and the tilt that
                        ' follows leaves them as they are.
                        Select Case maptype
                            Case 1
                                For j = 1 To 4
                                    For k = 1 To 3
                                        If (j = 1 And k = 1) Or (j = 2 And k = 2) Then
                                            stx(j - 1, k - 1) = punit
                                        ElseIf (j = 3 And k = 1) Or (j = 4 And k = 2) Then
                                            stx(j - 1, k - 1) = -punit
                                        Else
                                            stx(j - 1, k - 1) = 0
                                        End If
                                    Next
                                Next
                            Case 2
                                stx(0, 0) = 1 * punit
                                stx(0, 1) = 0.05 * punit
                                stx(1, 0) = -0.075 * punit
                                stx(1, 1) = 1.1 * punit
                                stx(2, 0) = -1.175 * punit
                                stx(2, 1) = 0.05 * punit
                                stx(3, 0) = -0.1 * punit
                                stx(3, 1) = -1 * punit
                        End Select

                        For j = 1 To 4
                            tstx(j - 1, lc(0) - 1) = stx(j - 1, lc(0) - 1) * cs(0) - stx(j - 1, lc(1) - 1) * cs(1)
                            tstx(j - 1, lc(1) - 1) = stx(j - 1, lc(0) - 1) * cs(1) + stx(j - 1, lc(1) - 1) * cs(0)
                            For k = 1 To 2
                                stx(j - 1, lc(k - 1) - 1) = tstx(j - 1, lc(k - 1) - 1)
                            Next
                            If dispframe = 1 Then
                                .DrawString(staxis(j - 1), zahyofnt, framebrush, (stx(j - 1, 0)), (-stx(j - 1, 1)))
                            End If
                        Next

                        ' Cells are drawn item by item in depth order, so plates with a larger
                        ' tilted last coordinate paint over those below them.
                        For j = 1 To nitem
                            Dim pl As Integer = jorder(j - 1)
                            For m = 1 To jnvor(pl - 1, 0)
                                tvpo(pl - 1, m - 1, lc(0) - 1) = vpo(pl - 1, m - 1, lc(0) - 1) * cs(0) - vpo(pl - 1, m - 1, lc(1) - 1) * cs(1)
                                tvpo(pl - 1, m - 1, lc(1) - 1) = vpo(pl - 1, m - 1, lc(0) - 1) * cs(1) + vpo(pl - 1, m - 1, lc(1) - 1) * cs(0)
                                For k = 1 To 2
                                    vpo(pl - 1, m - 1, lc(k - 1) - 1) = tvpo(pl - 1, m - 1, lc(k - 1) - 1)
                                Next
                            Next

                            ' A cell's vertices are not sorted around it, so the plate is filled
                            ' as every triangle (k, m, h) of them. Their union is the convex hull,
                            ' which for a convex cell is the cell's polygon. Triangles with h
                            ' equal to k or m are degenerate and add nothing.
                            If jnvor(pl - 1, 0) >= 3 Then
                                For k = 1 To jnvor(pl - 1, 0) - 2
                                    For m = k + 1 To jnvor(pl - 1, 0) - 1
                                        For h = 1 To jnvor(pl - 1, 0)
                                            Dim qa(2) As Point
                                            qa(0) = (New Point(vpo(pl - 1, k - 1, 0), -vpo(pl - 1, k - 1, 1)))
                                            qa(1) = (New Point(vpo(pl - 1, m - 1, 0), -vpo(pl - 1, m - 1, 1)))
                                            qa(2) = (New Point(vpo(pl - 1, h - 1, 0), -vpo(pl - 1, h - 1, 1)))
                                            If dispcell = 1 Then
                                                .FillPolygon(New SolidBrush(Color.FromArgb(CInt(rgbA), CInt(jrgb(pl - 1, 0)), CInt(jrgb(pl - 1, 1)), CInt(jrgb(pl - 1, 2)))), qa, FillMode.Winding)
                                            End If
                                        Next
                                    Next
                                Next
                            End If

                            ' Each boundary arc is filled as a polygon, which closes it along its
                            ' chord and covers the circular segment between the arc and the plate.
                            For h = 1 To maxmarjnpair
                                If jnvor(pl - 1, h) > 0 Then
                                    Dim qa(jnvor(pl - 1, h) - 1) As Point
                                    For k = 1 To jnvor(pl - 1, h)
                                        tvli(pl - 1, h - 1, k - 1, lc(0) - 1) = vli(pl - 1, h - 1, k - 1, lc(0) - 1) * cs(0) - vli(pl - 1, h - 1, k - 1, lc(1) - 1) * cs(1)
                                        tvli(pl - 1, h - 1, k - 1, lc(1) - 1) = vli(pl - 1, h - 1, k - 1, lc(0) - 1) * cs(1) + vli(pl - 1, h - 1, k - 1, lc(1) - 1) * cs(0)
                                        For m = 1 To 2
                                            vli(pl - 1, h - 1, k - 1, lc(m - 1) - 1) = tvli(pl - 1, h - 1, k - 1, lc(m - 1) - 1)
                                        Next
                                        qa(k - 1) = (New Point(vli(pl - 1, h - 1, k - 1, 0), -vli(pl - 1, h - 1, k - 1, 1)))
                                    Next
                                    If dispcell = 1 Then
                                        .FillPolygon(New SolidBrush(Color.FromArgb(CInt(rgbA), CInt(jrgb(pl - 1, 0)), CInt(jrgb(pl - 1, 1)), CInt(jrgb(pl - 1, 2)))), qa, FillMode.Winding)
                                    End If
                                End If
                            Next

                            ' The arc outline is drawn as a polyline through consecutive arc
                            ' points, with one fewer line than points.
                            For h = 1 To maxmarjnpair
                                If jnvor(pl - 1, h) > 0 Then
                                    For k = 1 To jnvor(pl - 1, h) - 1
                                        If dispedge = 1 Then
                                            .DrawLine(voropen, (vli(pl - 1, h - 1, k - 1, 0)), (-vli(pl - 1, h - 1, k - 1, 1)), (vli(pl - 1, h - 1, k, 0)), (-vli(pl - 1, h - 1, k, 1)))
                                        End If
                                    Next
                                End If
                            Next

                            ' Only the top edge (level index 1) of each wall is stroked, giving
                            ' the cell boundary at the item's height.
                            For m = 1 To jnvor(pl - 1, 3)
                                Dim qa(3) As Point
                                For h = 1 To 2
                                    For mm = 1 To 2
                                        qa((2 - mm) * (h - 1) + (mm - 1) * (4 - h)) = (New Point(seg(pl - 1, m - 1, h - 1, 0, mm - 1), -seg(pl - 1, m - 1, h - 1, 1, mm - 1)))
                                    Next
                                Next
                                If dispedge = 1 Then
                                    .DrawLine(voropen, (seg(pl - 1, m - 1, 1, 0, 0)), (-seg(pl - 1, m - 1, 1, 1, 0)), (seg(pl - 1, m - 1, 1, 0, 1)), (-seg(pl - 1, m - 1, 1, 1, 1)))
                                End If
                            Next
                            ' Full-chord walls are located by repeating the same scan over k with
                            ' the same both-flags test, so c1 matches the ng numbering used when
                            ' gen was filled.
                            c1 = 0
                            For k = 1 To nitem
                                If k <> pl Then
                                    If jk(Math.Min(pl, k) - 1, Math.Max(pl, k) - 1, 9) + jk(Math.Min(pl, k) - 1, Math.Max(pl, k) - 1, 10) = 2 Then
                                        c1 = c1 + 1
                                        If dispedge = 1 Then
                                            .DrawLine(voropen, (gen(pl - 1, c1 - 1, 1, 0, 0)), (-gen(pl - 1, c1 - 1, 1, 1, 0)), (gen(pl - 1, c1 - 1, 1, 0, 1)), (-gen(pl - 1, c1 - 1, 1, 1, 1)))
                                        End If
                                    End If
                                End If
                            Next
                            ' The dot and the label are placed at the item's tilted tpg point, the
                            ' same point the cell plate surrounds.
                            redx = tpg(pl - 1, 0) - circlesize / 2
                            redy = -tpg(pl - 1, 1) - circlesize / 2
                            If displabel = 1 Then
                                .DrawString(itemlabel(pl - 1), labelfnt, labelbrush, (tpg(pl - 1, 0)), (-tpg(pl - 1, 1)))
                            End If
                            If disptopo = 1 Then
                                .FillEllipse(topobrush, redx, redy, circlesize, circlesize)
                            End If
                        Next

                        ' A negative tilted pole coordinate triggers a second pass after all
                        ' cells. It re-shades walls (maptype 1 only) and then the base disk,
                        ' reusing the already tilted seg and gen.
                        If ax001(ndim - 1) < 0 Then
                            For i = 1 To nitem
                                Dim pl As Integer = jorder(i - 1)
                                For m = 1 To jnvor(pl - 1, 3)
                                    Dim qa(3) As Point
                                    For h = 1 To 2
                                        For mm = 1 To 2
                                            qa((2 - mm) * (h - 1) + (mm - 1) * (4 - h)) = (New Point(seg(pl - 1, m - 1, h - 1, 0, mm - 1), -seg(pl - 1, m - 1, h - 1, 1, mm - 1)))
                                        Next
                                    Next
                                    Select Case maptype
                                        Case 1
                                            If dispshade = 1 Then
                                                .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), qa, FillMode.Winding)
                                            End If
                                    End Select
                                Next
                                c1 = 0
                                For k = 1 To nitem
                                    If k <> pl Then
                                        If jk(Math.Min(pl, k) - 1, Math.Max(pl, k) - 1, 9) + jk(Math.Min(pl, k) - 1, Math.Max(pl, k) - 1, 10) = 2 Then
                                            c1 = c1 + 1
                                            Dim qa(3) As Point
                                            For h = 1 To 2
                                                For m = 1 To 2
                                                    qa((2 - m) * (h - 1) + (m - 1) * (4 - h)) = (New Point(gen(pl - 1, c1 - 1, h - 1, 0, m - 1), -gen(pl - 1, c1 - 1, h - 1, 1, m - 1)))
                                                Next
                                            Next
                                            If dispshade = 1 Then
                                                .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), qa, FillMode.Winding)
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            If dispshade = 1 Then
                                .FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pa, FillMode.Winding)
                            End If
                        End If

                        'frame drawing
                        If dispframe = 1 Then
                            ' side is 1 when the tilted pole's last coordinate is ≥ 0 and 0
                            ' otherwise. It picks the top or bottom rim circle, and through
                            ' side·ax001 it picks the top centre or the origin as the hub of the
                            ' spokes.
                            Dim side As Integer = Math.Sign(Math.Sign(ax001(ndim - 1)) + 1)
                            For i = 1 To tlen
                                .DrawLine(framepen, (cir(i - 1, side, 0, 0)), (-cir(i - 1, side, 1, 0)), (cir(i - 1, side, 0, 1)), (-cir(i - 1, side, 1, 1)))
                            Next
                            For i = 1 To arcpi.Length Step 2
                                .DrawLine(framepen, side * (ax001(0)), side * (-ax001(1)), (axs(i - 1, side, 0)), (-axs(i - 1, side, 1)))
                            Next

                            Dim ipa(3) As Integer
                            Dim pb(3) As Double
                            c1 = 0
                            ' pb(n) sums the tilted last coordinate of post n's bottom and top
                            ' points, while ipa(n) keeps the post's 1-based index into arcpi. Both
                            ' arrays have four slots.
                            For i = 1 To arcpi.Length Step 2
                                c1 = c1 + 1
                                ipa(c1 - 1) = i
                                pb(c1 - 1) = 0
                                For k = 1 To 2
                                    pb(c1 - 1) = pb(c1 - 1) + axs(i - 1, k - 1, ndim - 1)
                                Next
                            Next
                            ' After sorting by the summed z of bottom and top, the two largest are
                            ' drawn. When the next one ties with the second, ipa(1) is drawn as well.
                            Array.Sort(pb, ipa)

                            For i = 3 To 4
                                .DrawLine(framepen, (axs(ipa(i - 1) - 1, 0, 0)), (-axs(ipa(i - 1) - 1, 0, 1)), (axs(ipa(i - 1) - 1, 1, 0)), (-axs(ipa(i - 1) - 1, 1, 1)))
                            Next

                            If pb(2) = pb(1) Then
                                .DrawLine(framepen, (axs(ipa(1) - 1, 0, 0)), (-axs(ipa(1) - 1, 0, 1)), (axs(ipa(1) - 1, 1, 0)), (-axs(ipa(1) - 1, 1, 1)))
                            End If

                        End If

                        ' For maptype 2 every label is written again after the frame so that
                        ' labels end up on top. tpg already holds its tilted value, which is
                        ' unchanged for maptype 2.
                        Select Case maptype
                            Case 2
                                For i = 1 To nitem
                                    If displabel = 1 Then
                                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, (tpg(i - 1, 0)), (-tpg(i - 1, 1)))
                                    End If
                                Next
                        End Select
                    End With
            End Select
        End With

        ' Once a map exists, the handler enables the movement, colour and display controls.
        MapUpButton.Enabled = True
        MapDownButton.Enabled = True
        MapToRightButton.Enabled = True
        MapToLeftButton.Enabled = True
        MapColorComboBox.Enabled = True

        PropertyGroupBox.Enabled = True
        DisplayCheckedListBox.Enabled = True
        MasteryMapGroupBox.Enabled = True

    End Sub

End Class
