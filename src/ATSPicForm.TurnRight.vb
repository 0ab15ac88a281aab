' Rotates a shared 3-D scene ten degrees about the screen's vertical axis and repaints it onto a
' fresh bitmap in MapPicBox. Every coordinate array the drawing uses is rotated in place, so each
' click adds to the turn of the last one. Map type 0 draws circles, axes, item points and rays.
' Map types 1 and above paint item cells back to front by depth, with shading painted again over
' them when the view axis faces away. With Option Strict Off, the Double coordinates handed to New
' Point are converted to Integer without a cast.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Array
Imports System.Math
Imports Microsoft.Office.Interop
Imports System.Drawing.Drawing2D


Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs once per click, so N clicks leave the stored geometry turned by N times ten degrees.
	''' </summary>
	Private Sub ToRightButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapToRightButton.Click

		' Map type 2 is excluded: nothing is rotated or repainted for it, and the previous image
		' stays on screen.
		Select Case maptype
			Case 2
			Case Else

				' The label font is disposed and rebuilt from ffamily and labelfs on every click,
				' so a changed label size takes effect at the next repaint.
				labelfnt.Dispose()
				labelfnt = New System.Drawing.Font(ffamily, CSng(labelfs))

				' The angle is minus ten degrees in radians, about -0.1745.
				cam = -10 / 180 * PI

				' lc holds 1-based axis numbers, so the rotation mixes the first and third
				' coordinates and leaves the second (screen vertical) unchanged.
				lc(0) = 1
				lc(1) = 3

				' cs(0) is about 0.985 and cs(1) about -0.174. For a point (1, y, 0), the rotated
				' first and third coordinates become (0.985, y, -0.174).
				cs(0) = System.Math.Cos(cam)
				cs(1) = System.Math.Sin(cam)

				With MapPicBox
					' The scale is the smaller of the two ratios, so the whole wpic by hpic scene
					' fits the box without distortion.
					picscale = Min(.Size.Width / wpic, .Size.Height / hpic)
					' A new bitmap is made at the box's current size, so resizing is picked up
					' here. The old Graphics is disposed before it is replaced.
					.Image = New Bitmap(.Size.Width, .Size.Height)
					If radmap IsNot Nothing Then radmap.Dispose()
					radmap = Graphics.FromImage(.Image)
				End With

				With radmap
					.Clear(Color.White)
					' The origin moves to the box centre, so scene coordinate (0,0) is drawn at
					' the middle of the picture.
					.TranslateTransform(CSng(MapPicBox.Size.Width / 2), CSng(MapPicBox.Size.Height / 2))
					' Sign(maptype - 1) is 0 only for map type 1, so the zoom is picscale *
					' toporatio for type 1 and plain picscale otherwise. Example: picscale 2 and
					' toporatio 0.5 give 1 for type 1 and 2 for type 0.
					c1 = picscale * (Abs(Sign(maptype - 1)) + (1 - Abs(Sign(maptype - 1))) * toporatio)
					.ScaleTransform(CSng(c1), CSng(c1))
					Select Case maptype
						Case 0
							' g is another reference to radmap, so drawing through g goes onto
							' MapPicBox's bitmap.
							Dim g As Graphics = radmap
							' pp has tlen + 1 points: the first point of circle 0 from each of the
							' tlen steps, plus a closing point taken from the far end of the last
							' step.
							Dim pp(CInt(tlen)) As Point
							For j = 1 To tlen
								For i = 1 To 2
									For k = 1 To cirpi.Length
										' The new first coordinate is stored in tcir before either
										' value in cir is overwritten. The second formula still
										' needs the original first coordinate.
										tcir(j - 1, k - 1, lc(0) - 1, i - 1) = cir(j - 1, k - 1, lc(0) - 1, i - 1) * cs(0) - cir(j - 1, k - 1, lc(1) - 1, i - 1) * cs(1)
										tcir(j - 1, k - 1, lc(1) - 1, i - 1) = cir(j - 1, k - 1, lc(0) - 1, i - 1) * cs(1) + cir(j - 1, k - 1, lc(1) - 1, i - 1) * cs(0)
										For l = 1 To 2
											' The rotated pair is written back into cir, so the
											' next click starts from this position.
											cir(j - 1, k - 1, lc(l - 1) - 1, i - 1) = tcir(j - 1, k - 1, lc(l - 1) - 1, i - 1)
										Next l
									Next k
									For k = 1 To arcpi.Length
										tarc(j - 1, k - 1, lc(0) - 1, i - 1) = arc(j - 1, k - 1, lc(0) - 1, i - 1) * cs(0) - arc(j - 1, k - 1, lc(1) - 1, i - 1) * cs(1)
										tarc(j - 1, k - 1, lc(1) - 1, i - 1) = arc(j - 1, k - 1, lc(0) - 1, i - 1) * cs(1) + arc(j - 1, k - 1, lc(1) - 1, i - 1) * cs(0)
										For l = 1 To 2
											arc(j - 1, k - 1, lc(l - 1) - 1, i - 1) = tarc(j - 1, k - 1, lc(l - 1) - 1, i - 1)
										Next l
									Next k
								Next i
								' Screen y points down, so every second coordinate is negated when
								' drawn. Point takes integers, so coordinates are rounded before
								' ScaleTransform magnifies them.
								pp(j - 1) = New Point(cir(j - 1, 0, 0, 0), -cir(j - 1, 0, 1, 0))
							Next j
							If dispshade = 1 Then
								pp(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))
								g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pp, FillMode.Winding)
							End If
							If dispframe = 1 Then
								For j = 1 To tlen
									For k = 1 To cirpi.Length
										' Each circle and arc is kept as short segments, with
										' endpoint index 0 as the start and 1 as the end.
										g.DrawLine(framepen, cir(j - 1, k - 1, 0, 0), -cir(j - 1, k - 1, 1, 0), cir(j - 1, k - 1, 0, 1), -cir(j - 1, k - 1, 1, 1))
									Next k
									For k = 1 To arcpi.Length
										g.DrawLine(framepen, arc(j - 1, k - 1, 0, 0), -arc(j - 1, k - 1, 1, 0), arc(j - 1, k - 1, 0, 1), -arc(j - 1, k - 1, 1, 1))
									Next k
								Next j
							End If

							' In this map type only the first endpoint of each axis is rotated and
							' drawn. The axis line starts at the origin.
							For j = 1 To arcpi.Length
								taxs(j - 1, 0, lc(0) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(0) - axs(j - 1, 0, lc(1) - 1) * cs(1)
								taxs(j - 1, 0, lc(1) - 1) = axs(j - 1, 0, lc(0) - 1) * cs(1) + axs(j - 1, 0, lc(1) - 1) * cs(0)
								For k = 1 To 2
									axs(j - 1, 0, lc(k - 1) - 1) = taxs(j - 1, 0, lc(k - 1) - 1)
								Next k
								If dispframe = 1 Then
									g.DrawLine(framepen, 0.0!, 0.0!, axs(j - 1, 0, 0), -axs(j - 1, 0, 1))
								End If
							Next j
							' There are four axis captions, and their anchor points turn with the
							' scene so the text follows the axes.
							For k = 1 To 4
								tstx(k - 1, lc(0) - 1) = stx(k - 1, lc(0) - 1) * cs(0) - stx(k - 1, lc(1) - 1) * cs(1)
								tstx(k - 1, lc(1) - 1) = stx(k - 1, lc(0) - 1) * cs(1) + stx(k - 1, lc(1) - 1) * cs(0)
								For l = 1 To 2
									stx(k - 1, lc(l - 1) - 1) = tstx(k - 1, lc(l - 1) - 1)
								Next l
								If dispframe = 1 Then
									g.DrawString(staxis(k - 1), zahyofnt, framebrush, stx(k - 1, 0), -stx(k - 1, 1))
								End If
							Next k

							' Label anchors, ray tips (ats) and outer points (dom) for each item
							' are rotated by the same step, so they stay aligned with each other.
							For j = 1 To nitem
								tlbl(j - 1, lc(0) - 1) = lbl(j - 1, lc(0) - 1) * cs(0) - lbl(j - 1, lc(1) - 1) * cs(1)
								tlbl(j - 1, lc(1) - 1) = lbl(j - 1, lc(0) - 1) * cs(1) + lbl(j - 1, lc(1) - 1) * cs(0)
								tats(j - 1, lc(0) - 1) = ats(j - 1, lc(0) - 1) * cs(0) - ats(j - 1, lc(1) - 1) * cs(1)
								tats(j - 1, lc(1) - 1) = ats(j - 1, lc(0) - 1) * cs(1) + ats(j - 1, lc(1) - 1) * cs(0)
								tdom(j - 1, lc(0) - 1) = dom(j - 1, lc(0) - 1) * cs(0) - dom(j - 1, lc(1) - 1) * cs(1)
								tdom(j - 1, lc(1) - 1) = dom(j - 1, lc(0) - 1) * cs(1) + dom(j - 1, lc(1) - 1) * cs(0)
								For k = 1 To 2
									lbl(j - 1, lc(k - 1) - 1) = tlbl(j - 1, lc(k - 1) - 1)
									ats(j - 1, lc(k - 1) - 1) = tats(j - 1, lc(k - 1) - 1)
									dom(j - 1, lc(k - 1) - 1) = tdom(j - 1, lc(k - 1) - 1)
								Next k

								' Subtracting half of circlesize centres the filled dot on the
								' point. Example: circlesize 6 at (10, -4) gives a box corner at
								' (7, 1).
								redx = CSng(ats(j - 1, 0) - circlesize / 2)
								redy = CSng(-ats(j - 1, 1) - circlesize / 2)
								orax = CSng(dom(j - 1, 0) - circlesize / 2)
								oray = CSng(-dom(j - 1, 1) - circlesize / 2)
								' Each ray runs from the origin to the item's ats point. The
								' outward ray continues from ats to dom.
								If dispinray = 1 Then
									g.DrawLine(coordpen, 0.0!, 0.0!, ats(j - 1, 0), -ats(j - 1, 1))
								End If
								If dispoutray = 1 Then
									g.DrawLine(domepen, ats(j - 1, 0), -ats(j - 1, 1), dom(j - 1, 0), -dom(j - 1, 1))
								End If
								If displabel = 1 Then
									g.DrawString(itemlabel(j - 1), labelfnt, labelbrush, lbl(j - 1, 0), -lbl(j - 1, 1))
								End If
								If dispcoord = 1 Then
									g.FillEllipse(coordbrush, redx, redy, CSng(circlesize), CSng(circlesize))
								End If
								If dispdome = 1 Then
									g.FillEllipse(domebrush, orax, oray, CSng(circlesize), CSng(circlesize))
								End If
							Next j

							' ax001 is rotated in step with the scene. Its last component tells
							' whether it currently points toward or away from the viewer.
							tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
							tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
							For i = 1 To 2
								ax001(lc(i - 1) - 1) = tax001(lc(i - 1) - 1)
							Next i

							If dispshade = 1 Then
								' When ax001's last component is negative, the translucent shade
								' is painted a second time after the items, so they appear beneath
								' it.
								If ax001(ndim - 1) < 0 Then
									g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pp, FillMode.Winding)
								End If
							End If

							g = Nothing

						Case Is >= 1
							Dim g As Graphics = radmap

							' order starts as item numbers 1..nitem. itgv gets each item's depth
							' after this click's rotation.
							Dim order(nitem - 1) As Integer
							Dim itgv(nitem - 1) As Double
							For k = 1 To nitem
								order(k - 1) = k

								ttpg(k - 1, lc(0) - 1) = tpg(k - 1, lc(0) - 1) * cs(0) - tpg(k - 1, lc(1) - 1) * cs(1)
								ttpg(k - 1, lc(1) - 1) = tpg(k - 1, lc(0) - 1) * cs(1) + tpg(k - 1, lc(1) - 1) * cs(0)
								For l = 1 To 2
									tpg(k - 1, lc(l - 1) - 1) = ttpg(k - 1, lc(l - 1) - 1)
								Next l
								itgv(k - 1) = tpg(k - 1, (ndim - 1))
							Next k
							' Array.Sort reorders order by ascending depth in itgv. Items with the
							' lowest last coordinate are painted first and the rest go over them.
							Sort(itgv, order)
							For j = 1 To nitem
								Dim oo As Integer = order(j - 1)
								' Column 3 of jnvor is the count of seg quads stored for the item.
								For k = 1 To jnvor(oo - 1, 3)
									Dim ppg(3) As Point
									For ip = 1 To 2
										For ic = 1 To 2
											tseg(oo - 1, k - 1, ip - 1, lc(0) - 1, ic - 1) = seg(oo - 1, k - 1, ip - 1, lc(0) - 1, ic - 1) * cs(0) - seg(oo - 1, k - 1, ip - 1, lc(1) - 1, ic - 1) * cs(1)
											tseg(oo - 1, k - 1, ip - 1, lc(1) - 1, ic - 1) = seg(oo - 1, k - 1, ip - 1, lc(0) - 1, ic - 1) * cs(1) + seg(oo - 1, k - 1, ip - 1, lc(1) - 1, ic - 1) * cs(0)
											For l = 1 To 2
												seg(oo - 1, k - 1, ip - 1, lc(l - 1) - 1, ic - 1) = tseg(oo - 1, k - 1, ip - 1, lc(l - 1) - 1, ic - 1)
											Next l
											' The index formula maps (ip,ic) =
											' (1,1),(2,1),(2,2),(1,2) to 0,1,2,3. The quad
											' therefore runs around its edge and never crosses
											' itself.
											ppg((2 - ic) * (ip - 1) + (ic - 1) * (4 - ip)) = New Point(seg(oo - 1, k - 1, ip - 1, 0, ic - 1), -seg(oo - 1, k - 1, ip - 1, 1, ic - 1))
										Next ic
									Next ip
									If dispshade = 1 Then
										g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), ppg, FillMode.Winding)
									End If
								Next k
								' c1 counts only the partners whose jk flags 9 and 10 are both 1,
								' taking k in ascending order. gen's second index must have been
								' filled in that same order.
								c1 = 0
								For k = 1 To nitem
									If k <> oo Then
										' jk is read with the smaller item number first, so only
										' one triangle of the pair table is consulted.
										If jk(Min(oo, k) - 1, Max(oo, k) - 1, 9) + jk(Min(oo, k) - 1, Max(oo, k) - 1, 10) = 2 Then
											c1 += 1
											Dim ppg(3) As Point
											For ip = 1 To 2
												For ic = 1 To 2
													tgen(oo - 1, c1 - 1, ip - 1, lc(0) - 1, ic - 1) = gen(oo - 1, c1 - 1, ip - 1, lc(0) - 1, ic - 1) * cs(0) - gen(oo - 1, c1 - 1, ip - 1, lc(1) - 1, ic - 1) * cs(1)
													tgen(oo - 1, c1 - 1, ip - 1, lc(1) - 1, ic - 1) = gen(oo - 1, c1 - 1, ip - 1, lc(0) - 1, ic - 1) * cs(1) + gen(oo - 1, c1 - 1, ip - 1, lc(1) - 1, ic - 1) * cs(0)
													For l = 1 To 2
														gen(oo - 1, c1 - 1, ip - 1, lc(l - 1) - 1, ic - 1) = tgen(oo - 1, c1 - 1, ip - 1, lc(l - 1) - 1, ic - 1)
													Next l
													ppg((2 - ic) * (ip - 1) + (ic - 1) * (4 - ip)) = New Point(gen(oo - 1, c1 - 1, ip - 1, 0, ic - 1), -gen(oo - 1, c1 - 1, ip - 1, 1, ic - 1))
												Next ic
											Next ip
											If dispshade = 1 Then
												g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), ppg, FillMode.Winding)
											End If
										End If
									End If
								Next k
							Next j

							' In this branch only circles 0 and 1 of each step are rotated and
							' drawn, not the full cirpi set.
							Dim pp(CInt(tlen)) As Point
							For j = 1 To tlen
								For i = 1 To 2
									For k = 1 To 2
										tcir(j - 1, k - 1, lc(0) - 1, i - 1) = cir(j - 1, k - 1, lc(0) - 1, i - 1) * cs(0) - cir(j - 1, k - 1, lc(1) - 1, i - 1) * cs(1)
										tcir(j - 1, k - 1, lc(1) - 1, i - 1) = cir(j - 1, k - 1, lc(0) - 1, i - 1) * cs(1) + cir(j - 1, k - 1, lc(1) - 1, i - 1) * cs(0)
										For l = 1 To 2
											cir(j - 1, k - 1, lc(l - 1) - 1, i - 1) = tcir(j - 1, k - 1, lc(l - 1) - 1, i - 1)
										Next l
									Next k
								Next i
								If dispframe = 1 Then
									For k = 1 To 2
										g.DrawLine(framepen, cir(j - 1, k - 1, 0, 0), -cir(j - 1, k - 1, 1, 0), cir(j - 1, k - 1, 0, 1), -cir(j - 1, k - 1, 1, 1))
									Next k
								End If
								' pp's closing point is set unconditionally here, unlike map type
								' 0.
								pp(j - 1) = New Point(cir(j - 1, 0, 0, 0), -cir(j - 1, 0, 1, 0))
							Next j
							pp(tlen) = New Point(cir(tlen - 1, 0, 0, 1), -cir(tlen - 1, 0, 1, 1))

							Select Case maptype
								Case 1
									If dispshade = 1 Then
										g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pp, FillMode.Winding)
									End If

							End Select

							' ax001 is rotated here, before the axes, because map type 1 draws
							' frame lines starting from it.
							tax001(lc(0) - 1) = ax001(lc(0) - 1) * cs(0) - ax001(lc(1) - 1) * cs(1)
							tax001(lc(1) - 1) = ax001(lc(0) - 1) * cs(1) + ax001(lc(1) - 1) * cs(0)
							For i = 1 To 2
								ax001(lc(i - 1) - 1) = tax001(lc(i - 1) - 1)
							Next i
							' Only odd-numbered axis slots are rotated and drawn, each with two
							' endpoints (index 0 and 1).
							For i = 1 To arcpi.Length Step 2

								For j = 1 To 2
									taxs(i - 1, j - 1, lc(0) - 1) = axs(i - 1, j - 1, lc(0) - 1) * cs(0) - axs(i - 1, j - 1, lc(1) - 1) * cs(1)
									taxs(i - 1, j - 1, lc(1) - 1) = axs(i - 1, j - 1, lc(0) - 1) * cs(1) + axs(i - 1, j - 1, lc(1) - 1) * cs(0)
									For k = 1 To 2
										axs(i - 1, j - 1, lc(k - 1) - 1) = taxs(i - 1, j - 1, lc(k - 1) - 1)
									Next k
								Next j
								If dispframe = 1 Then
									g.DrawLine(framepen, 0.0!, 0.0!, axs(i - 1, 0, 0), -axs(i - 1, 0, 1))
									Select Case maptype
										Case 1
											' Map type 1 adds a line from the tip of ax001 to each
											' axis's second endpoint.
											g.DrawLine(framepen, ax001(0), -ax001(1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
									End Select
									g.DrawLine(framepen, axs(i - 1, 0, 0), -axs(i - 1, 0, 1), axs(i - 1, 1, 0), -axs(i - 1, 1, 1))
								End If
							Next i
							For k = 1 To 4
								tstx(k - 1, lc(0) - 1) = stx(k - 1, lc(0) - 1) * cs(0) - stx(k - 1, lc(1) - 1) * cs(1)
								tstx(k - 1, lc(1) - 1) = stx(k - 1, lc(0) - 1) * cs(1) + stx(k - 1, lc(1) - 1) * cs(0)
								For l = 1 To 2
									stx(k - 1, lc(l - 1) - 1) = tstx(k - 1, lc(l - 1) - 1)
								Next l
								If dispframe = 1 Then
									g.DrawString(staxis(k - 1), zahyofnt, framebrush, stx(k - 1, 0), -stx(k - 1, 1))
								End If
							Next k

							' Cells are drawn in the same back-to-front order used for the shading
							' above.
							For j = 1 To nitem
								Dim jj As Integer = order(j - 1)
								For k = 1 To jnvor(jj - 1, 0)
									tvpo(jj - 1, k - 1, lc(0) - 1) = vpo(jj - 1, k - 1, lc(0) - 1) * cs(0) - vpo(jj - 1, k - 1, lc(1) - 1) * cs(1)
									tvpo(jj - 1, k - 1, lc(1) - 1) = vpo(jj - 1, k - 1, lc(0) - 1) * cs(1) + vpo(jj - 1, k - 1, lc(1) - 1) * cs(0)
									For l = 1 To 2
										vpo(jj - 1, k - 1, lc(l - 1) - 1) = tvpo(jj - 1, k - 1, lc(l - 1) - 1)
									Next l
								Next k

								' Fewer than three vertices cannot enclose an area, so the
								' triangle fill is skipped.
								If jnvor(jj - 1, 0) >= 3 Then
									For k1 = 1 To jnvor(jj - 1, 0) - 2
										For k2 = k1 + 1 To jnvor(jj - 1, 0) - 1
											' k3 runs over every vertex, so triangles where k3
											' equals k1 or k2 are flat and fill nothing. The rest
											' overlap, and the translucent cell colour builds up
											' where they do.
											For k3 = 1 To jnvor(jj - 1, 0)
												Dim ppolygon(2) As Point
												ppolygon(0) = New Point(vpo(jj - 1, k1 - 1, 0), -vpo(jj - 1, k1 - 1, 1))
												ppolygon(1) = New Point(vpo(jj - 1, k2 - 1, 0), -vpo(jj - 1, k2 - 1, 1))
												ppolygon(2) = New Point(vpo(jj - 1, k3 - 1, 0), -vpo(jj - 1, k3 - 1, 1))
												If dispcell = 1 Then
													g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(rgbA), CInt(jrgb(jj - 1, 0)), CInt(jrgb(jj - 1, 1)), CInt(jrgb(jj - 1, 2)))), ppolygon, FillMode.Winding)
												End If
											Next k3
										Next k2
									Next k1
								End If

								' Columns 1..maxmarjnpair of jnvor give vertex counts per face. A
								' zero count means no face in that slot.
								For k = 1 To maxmarjnpair
									If jnvor(jj - 1, k) > 0 Then

										Dim poligon(jnvor(jj - 1, k) - 1) As Point
										For lj = 1 To jnvor(jj - 1, k)
											tvli(jj - 1, k - 1, lj - 1, lc(0) - 1) = vli(jj - 1, k - 1, lj - 1, lc(0) - 1) * cs(0) - vli(jj - 1, k - 1, lj - 1, lc(1) - 1) * cs(1)
											tvli(jj - 1, k - 1, lj - 1, lc(1) - 1) = vli(jj - 1, k - 1, lj - 1, lc(0) - 1) * cs(1) + vli(jj - 1, k - 1, lj - 1, lc(1) - 1) * cs(0)
											For ll = 1 To 2
												' Rotated face vertices are stored back as Single.
												vli(jj - 1, k - 1, lj - 1, lc(ll - 1) - 1) = CSng(tvli(jj - 1, k - 1, lj - 1, lc(ll - 1) - 1))
											Next ll
											poligon(lj - 1) = New Point(vli(jj - 1, k - 1, lj - 1, 0), -vli(jj - 1, k - 1, lj - 1, 1))
										Next lj

										If dispcell = 1 Then
											g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(rgbA), CInt(jrgb(jj - 1, 0)), CInt(jrgb(jj - 1, 1)), CInt(jrgb(jj - 1, 2)))), poligon, FillMode.Winding)
										End If
									End If
								Next k

								For k = 1 To maxmarjnpair
									If jnvor(jj - 1, k) > 0 Then
										' Edges join consecutive vertices only, so no closing edge
										' from the last vertex to the first is drawn.
										For l = 1 To jnvor(jj - 1, k) - 1
											If dispedge = 1 Then
												g.DrawLine(voropen, vli(jj - 1, k - 1, l - 1, 0), -vli(jj - 1, k - 1, l - 1, 1), vli(jj - 1, k - 1, l, 0), -vli(jj - 1, k - 1, l, 1))
											End If
										Next l
									End If
								Next k

								' Only the second endpoint pair (ip index 1) of each seg quad is
								' outlined here.
								For k = 1 To jnvor(jj - 1, 3)
									Dim pseg(3) As Point
									For ip = 1 To 2
										For ic = 1 To 2
											pseg((2 - ic) * (ip - 1) + (ic - 1) * (4 - ip)) = New Point(seg(jj - 1, k - 1, ip - 1, 0, ic - 1), -seg(jj - 1, k - 1, ip - 1, 1, ic - 1))
										Next ic
									Next ip
									If dispedge = 1 Then
										g.DrawLine(voropen, seg(jj - 1, k - 1, 1, 0, 0), -seg(jj - 1, k - 1, 1, 1, 0), seg(jj - 1, k - 1, 1, 0, 1), -seg(jj - 1, k - 1, 1, 1, 1))
									End If
								Next k
								' c1 restarts at zero so gen slots are matched to partners in the
								' same order as the shading loop.
								c1 = 0
								For k = 1 To nitem
									If k <> jj Then
										If jk(Min(jj, k) - 1, Max(jj, k) - 1, 9) + jk(Min(jj, k) - 1, Max(jj, k) - 1, 10) = 2 Then
											c1 += 1
											If dispedge = 1 Then
												g.DrawLine(voropen, gen(jj - 1, c1 - 1, 1, 0, 0), -gen(jj - 1, c1 - 1, 1, 1, 0), gen(jj - 1, c1 - 1, 1, 0, 1), -gen(jj - 1, c1 - 1, 1, 1, 1))
											End If
										End If
									End If
								Next k

								' tpg has already been rotated in the depth-sorting loop, so the
								' dot and label use this click's positions.
								redx = CSng(tpg(jj - 1, 0) - circlesize / 2)
								redy = CSng(-tpg(jj - 1, 1) - circlesize / 2)
								If displabel = 1 Then
									g.DrawString(itemlabel(jj - 1), labelfnt, labelbrush, tpg(jj - 1, 0), -tpg(jj - 1, 1))
								End If

								If disptopo = 1 Then
									g.FillEllipse(topobrush, redx, redy, CSng(circlesize), CSng(circlesize))
								End If

							Next j

							' When ax001's last component is negative, the stored seg, gen and pp
							' shapes are filled again over the cells. They are not rotated a
							' second time.
							If ax001(ndim - 1) < 0 Then
								For j = 1 To nitem
									Dim oo As Integer = order(j - 1)
									For k = 1 To jnvor(oo - 1, 3)
										Dim pseg(3) As Point
										For ip = 1 To 2
											For ic = 1 To 2
												pseg((2 - ic) * (ip - 1) + (ic - 1) * (4 - ip)) = New Point(seg(oo - 1, k - 1, ip - 1, 0, ic - 1), -seg(oo - 1, k - 1, ip - 1, 1, ic - 1))
											Next ic
										Next ip
										Select Case maptype
											Case 1
												If dispshade = 1 Then
													g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pseg, FillMode.Winding)
												End If
										End Select
									Next k
									c1 = 0
									For k = 1 To nitem
										If k <> oo Then
											If jk(Min(oo, k) - 1, Max(oo, k) - 1, 9) + jk(Min(oo, k) - 1, Max(oo, k) - 1, 10) = 2 Then
												c1 += 1
												Dim ggen(3) As Point
												For ip = 1 To 2
													For ic = 1 To 2
														ggen((2 - ic) * (ip - 1) + (ic - 1) * (4 - ip)) = New Point(gen(oo - 1, c1 - 1, ip - 1, 0, ic - 1), -gen(oo - 1, c1 - 1, ip - 1, 1, ic - 1))
													Next ic
												Next ip
												If dispshade = 1 Then
													g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA), CInt(trgbR), CInt(trgbG), CInt(trgbB))), ggen, FillMode.Winding)
												End If
											End If
										End If
									Next k

								Next j
								' The tlen + 1 point outline uses alpha trgbA0, while the quads
								' above use trgbA.
								If dispshade = 1 Then
									g.FillPolygon(New SolidBrush(Color.FromArgb(CInt(trgbA0), CInt(trgbR), CInt(trgbG), CInt(trgbB))), pp, FillMode.Winding)
								End If
							End If

							If dispframe = 1 Then
								' ps is 1 when ax001's last component is zero or positive and 0
								' when it is negative. Example: -0.3 gives Sign(-1 + 1) = 0.
								Dim ps As Integer = Sign(Sign(ax001(ndim - 1)) + 1)
								For j = 1 To tlen
									g.DrawLine(framepen, cir(j - 1, ps, 0, 0), -cir(j - 1, ps, 1, 0), cir(j - 1, ps, 0, 1), -cir(j - 1, ps, 1, 1))
								Next j
								For j = 1 To arcpi.Length Step 2
									' With ps 0 the line starts at the origin. With ps 1 it starts
									' at the tip of ax001.
									g.DrawLine(framepen, ps * ax001(0), ps * -ax001(1), axs(j - 1, ps, 0), -axs(j - 1, ps, 1))
								Next j

								Dim orderaxis(3) As Integer
								Dim vorderaxis(3) As Double
								c1 = 0
								' This fills four slots with odd axis numbers, which needs
								' arcpi.Length to be 7 or 8. Each slot's key is the sum of the
								' last coordinate of both endpoints.
								For j = 1 To arcpi.Length Step 2
									c1 += 1
									orderaxis(c1 - 1) = j
									vorderaxis(c1 - 1) = 0
									For k = 1 To 2
										vorderaxis(CInt(c1 - 1)) = vorderaxis(CInt(c1 - 1)) + axs(j - 1, k - 1, ndim - 1)
									Next k
								Next j
								' After the ascending sort, slots 2 and 3 hold the two axes with
								' the greatest depth sum.
								Sort(vorderaxis, orderaxis)

								' The two highest-depth axes get their connecting line drawn on
								' top.
								For j = 3 To 4
									g.DrawLine(framepen, axs(orderaxis(j - 1) - 1, 0, 0), -axs(orderaxis(j - 1) - 1, 0, 1), axs(orderaxis(j - 1) - 1, 1, 0), -axs(orderaxis(j - 1) - 1, 1, 1))
								Next j
								' If the top two depth sums are equal, the third-ranked axis is
								' outlined as well.
								If vorderaxis(3) = vorderaxis(2) Then
									g.DrawLine(framepen, axs(orderaxis(1) - 1, 0, 0), -axs(orderaxis(1) - 1, 0, 1), axs(orderaxis(1) - 1, 1, 0), -axs(orderaxis(1) - 1, 1, 1))
								End If
							End If
							' Only the local reference is cleared. radmap keeps the Graphics alive
							' until the next click disposes it.
							g = Nothing
					End Select
				End With
		End Select


	End Sub

End Class
