' Holds the English texts, label tables and colour constants for the main analysis window, and
' fills the window's controls from them when it loads. The Load handler resets the shared analysis
' flags and sets the form caption. It then works through the five analysis sections in a fixed
' order (GTM, SOM, IRT, ATS, CDA), setting captions, filling each model, target, parameter and
' fixing combo box from the arrays declared here, and choosing a default entry in each. Several
' string fields are built from strver while the fields are initialized, so their declaration order
' matters. The DragEnter handler allows a copy drop only when every dragged path is an existing
' file.
Partial Public Class TopForm
    Inherits Form

    ''' <summary>
    ''' Creates the designer controls. All text, combo contents and default selections are applied
    ''' later by the Load handler, which depends on these control instances already existing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Dim WsView As Boolean

    '追加可能な書式>>処理をまとめるためデータ構造を持たせます。不要です。
    Dim addsheet(,) As Integer

#Region "環境設定プロパティ"
    Dim Model_GTM As Integer     '0=GTM
    Dim Model_SOM As Integer
#End Region

#Region "新しいプロパティ"
    Dim posiamong As Double
    Dim posiamongmin As Double
    Dim nBluedome As Integer

    Dim FitOutput_IRT As Integer
    Dim FitOutput_CDA As Integer

    Dim ISRNoutput As Integer
    Dim icrpgraph1 As Integer
    Dim icrpgraph2 As Integer
    Dim RMPoutput As Integer
    Dim wORPoutput As Integer
    Dim wERPoutput As Integer

    Dim CorrMat_CDA As Integer
    Dim CorrMat_ATS As Integer

    Dim BiserialOutput As Integer
    Dim TetraOutput As Integer
#End Region

    '○Cridit
    Dim missindex As String = "midemex jaldavio"
    Dim english As Integer = 1

    '○推定計算用定数（基本的に省略値）。必要があればセットする変数。
    Dim itcrit As Double = 0.00001   '収束判定値(差がこの値以下であれば収束）
    Dim con As Double = 0.0000000001  '行列の正則性の条件

#Region "最大ランク数"
#End Region

    '○ファイルを示す変数
    Dim strver = "5.4"
    Dim excelfilepath As String       'エクセルファイルのパス
    Dim excelfilename As String        'エクセルファイル名（.xlsxを含む）

    Dim nsheet(,) As Integer

#Region "計算の基本条件に関する変数"
    Dim analysis_tab As Integer            '0=GTM.1=SOM
    Dim estimation_y As Integer           '0=EAP.1=TIF.2=SIF,3=MAP
    '0=non specification,1=uniform distribution,2=normal distribution

#End Region

#Region "パラメータの数(default)"
    Dim nparamdefault As Integer
#End Region

#Region "マナーの提供"
    Dim removeexisting As Integer   '既存シートを削除する場合１

#End Region

#Region "top form text"

    Private topdragdrop = "Drag and drop Excel data file (.xlsx) to the form."
    Private topitemselect = "Select items"
    Private topdata = "Data"
    Private topbrowse = "Browse..."

#End Region

#Region "ファイル管理のための定数と型名"

    ''' <summary>
    ''' Field initializers run in declaration order. strver is declared above, so this reads "...
    ''' Dalratec Ver. 5.4". Moving strver below this line would leave it Nothing here and drop the
    ''' version from the text.
    ''' </summary>
    Dim strkojiro = "Midemex, K. (2008-) Dalratec Ver. " & strver

#End Region

