' Declares the state of a Windows Forms window whose menu strings offer a radial map and 2D and 3D
' topographic maps: English UI text and messages, display flags, fonts, pens, brushes, colour
' components and large coordinate arrays. Field initializers run in declaration order before the
' constructor calls InitializeComponent, so any field sized or computed from another field uses
' that field's value at that moment. Many numbers are typed As Object, so arithmetic on them is
' late-bound. Dispose releases the designer's component container and then always reaches the base
' Form's Dispose.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports Microsoft.Office.Interop

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ATSPicForm
    Inherits System.Windows.Forms.Form

    '日本語と文字コードは、フォントに"ＭＳ ゴシック"を選ぶことが出来れば、form design時にフォームに表示される。
    '日本語が含まれるソースコードを書く場合は、コンパイラでコード・ページを指定する必要がある。
    '(ただし、日本語のコメントだけならば、コード・ページの指定は不要であるようだ)
    '日本語をファイルタイプとするファイルは、"Unicode(UTF-8 シグネチャを含む)"として保存されるようだ。
    'それで、コンパイラのコード・ページの指定は、"/codepage:65001"ということになる。
    '"/codepage:"に総称としては、"/utf8output"という指定があるらしいのだが、使えないみたいだ。

    'フォントの種類と文字コードは、"Windows-31J"である必要があるみたい。
    'Form members
    'DRAW menuと一緒にしたため、すべてname変更した(2015.2.25)。
    'DOMEはRADIAL MAPと概念の統合を行った(2016.6.28)。
    '多次元尺度法の実行結果をDOME表示する。

    Private ffamily As String = "Times New Roman"

    ''' <summary>
    ''' The map type entries share their order with any index taken from this list, so reordering
    ''' them changes which map an index selects.
    ''' </summary>
    Private maptypelist() As Object = {"Radial Map", "3D Topographic Map", "2D Topographic Map"}
    Private radiallist() As Object = {"Item coordinate", "Dome coordinate", "Inner ray", "Outer ray", "Label", "Frame", "Shading"}
    Private topolist() As Object = {"Topographic coordinate", "Voronoi edge", "Voronoi cell", "Label", "Frame", "Shading"}
    Private strchangecolor As Object = "Change color"
    Private strdraw As Object = "Draw"
    Private strcopy As Object = "Copy to Clipboard"
    Private strclose As Object = "Close"
    Private strproperty As Object = "Property"
    Private strfs As Object = "Font size"
    Private strmastery As Object = "Mastery Map"
    Private strfrom As Object = "From"
    Private strto As Object = "To"
    Private strsave As Object = "Save Images"

    Private staxis() As Object = {"1.0", "1.0", "-1.0", "-1.0"}
    Private maptypeconfirmcmt As Object = "Select 2D topographic map."
    ''' <summary>
    ''' Message split in two so the upper bound can be placed between the pieces, for example "[1, "
    ''' &amp; 30 &amp; "]." for thirty examinees.
    ''' </summary>
    Private nfromcmt() As Object = {"Specify the first number within the range of [1, ", "]."}
    Private ntocmt() As Object = {"Specify the second number within the range of [1, ", "]."}
    Private nfromtocmt As Object = "The first number must be smaller than or equal to the second number."
    ''' <summary>
    ''' Three pieces surround the first and second numbers of a range, so a range of 3 to 7 reads
    ''' "examinees 3-7 will be saved".
    ''' </summary>
    Private nfromtoOKcmt() As Object = {"The mastery maps of examinees ", "-", " will be saved in the folder in which the data file exists. It may take a lot of time."}
    ''' <summary>
    ''' The examinee's position goes between the first two pieces and the ID between the second and
    ''' third.
    ''' </summary>
    Private mapnamecmt() As Object = {"The ID of the ", "-th examinee ( ", " ) includes invalid character(s) for file name. Rename the ID of the examinee."}
    'Form Global Variables
    Private labelfs As Object = 10
    Private zahyofs As Object = 12
    Private wpic As Object = 470
    Private hpic As Object = 470
    Private picscale As Object
    ''' <summary>
    ''' These display flags all start at 1.
    ''' </summary>
    Private dispcoord As Object = 1
    Private dispdome As Object = 1
    Private dispinray As Object = 1
    Private dispoutray As Object = 1
    Private displabel As Object = 1
    Private dispframe As Object = 1
    Private dispshade As Object = 1
    Private disptopo As Object = 1
    Private dispedge As Object = 1
    Private dispcell As Object = 1
    ''' <summary>
    ''' Each Font is built once from ffamily and the size held at construction; later changes to
    ''' labelfs or zahyofs leave this object unchanged unless a new Font is assigned.
    ''' </summary>
    Private labelfnt As Font = New Font(ffamily, labelfs)
    Private zahyofnt As Font = New Font(ffamily, zahyofs)
    Private framepen As Pen = New Pen(Color.ForestGreen, 2.0)
    Private coordpen As Pen = New Pen(Color.Firebrick, 2)
    Private domepen As Pen = New Pen(Color.DarkOrange, 2)
    Private voropen As Pen = New Pen(Color.RoyalBlue, 2)
    Private framebrush As Brush = New SolidBrush(Color.ForestGreen)
    Private domebrush As Brush = New SolidBrush(Color.DarkOrange)
    Private coordbrush As Brush = New SolidBrush(Color.Firebrick)
    Private topobrush As Brush = New SolidBrush(Color.RoyalBlue)
    Private vorobrush As Brush = New SolidBrush(Color.Red)
    Private labelbrush As Brush = New SolidBrush(Color.RoyalBlue)
    Private cellbrush As Brush = New SolidBrush(Color.Red)
    Private rgbA As Object = 255
    Private rgbR As Object = 255
    Private rgbG As Object = 0
    Private rgbB As Object = 0
    Private trgbA As Object = 75
    Private trgbR As Object = 190
    Private trgbG As Object = 190
    Private trgbB As Object = 190
    ''' <summary>
    ''' Computed once from trgbA: 75 + (255 - 75) * 0.25 = 75 + 45 = 120, a value between trgbA and
    ''' fully opaque.
    ''' </summary>
    Private trgbA0 As Object = trgbA + ((255 - trgbA) * 0.25)

    '以下のGlobal変数の定義は事後的なトラブルを避けるためDim命令を用いない！
    'Form Global Constants

    Private hsbH As Object = 0.0
    Private hsbS As Object = 1.0
    Private hsbB As Single
    Private ohsbB As Single
    Private thsbH As Single
    Private thsbS As Single
    Private thsbB As Single

    Private M1 As Single 'max of hsbB
    Private M2 As Single 'min of hsbB
    Private arcpilen As Object = 8
    Private cirpilen As Object = 4
    ''' <summary>
    ''' Sized when the initializer runs, so arcpi gets 8 elements and cirpi gets 4; changing
    ''' arcpilen or cirpilen later does not resize them.
    ''' </summary>
    Private arcpi(arcpilen - 1) As Double
    Private cirpi(cirpilen - 1) As Double
    Private punit As Object = 180
    Private ss As Object = 0.01
    ''' <summary>
    ''' Round(1 / 0.01) gives 100, the sample count used as the first dimension of the arc and
    ''' circle arrays.
    ''' </summary>
    Private tlen As Object = Math.Round((1 / ss))
    Private Iatscolbegin As Object = 10
    Private Idomecolbegin As Object = 13
    Private Ilabelrow As Object = 2
    Private ndim As Object = 3
    Private jklen As Object = 11
    Private circlesize As Object = 10
    Private maxmarjnvor As Object = 4
    ''' <summary>
    ''' Object division yields the Double 2, which the Voronoi arrays below use as a bound.
    ''' </summary>
    Private maxmarjnpair As Object = maxmarjnvor / 2
    Private toporatio As Single = 0.85

    'Global Variables
    Private redx, redy As Single 'pic中心 
    Private orax, oray As Single 'Centerの座標

    Private cam As Double
    Private cs(1) As Double
    Private c1, c2, c3, c4, c5, c6, c7, c8, c9 As Double
    ''' <summary>
    ''' nitem is still zero when this initializer runs, so vt and every array below bounded by nitem
    ''' - 1 begins with no elements.
    ''' </summary>
    Private vt(nitem - 1) As Double

    ''' <summary>
    ''' cir and tcir have the same shape, 100 samples by 4 circles by 3 coordinates by 2; the
    ''' t-prefixed array mirrors the unprefixed one.
    ''' </summary>
    Private cir(tlen - 1, cirpilen - 1, ndim - 1, 1) As Single
    Private tcir(tlen - 1, cirpilen - 1, ndim - 1, 1) As Single
    Private axs(arcpilen - 1, 1, ndim - 1) As Single
    Private taxs(arcpilen - 1, 1, ndim - 1) As Single
    Private ax001(ndim - 1) As Single
    ''' <summary>
    ''' Sized from ax001.Length, so both hold ndim = 3 values.
    ''' </summary>
    Private tax001(ax001.Length - 1) As Single
    Private arc(tlen - 1, arcpilen - 1, ndim - 1, 1) As Single
    Private tarc(tlen - 1, arcpilen - 1, ndim - 1, 1) As Single
    ''' <summary>
    ''' staxis has four entries, so stx and tstx are 4 by 3.
    ''' </summary>
    Private stx(staxis.Length - 1, ndim - 1) As Single
    Private tstx(staxis.Length - 1, ndim - 1) As Single

    Private nitem As Integer
    Private nobs As Integer
    Private maptype As Integer

    Private nvor As Integer
    ''' <summary>
    ''' Its second dimension runs from 0 to maxmarjnpair + 1 = 3, giving four columns per item.
    ''' </summary>
    Private jnvor(nitem - 1, maxmarjnpair + 1) As Integer
    Private lc(1) As Integer
    Private itemlabel(nitem - 1) As String
    Private jrgb(nitem - 1, 2) As String
    Private lensq(nitem - 1) As Double
    Private jk(nitem - 1, nitem - 1, jklen - 1) As Double

    ''' <summary>
    ''' Each point set comes as a triple: an o-prefixed and a t-prefixed Double array plus an
    ''' unprefixed Single array of the same shape.
    ''' </summary>
    Private oats(nitem - 1, ndim - 1) As Double
    Private tats(nitem - 1, ndim - 1) As Double
    Private ats(nitem - 1, ndim - 1) As Single

    Private odom(nitem - 1, ndim - 1) As Double
    Private tdom(nitem - 1, ndim - 1) As Double
    Private dom(nitem - 1, ndim - 1) As Single

    Private otpg(nitem - 1, ndim - 1) As Double
    Private ttpg(nitem - 1, ndim - 1) As Double
    Private tpg(nitem - 1, ndim - 1) As Single

    Private olbl(nitem - 1, ndim - 1) As Double
    Private tlbl(nitem - 1, ndim - 1) As Double
    Private lbl(nitem - 1, ndim - 1) As Single

    ''' <summary>
    ''' nvor is zero at initialization, so the second dimension holds only the maxmarjnvor = 4
    ''' slots.
    ''' </summary>
    Private ovpo(nitem - 1, nvor + maxmarjnvor - 1, ndim - 1) As Double
    Private tvpo(nitem - 1, nvor + maxmarjnvor - 1, ndim - 1) As Double
    Private vpo(nitem - 1, nvor + maxmarjnvor - 1, ndim - 1) As Single
    Private ovli(nitem - 1, maxmarjnpair - 1, tlen - 1, ndim - 1) As Double
    Private tvli(nitem - 1, maxmarjnpair - 1, tlen - 1, ndim - 1) As Double
    Private vli(nitem - 1, maxmarjnpair - 1, tlen - 1, ndim - 1) As Single
    Private ogen(nitem - 1, maxmarjnpair - 1, 1, ndim - 1, 1) As Double
    Private tgen(nitem - 1, maxmarjnpair - 1, 1, ndim - 1, 1) As Double
    Private gen(nitem - 1, maxmarjnpair - 1, 1, ndim - 1, 1) As Single
    Private oseg(nitem - 1, nvor + maxmarjnvor - 1, 1, ndim - 1, 1) As Double
    Private tseg(nitem - 1, nvor + maxmarjnvor - 1, 1, ndim - 1, 1) As Double
    Private seg(nitem - 1, nvor + maxmarjnvor - 1, 1, ndim - 1, 1) As Single

    Private radmap As Graphics

    ''' <summary>
    ''' Field initializers have already run here, so the fonts, pens and arrays exist before
    ''' InitializeComponent builds the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Form's Dispose run even if disposing the component
        ' container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
