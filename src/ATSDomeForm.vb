''' <summary>
''' Draws the radial map into RadialPicBox.Image. The arrays ats, dom, lbl, cir, arc, axs and stx
''' hold the current rotated view. The four turn buttons rotate them in place by a fixed step, the
''' colour, label, font and resize handlers redraw them unchanged, and Draw rebuilds them from
''' scratch.
''' </summary>
Public Class ATSDomeForm
    'Initialization
    Dim labelfs = 10 'Font size default
    ''' <summary>
    ''' Axis title font size. It stays at 12 because only labelfs is changed by the font buttons.
    ''' </summary>
    Dim zahyofs = 12 ' Font size of coordinates
    ''' <summary>
    ''' Only the value 1 draws labels. Every drawing routine tests this with Select Case.
    ''' </summary>
    Dim labeldisplay = 1 'Display labels, 0=no disp, 1=disp

    ''' <summary>
    ''' Reference picture box size. Load replaces 470 with the real box size, so picscale is 1 at
    ''' load and grows or shrinks with the box after that.
    ''' </summary>
    Dim wpic = 470
    Dim hpic = 470
    ''' <summary>
    ''' Declared without a type, so this holds an Object. It is recomputed before every drawing.
    ''' </summary>
    Dim picscale 'Scale of picture box
    Dim ffamily As String = "Times New Roman"

    Dim strradial = "Radial Map"
    Dim strdraw = "Draw"
    Dim strcopy = "Copy"
    Dim strclose = "Close"
    Dim strmap = "Map color property"
    Dim strradialcolor() = {"Frame", "Item coordinates", "Dome coordinates"}
    Dim strlabel = "Label property"
    Dim strlabeldisplay = "Display labels"
    Dim strfs = "Font size"
    Dim strlabelcolor = "Font color"
    Dim radialcopycmt = "Copy the figure to clipboard"

    ''' <summary>
    ''' The order must match the rows of stx built in Draw: +x, +y, -x, -y, each at radius punit.
    ''' </summary>
    Dim staxis() = {"1.0", "1.0", "-1.0", "-1.0"} 'Parameter for axis disp

    ''' <summary>
    ''' Created once here, then recreated from labelfs before every drawing, so a change to labelfs
    ''' shows on the next redraw.
    ''' </summary>
    Dim labelfnt As Font = New Font(ffamily, labelfs)
    Dim zahyofnt As Font = New Font(ffamily, zahyofs)
    ''' <summary>
    ''' The colour buttons replace these pens and brushes. Width 2 is kept when a pen is rebuilt.
    ''' </summary>
    Dim framepen As Pen = New Pen(Color.ForestGreen, 2)
    Dim coordpen As Pen = New Pen(Color.Firebrick, 2)
    Dim domepen As Pen = New Pen(Color.DarkOrange, 2)
    Dim framebrush As Brush = New SolidBrush(Color.ForestGreen)
    Dim domebrush As Brush = New SolidBrush(Color.DarkOrange)
    Dim coordbrush As Brush = New SolidBrush(Color.Firebrick)
    Dim labelbrush As Brush = New SolidBrush(Color.RoyalBlue)

    ''' <summary>
    ''' 8 meridian arcs spaced 2π/8 apart: 0, 45, 90 … 315 degrees of azimuth.
    ''' </summary>
    Dim arcpilen = 8 'National number of arc
    ''' <summary>
    ''' 4 latitude circles spaced π/2/4 apart: 0, 22.5, 45 and 67.5 degrees.
    ''' </summary>
    Dim cirpilen = 4 'National number of latitude circle
    ''' <summary>
    ''' Field initializers run in declaration order. arcpilen, cirpilen, tlen, ndim and staxis must
    ''' therefore stay above the arrays sized from them.
    ''' </summary>
    Dim arcpi(arcpilen - 1) As Double 'Array of national number of arc
    Dim cirpi(cirpilen - 1) As Double 'Array of national number of latitude circle
    ''' <summary>
    ''' One input unit is drawn as 180 units. In a 470 box (half-width 235) the dome radius 180 and
    ''' the labels at 189 still fit inside.
    ''' </summary>
    Dim punit = 180 'Max length of each side of ATS: Unit coordinate length of display
    ''' <summary>
    ''' A circle segment spans ss*2π = 3.6 degrees. An arc segment spans ss*π = 1.8 degrees.
    ''' </summary>
    Dim ss = 1 / 100 'Minimum length of arc: Unit coordinate length of 1 degree, i.e., 1/100 of ATS side length
    ''' <summary>
    ''' 1/0.01 gives 100 segments per circle and per arc. Round makes it a whole number for the
    ''' array bounds and loop ends.
    ''' </summary>
    Dim tlen = System.Math.Round(1 / ss) 'Total length of all arcs
    Dim Iatscolbegin = 10 'Begin Column number of ATS coordinate
    Dim Idomecolbegin = 13 'Begin column of dome coordinate
    Dim Ilabelrow = 2 'Begin row of variable label 
    Dim ndim = 3 'Total number of dimensions

    'Size of circle indicating ATS coordinate
    Dim circlesize As Integer = 10 'Diameter of the circle
    ''' <summary>
    ''' These are Integers, so the Double results are rounded to whole units. Subtracting
    ''' circlesize/2 puts the centre of the 10-unit dot on the point.
    ''' </summary>
    Dim redx As Integer 'x coord of Red-circle
    Dim redy As Integer 'y coord of Red-circle
    Dim orax As Integer 'x coord of Orange-circle
    Dim oray As Integer 'y coord of Orange-circle

    'Parameters for radial camera
    Dim cam(1) As Single 'camera position
    ''' <summary>
    ''' cc0 and sc0 mix the y and z components, which turns the scene about the x axis. Draw and the
    ''' up and down buttons use them.
    ''' </summary>
    Dim cc0 As Single 'constant for z rotation
    Dim sc0 As Single 'constants for z rotation
    ''' <summary>
    ''' cc1 and sc1 mix the x and z components, which turns the scene about the y axis. The left and
    ''' right buttons use them.
    ''' </summary>
    Dim cc1 As Single 'constant for x rotation
    Dim sc1 As Single 'constants for x rotation

    Dim nini(2) As Single 'No use
    ''' <summary>
    ''' Index order is (segment 0..tlen-1, circle 0..cirpilen-1, component 0=x 1=y 2=z, endpoint
    ''' 0=start 1=end). tcir has the same layout and is scratch space for one rotation step.
    ''' </summary>
    Dim cir(tlen - 1, cirpilen - 1, ndim - 1, 1) As Single ' coordinates of 90-degree latitude circles under unit-coordinate condition
    Dim tcir(tlen - 1, cirpilen - 1, ndim - 1, 1) As Single ' coordinates of 90-degree latitude circles under unit-coordinate condition
    ''' <summary>
    ''' Each row is the outer end of one equator spoke from the origin, at radius punit, with z
    ''' starting at 0.
    ''' </summary>
    Dim axs(arcpilen - 1, ndim - 1) As Single 'Array of 0-degree arcs under unit-coordinate condition
    Dim taxs(arcpilen - 1, ndim - 1) As Single 'Array of 0-degree arcs under unit-coordinate condition
    ''' <summary>
    ''' The layout is the same as cir, but the second index is the meridian 0..arcpilen-1.
    ''' </summary>
    Dim arc(tlen - 1, arcpilen - 1, ndim - 1, 1) As Single 'Array of arcs under unit-coordinate condition
    Dim tarc(tlen - 1, arcpilen - 1, ndim - 1, 1) As Single 'Array of arcs under unit-coordinate condition
    ''' <summary>
    ''' Each row is the anchor point of one staxis string. It is rotated together with the frame.
    ''' </summary>
    Dim stx(staxis.Length - 1, ndim - 1) As Single 'Array of disp coord of axis titles
    Dim tstx(staxis.Length - 1, ndim - 1) As Single 'temp stx()

    ''' <summary>
    ''' This is 0 until Draw runs, so the arrays below start empty. The redraw loops then run zero
    ''' times and draw no items.
    ''' </summary>
    Dim nitem As Integer 'number of items to be displayed
    Dim lensq(nitem - 1) As Single 'square sum of item coordinates
    Dim itemlabel(nitem - 1) As String 'item labels
    ''' <summary>
    ''' The o-prefixed arrays keep unrotated values, and Draw restarts from them. ats, dom and lbl
    ''' hold the current view and are overwritten by each turn. The t-prefixed arrays are scratch
    ''' space for one rotation.
    ''' </summary>
    Dim oats(nitem - 1, ndim - 1) As Single ' original item coordinates
    Dim ats(nitem - 1, ndim - 1) As Single 'coordinates of items 
    Dim tats(nitem - 1, ndim - 1) As Single 'temp coordinates of items 
    Dim odom(nitem - 1, ndim - 1) As Single ' original dome coordinates
    Dim dom(nitem - 1, ndim - 1) As Single 'coordinates of dome 
    Dim tdom(nitem - 1, ndim - 1) As Single 'temp coordinates of dome 
    Dim olbl(nitem - 1, ndim - 1) As Single ' original label coordinates
    Dim lbl(nitem - 1, ndim - 1) As Single 'coordinates of labels 
    Dim tlbl(nitem - 1, ndim - 1) As Single 'temp coordinates of labels 
    Dim radmap As Graphics 'Radial map graphic

    ''' <summary>
    ''' Sets the captions and stores the starting picture box size as the picscale reference.
    ''' </summary>
    Private Sub ATSDomeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = strradial

        RadialDrawButton.Text = strdraw
        MapColorGroupBox.Text = strmap
        MapColorButton1.Text = strradialcolor(0)
        MapColorButton2.Text = strradialcolor(1)
        MapColorButton3.Text = strradialcolor(2)
        LabelGroupBox.Text = strlabel
        LabelDisplayCheckBox.Text = strlabeldisplay
        FontSizeLabel.Text = strfs
        LabelColorButton.Text = strlabelcolor

        RadialCopyButton.Text = strcopy
        RadialCloseButton.Text = strclose

        CopyToolTip.SetToolTip(RadialCopyButton, radialcopycmt)

        ' The designer size can change when the form is auto-scaled, so the real size is read
        ' here.
        With RadialPicBox.Size 'Obtain picturepox size
            wpic = .Width
            hpic = .Height
        End With
    End Sub

    ''' <summary>
    ''' Loads items from the coordinate grid and rebuilds the dome frame. It then applies the
    ''' starting tilt of -30 degrees about x, draws everything and enables the view controls. Any
    ''' earlier turns are discarded.
    ''' </summary>
    Private Sub DrawButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialDrawButton.Click
        ' Rows 1 to RowCount-1 are read as items; row 0 is not read.
        nitem = ATScoordForm.ATScoordGridView.RowCount - 1
        ReDim lensq(nitem - 1)
        ReDim itemlabel(nitem - 1)
        ReDim oats(nitem - 1, ndim - 1)
        ReDim ats(nitem - 1, ndim - 1)
        ReDim tats(nitem - 1, ndim - 1)
        ReDim odom(nitem - 1, ndim - 1)
        ReDim dom(nitem - 1, ndim - 1)
        ReDim tdom(nitem - 1, ndim - 1)
        ReDim olbl(nitem - 1, ndim - 1)
        ReDim lbl(nitem - 1, ndim - 1)
        ReDim tlbl(nitem - 1, ndim - 1)

        Dim j As Integer
        Dim k As Integer

        ' Example with arcpilen = 8: nat = 3 gives (2)*2π/8 = π/2, which is 90 degrees.
        For nat = 1 To arcpilen
            arcpi(nat - 1) = (nat - 1) * 2 * Math.PI / arcpilen
        Next
        ' Example with cirpilen = 4: nc = 3 gives 2*π/2/4 = π/4, which is 45 degrees.
        For nc = 1 To cirpilen
            cirpi(nc - 1) = (nc - 1) * Math.PI / 2 / cirpilen
        Next

        Dim itemno As Integer 'Item id
        For itemno = 1 To nitem
            ' Column 0 holds the label, and columns 1 to ndim hold the coordinates.
            itemlabel(itemno - 1) = ATScoordForm.ATScoordGridView.Item(0, itemno).Value
            lensq(itemno - 1) = 0 'Reset lensq(itemno)
            For nd = 1 To ndim
                oats(itemno - 1, nd - 1) = ATScoordForm.ATScoordGridView.Item(nd, itemno).value * punit ' ATS coordinates of itemno
                ' The sum uses the unscaled grid values, so the dome point below lands at radius
                ' punit whatever the item's length.
                lensq(itemno - 1) = lensq(itemno - 1) + ATScoordForm.ATScoordGridView.Item(nd, itemno).value ^ 2 'Sum of square of coordinates
                ats(itemno - 1, nd - 1) = oats(itemno - 1, nd - 1) 'Initialize item coordinate array
            Next
            For nd = 1 To ndim
                ' The item vector is scaled to unit length, then by punit. Example: (0.3, 0.4, 0)
                ' gives lensq 0.25 and length 0.5, so ats = (54, 72, 0) and dom = (108, 144, 0).
                ' An item at the origin has no direction, so its dome and label points stay there.
                odom(itemno - 1, nd - 1) = If(lensq(itemno - 1) = 0, 0, ATScoordForm.ATScoordGridView.Item(nd, itemno).value / Math.Sqrt(lensq(itemno - 1)) * punit) 'Dome coordinate of itemno
                ' The label sits 5% beyond the dome point along the same direction. Example: dom
                ' (108, 144, 0) gives lbl (113.4, 151.2, 0).
                olbl(itemno - 1, nd - 1) = odom(itemno - 1, nd - 1) * 1.05 'Label position
                dom(itemno - 1, nd - 1) = odom(itemno - 1, nd - 1) 'Initialize dome coordinate array
                lbl(itemno - 1, nd - 1) = olbl(itemno - 1, nd - 1) 'Initialize label position array
            Next
        Next

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)
        'Initialize camera position
        cam(0) = -30 / 180 * Math.PI
        ' The starting left/right angle is 0, so cc1 = 1 and sc1 = 0. Draw itself applies only the
        ' x-axis tilt.
        cam(1) = 0 / 180 * Math.PI ' Initial camera angle 0

        ' For -30 degrees, cc0 ≈ 0.866 and sc0 = -0.5. The pole (0, 0, 180) moves to y = 90 and z
        ' ≈ 155.9, so it is drawn 90 units above the centre.
        cc0 = Math.Cos(cam(0)) 'constant for z rotation
        sc0 = Math.Sin(cam(0)) 'constant for z rotation
        cc1 = Math.Cos(cam(1)) 'constants for x rotation
        sc1 = Math.Sin(cam(1)) 'constants for x rotation
        'Setting of picture box
        ' The smaller ratio keeps the map round and inside the box. Example: a box resized to
        ' 564×470 gives min(1.2, 1.0) = 1.0.
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        ' A new bitmap is made at the current box size on every drawing, so a resized box gets a
        ' full-size image.
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            ' GDI+ prepends each new transform by default. Points are therefore scaled first and
            ' then moved to the centre, so the centre offset stays in unscaled pixels.
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            Dim camno As Integer
            ' Each pass builds and draws segment tc of every circle and every arc.
            For tc = 1 To tlen
                'Define coordinates of ridians
                For camno = 1 To 2
                    For nc = 1 To cirpi.Length
                        ' (tc-2+camno) is tc-1 for the start point (camno 1) and tc for the end
                        ' point (camno 2). For example, tc = 1 spans 0 to 3.6 degrees around the
                        ' circle.
                        cir(tc - 1, nc - 1, 0, camno - 1) = (Math.Cos((tc - 2 + camno) * ss * 2 * Math.PI) * Math.Cos(cirpi(nc - 1))) * punit
                        cir(tc - 1, nc - 1, 1, camno - 1) = (Math.Sin((tc - 2 + camno) * ss * 2 * Math.PI) * Math.Cos(cirpi(nc - 1))) * punit
                        ' z is the same for the whole circle. At 45 degrees latitude it is
                        ' sin(π/4)*180 ≈ 127.3, and the radius shrinks to cos(π/4)*180.
                        cir(tc - 1, nc - 1, 2, camno - 1) = (Math.Sin(cirpi(nc - 1))) * punit
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tcir(tc - 1, nc - 1, 1, camno - 1) = cir(tc - 1, nc - 1, 1, camno - 1) * cc0 - cir(tc - 1, nc - 1, 2, camno - 1) * sc0
                        ' Both new values need the old y and z. The results therefore go to tcir
                        ' and are copied back below; writing straight into cir would feed the new
                        ' y into the z formula.
                        tcir(tc - 1, nc - 1, 2, camno - 1) = cir(tc - 1, nc - 1, 1, camno - 1) * sc0 + cir(tc - 1, nc - 1, 2, camno - 1) * cc0
                    Next
                    For nat = 1 To arcpi.Length
                        ' The elevation runs from 0 to π in 1.8-degree steps. Each arc leaves the
                        ' equator at azimuth arcpi, crosses the pole and ends on the opposite side
                        ' of the equator.
                        arc(tc - 1, nat - 1, 0, camno - 1) = (Math.Cos((tc - 2 + camno) * ss * Math.PI) * Math.Cos(arcpi(nat - 1))) * punit
                        arc(tc - 1, nat - 1, 1, camno - 1) = (Math.Cos((tc - 2 + camno) * ss * Math.PI) * Math.Sin(arcpi(nat - 1))) * punit
                        arc(tc - 1, nat - 1, 2, camno - 1) = (Math.Sin((tc - 2 + camno) * ss * Math.PI)) * punit
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tarc(tc - 1, nat - 1, 1, camno - 1) = arc(tc - 1, nat - 1, 1, camno - 1) * cc0 - arc(tc - 1, nat - 1, 2, camno - 1) * sc0
                        tarc(tc - 1, nat - 1, 2, camno - 1) = arc(tc - 1, nat - 1, 1, camno - 1) * sc0 + arc(tc - 1, nat - 1, 2, camno - 1) * cc0
                    Next
                    ' j-1 is 1 and 2, so only y and z are copied back. The x-axis rotation leaves
                    ' x unchanged.
                    For j = 2 To 3
                        For ncir = 1 To cirpi.Length
                            cir(tc - 1, ncir - 1, j - 1, camno - 1) = tcir(tc - 1, ncir - 1, j - 1, camno - 1)
                        Next
                        For nat = 1 To arcpi.Length
                            arc(tc - 1, nat - 1, j - 1, camno - 1) = tarc(tc - 1, nat - 1, j - 1, camno - 1)
                        Next
                    Next
                Next
                'Draws the circle
                For ncir = 1 To cirpi.Length
                    'camera (1)
                    .DrawLine(framepen, cir(tc - 1, ncir - 1, 0, 0), -cir(tc - 1, ncir - 1, 1, 0), cir(tc - 1, ncir - 1, 0, 1), -cir(tc - 1, ncir - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    'camera(1)
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            ' The 8 equator spokes are rebuilt at radius punit and tilted by the same -30 degrees
            ' as the frame.
            For nat = 1 To arcpi.Length
                'camera(1)
                axs(nat - 1, 0) = (Math.Cos(arcpi(nat - 1))) * punit
                axs(nat - 1, 1) = (Math.Sin(arcpi(nat - 1))) * punit
                axs(nat - 1, 2) = 0
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                taxs(nat - 1, 1) = axs(nat - 1, 1) * cc0 - axs(nat - 1, 2) * sc0
                taxs(nat - 1, 2) = axs(nat - 1, 1) * sc0 + axs(nat - 1, 2) * cc0
                For j = 2 To 3
                    axs(nat - 1, j - 1) = taxs(nat - 1, j - 1)
                Next
                ' This is the projection used everywhere: screen point (x, -y), with z dropped. y
                ' is negated because image y grows downward.
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1))  'Drawing of each arc
            Next

            'Draw axis titles                   
            For i = 1 To 4 'camera (1)                
                ' Row i gets ±punit on one axis: i=1 → +x, i=2 → +y, i=3 → -x, i=4 → -y, matching
                ' the staxis strings.
                For k = 1 To 3
                    If (i = 1 And k = 1) Or (i = 2 And k = 2) Then
                        stx(i - 1, k - 1) = punit
                    ElseIf (i = 3 And k = 1) Or (i = 4 And k = 2) Then
                        stx(i - 1, k - 1) = -punit
                    Else
                        stx(i - 1, k - 1) = 0 'X-axis disp
                    End If
                Next
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tstx(i - 1, 1) = stx(i - 1, 1) * cc0 - stx(i - 1, 2) * sc0
                tstx(i - 1, 2) = stx(i - 1, 1) * sc0 + stx(i - 1, 2) * cc0
                For j = 2 To 3
                    stx(i - 1, j - 1) = tstx(i - 1, j - 1)
                Next
                ' DrawString places the top-left corner of the text at the point, so the title
                ' starts at the axis end rather than being centred on it.
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For it = 1 To nitem
                For nd = 1 To ndim
                    ' Each item is reset from its unrotated values, so Draw always starts from the
                    ' -30 degree view whatever turns came before.
                    ats(it - 1, nd - 1) = oats(it - 1, nd - 1)
                    dom(it - 1, nd - 1) = odom(it - 1, nd - 1)
                    lbl(it - 1, nd - 1) = olbl(it - 1, nd - 1)
                Next
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tlbl(it - 1, 1) = lbl(it - 1, 1) * cc0 - lbl(it - 1, 2) * sc0
                tlbl(it - 1, 2) = lbl(it - 1, 1) * sc0 + lbl(it - 1, 2) * cc0
                tats(it - 1, 1) = ats(it - 1, 1) * cc0 - ats(it - 1, 2) * sc0
                tats(it - 1, 2) = ats(it - 1, 1) * sc0 + ats(it - 1, 2) * cc0
                tdom(it - 1, 1) = dom(it - 1, 1) * cc0 - dom(it - 1, 2) * sc0
                tdom(it - 1, 2) = dom(it - 1, 1) * sc0 + dom(it - 1, 2) * cc0

                For j = 2 To 3
                    lbl(it - 1, j - 1) = tlbl(it - 1, j - 1)
                    ats(it - 1, j - 1) = tats(it - 1, j - 1)
                    dom(it - 1, j - 1) = tdom(it - 1, j - 1)
                Next

                'Obtain coordinates of Red and Orage circles for drawing 
                redx = ats(it - 1, 0) - circlesize / 2
                redy = -ats(it - 1, 1) - circlesize / 2
                orax = dom(it - 1, 0) - circlesize / 2
                oray = -dom(it - 1, 1) - circlesize / 2

                ' The lines are drawn first and the label next. The two dots come last so they
                ' cover the line ends.
                .DrawLine(coordpen, 0, 0, ats(it - 1, 0), -ats(it - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(it - 1, 0), -ats(it - 1, 1), dom(it - 1, 0), -dom(it - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    ' Any other value of labeldisplay skips the label; the rest of the item is
                    ' still drawn.
                    Case 1
                        .DrawString(itemlabel(it - 1), labelfnt, labelbrush, lbl(it - 1, 0), -lbl(it - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With

        ' The view controls are enabled only after the arrays are filled. ResizeEnd checks
        ' RadialCopyButton to decide whether a map exists.
        RadialUpButton.Enabled = True
        RadialDownButton.Enabled = True
        RadialToRightButton.Enabled = True
        RadialToLeftButton.Enabled = True
        MapColorGroupBox.Enabled = True
        LabelGroupBox.Enabled = True
        RadialCopyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Tilts the current view by -10 degrees about the screen's horizontal axis. The stored
    ''' coordinates are rotated in place, so the turns add up with each press.
    ''' </summary>
    Private Sub UpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialUpButton.Click

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)
        'camera position
        cam(0) = -10 / 180 * Math.PI
        ' For -10 degrees, cc0 ≈ 0.985 and sc0 ≈ -0.174. cam(0) holds the step, not the total
        ' tilt, which lives only in the arrays.
        cc0 = Math.Cos(cam(0)) 'constant for z rotation
        sc0 = Math.Sin(cam(0)) 'constant for z rotation            
        'Setting of picture box
        ' From here on the image setup is the same as in Draw; keep the two in step.
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            Dim camno As Integer
            For tc = 1 To tlen
                'Define coordinates of ridians
                For camno = 1 To 2
                    ' The already-rotated cir is rotated again, not rebuilt from the sphere. This
                    ' is what makes each press cumulative.
                    For nc = 1 To cirpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tcir(tc - 1, nc - 1, 1, camno - 1) = cir(tc - 1, nc - 1, 1, camno - 1) * cc0 - cir(tc - 1, nc - 1, 2, camno - 1) * sc0
                        tcir(tc - 1, nc - 1, 2, camno - 1) = cir(tc - 1, nc - 1, 1, camno - 1) * sc0 + cir(tc - 1, nc - 1, 2, camno - 1) * cc0
                    Next
                    For nat = 1 To arcpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tarc(tc - 1, nat - 1, 1, camno - 1) = arc(tc - 1, nat - 1, 1, camno - 1) * cc0 - arc(tc - 1, nat - 1, 2, camno - 1) * sc0
                        tarc(tc - 1, nat - 1, 2, camno - 1) = arc(tc - 1, nat - 1, 1, camno - 1) * sc0 + arc(tc - 1, nat - 1, 2, camno - 1) * cc0
                    Next

                    For j = 2 To 3
                        For ncir = 1 To cirpi.Length
                            cir(tc - 1, ncir - 1, j - 1, camno - 1) = tcir(tc - 1, ncir - 1, j - 1, camno - 1)
                        Next
                        For nat = 1 To arcpi.Length
                            arc(tc - 1, nat - 1, j - 1, camno - 1) = tarc(tc - 1, nat - 1, j - 1, camno - 1)
                        Next
                    Next
                Next
                'Draws the circle
                For ncir = 1 To cirpi.Length
                    'camera (1)
                    .DrawLine(framepen, cir(tc - 1, ncir - 1, 0, 0), -cir(tc - 1, ncir - 1, 1, 0), cir(tc - 1, ncir - 1, 0, 1), -cir(tc - 1, ncir - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    'camera(1)
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            ' The spokes are turned in place by the same step so they stay aligned with the frame.
            For nat = 1 To arcpi.Length
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                taxs(nat - 1, 1) = axs(nat - 1, 1) * cc0 - axs(nat - 1, 2) * sc0
                taxs(nat - 1, 2) = axs(nat - 1, 1) * sc0 + axs(nat - 1, 2) * cc0
                For j = 2 To 3
                    axs(nat - 1, j - 1) = taxs(nat - 1, j - 1)
                Next
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1))
            Next

            'Draw axis titles                   
            For i = 1 To 4 'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                ' The title anchors must take the same step, or the titles drift away from the
                ' axis ends.
                tstx(i - 1, 1) = stx(i - 1, 1) * cc0 - stx(i - 1, 2) * sc0
                tstx(i - 1, 2) = stx(i - 1, 1) * sc0 + stx(i - 1, 2) * cc0
                For j = 2 To 3
                    stx(i - 1, j - 1) = tstx(i - 1, j - 1)
                Next
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For it = 1 To nitem
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tlbl(it - 1, 1) = lbl(it - 1, 1) * cc0 - lbl(it - 1, 2) * sc0
                tlbl(it - 1, 2) = lbl(it - 1, 1) * sc0 + lbl(it - 1, 2) * cc0
                tats(it - 1, 1) = ats(it - 1, 1) * cc0 - ats(it - 1, 2) * sc0
                tats(it - 1, 2) = ats(it - 1, 1) * sc0 + ats(it - 1, 2) * cc0
                tdom(it - 1, 1) = dom(it - 1, 1) * cc0 - dom(it - 1, 2) * sc0
                tdom(it - 1, 2) = dom(it - 1, 1) * sc0 + dom(it - 1, 2) * cc0

                For j = 2 To 3
                    lbl(it - 1, j - 1) = tlbl(it - 1, j - 1)
                    ats(it - 1, j - 1) = tats(it - 1, j - 1)
                    dom(it - 1, j - 1) = tdom(it - 1, j - 1)
                Next

                'Obtain coordinates of Red and Orage circles for drawing 
                redx = ats(it - 1, 0) - circlesize / 2
                redy = -ats(it - 1, 1) - circlesize / 2
                orax = dom(it - 1, 0) - circlesize / 2
                oray = -dom(it - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(it - 1, 0), -ats(it - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(it - 1, 0), -ats(it - 1, 1), dom(it - 1, 0), -dom(it - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(it - 1), labelfnt, labelbrush, lbl(it - 1, 0), -lbl(it - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Tilts the current view by +10 degrees about the screen's horizontal axis. One press undoes
    ''' one up press.
    ''' </summary>
    Private Sub DownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialDownButton.Click

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'camera position
        cam(0) = 10 / 180 * Math.PI
        ' For +10 degrees, cc0 ≈ 0.985 and sc0 ≈ 0.174.
        cc0 = Math.Cos(cam(0)) 'constant for z rotation
        sc0 = Math.Sin(cam(0)) 'constant for z rotation
        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            Dim camno As Integer
            For tc = 1 To tlen
                'Define coordinates of ridians
                For camno = 1 To 2
                    For nc = 1 To cirpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tcir(tc - 1, nc - 1, 1, camno - 1) = cir(tc - 1, nc - 1, 1, camno - 1) * cc0 - cir(tc - 1, nc - 1, 2, camno - 1) * sc0
                        tcir(tc - 1, nc - 1, 2, camno - 1) = cir(tc - 1, nc - 1, 1, camno - 1) * sc0 + cir(tc - 1, nc - 1, 2, camno - 1) * cc0
                    Next
                    For nat = 1 To arcpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tarc(tc - 1, nat - 1, 1, camno - 1) = arc(tc - 1, nat - 1, 1, camno - 1) * cc0 - arc(tc - 1, nat - 1, 2, camno - 1) * sc0
                        tarc(tc - 1, nat - 1, 2, camno - 1) = arc(tc - 1, nat - 1, 1, camno - 1) * sc0 + arc(tc - 1, nat - 1, 2, camno - 1) * cc0
                    Next

                    For j = 2 To 3
                        For ncir = 1 To cirpi.Length
                            cir(tc - 1, ncir - 1, j - 1, camno - 1) = tcir(tc - 1, ncir - 1, j - 1, camno - 1)
                        Next
                        For nat = 1 To arcpi.Length
                            arc(tc - 1, nat - 1, j - 1, camno - 1) = tarc(tc - 1, nat - 1, j - 1, camno - 1)
                        Next
                    Next
                Next
                'Draws the circle
                For ncir = 1 To cirpi.Length
                    'camera (1)
                    .DrawLine(framepen, cir(tc - 1, ncir - 1, 0, 0), -cir(tc - 1, ncir - 1, 1, 0), cir(tc - 1, ncir - 1, 0, 1), -cir(tc - 1, ncir - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    'camera(1)
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                taxs(nat - 1, 1) = axs(nat - 1, 1) * cc0 - axs(nat - 1, 2) * sc0
                taxs(nat - 1, 2) = axs(nat - 1, 1) * sc0 + axs(nat - 1, 2) * cc0
                For j = 2 To 3
                    axs(nat - 1, j - 1) = taxs(nat - 1, j - 1)
                Next
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1))
            Next

            'Draw axis titles                   
            For i = 1 To 4 'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tstx(i - 1, 1) = stx(i - 1, 1) * cc0 - stx(i - 1, 2) * sc0
                tstx(i - 1, 2) = stx(i - 1, 1) * sc0 + stx(i - 1, 2) * cc0
                For j = 2 To 3
                    stx(i - 1, j - 1) = tstx(i - 1, j - 1)
                Next
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For it = 1 To nitem
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tlbl(it - 1, 1) = lbl(it - 1, 1) * cc0 - lbl(it - 1, 2) * sc0
                tlbl(it - 1, 2) = lbl(it - 1, 1) * sc0 + lbl(it - 1, 2) * cc0
                tats(it - 1, 1) = ats(it - 1, 1) * cc0 - ats(it - 1, 2) * sc0
                tats(it - 1, 2) = ats(it - 1, 1) * sc0 + ats(it - 1, 2) * cc0
                tdom(it - 1, 1) = dom(it - 1, 1) * cc0 - dom(it - 1, 2) * sc0
                tdom(it - 1, 2) = dom(it - 1, 1) * sc0 + dom(it - 1, 2) * cc0

                For j = 2 To 3
                    lbl(it - 1, j - 1) = tlbl(it - 1, j - 1)
                    ats(it - 1, j - 1) = tats(it - 1, j - 1)
                    dom(it - 1, j - 1) = tdom(it - 1, j - 1)
                Next

                'Obtain coordinates of Red and Orage circles for drawing 
                redx = ats(it - 1, 0) - circlesize / 2
                redy = -ats(it - 1, 1) - circlesize / 2
                orax = dom(it - 1, 0) - circlesize / 2
                oray = -dom(it - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(it - 1, 0), -ats(it - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(it - 1, 0), -ats(it - 1, 1), dom(it - 1, 0), -dom(it - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(it - 1), labelfnt, labelbrush, lbl(it - 1, 0), -lbl(it - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Turns the current view by -10 degrees about the screen's vertical axis, mixing x and z.
    ''' Turns about different axes do not commute, so the final view depends on the order of
    ''' presses.
    ''' </summary>
    Private Sub ToRightButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialToRightButton.Click
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'camera position
        cam(1) = -10 / 180 * Math.PI
        ' For -10 degrees, cc1 ≈ 0.985 and sc1 ≈ -0.174.
        cc1 = Math.Cos(cam(1)) 'constant for x rotation
        sc1 = Math.Sin(cam(1)) 'constant for x rotation
        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            Dim camno As Integer
            For tc = 1 To tlen
                'Define coordinates of ridians
                For camno = 1 To 2
                    For nc = 1 To cirpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tcir(tc - 1, nc - 1, 0, camno - 1) = cir(tc - 1, nc - 1, 0, camno - 1) * cc1 - cir(tc - 1, nc - 1, 2, camno - 1) * sc1
                        tcir(tc - 1, nc - 1, 2, camno - 1) = cir(tc - 1, nc - 1, 0, camno - 1) * sc1 + cir(tc - 1, nc - 1, 2, camno - 1) * cc1
                    Next
                    For nat = 1 To arcpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tarc(tc - 1, nat - 1, 0, camno - 1) = arc(tc - 1, nat - 1, 0, camno - 1) * cc1 - arc(tc - 1, nat - 1, 2, camno - 1) * sc1
                        tarc(tc - 1, nat - 1, 2, camno - 1) = arc(tc - 1, nat - 1, 0, camno - 1) * sc1 + arc(tc - 1, nat - 1, 2, camno - 1) * cc1
                    Next

                    ' j-1 is 0 and 2, so only x and z are copied back. The y-axis rotation leaves
                    ' y unchanged.
                    For j = 1 To 3 Step 2
                        For ncir = 1 To cirpi.Length
                            cir(tc - 1, ncir - 1, j - 1, camno - 1) = tcir(tc - 1, ncir - 1, j - 1, camno - 1)
                        Next
                        For nat = 1 To arcpi.Length
                            arc(tc - 1, nat - 1, j - 1, camno - 1) = tarc(tc - 1, nat - 1, j - 1, camno - 1)
                        Next
                    Next
                Next
                'Draws the circle
                For ncir = 1 To cirpi.Length
                    'camera (1)
                    .DrawLine(framepen, cir(tc - 1, ncir - 1, 0, 0), -cir(tc - 1, ncir - 1, 1, 0), cir(tc - 1, ncir - 1, 0, 1), -cir(tc - 1, ncir - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    'camera(1)
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                taxs(nat - 1, 0) = axs(nat - 1, 0) * cc1 - axs(nat - 1, 2) * sc1
                taxs(nat - 1, 2) = axs(nat - 1, 0) * sc1 + axs(nat - 1, 2) * cc1
                For j = 1 To 3 Step 2
                    axs(nat - 1, j - 1) = taxs(nat - 1, j - 1)
                Next
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1))
            Next

            'Draw axis titles                   
            For i = 1 To 4 'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tstx(i - 1, 0) = stx(i - 1, 0) * cc1 - stx(i - 1, 2) * sc1
                tstx(i - 1, 2) = stx(i - 1, 0) * sc1 + stx(i - 1, 2) * cc1
                For j = 1 To 3 Step 2
                    stx(i - 1, j - 1) = tstx(i - 1, j - 1)
                Next
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For it = 1 To nitem
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tlbl(it - 1, 0) = lbl(it - 1, 0) * cc1 - lbl(it - 1, 2) * sc1
                tlbl(it - 1, 2) = lbl(it - 1, 0) * sc1 + lbl(it - 1, 2) * cc1
                tats(it - 1, 0) = ats(it - 1, 0) * cc1 - ats(it - 1, 2) * sc1
                tats(it - 1, 2) = ats(it - 1, 0) * sc1 + ats(it - 1, 2) * cc1
                tdom(it - 1, 0) = dom(it - 1, 0) * cc1 - dom(it - 1, 2) * sc1
                tdom(it - 1, 2) = dom(it - 1, 0) * sc1 + dom(it - 1, 2) * cc1

                For j = 1 To 3 Step 2
                    lbl(it - 1, j - 1) = tlbl(it - 1, j - 1)
                    ats(it - 1, j - 1) = tats(it - 1, j - 1)
                    dom(it - 1, j - 1) = tdom(it - 1, j - 1)
                Next

                'Obtain coordinates of Red and Orage circles for drawing 
                redx = ats(it - 1, 0) - circlesize / 2
                redy = -ats(it - 1, 1) - circlesize / 2
                orax = dom(it - 1, 0) - circlesize / 2
                oray = -dom(it - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(it - 1, 0), -ats(it - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(it - 1, 0), -ats(it - 1, 1), dom(it - 1, 0), -dom(it - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(it - 1), labelfnt, labelbrush, lbl(it - 1, 0), -lbl(it - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Turns the current view by +10 degrees about the screen's vertical axis. One press undoes one
    ''' right press.
    ''' </summary>
    Private Sub ToLeftButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialToLeftButton.Click
        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)
        'camera position
        cam(1) = 10 / 180 * Math.PI
        ' For +10 degrees, cc1 ≈ 0.985 and sc1 ≈ 0.174.
        cc1 = Math.Cos(cam(1)) 'constant for x rotation
        sc1 = Math.Sin(cam(1)) 'constant for x rotation
        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            Dim camno As Integer
            For tc = 1 To tlen
                'Define coordinates of ridians
                For camno = 1 To 2
                    For nc = 1 To cirpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tcir(tc - 1, nc - 1, 0, camno - 1) = cir(tc - 1, nc - 1, 0, camno - 1) * cc1 - cir(tc - 1, nc - 1, 2, camno - 1) * sc1
                        tcir(tc - 1, nc - 1, 2, camno - 1) = cir(tc - 1, nc - 1, 0, camno - 1) * sc1 + cir(tc - 1, nc - 1, 2, camno - 1) * cc1
                    Next
                    For nat = 1 To arcpi.Length
                        'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                        tarc(tc - 1, nat - 1, 0, camno - 1) = arc(tc - 1, nat - 1, 0, camno - 1) * cc1 - arc(tc - 1, nat - 1, 2, camno - 1) * sc1
                        tarc(tc - 1, nat - 1, 2, camno - 1) = arc(tc - 1, nat - 1, 0, camno - 1) * sc1 + arc(tc - 1, nat - 1, 2, camno - 1) * cc1
                    Next

                    For j = 1 To 3 Step 2
                        For ncir = 1 To cirpi.Length
                            cir(tc - 1, ncir - 1, j - 1, camno - 1) = tcir(tc - 1, ncir - 1, j - 1, camno - 1)
                        Next
                        For nat = 1 To arcpi.Length
                            arc(tc - 1, nat - 1, j - 1, camno - 1) = tarc(tc - 1, nat - 1, j - 1, camno - 1)
                        Next
                    Next
                Next
                'Draws the circle
                For ncir = 1 To cirpi.Length
                    'camera (1)
                    .DrawLine(framepen, cir(tc - 1, ncir - 1, 0, 0), -cir(tc - 1, ncir - 1, 1, 0), cir(tc - 1, ncir - 1, 0, 1), -cir(tc - 1, ncir - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    'camera(1)
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                taxs(nat - 1, 0) = axs(nat - 1, 0) * cc1 - axs(nat - 1, 2) * sc1
                taxs(nat - 1, 2) = axs(nat - 1, 0) * sc1 + axs(nat - 1, 2) * cc1
                For j = 1 To 3 Step 2
                    axs(nat - 1, j - 1) = taxs(nat - 1, j - 1)
                Next
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1))
            Next

            'Draw axis titles                   
            For i = 1 To 4 'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tstx(i - 1, 0) = stx(i - 1, 0) * cc1 - stx(i - 1, 2) * sc1
                tstx(i - 1, 2) = stx(i - 1, 0) * sc1 + stx(i - 1, 2) * cc1
                For j = 1 To 3 Step 2
                    stx(i - 1, j - 1) = tstx(i - 1, j - 1)
                Next
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For it = 1 To nitem
                'Matrix calculation for camera rotation along x-axis, the initial camera's vue of point is rotation by matrix
                tlbl(it - 1, 0) = lbl(it - 1, 0) * cc1 - lbl(it - 1, 2) * sc1
                tlbl(it - 1, 2) = lbl(it - 1, 0) * sc1 + lbl(it - 1, 2) * cc1
                tats(it - 1, 0) = ats(it - 1, 0) * cc1 - ats(it - 1, 2) * sc1
                tats(it - 1, 2) = ats(it - 1, 0) * sc1 + ats(it - 1, 2) * cc1
                tdom(it - 1, 0) = dom(it - 1, 0) * cc1 - dom(it - 1, 2) * sc1
                tdom(it - 1, 2) = dom(it - 1, 0) * sc1 + dom(it - 1, 2) * cc1

                For j = 1 To 3 Step 2
                    lbl(it - 1, j - 1) = tlbl(it - 1, j - 1)
                    ats(it - 1, j - 1) = tats(it - 1, j - 1)
                    dom(it - 1, j - 1) = tdom(it - 1, j - 1)
                Next

                'Obtain coordinates of Red and Orage circles for drawing 
                redx = ats(it - 1, 0) - circlesize / 2
                redy = -ats(it - 1, 1) - circlesize / 2
                orax = dom(it - 1, 0) - circlesize / 2
                oray = -dom(it - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(it - 1, 0), -ats(it - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(it - 1, 0), -ats(it - 1, 1), dom(it - 1, 0), -dom(it - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(it - 1), labelfnt, labelbrush, lbl(it - 1, 0), -lbl(it - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the frame colour and redraws the stored view without rotating it. If the dialog is
    ''' cancelled, the old colour stays but the map is still redrawn.
    ''' </summary>
    Private Sub MapColorButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapColorButton1.Click
        'Frame color setup
        If LabelColorDialog.ShowDialog() = DialogResult.OK Then
            ' The brush colours the axis titles, and the pen colours the circles, arcs and spokes,
            ' so both must change together.
            framebrush.Dispose()
            framebrush = New SolidBrush(LabelColorDialog.Color)
            framepen.Dispose()
            framepen = New Pen(LabelColorDialog.Color, 2)
        End If

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)
            ' This and the other redraw-only handlers draw cir, arc, axs, stx, ats, dom and lbl
            ' exactly as the last turn left them.
            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the item colour: the red dot and the line from the origin. The map is redrawn even if
    ''' the dialog is cancelled.
    ''' </summary>
    Private Sub MapColorButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapColorButton2.Click
        'Item coordinate color setup
        If LabelColorDialog.ShowDialog() = DialogResult.OK Then
            ' The brush fills the item dot, and the pen draws the line from the origin to the
            ' item.
            coordbrush.Dispose()
            coordbrush = New SolidBrush(LabelColorDialog.Color)
            coordpen.Dispose()
            coordpen = New Pen(LabelColorDialog.Color, 2)
        End If

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)
            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the dome colour: the orange dot and the segment from item to dome point. The map is
    ''' redrawn even if the dialog is cancelled.
    ''' </summary>
    Private Sub MapColorButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MapColorButton3.Click
        'Dome coordinate color setup
        If LabelColorDialog.ShowDialog() = DialogResult.OK Then
            ' The brush fills the dome dot, and the pen draws the segment from the item to its
            ' dome point.
            domebrush.Dispose()
            domebrush = New SolidBrush(LabelColorDialog.Color)
            domepen.Dispose()
            domepen = New Pen(LabelColorDialog.Color, 2)
        End If

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Shows or hides labels and redraws. The indeterminate state matches neither case, so
    ''' labeldisplay keeps its last value.
    ''' </summary>
    Private Sub LabelDisplayCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelDisplayCheckBox.CheckedChanged
        Select Case LabelDisplayCheckBox.CheckState
            Case CheckState.Checked
                labeldisplay = 1
            Case CheckState.Unchecked
                labeldisplay = 0
        End Select

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Enlarges the label font by one point, up to 20, then redraws. The axis title font is not
    ''' affected.
    ''' </summary>
    Private Sub FSUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FSUpButton.Click
        Select Case labelfs
            ' The step is applied only below 20, so 20 is the largest size.
            Case Is < 20
                labelfs = labelfs + 1
        End Select

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Shrinks the label font by one point, down to 5, then redraws.
    ''' </summary>
    Private Sub FSDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FSDownButton.Click
        Select Case labelfs
            ' The step is applied only above 5, so 5 is the smallest size.
            Case Is > 5
                labelfs = labelfs - 1
        End Select

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the label text colour. It shares one colour dialog with the map colour buttons, so the
    ''' dialog opens on the last colour picked anywhere.
    ''' </summary>
    Private Sub LabelColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelColorButton.Click
        'Label setup
        If LabelColorDialog.ShowDialog() = DialogResult.OK Then
            labelbrush.Dispose()
            labelbrush = New SolidBrush(LabelColorDialog.Color)
        End If

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Runs once after the user finishes resizing, not during the drag. picscale then follows the
    ''' new box size.
    ''' </summary>
    Private Sub ATSDomeForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        'Examine whether ATS-dome plot finished         
        If RadialCopyButton.Enabled = False Then
            Exit Sub
        End If

        labelfnt.Dispose()
        labelfnt = New Font(ffamily, labelfs)

        'Setting of picture box
        picscale = Math.Min(RadialPicBox.Size.Width / wpic, RadialPicBox.Size.Height / hpic)
        RadialPicBox.Image = New Bitmap(RadialPicBox.Size.Width, RadialPicBox.Size.Height) 'Definition of image
        If radmap IsNot Nothing Then radmap.Dispose()
        radmap = Graphics.FromImage(RadialPicBox.Image)
        With radmap 'Radar map graphic
            .Clear(Color.White) 'Clear graphic
            .TranslateTransform(RadialPicBox.Size.Width / 2, RadialPicBox.Size.Height / 2) ' Set drawing origin to the center of the box
            .ScaleTransform(picscale, picscale)

            For tc = 1 To tlen
                'Draws the circle
                For nc = 1 To cirpi.Length
                    .DrawLine(framepen, cir(tc - 1, nc - 1, 0, 0), -cir(tc - 1, nc - 1, 1, 0), cir(tc - 1, nc - 1, 0, 1), -cir(tc - 1, nc - 1, 1, 1))
                Next
                'Draws the arc
                For nat = 1 To arcpi.Length
                    .DrawLine(framepen, arc(tc - 1, nat - 1, 0, 0), -arc(tc - 1, nat - 1, 1, 0), arc(tc - 1, nat - 1, 0, 1), -arc(tc - 1, nat - 1, 1, 1))
                Next
            Next
            For nat = 1 To arcpi.Length
                'Draws the axis
                .DrawLine(framepen, 0, 0, axs(nat - 1, 0), -axs(nat - 1, 1)) 'cam(1)
            Next

            'Draw axis titles     
            For i = 1 To 4
                .DrawString(staxis(i - 1), zahyofnt, framebrush, stx(i - 1, 0), -stx(i - 1, 1))
            Next

            'Draws items
            For i = 1 To nitem
                redx = ats(i - 1, 0) - circlesize / 2
                redy = -ats(i - 1, 1) - circlesize / 2
                orax = dom(i - 1, 0) - circlesize / 2
                oray = -dom(i - 1, 1) - circlesize / 2

                .DrawLine(coordpen, 0, 0, ats(i - 1, 0), -ats(i - 1, 1)) ' Draw line from origin to ats
                .DrawLine(domepen, ats(i - 1, 0), -ats(i - 1, 1), dom(i - 1, 0), -dom(i - 1, 1)) ' Draw line from ats to dom
                'Display label
                Select Case labeldisplay
                    Case 1
                        .DrawString(itemlabel(i - 1), labelfnt, labelbrush, lbl(i - 1, 0), -lbl(i - 1, 1))
                End Select
                .FillEllipse(coordbrush, redx, redy, circlesize, circlesize)
                .FillEllipse(domebrush, orax, oray, circlesize, circlesize)
            Next
        End With

    End Sub

    Private Sub RadialCopyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialCopyButton.Click

        ' The one-argument overload places nonpersistent data, so the picture leaves the clipboard
        ' when the application exits.
        Clipboard.SetDataObject(RadialPicBox.Image) 'Copy radarmap to clipboard

    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the form keeps its arrays, colours and view for the next time
    ''' it is shown.
    ''' </summary>
    Private Sub RadialCloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadialCloseButton.Click
        Me.Hide()
        ' Lets the top form show this map again.
        TopForm.DisplayButton_ATS.Enabled = True
    End Sub

End Class