#Region "ファイルフォーマット"

    ''' <summary>
    ''' Shared by the estimation-setting group boxes of all five sections, so changing it renames
    ''' every one of them at once.
    ''' </summary>
    Dim topestgrp = "Estimation setting"
    Dim topirpcoloring = "IRP coloring"
    ''' <summary>
    ''' Used as the caption of the item-sort check box in every section, including IRT, ATS and CDA,
    ''' although its wording speaks of correct response rate.
    ''' </summary>
    Dim topirpsort = "Sort by correct response rate"
    ''' <summary>
    ''' Caption of the analysis button in all five sections.
    ''' </summary>
    Dim topanalysis = "Analyze"
    ''' <summary>
    ''' Caption of the output-option group box in all five sections.
    ''' </summary>
    Dim topoutgrp = "Output options"
    Dim topfit = "Fit indices"
    Dim toporp = "Observation ratio profiles"
    Dim topirpgraph = "IRP graphs"
    Dim topirfgraph = "IRF graphs"
    Dim topoutbi = "Biserial correaltion"
    Dim topoutpoly = "Polyserial correlation"
    Dim topouttetra = "Tetrachoric correlation"
    Dim topoutpolycho = "Polychoric correlation"
    Dim topcdacoloring = "Correlation coloring"
    Dim topatscoloring = "CCRR coloring"
    Dim topatsdisplay = "Display map"

    ''' <summary>
    ''' The data-sheet combo receives only this one entry during Load, and it is selected at index
    ''' 0.
    ''' </summary>
    Dim DataWSComboTop = "Data worksheet"

    ''' <summary>
    ''' Each of the three fixing-sheet captions becomes the only, preselected entry of one section's
    ''' fixing combo: IRP for GTM and SOM, parameters for IRT, coordinates for ATS.
    ''' </summary>
    Dim FixIRPComboTop = "IRP fixing sheet"
    Dim FixParamComboTop = "Parameter fixing sheet"
    Dim FixCoordComboTop = "Coordinate fixing sheet"

    Dim targetcombotop = "Target latent rank distribution"
    ''' <summary>
    ''' Index order Not specified / Uniform / Normal matches the 0/1/2 codes noted under
    ''' estimation_y. Load fills the GTM and SOM target combos from this list and selects
    ''' targetdfltGTM (0) and targetdfltSOM (1) respectively.
    ''' </summary>
    Dim targetcombolist() = {"Not specified", "Uniform distribution", "Normal distribution"}

    'latent rank statistics
    Dim Estatlabel() As String = {"N of Observed Responses", "R of Observed Responses", "N of Correct Responses", "R of Correct Responses"}
    ''' <summary>
    ''' Same length and order as Estatlabel. Only indices 2 and 3 differ: the correct-response count
    ''' and rate are replaced by Total and Mean.
    ''' </summary>
    Dim Estatlabelg() As String = {"N of Observed Responses", "R of Observed Responses", "Total", "Mean"}
    'latent rank irt .Score
    Dim Eirtlabel() As String = {"Expected A Posteriori (EAP) Score", "TIF-Based Standard Error"}
    Dim Ecdalabel() As String = {"Standardized Score"}

    'item statistics
    Dim Istatlabel() As String = {"N of Categories", "Correct Answer", "N of Observed Responses", "R of Observed Responses", "N of Correct Responses", "R of Correct Responses", "Standard Deviation", "Item-Total Pearson Correlation"}
    ''' <summary>
    ''' Parallel to Istatlabel, with eight entries each. Only indices 4 and 5 differ, Total and Mean
    ''' replacing the correct-response count and rate; all other positions match.
    ''' </summary>
    Dim Istatlabelg() As String = {"N of Categories", "Correct Answer", "N of Observed Responses", "R of Observed Responses", "Total", "Mean", "Standard Deviation", "Item-Total Pearson Correlation"}
    ''' <summary>
    ''' Six entries in pairs, a spelled-out name followed by its single letter, so index 2k and 2k+1
    ''' label the same index.
    ''' </summary>
    Dim Iindexlabel() As String = {"Alpha", "A", "Beta", "B", "Gamma", "C"}
    ''' <summary>
    ''' Five parameters in the order A to E. The four options in paramcombolistIRT correspond to
    ''' taking the first 2, 3, 4 or 5 of these labels.
    ''' </summary>
    Dim Iirtlabel() As String = {"A (Slope)", "B (Location)", "C (Lower Asymptote)", "D (Upper Asymptote)", "E (Asymmetry)"}
    ''' <summary>
    ''' Three axis labels, one for each of the ndim = 3 dimensions that Load sets.
    ''' </summary>
    Dim Iatslabel() As String = {"X (Dimension 1)", "Y (Dimension 2)", "Z (Dimension 3)"}
    Dim Icdalabel() As String = {"Entropy", "Threshold", "Item-Total Biserial Correlation"}
    Dim stritpolycor = "Item-Total Polyserial Correlation"

    ''' <summary>
    ''' Twelve labels in one fixed order: chi-square, EDF and P-value, then five comparative
    ''' indices, RMSEA, and three information criteria.
    ''' </summary>
    Dim Ifitlabel() As String = {"Chi-square", "EDF (effective degrees of freedom)", "P-value",
                                 "NFI", "RFI", "IFI", "TLI", "CFI", "RMSEA", "AIC", "CAIC", "BIC"}

    'test statistics
    Dim Tstatlabelpre() As String = {"N of Examinees", "N of Items", "Min", "Max", "Median", "Mean", "Variance", "Standard Deviation"}
    Dim Tdistlabelpre() As String = {"Test Reference Profile (TRP)", "Latent Rank Distribution (LRD)", "Rank Membership Distribution (RMD)", "Relative TRP", "Relative LRD", "Relative RMD"}
    Dim Tirtlabelpre() As String = {"Min", "Max", "Median", "Mean", "Variance", "Standard Deviation"}
    Dim Tatslabelpre() As String = {"Stress", "Correct Triangle Ratio", "Mean Error (ME)", "Root Mean Square Error (RMSE)"}
    ''' <summary>
    ''' Index 2 is the only entry that differs from Tcdalabelpreg (tetrachoric here, polychoric
    ''' there); indices 0 and 1 are identical.
    ''' </summary>
    Dim Tcdalabelpre() As String = {"Variance-Covariance Matrix", "Pearson's Correlation Matrix", "Tetrachoric Correlation Matrix"}
    Dim Tcdalabelpreg() As String = {"Variance-Covariance Matrix", "Pearson's Correlation Matrix", "Polychoric Correlation Matrix"}

    'category statistics
    Dim Cstatlabel() As String = {"N of Observed Responses", "R of Observed Responses"}
    Dim Ccdalabel() As String = {"Threshold"}

#End Region


#Region "header文字列"

    ''' <summary>
    ''' Also depends on strver being initialized first. Row 0 yields "Dalratec" and "Version 5.4",
    ''' which Load joins into the form caption. The Execution Date and Time rows start with empty
    ''' value cells.
    ''' </summary>
    Dim Slabel1(,) As Object = {{"Dalratec", "Version " & strver}, {"Developer", "MIDEMEX Telrelix (2008-)"}, {"Execution Date", ""}, {"Execution Time", ""}}

    '1)GTM or SOM option
    Dim stranalysismodel = "Analysis Model"
    Dim strnrank = "N of Latent Ranks"
    Dim strprior = "Prior Distribution"
    Dim strmonoinc = "Monotonicity Constraint"
    Dim strequating = "Equating"
    Dim strtarget = "Target Latent Rank Distribution"
    Dim strwoac = "Weakly Ordinal Alignment Condition (WOAC)"
    Dim strsoac = "Strongly Ordinal Alignment Condition (SOAC)"

    ''' <summary>
    ''' An 8 x 2 table with the label in column 0 and the value in column 1. Row 0 is a heading with
    ''' an empty value. Rows 3, 4 and 6 carry fixed method names, and rows 1, 2, 5 and 7 start
    ''' empty, ready for numbers.
    ''' </summary>
    Dim Ssgalabel(,) As Object = {{"Parameters of Simple Genetic Algorithm", ""}, {"N of Population", ""}, {"N of Generations", ""}, {"Fitness", "Stress Value"}, {"Selection", "Uniform Ranking Selection"}, {"Survival Rate", ""}, {"Crossover", "Uniform Crossover"}, {"N of Elites", ""}}
    ''' <summary>
    ''' A 5 x 2 table built the same way as Ssgalabel. Rows 1 to 3 start with empty value cells, and
    ''' the last row pairs two header words rather than a label and a value.
    ''' </summary>
    Dim Ssdmlabel(,) As Object = {{"Parameters of Steepest Descent Method", ""}, {"N of Iterations", ""}, {"Alpha", ""}, {"Beta", ""}, {"Itration", "Stress Value"}}

    'sheet names
    Dim sheetnamelist() As String = {"Test", "Item", "Item Graph", "Category", "Category Graph", "Examinee", "Summary"}
    ''' <summary>
    ''' All three sheet-name lists hold seven names and agree only at indices 0, 1, 5 and 6.
    ''' Category sits at index 3 in sheetnamelist but at index 4 in the CDA and ATS lists.
    ''' </summary>
    Dim sheetnamelistCDA() As String = {"Test", "Item", "Covariance", "Correlation", "Category", "Examinee", "Summary"}
    Dim sheetnamelistATS() As String = {"Test", "Item", "JCRR", "CCRR", "Category", "Examinee", "Summary"}

    Dim figfontfamily = "Times New Roman"
    Dim strsimplestat = "Simple Statistics"

    '2)GTM and SOM optimization header(SGA and SDM)
    Dim stritem = "Item"
    Dim strcat = "Category"
    ''' <summary>
    ''' The trailing spaces belong to the value itself, so any comparison with this string or
    ''' measure of its width includes them.
    ''' </summary>
    Dim strtrp = "TRP            "
    Dim strlrdy = "RELATIVE FREQUENCY"
    Dim strprob = "PROBABILITY"
    Dim strscore = "SCORE"
    Dim strlrank = "LATENT RANK"
    Dim strest = "Estimate"
    Dim strsonota = "Others"
    Dim strdf = "DF (degrees of freedom)"

    '3)IRT header(competitor)
    Dim strmodel = "Model"
    Dim strbench = "Benchmark Model"

    '4)process description
    Dim stritr = "Iteration"
    Dim strcomputing = "Computing..."
    Dim strestimating = "Estimating..."
    Dim strstep = "Step"
    Dim strdraw = "Drawing..."

    Dim stritbiserial = "Biserial Corr."
    Dim stritpolyserial = "Polyserial Corr."
    Dim strittetra = "Tetrachoric Corr."
    Dim stritpolycho = "Polychoric Corr."

    Dim strirp = "Item Reference Profile (IRP)"
    Dim strindex = "IRP Index"
    Dim strrmp = "Rank Membership Profile (RMP)"
    Dim stricrp = "Item Category Reference Profile (ICRP)"
    Dim strbcrp = "Boundary Category Reference Profile (BCRP)"
    Dim strbcrpindex = "BCRP Index"
    Dim strorp = "Observation Ratio Profile (ORP)"
    Dim strworp = "Weighted ORP"
    Dim stritemfit = "Item Fit Index"
    Dim strrmpitemfit = "RMP-Based Item Fit Index"
    Dim strtestfit = "Test Fit Index"
    Dim strrmptestfit = "RMP-Based Test Fit Index"
    Dim strphi = "PHI"
    Dim strloglike = "Log-likelihood/(nN)"
    Dim stralpha1 = "Alpha_1"
    Dim stralphat = "Alpha_T"
    Dim strsigma1 = "Sigma_1"
    Dim strsigmat = "Sigma_T"

    '5)sga and sdm header
    Dim strsga = "Parameters of Simple Genetic Algorithm"
    Dim strnpop = "N of Population"
    Dim strngen = "N of Generations"
    Dim strgafit = "Fitness"
    Dim strstvalue = "Stress Value"
    Dim strselect = "Selection"
    Dim strurs = "Uniform Ranking Selection"
    Dim strsrate = "Survival Rate"
    Dim strcross = "Crossover"
    Dim strunicross = "Uniform Crossover"
    Dim strnelite = "N of Elites"

    Dim strsdm = "Parameters of Steepest Descent Method"
    Dim strnit = "N of Iterations"

    'analysis tabs and models
    Dim analysistabtooltip() As String = {"Analysis by LRT (latent rank theory) with GTM (generative topographic mapping) mechanism", "Analysis by LRT (latent rank theory) with SOM (self-organizing map) mechanism", "Analysis by IRT (item resposne theory)", "Analysis by ATRISCAL (asymmetric triangulation scaling)", "Categorical Data Analysis"}
    ''' <summary>
    ''' Load fills the GTM and SOM model combos from this list, IRT from modelcombolistIRT and CDA
    ''' from modelcombolistCDA. Each combo selects index 0, so the dichotomous entry is always the
    ''' starting choice.
    ''' </summary>
    Dim modelcombolist() As String = {"Dichotomous model", "Nominal model", "Graded model"}
    Dim modelcombolistIRT() As String = {"Dichotomous model", "Bock's nominal model", "Samejima's graded model"}
    Dim modelcombolistATS() As String = {"Dichotomous model"}
    Dim modelcombolistCDA() As String = {"Dichotomous data", "Nominal data", "Graded data"}

    'for ctreate graph
    Dim strability = "Ability"
    Dim strparamest = "Item Parameter Estimate"
    Dim strparamse = "Standard Error"
    ''' <summary>
    ''' Two-element arrays: the full title is at index 0 and the short form at index 1.
    ''' </summary>
    Dim strtrf() = {"Test Response Function (TRF)", "TRF"}
    Dim strtif() = {"Test Information Function (TIF)", "TIF"}
    Dim strinfo = "INFORMATION"
    Dim strtheta = "THETA"

    Dim strcovmat = "Variance-Covariance Matrix"
    Dim strcorrmat = "Pearson's Correlation Matrix"
    Dim strtetramat = "Tetrachoric Correlation Matrix"
    Dim strpolymat = "Polychoric Correlation Matrix"

    Dim strcronbach = "Alpha Coefficient"

    Dim stratssummary = "Model Overview"

    'ATS output labels
    Dim strcoord = "Item Coordinate"
    Dim strdome = "Dome Coordinate"
    Dim strtopo = "Topographic Coordinate"
    Dim strjcrr = "Joint Correct Response Rate (JCRR): P(col, row)"
    Dim strccrr = "Conditional Correct Response Rate (CCRR): P(col|row)"
    Dim strlift = "Item Lift: P(col|row)/P(row)"


#End Region

#Region "工業用定数"
    '(分析法の種類）
    Dim paramcomboIRTtop = "Model parameters"
    ''' <summary>
    ''' Load selects index nparamdefaultindex (1), so the IRT parameter combo starts on "A, B, C".
    ''' </summary>
    Dim paramcombolistIRT() As String = {"A, B", "A, B, C", "A, B, C, D", "A, B, C, D, E"}


#End Region

#Region "firstmessageのテキスト"

    'ファイル関係
    Dim filecmt() As String = {"Incorrect file format", "Excel books (*.xlsx)|*.xlsx", "Select the Excel file to be opened.", "Specify top-left data entry.", "Select items to be analyzed."}

    Dim modelcombocmt() As String = {"Specify the correct answer row on the item selection window.", "Cancel the correct answer specification on the item selection window."}
    ''' <summary>
    ''' Stored as sentence fragments, since the entries end and begin mid-sentence. A full message
    ''' needs a value placed between each pair of consecutive entries, for example an item number
    ''' between entries 0 and 1 and the item name between entries 1 and 2. Five fragments therefore
    ''' take four values.
    ''' </summary>
    Dim modelcomboNcmt() As String = {"The number of categories of the ", "-th item ( ", " ) is larger than ", ". The maximum number of categories analyzable by the nominal model is ", "."}
    Dim modelcomboGcmt1() As String = {"The number of numerical categories of the ", "-th item ( ", " ) is smaller than 2. The minimum number of numerical categories analyzable by the graded model is 2."}
    Dim modelcomboGcmt2() As String = {"The number of numerical categories of the ", "-th item ( ", " ) is larger than ", ". The maximum number of numerical categories analyzable by the graded model is ", "."}

    ''' <summary>
    ''' Four fragments with three gaps: a category label, an item number and an item name. The same
    ''' fragment pattern is used by the other message arrays in this region.
    ''' </summary>
    Dim nirtcmt() As String = {"The number of observations of category ( ", " ) of the ", "-th item ( ", " ) is very small. The categories with a small number of observations should be merged into one category. This analysis is executed as is, but the results may not be reliable."}
    Dim nobscmt As String = "The sample size of your data is small for the LRT-GTM model. It is recommended that your data will be analyzed by the LRT-SOM model. This analysis is executed as is, but the results may not be reliable."

    Dim priorcmt1 As String = "You cannot check [Prior Distribution] when you specify [Target latent rank distribution]."
    Dim priorcmt2 As String = "Please uncheck [Prior Distribution] when you specify [Target latent rank distribution]."

    ''' <summary>
    ''' Both rank messages leave the upper bound of the [2, n] range and the item or category counts
    ''' to be filled into the gaps between entries.
    ''' </summary>
    Dim nrankcmt1() As String = {"Specify the number of latent ranks within the range of [2, ", "]. Also, ensure that the number of ranks is smaller than or equal to the number of items ", "."}
    Dim nrankcmt2() As String = {"Specify the number of latent ranks within the range of [2, ", "]. Also, ensure that the number of ranks is smaller than or equal to ", " (= the number of total categories ,", " - the number of items ", " )."}

    Dim atsccrrcmt1() As String = {"The number of categories of the ", "-th item ( ", " ) is 1. The number of categories must be larger than or equal to 2."}
    Dim atsccrrcmt2() As String = {"The number of correct responses of the ", "-th item ( ", " ) is 0. The number of correct responses must be larger than or equal to 1."}

    'fixing sheet 
    Dim fixformcmt() As String = {"Data worksheet cannot be selected.", "Fix rank reference elements", "Fix item parameters", "Fix item coordinates"}

    'analysis
    Dim woaccmt() As String = {"The WOAC was not satisfied, which means that the ordinality of the latent rank scale is not being satisfied. Analysis failed. Decreasing the number of latent ranks and performing analysis again raises the possibility of satisfying the WOAC. Or, try to impose a monotonicity constraint and perform analysis again.", "The WOAC was satisfied."}
    'soac
    Dim soaccmt() As String = {"The SOAC was not satisfied.", "The SOAC was satisfied."}
    'end of analysis
    Dim endcmt As String = "Analysis results added to the Excel workbook."

    'fixing sheet 
    'For fix_sheet.vb
    Dim fixirpcmt() As String = {"In rank ( ", " ) of the ", "-th item (", " ), the rank reference element must be fixed within the range of [0.0, 1.0]."}
    Dim fixicrpcmt() As String = {"In rank ( ", " ) of the ", "-th category (", " ) of the ", "-th item ( ", " ), the rank reference element must be fixed within the range of [0.0, 1.0]."}
    Dim fixicrpsumcmt() As String = {"In rank ( ", " ) of the ", "-th item (", " ), the sum of the rank reference elements must be 1.00."}
    Dim fixicrpallcmt() As String = {"In rank ( ", " ) of the ", "-th item (", " ), the rank reference elements for all categories must be fixed."}
    Dim fixparamcmt() As String = {"All parameters of the ", "-th item (", " ) must be fixed."}

    Dim fixbcmt() As String = {"The location paramters (Bs) of the ", "-th item (", " ) must be arranged in ascending/descending order when the slope parameter (A) is positive/negative."}
    Dim fixccmt() As String = {"The lower asymptote parameter (C) of the ", "-th item (", " ) must be fixed within the range of [0.0, 1.0]."}
    Dim fixdcmt() As String = {"The upper asymptote parameter (D) of the ", "-th item (", " ) must be fixed within the range of (C, 1.0], where C is the lower asymptote parameter."}
    Dim fixecmt() As String = {"The asymmetry parameter (E) of the ", "-th item (", " ) must be larger than 0.0."}

    Dim fixcoordcmt1() As String = {"All coordinates of the ", "-th item (", " ) must be fixed."}
    Dim fixcoordcmt2() As String = {"The distance from the origin (the square root of the sum of the square of the item coordinates) of the ", "-th item (", " ) must be smaller than or equal to 1.0."}
    Dim fixcoordcmt3 As String = "Fix more than or equal to 2 items."


#End Region


#Region "色定義"
    'rgb for black and white
    Dim truewhite As Integer = RGB(255, 255, 255)
    ''' <summary>
    ''' RGB packs the colour as red + 256*green + 65536*blue. So trueblack is 0, truered is 255, and
    ''' trueblue is 255*65536 = 16711680.
    ''' </summary>
    Dim trueblack As Integer = RGB(0, 0, 0)
    Dim truered As Integer = RGB(255, 0, 0)
    Dim trueblue As Integer = RGB(0, 0, 255)

    'rgb for icrp etc.
    Dim darkred As Integer = RGB(255, 100, 100)
    Dim lightred As Integer = RGB(255, 150, 150)
    Dim darkorange As Integer = RGB(255, 170, 80)
    Dim lightorange As Integer = RGB(255, 210, 140)
    Dim darkblue As Integer = RGB(140, 190, 255)
    Dim lightblue As Integer = RGB(180, 220, 255)
    Dim darkgreen As Integer = RGB(150, 220, 150)
    Dim lightgreen As Integer = RGB(180, 240, 180)
    Dim darkpurple As Integer = RGB(220, 170, 255)
    Dim lightpurple As Integer = RGB(230, 200, 255)
    Dim darkpink As Integer = RGB(255, 130, 190)
    Dim lightpink As Integer = RGB(255, 200, 240)

    ''' <summary>
    ''' Three shades per hue, where the suffix grows as the colour deepens. For the red shades, red
    ''' stays 255 while green and blue fall from 210 (level 1) to 170 (level 2) to 130 (level 3).
    ''' The Y shades fall the same way, from (245, 200) to (195, 120).
    ''' </summary>
    Dim Rcoloring3 As Integer = RGB(255, 130, 130)
    Dim Rcoloring2 As Integer = RGB(255, 170, 170)
    Dim Rcoloring1 As Integer = RGB(255, 210, 210)
    Dim Ycoloring3 As Integer = RGB(255, 195, 120)
    Dim Ycoloring2 As Integer = RGB(255, 220, 160)
    Dim Ycoloring1 As Integer = RGB(255, 245, 200)
    Dim correctcream As Integer = RGB(240, 230, 140)

    'rgb for graph figure
    Dim figcorrect As Integer = RGB(220, 20, 60)

#End Region

    ''' <summary>
    ''' Runs once when the form is first shown. It resets the shared flags, builds the caption by
    ''' joining row 0 of Slabel1 with a space, and then fills each section's controls. Combo boxes
    ''' are only appended to here, so running this a second time would duplicate every entry.
    ''' </summary>
    Private Sub TopForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        'フラグを初期化
        SOAC = 0
        model = 0         '0=dichotomous,1=nominal, 2=graded
        polytomous = 0               '0=eleminate category if nobs=0
        graded = 0
        ' priordist starts at 1 while targetdist starts at 0. This is the combination the priorcmt
        ' messages allow: a prior with no target distribution.
        priordist = 1
        equating = 0                  'for equating
        scoring = 0
        targetdist = 0
        ndim = 3
        ' These two defaults become the SelectedIndex of the GTM and SOM target combos below,
        ' giving Not specified for GTM and Uniform distribution for SOM.
        targetdfltGTM = 0
        targetdfltSOM = 1
        vcol = 0
        vrow = 0
        skycol = 0
        skyrow = 0
        bluecol = 0
        bluerow = 0

        FitOutput = 0
        ORPOutput = 0
        coloring = 0
        IRPgraph = 0
        ItemSort = 0

        '初期化（念の為）
        FitOutput = 0
        ORPOutput = 0
        coloring = 0
        IRPgraph = 0
        ItemSort = 0

        ' ubnrank and ubncat are both 20. denrank (10) is the rank count placed in the GTM and SOM
        ' rank boxes.
        ubnrank = 20
        denrank = 10
        ubncat = 20

        satunrank = 25

        ' Used as the SelectedIndex of the IRT parameter combo further down, so it must stay below
        ' the four entries of paramcombolistIRT.
        nparamdefaultindex = 1

        ' フォームのテキストを設定する
        Me.Text = Slabel1(0, 0) & " " & Slabel1(0, 1)
        DataGroupBox.Text = topdata
        FilePathText.Text = topdragdrop
        FileRefButton.Text = topbrowse
        ' Gets only the placeholder entry, which is selected so the combo does not start empty.
        With DataSheetNameCombo
            .Items.Add(DataWSComboTop)
            .SelectedIndex = 0
        End With
        ItemSelectionButton.Text = topitemselect

        'tabset init
        With AnalysisTabControl
            Dim i As Integer
            ' The loop count comes from the five tooltips and indexes TabPages 0 to 4. The tab
            ' control therefore needs at least five pages, and they must be in the GTM, SOM, IRT,
            ' ATS, CDA order for each tooltip to land on its own page.
            For i = 1 To analysistabtooltip.Length
                .TabPages(i - 1).ToolTipText = analysistabtooltip(i - 1)
            Next i
        End With

        ' Shows the credit line that was built from strver during field initialization.
        TelrelixLabel.Text = strkojiro
        '-----------------------------------------------------------------------------------------------
        'from here GTM ------------------------------------------------------------------------------------------
        'GTM
        '推定値計算option
        EstSettingGroupBox_GTM.Text = topestgrp

        'model choice
        With ModelCombo_GTM
            Dim i As Integer
            For i = 1 To modelcombolist.Length
                .Items.Add(modelcombolist(i - 1))
            Next i
            .SelectedIndex = 0
        End With
        'rank number
        NRankLabel_GTM.Text = strnrank
        ' The Integer 10 is converted implicitly to the text "10". The SOM rank box below receives
        ' the same value.
        NRankTextBox_GTM.Text = denrank
        'prior
        PriorCheckBox_GTM.Text = strprior
        'monotocity
        MonoIncCheckBox_GTM.Text = strmonoinc
        'targetdist
        With TargetCombo_GTM
            Dim i As Integer
            For i = 1 To targetcombolist.Length
                .Items.Add(targetcombolist(i - 1))
            Next i
            ' With targetdfltGTM = 0, this selects "Not specified".
            .SelectedIndex = targetdfltGTM
        End With
        'fix data
        With FixCombo_GTM
            ' The only entry, selected at once, so the fixing combo starts with its caption text
            ' showing.
            .Items.Add(FixIRPComboTop)
            .SelectedIndex = 0
        End With

        '結果出力oprion
        OutputOptionGroupBox_GTM.Text = topoutgrp
        'fit
        FitCheckBox_GTM.Text = topfit
        'ORP
        ORPCheckBox_GTM.Text = toporp
        'Irpgraph(IRPグラフ）
        GraphCheckBox_GTM.Text = topirpgraph
        'IORPcoloring(色付け）
        ColoringCheckBox_GTM.Text = topirpcoloring
        'ItemSort(項目の並べ換え)
        ItemSortCheckBox_GTM.Text = topirpsort
        AnalysisButton_GTM.Text = topanalysis

        'End of GTM------------------------------------------------------------------------------------
        '/////////////////////////////////////////////////////////////////////////////////////////////
        'From here SOM ------------------------------------------------------------------------------------------
        'SOM
        '推定値計算option
        EstSettingGroupBox_SOM.Text = topestgrp

        'model choice
        With ModelCombo_SOM
            Dim i As Integer
            For i = 1 To modelcombolist.Length
                .Items.Add(modelcombolist(i - 1))
            Next i
            .SelectedIndex = 0
        End With
        'rank number
        NRankLabel_SOM.Text = strnrank
        NRankTextBox_SOM.Text = denrank
        'prior
        PriorCheckBox_SOM.Text = strprior
        'monotocity
        MonoIncCheckBox_SOM.Text = strmonoinc
        'targetdist
        With TargetCombo_SOM
            Dim i As Integer
            For i = 1 To targetcombolist.Length
                .Items.Add(targetcombolist(i - 1))
            Next i
            ' With targetdfltSOM = 1, this selects "Uniform distribution", unlike the GTM default.
            .SelectedIndex = targetdfltSOM
        End With
        'fix data
        With FixCombo_SOM
            .Items.Add(FixIRPComboTop)
            .SelectedIndex = 0
        End With

        '結果出力oprion
        OutputOptionGroupBox_SOM.Text = topoutgrp
        'fit
        FitCheckBox_SOM.Text = topfit
        'ORP
        ORPCheckBox_SOM.Text = toporp
        'Irpgraph(IRPグラフ）
        GraphCheckBox_SOM.Text = topirpgraph
        'IORPcoloring(色付け）
        ColoringCheckBox_SOM.Text = topirpcoloring
        'ItemSort(項目の並べ換え)
        ItemSortCheckBox_SOM.Text = topirpsort
        AnalysisButton_SOM.Text = topanalysis

        'END OF SOM -----------------------------------------------------------
        '/////////////////////////////////////////////////////////////////////////////////////////////
        'from here IRT --------------------------------------------------------------------
        '推定値計算option
        EstSettingGroupBox_IRT.Text = topestgrp

        'model choice
        With ModelCombo_IRT
            Dim i As Integer
            For i = 1 To modelcombolistIRT.Length
                .Items.Add(modelcombolistIRT(i - 1))
            Next i
            .SelectedIndex = 0
        End With

        'number of parameter
        With ParamCombo_IRT
            Dim i As Integer
            For i = 1 To paramcombolistIRT.Length
                .Items.Add(paramcombolistIRT(i - 1))
            Next i
            ' nparamdefaultindex = 1 selects "A, B, C".
            .SelectedIndex = nparamdefaultindex
        End With

        'fix data
        With FixCombo_IRT
            .Items.Add(FixParamComboTop)
            .SelectedIndex = 0
        End With

        '結果出力oprion
        OutputOptionGroupBox_IRT.Text = topoutgrp
        'fit
        FitCheckBox_IRT.Text = topfit
        'Irfgraph(IRFグラフ）
        GraphCheckBox_IRT.Text = topirfgraph
        'ItemSort(項目の並べ換え)
        ItemSortCheckBox_IRT.Text = topirpsort
        AnalysisButton_IRT.Text = topanalysis

        'END OF IRT --------------------------------------------------------------------------------------------
        '/////////////////////////////////////////////////////////////////////////////////////////////
        'from here ATS --------------------------------------------------------------------
        '推定値計算option
        EstSettingGroupBox_ATS.Text = topestgrp

        'model choice
        With ModelCombo_ATS
            Dim i As Integer
            For i = 1 To modelcombolistATS.Length
                .Items.Add(modelcombolistIRT(i - 1))
            Next i
            .SelectedIndex = 0
        End With

        'fix data
        With FixCombo_ATS
            ' ATS's fixing combo is the only one that offers the coordinate-fixing sheet.
            .Items.Add(FixCoordComboTop)
            .SelectedIndex = 0
        End With


        '結果出力oprion
        OutputOptionGroupBox_ATS.Text = topoutgrp
        'ATScoloring(色付け）
        ColoringCheckBox_ATS.Text = topatscoloring
        'ItemSort(項目の並べ換え)
        ItemSortCheckBox_ATS.Text = topirpsort
        'Display(マップのディスプレイ）
        DisplayButton_ATS.Text = topatsdisplay
        AnalysisButton_ATS.Text = topanalysis
        'END OF ATS --------------------------------------------------------------------------------------------
        '/////////////////////////////////////////////////////////////////////////////////////////////
        'from here CDA --------------------------------------------------------------------
        '推定値計算option
        EstSettingGroupBox_CDA.Text = topestgrp

        ' The CDA section has no fixing combo; Load fills only its data-type combo and its output
        ' captions.
        With ModelCombo_CDA
            Dim i As Integer
            For i = 1 To modelcombolistCDA.Length
                .Items.Add(modelcombolistCDA(i - 1))
            Next i
            .SelectedIndex = 0
        End With

        '出力オプション
        OutputOptionGroupBox_CDA.Text = topoutgrp
        ' Only the biserial and tetrachoric captions are applied here. The polyserial and
        ' polychoric texts above are not used by Load.
        BiserialCheckBox_CDA.Text = topoutbi
        TetraCheckBox_CDA.Text = topouttetra
        ColoringCheckBox_CDA.Text = topcdacoloring
        ItemSortCheckBox_CDA.Text = topirpsort
        AnalysisButton_CDA.Text = topanalysis
        'end of cda
    End Sub

    ''' <summary>
    ''' Decides whether a dragged object may be dropped on the form. Only file-drop data whose every
    ''' path names an existing file gets the Copy effect. Text, folders, or a mix of files and
    ''' folders get no Copy effect.
    ''' </summary>
    Private Sub TopForm_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        'ドラッグされているのがファイル形式ならドロップを許可
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

            'ドラッグされているのがファイルかをチェックする
            'ドラッグされているデータ（ファイル）を取得
            Dim Files() As String = e.Data.GetData(DataFormats.FileDrop)
            ' Declared outside the loop so its final value can be tested after the loop ends. With
            ' an empty array, For 0 To -1 runs no pass and leaves i at 0, which equals Length and
            ' so still allows the drop.
            Dim i As Integer = 0

            ' File.Exists returns False for a directory or a missing path, so one such entry stops
            ' the scan early.
            For i = 0 To Files.Length - 1
                'すべてのファイルで繰り返し
                If Not System.IO.File.Exists(Files(i)) Then
                    '1つでもファイル以外ならループを抜ける
                    Exit For
                End If
            Next i
            ' The test tells a completed loop from an early exit. For example, with three paths
            ' where the second is a folder, Exit For leaves i = 1, and 1 < 3 refuses the drop.
            ' With three real files the loop ends with i = 3, and the Copy effect is set.
            If i >= Files.Length Then
                'すべてファイルのとき（ファイル以外で終了していない）
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub
End Class
