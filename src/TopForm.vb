<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class TopForm

    Inherits System.Windows.Forms.Form


#Region " 変数定義 "
    '基本変数

    ''' <summary>
    ''' Integer fields start at 0, so until a setting is read this means without action computing.
    ''' </summary>
    Dim SOAC As Integer '0:without action computing, 1:action computing

    ''' <summary>
    ''' The default of 0 selects the dichotomous case here and in polytomous below.
    ''' </summary>
    Dim model As Integer                    '0:dichotomous, 1:graded

    Dim polytomous As Integer               '0:dichotomous ,1:polytomous
    ''' <summary>
    ''' The default 0 means nominal, not graded, until the field is set.
    ''' </summary>
    Dim graded As Integer                   '0:nominal, 1:graded
    Dim priordist As Integer                '1:normal, 2:lognormal
    ''' <summary>
    ''' At 0 no common item is used, so equating is off by default.
    ''' </summary>
    Dim equating As Integer                 '0:without common item, 1:with common item, 2:with common group
    Dim scoring As Integer
    ''' <summary>
    ''' The default 0 is the normal target distribution.
    ''' </summary>
    Dim targetdist As Integer              '0:normal distribution, 1:uniform distribution

    Dim ndim As Integer                     'If first latent layer is 1, latent rank is 2

    ''' <summary>
    ''' Starts at 0, the init code, because Integer fields default to 0. The same holds for the SOM
    ''' field below.
    ''' </summary>
    Dim targetdfltGTM As Integer                    '0:init
    Dim targetdfltSOM As Integer                    '0:init

    '表計算シートの色彩

    'figure correction color
    Dim vcol As Integer
    Dim vrow As Integer

    Dim skycol As Integer
    Dim skyrow As Integer
    Dim bluecol As Integer
    Dim bluerow As Integer

    'Output'

    Dim FitOutput As Integer                    '0:without item fit and test fit index, 1:with item fit and test fit index

    ''' <summary>
    ''' Like FitOutput, this holds 0 until an output option is read.
    ''' </summary>
    Dim ORPOutput As Integer                             'ORP_GTMOutput

    Dim coloring As Integer

    ''' <summary>
    ''' A value of 0 shows only item characteristic curves.
    ''' </summary>
    Dim IRPgraph As Integer                     '0: show only item characteristic curves      1: show only information curves     2: show both curves
    ''' <summary>
    ''' A value of 0 keeps the true item order. Only 1 sorts by item location.
    ''' </summary>
    Dim ItemSort As Integer                     '0: true order of items (item weight order is descending)    1: sorted order of items(item location order is descending)

    'Data matrix

    Dim testlength As Integer                           'test length
    Dim nitem As Integer                            'total item number
    Dim nrank As Integer                                'latent rank number
    Dim maxncat As Integer                      'max number of category
    Dim maxscore As Integer                     'max number of score
    Dim uij As Integer

    'Analysis

    Dim gg As Integer                               'associated with equating
    ''' <summary>
    ''' These counters are form fields, not locals. A method that loops on jj and calls another
    ''' method that also sets jj gets the callee's final value back, not its own.
    ''' </summary>
    Dim jj As Integer                               'item
    Dim kk As Integer                               'category
    Dim ii As Integer                               'response pattern
    Dim iii As Integer                              'number of obs
    Dim nparam As Integer
    ''' <summary>
    ''' These accumulators keep their value between calls because they live on the form. Each
    ''' computation must reset the one it uses to 0 before summing, or it adds onto an earlier
    ''' result.
    ''' </summary>
    Dim sum1 As Double                                  'general variable1
    Dim sum2 As Double                                  'general variable2
    Dim sum3 As Double                                  'general variable3
    Dim sum4 As Double                                  'general variable4
    Dim sum5 As Double                                  'general variable5
    Dim sum6 As Double                                  'general variable6
    Dim sum7 As Double                                  'general variable7
    Dim sum8 As Double                                  'general variable8
    ''' <summary>
    ''' This bound limits how many rank counts the log-likelihood scan tries. It must be set before
    ''' that scan runs, since at 0 the scan has no upper value.
    ''' </summary>
    Dim ubnrank As Integer                      'upper bound number of nrank to scan loglike in prior dist estimation
    Dim denrank As Integer                      'dichotomous equivalent nrank 
    Dim ubncat As Integer                       'upper bound number of ncat to scan loglike in ORDLOG model estimation
    Dim satunrank As Integer                      'saturated number of nrank to scan loglike in prior dist estimation
    ''' <summary>
    ''' In GTM there is no default, so only the free value applies there. Elsewhere 1 selects the
    ''' default and 2 selects free.
    ''' </summary>
    Dim nparamdefaultindex As Integer           'In GTM, there is no default ,1: default, 2: free

    'misc.

#End Region


#Region " コンポーネント デザイナで生成されたコード "

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields move their Handles-clause handlers when reassigned. Assigning a new
    ''' control detaches the handlers from the old one and attaches them to the new one.
    ''' </summary>
    Friend WithEvents CALTEVEXLinkLabel As System.Windows.Forms.LinkLabel

#End Region

End Class
