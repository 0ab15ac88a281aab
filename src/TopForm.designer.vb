Partial Class TopForm
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナで必要です。
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DataGroupBox = New System.Windows.Forms.GroupBox()
        Me.FilePathText = New System.Windows.Forms.TextBox()
        Me.FileRefButton = New System.Windows.Forms.Button()
        Me.DataSheetNameCombo = New System.Windows.Forms.ComboBox()
        Me.ItemSelectionButton = New System.Windows.Forms.Button()
        Me.AnalysisTabControl = New System.Windows.Forms.TabControl()
        Me.GTMTabPage = New System.Windows.Forms.TabPage()
        Me.SOMTabPage = New System.Windows.Forms.TabPage()
        Me.IRTTabPage = New System.Windows.Forms.TabPage()
        Me.ATSTabPage = New System.Windows.Forms.TabPage()
        Me.CDATabPage = New System.Windows.Forms.TabPage()
        Me.EstSettingGroupBox_GTM = New System.Windows.Forms.GroupBox()
        Me.ModelCombo_GTM = New System.Windows.Forms.ComboBox()
        Me.NRankLabel_GTM = New System.Windows.Forms.Label()
        Me.NRankTextBox_GTM = New System.Windows.Forms.TextBox()
        Me.PriorCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.MonoIncCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.TargetCombo_GTM = New System.Windows.Forms.ComboBox()
        Me.FixCombo_GTM = New System.Windows.Forms.ComboBox()
        Me.OutputOptionGroupBox_GTM = New System.Windows.Forms.GroupBox()
        Me.FitCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.ORPCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.GraphCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.ColoringCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.ItemSortCheckBox_GTM = New System.Windows.Forms.CheckBox()
        Me.AnalysisButton_GTM = New System.Windows.Forms.Button()
        Me.EstSettingGroupBox_SOM = New System.Windows.Forms.GroupBox()
        Me.ModelCombo_SOM = New System.Windows.Forms.ComboBox()
        Me.NRankLabel_SOM = New System.Windows.Forms.Label()
        Me.NRankTextBox_SOM = New System.Windows.Forms.TextBox()
        Me.PriorCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.MonoIncCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.TargetCombo_SOM = New System.Windows.Forms.ComboBox()
        Me.FixCombo_SOM = New System.Windows.Forms.ComboBox()
        Me.OutputOptionGroupBox_SOM = New System.Windows.Forms.GroupBox()
        Me.FitCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.ORPCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.GraphCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.ColoringCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.ItemSortCheckBox_SOM = New System.Windows.Forms.CheckBox()
        Me.AnalysisButton_SOM = New System.Windows.Forms.Button()
        Me.EstSettingGroupBox_IRT = New System.Windows.Forms.GroupBox()
        Me.ModelCombo_IRT = New System.Windows.Forms.ComboBox()
        Me.ParamCombo_IRT = New System.Windows.Forms.ComboBox()
        Me.FixCombo_IRT = New System.Windows.Forms.ComboBox()
        Me.OutputOptionGroupBox_IRT = New System.Windows.Forms.GroupBox()
        Me.FitCheckBox_IRT = New System.Windows.Forms.CheckBox()
        Me.GraphCheckBox_IRT = New System.Windows.Forms.CheckBox()
        Me.ItemSortCheckBox_IRT = New System.Windows.Forms.CheckBox()
        Me.AnalysisButton_IRT = New System.Windows.Forms.Button()
        Me.EstSettingGroupBox_ATS = New System.Windows.Forms.GroupBox()
        Me.ModelCombo_ATS = New System.Windows.Forms.ComboBox()
        Me.FixCombo_ATS = New System.Windows.Forms.ComboBox()
        Me.OutputOptionGroupBox_ATS = New System.Windows.Forms.GroupBox()
        Me.ColoringCheckBox_ATS = New System.Windows.Forms.CheckBox()
        Me.ItemSortCheckBox_ATS = New System.Windows.Forms.CheckBox()
        Me.DisplayButton_ATS = New System.Windows.Forms.Button()
        Me.AnalysisButton_ATS = New System.Windows.Forms.Button()
        Me.EstSettingGroupBox_CDA = New System.Windows.Forms.GroupBox()
        Me.ModelCombo_CDA = New System.Windows.Forms.ComboBox()
        Me.OutputOptionGroupBox_CDA = New System.Windows.Forms.GroupBox()
        Me.BiserialCheckBox_CDA = New System.Windows.Forms.CheckBox()
        Me.TetraCheckBox_CDA = New System.Windows.Forms.CheckBox()
        Me.ColoringCheckBox_CDA = New System.Windows.Forms.CheckBox()
        Me.ItemSortCheckBox_CDA = New System.Windows.Forms.CheckBox()
        Me.AnalysisButton_CDA = New System.Windows.Forms.Button()
        Me.EstPhaseLabel = New System.Windows.Forms.Label()
        Me.IterationLabel = New System.Windows.Forms.Label()
        Me.NTTLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.TelrelixLabel = New System.Windows.Forms.Label()
        Me.DataGroupBox.SuspendLayout()
        Me.AnalysisTabControl.SuspendLayout()
        Me.GTMTabPage.SuspendLayout()
        Me.SOMTabPage.SuspendLayout()
        Me.IRTTabPage.SuspendLayout()
        Me.ATSTabPage.SuspendLayout()
        Me.CDATabPage.SuspendLayout()
        Me.EstSettingGroupBox_GTM.SuspendLayout()
        Me.OutputOptionGroupBox_GTM.SuspendLayout()
        Me.EstSettingGroupBox_SOM.SuspendLayout()
        Me.OutputOptionGroupBox_SOM.SuspendLayout()
        Me.EstSettingGroupBox_IRT.SuspendLayout()
        Me.OutputOptionGroupBox_IRT.SuspendLayout()
        Me.EstSettingGroupBox_ATS.SuspendLayout()
        Me.OutputOptionGroupBox_ATS.SuspendLayout()
        Me.EstSettingGroupBox_CDA.SuspendLayout()
        Me.OutputOptionGroupBox_CDA.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGroupBox
        '
        Me.DataGroupBox.Controls.Add(Me.ItemSelectionButton)
        Me.DataGroupBox.Controls.Add(Me.DataSheetNameCombo)
        Me.DataGroupBox.Controls.Add(Me.FileRefButton)
        Me.DataGroupBox.Controls.Add(Me.FilePathText)
        Me.DataGroupBox.Location = New System.Drawing.Point(12, 8)
        Me.DataGroupBox.Name = "DataGroupBox"
        Me.DataGroupBox.Size = New System.Drawing.Size(536, 84)
        '
        'FilePathText
        '
        Me.FilePathText.ReadOnly = True
        Me.FilePathText.Location = New System.Drawing.Point(10, 20)
        Me.FilePathText.Name = "FilePathText"
        Me.FilePathText.Size = New System.Drawing.Size(418, 19)
        '
        'FileRefButton
        '
        Me.FileRefButton.Location = New System.Drawing.Point(436, 18)
        Me.FileRefButton.Name = "FileRefButton"
        Me.FileRefButton.Size = New System.Drawing.Size(90, 23)
        Me.FileRefButton.UseVisualStyleBackColor = True
        '
        'DataSheetNameCombo
        '
        Me.DataSheetNameCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DataSheetNameCombo.FormattingEnabled = True
        Me.DataSheetNameCombo.Enabled = False
        Me.DataSheetNameCombo.Location = New System.Drawing.Point(10, 52)
        Me.DataSheetNameCombo.Name = "DataSheetNameCombo"
        Me.DataSheetNameCombo.Size = New System.Drawing.Size(250, 20)
        '
        'ItemSelectionButton
        '
        Me.ItemSelectionButton.Enabled = False
        Me.ItemSelectionButton.Location = New System.Drawing.Point(270, 50)
        Me.ItemSelectionButton.Name = "ItemSelectionButton"
        Me.ItemSelectionButton.Size = New System.Drawing.Size(158, 23)
        Me.ItemSelectionButton.UseVisualStyleBackColor = True
        '
        'AnalysisTabControl
        '
        Me.AnalysisTabControl.Controls.Add(Me.GTMTabPage)
        Me.AnalysisTabControl.Controls.Add(Me.SOMTabPage)
        Me.AnalysisTabControl.Controls.Add(Me.IRTTabPage)
        Me.AnalysisTabControl.Controls.Add(Me.ATSTabPage)
        Me.AnalysisTabControl.Controls.Add(Me.CDATabPage)
        Me.AnalysisTabControl.Enabled = False
        Me.AnalysisTabControl.ShowToolTips = True
        Me.AnalysisTabControl.Location = New System.Drawing.Point(12, 100)
        Me.AnalysisTabControl.Name = "AnalysisTabControl"
        Me.AnalysisTabControl.Size = New System.Drawing.Size(536, 262)
        '
        'GTMTabPage
        '
        Me.GTMTabPage.Controls.Add(Me.AnalysisButton_GTM)
        Me.GTMTabPage.Controls.Add(Me.OutputOptionGroupBox_GTM)
        Me.GTMTabPage.Controls.Add(Me.EstSettingGroupBox_GTM)
        Me.GTMTabPage.Text = "GTM"
        Me.GTMTabPage.Location = New System.Drawing.Point(4, 22)
        Me.GTMTabPage.Name = "GTMTabPage"
        Me.GTMTabPage.Size = New System.Drawing.Size(528, 236)
        Me.GTMTabPage.UseVisualStyleBackColor = True
        '
        'SOMTabPage
        '
        Me.SOMTabPage.Controls.Add(Me.AnalysisButton_SOM)
        Me.SOMTabPage.Controls.Add(Me.OutputOptionGroupBox_SOM)
        Me.SOMTabPage.Controls.Add(Me.EstSettingGroupBox_SOM)
        Me.SOMTabPage.Text = "SOM"
        Me.SOMTabPage.Location = New System.Drawing.Point(4, 22)
        Me.SOMTabPage.Name = "SOMTabPage"
        Me.SOMTabPage.Size = New System.Drawing.Size(528, 236)
        Me.SOMTabPage.UseVisualStyleBackColor = True
        '
        'IRTTabPage
        '
        Me.IRTTabPage.Controls.Add(Me.AnalysisButton_IRT)
        Me.IRTTabPage.Controls.Add(Me.OutputOptionGroupBox_IRT)
        Me.IRTTabPage.Controls.Add(Me.EstSettingGroupBox_IRT)
        Me.IRTTabPage.Text = "IRT"
        Me.IRTTabPage.Location = New System.Drawing.Point(4, 22)
        Me.IRTTabPage.Name = "IRTTabPage"
        Me.IRTTabPage.Size = New System.Drawing.Size(528, 236)
        Me.IRTTabPage.UseVisualStyleBackColor = True
        '
        'ATSTabPage
        '
        Me.ATSTabPage.Controls.Add(Me.AnalysisButton_ATS)
        Me.ATSTabPage.Controls.Add(Me.OutputOptionGroupBox_ATS)
        Me.ATSTabPage.Controls.Add(Me.EstSettingGroupBox_ATS)
        Me.ATSTabPage.Text = "ATS"
        Me.ATSTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ATSTabPage.Name = "ATSTabPage"
        Me.ATSTabPage.Size = New System.Drawing.Size(528, 236)
        Me.ATSTabPage.UseVisualStyleBackColor = True
        '
        'CDATabPage
        '
        Me.CDATabPage.Controls.Add(Me.AnalysisButton_CDA)
        Me.CDATabPage.Controls.Add(Me.OutputOptionGroupBox_CDA)
        Me.CDATabPage.Controls.Add(Me.EstSettingGroupBox_CDA)
        Me.CDATabPage.Text = "CDA"
        Me.CDATabPage.Location = New System.Drawing.Point(4, 22)
        Me.CDATabPage.Name = "CDATabPage"
        Me.CDATabPage.Size = New System.Drawing.Size(528, 236)
        Me.CDATabPage.UseVisualStyleBackColor = True
        '
        'EstSettingGroupBox_GTM
        '
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.FixCombo_GTM)
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.TargetCombo_GTM)
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.MonoIncCheckBox_GTM)
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.PriorCheckBox_GTM)
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.NRankTextBox_GTM)
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.NRankLabel_GTM)
        Me.EstSettingGroupBox_GTM.Controls.Add(Me.ModelCombo_GTM)
        Me.EstSettingGroupBox_GTM.Location = New System.Drawing.Point(6, 6)
        Me.EstSettingGroupBox_GTM.Name = "EstSettingGroupBox_GTM"
        Me.EstSettingGroupBox_GTM.Size = New System.Drawing.Size(258, 222)
        '
        'ModelCombo_GTM
        '
        Me.ModelCombo_GTM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModelCombo_GTM.FormattingEnabled = True
        Me.ModelCombo_GTM.Location = New System.Drawing.Point(10, 22)
        Me.ModelCombo_GTM.Name = "ModelCombo_GTM"
        Me.ModelCombo_GTM.Size = New System.Drawing.Size(238, 20)
        '
        'NRankLabel_GTM
        '
        Me.NRankLabel_GTM.Location = New System.Drawing.Point(10, 55)
        Me.NRankLabel_GTM.Name = "NRankLabel_GTM"
        Me.NRankLabel_GTM.Size = New System.Drawing.Size(136, 14)
        Me.NRankLabel_GTM.AutoSize = False
        '
        'NRankTextBox_GTM
        '
        Me.NRankTextBox_GTM.Location = New System.Drawing.Point(150, 52)
        Me.NRankTextBox_GTM.Name = "NRankTextBox_GTM"
        Me.NRankTextBox_GTM.Size = New System.Drawing.Size(60, 19)
        '
        'PriorCheckBox_GTM
        '
        Me.PriorCheckBox_GTM.Location = New System.Drawing.Point(10, 80)
        Me.PriorCheckBox_GTM.Name = "PriorCheckBox_GTM"
        Me.PriorCheckBox_GTM.Size = New System.Drawing.Size(238, 18)
        Me.PriorCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'MonoIncCheckBox_GTM
        '
        Me.MonoIncCheckBox_GTM.Location = New System.Drawing.Point(10, 106)
        Me.MonoIncCheckBox_GTM.Name = "MonoIncCheckBox_GTM"
        Me.MonoIncCheckBox_GTM.Size = New System.Drawing.Size(238, 18)
        Me.MonoIncCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'TargetCombo_GTM
        '
        Me.TargetCombo_GTM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetCombo_GTM.FormattingEnabled = True
        Me.TargetCombo_GTM.Location = New System.Drawing.Point(10, 132)
        Me.TargetCombo_GTM.Name = "TargetCombo_GTM"
        Me.TargetCombo_GTM.Size = New System.Drawing.Size(238, 20)
        '
        'FixCombo_GTM
        '
        Me.FixCombo_GTM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FixCombo_GTM.FormattingEnabled = True
        Me.FixCombo_GTM.Location = New System.Drawing.Point(10, 162)
        Me.FixCombo_GTM.Name = "FixCombo_GTM"
        Me.FixCombo_GTM.Size = New System.Drawing.Size(238, 20)
        '
        'OutputOptionGroupBox_GTM
        '
        Me.OutputOptionGroupBox_GTM.Controls.Add(Me.ItemSortCheckBox_GTM)
        Me.OutputOptionGroupBox_GTM.Controls.Add(Me.ColoringCheckBox_GTM)
        Me.OutputOptionGroupBox_GTM.Controls.Add(Me.GraphCheckBox_GTM)
        Me.OutputOptionGroupBox_GTM.Controls.Add(Me.ORPCheckBox_GTM)
        Me.OutputOptionGroupBox_GTM.Controls.Add(Me.FitCheckBox_GTM)
        Me.OutputOptionGroupBox_GTM.Location = New System.Drawing.Point(270, 6)
        Me.OutputOptionGroupBox_GTM.Name = "OutputOptionGroupBox_GTM"
        Me.OutputOptionGroupBox_GTM.Size = New System.Drawing.Size(252, 184)
        '
        'FitCheckBox_GTM
        '
        Me.FitCheckBox_GTM.Location = New System.Drawing.Point(10, 22)
        Me.FitCheckBox_GTM.Name = "FitCheckBox_GTM"
        Me.FitCheckBox_GTM.Size = New System.Drawing.Size(232, 18)
        Me.FitCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'ORPCheckBox_GTM
        '
        Me.ORPCheckBox_GTM.Location = New System.Drawing.Point(10, 48)
        Me.ORPCheckBox_GTM.Name = "ORPCheckBox_GTM"
        Me.ORPCheckBox_GTM.Size = New System.Drawing.Size(232, 18)
        Me.ORPCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'GraphCheckBox_GTM
        '
        Me.GraphCheckBox_GTM.Location = New System.Drawing.Point(10, 74)
        Me.GraphCheckBox_GTM.Name = "GraphCheckBox_GTM"
        Me.GraphCheckBox_GTM.Size = New System.Drawing.Size(232, 18)
        Me.GraphCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'ColoringCheckBox_GTM
        '
        Me.ColoringCheckBox_GTM.Location = New System.Drawing.Point(10, 100)
        Me.ColoringCheckBox_GTM.Name = "ColoringCheckBox_GTM"
        Me.ColoringCheckBox_GTM.Size = New System.Drawing.Size(232, 18)
        Me.ColoringCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'ItemSortCheckBox_GTM
        '
        Me.ItemSortCheckBox_GTM.Location = New System.Drawing.Point(10, 126)
        Me.ItemSortCheckBox_GTM.Name = "ItemSortCheckBox_GTM"
        Me.ItemSortCheckBox_GTM.Size = New System.Drawing.Size(232, 18)
        Me.ItemSortCheckBox_GTM.UseVisualStyleBackColor = True
        '
        'AnalysisButton_GTM
        '
        Me.AnalysisButton_GTM.Location = New System.Drawing.Point(270, 198)
        Me.AnalysisButton_GTM.Name = "AnalysisButton_GTM"
        Me.AnalysisButton_GTM.Size = New System.Drawing.Size(252, 30)
        Me.AnalysisButton_GTM.UseVisualStyleBackColor = True
        '
        'EstSettingGroupBox_SOM
        '
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.FixCombo_SOM)
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.TargetCombo_SOM)
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.MonoIncCheckBox_SOM)
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.PriorCheckBox_SOM)
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.NRankTextBox_SOM)
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.NRankLabel_SOM)
        Me.EstSettingGroupBox_SOM.Controls.Add(Me.ModelCombo_SOM)
        Me.EstSettingGroupBox_SOM.Location = New System.Drawing.Point(6, 6)
        Me.EstSettingGroupBox_SOM.Name = "EstSettingGroupBox_SOM"
        Me.EstSettingGroupBox_SOM.Size = New System.Drawing.Size(258, 222)
        '
        'ModelCombo_SOM
        '
        Me.ModelCombo_SOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModelCombo_SOM.FormattingEnabled = True
        Me.ModelCombo_SOM.Location = New System.Drawing.Point(10, 22)
        Me.ModelCombo_SOM.Name = "ModelCombo_SOM"
        Me.ModelCombo_SOM.Size = New System.Drawing.Size(238, 20)
        '
        'NRankLabel_SOM
        '
        Me.NRankLabel_SOM.Location = New System.Drawing.Point(10, 55)
        Me.NRankLabel_SOM.Name = "NRankLabel_SOM"
        Me.NRankLabel_SOM.Size = New System.Drawing.Size(136, 14)
        Me.NRankLabel_SOM.AutoSize = False
        '
        'NRankTextBox_SOM
        '
        Me.NRankTextBox_SOM.Location = New System.Drawing.Point(150, 52)
        Me.NRankTextBox_SOM.Name = "NRankTextBox_SOM"
        Me.NRankTextBox_SOM.Size = New System.Drawing.Size(60, 19)
        '
        'PriorCheckBox_SOM
        '
        Me.PriorCheckBox_SOM.Location = New System.Drawing.Point(10, 80)
        Me.PriorCheckBox_SOM.Name = "PriorCheckBox_SOM"
        Me.PriorCheckBox_SOM.Size = New System.Drawing.Size(238, 18)
        Me.PriorCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'MonoIncCheckBox_SOM
        '
        Me.MonoIncCheckBox_SOM.Location = New System.Drawing.Point(10, 106)
        Me.MonoIncCheckBox_SOM.Name = "MonoIncCheckBox_SOM"
        Me.MonoIncCheckBox_SOM.Size = New System.Drawing.Size(238, 18)
        Me.MonoIncCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'TargetCombo_SOM
        '
        Me.TargetCombo_SOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetCombo_SOM.FormattingEnabled = True
        Me.TargetCombo_SOM.Location = New System.Drawing.Point(10, 132)
        Me.TargetCombo_SOM.Name = "TargetCombo_SOM"
        Me.TargetCombo_SOM.Size = New System.Drawing.Size(238, 20)
        '
        'FixCombo_SOM
        '
        Me.FixCombo_SOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FixCombo_SOM.FormattingEnabled = True
        Me.FixCombo_SOM.Location = New System.Drawing.Point(10, 162)
        Me.FixCombo_SOM.Name = "FixCombo_SOM"
        Me.FixCombo_SOM.Size = New System.Drawing.Size(238, 20)
        '
        'OutputOptionGroupBox_SOM
        '
        Me.OutputOptionGroupBox_SOM.Controls.Add(Me.ItemSortCheckBox_SOM)
        Me.OutputOptionGroupBox_SOM.Controls.Add(Me.ColoringCheckBox_SOM)
        Me.OutputOptionGroupBox_SOM.Controls.Add(Me.GraphCheckBox_SOM)
        Me.OutputOptionGroupBox_SOM.Controls.Add(Me.ORPCheckBox_SOM)
        Me.OutputOptionGroupBox_SOM.Controls.Add(Me.FitCheckBox_SOM)
        Me.OutputOptionGroupBox_SOM.Location = New System.Drawing.Point(270, 6)
        Me.OutputOptionGroupBox_SOM.Name = "OutputOptionGroupBox_SOM"
        Me.OutputOptionGroupBox_SOM.Size = New System.Drawing.Size(252, 184)
        '
        'FitCheckBox_SOM
        '
        Me.FitCheckBox_SOM.Location = New System.Drawing.Point(10, 22)
        Me.FitCheckBox_SOM.Name = "FitCheckBox_SOM"
        Me.FitCheckBox_SOM.Size = New System.Drawing.Size(232, 18)
        Me.FitCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'ORPCheckBox_SOM
        '
        Me.ORPCheckBox_SOM.Location = New System.Drawing.Point(10, 48)
        Me.ORPCheckBox_SOM.Name = "ORPCheckBox_SOM"
        Me.ORPCheckBox_SOM.Size = New System.Drawing.Size(232, 18)
        Me.ORPCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'GraphCheckBox_SOM
        '
        Me.GraphCheckBox_SOM.Location = New System.Drawing.Point(10, 74)
        Me.GraphCheckBox_SOM.Name = "GraphCheckBox_SOM"
        Me.GraphCheckBox_SOM.Size = New System.Drawing.Size(232, 18)
        Me.GraphCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'ColoringCheckBox_SOM
        '
        Me.ColoringCheckBox_SOM.Location = New System.Drawing.Point(10, 100)
        Me.ColoringCheckBox_SOM.Name = "ColoringCheckBox_SOM"
        Me.ColoringCheckBox_SOM.Size = New System.Drawing.Size(232, 18)
        Me.ColoringCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'ItemSortCheckBox_SOM
        '
        Me.ItemSortCheckBox_SOM.Location = New System.Drawing.Point(10, 126)
        Me.ItemSortCheckBox_SOM.Name = "ItemSortCheckBox_SOM"
        Me.ItemSortCheckBox_SOM.Size = New System.Drawing.Size(232, 18)
        Me.ItemSortCheckBox_SOM.UseVisualStyleBackColor = True
        '
        'AnalysisButton_SOM
        '
        Me.AnalysisButton_SOM.Location = New System.Drawing.Point(270, 198)
        Me.AnalysisButton_SOM.Name = "AnalysisButton_SOM"
        Me.AnalysisButton_SOM.Size = New System.Drawing.Size(252, 30)
        Me.AnalysisButton_SOM.UseVisualStyleBackColor = True
        '
        'EstSettingGroupBox_IRT
        '
        Me.EstSettingGroupBox_IRT.Controls.Add(Me.FixCombo_IRT)
        Me.EstSettingGroupBox_IRT.Controls.Add(Me.ParamCombo_IRT)
        Me.EstSettingGroupBox_IRT.Controls.Add(Me.ModelCombo_IRT)
        Me.EstSettingGroupBox_IRT.Location = New System.Drawing.Point(6, 6)
        Me.EstSettingGroupBox_IRT.Name = "EstSettingGroupBox_IRT"
        Me.EstSettingGroupBox_IRT.Size = New System.Drawing.Size(258, 222)
        '
        'ModelCombo_IRT
        '
        Me.ModelCombo_IRT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModelCombo_IRT.FormattingEnabled = True
        Me.ModelCombo_IRT.Location = New System.Drawing.Point(10, 22)
        Me.ModelCombo_IRT.Name = "ModelCombo_IRT"
        Me.ModelCombo_IRT.Size = New System.Drawing.Size(238, 20)
        '
        'ParamCombo_IRT
        '
        Me.ParamCombo_IRT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParamCombo_IRT.FormattingEnabled = True
        Me.ParamCombo_IRT.Location = New System.Drawing.Point(10, 52)
        Me.ParamCombo_IRT.Name = "ParamCombo_IRT"
        Me.ParamCombo_IRT.Size = New System.Drawing.Size(238, 20)
        '
        'FixCombo_IRT
        '
        Me.FixCombo_IRT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FixCombo_IRT.FormattingEnabled = True
        Me.FixCombo_IRT.Location = New System.Drawing.Point(10, 82)
        Me.FixCombo_IRT.Name = "FixCombo_IRT"
        Me.FixCombo_IRT.Size = New System.Drawing.Size(238, 20)
        '
        'OutputOptionGroupBox_IRT
        '
        Me.OutputOptionGroupBox_IRT.Controls.Add(Me.ItemSortCheckBox_IRT)
        Me.OutputOptionGroupBox_IRT.Controls.Add(Me.GraphCheckBox_IRT)
        Me.OutputOptionGroupBox_IRT.Controls.Add(Me.FitCheckBox_IRT)
        Me.OutputOptionGroupBox_IRT.Location = New System.Drawing.Point(270, 6)
        Me.OutputOptionGroupBox_IRT.Name = "OutputOptionGroupBox_IRT"
        Me.OutputOptionGroupBox_IRT.Size = New System.Drawing.Size(252, 184)
        '
        'FitCheckBox_IRT
        '
        Me.FitCheckBox_IRT.Location = New System.Drawing.Point(10, 22)
        Me.FitCheckBox_IRT.Name = "FitCheckBox_IRT"
        Me.FitCheckBox_IRT.Size = New System.Drawing.Size(232, 18)
        Me.FitCheckBox_IRT.UseVisualStyleBackColor = True
        '
        'GraphCheckBox_IRT
        '
        Me.GraphCheckBox_IRT.Location = New System.Drawing.Point(10, 48)
        Me.GraphCheckBox_IRT.Name = "GraphCheckBox_IRT"
        Me.GraphCheckBox_IRT.Size = New System.Drawing.Size(232, 18)
        Me.GraphCheckBox_IRT.UseVisualStyleBackColor = True
        '
        'ItemSortCheckBox_IRT
        '
        Me.ItemSortCheckBox_IRT.Location = New System.Drawing.Point(10, 74)
        Me.ItemSortCheckBox_IRT.Name = "ItemSortCheckBox_IRT"
        Me.ItemSortCheckBox_IRT.Size = New System.Drawing.Size(232, 18)
        Me.ItemSortCheckBox_IRT.UseVisualStyleBackColor = True
        '
        'AnalysisButton_IRT
        '
        Me.AnalysisButton_IRT.Location = New System.Drawing.Point(270, 198)
        Me.AnalysisButton_IRT.Name = "AnalysisButton_IRT"
        Me.AnalysisButton_IRT.Size = New System.Drawing.Size(252, 30)
        Me.AnalysisButton_IRT.UseVisualStyleBackColor = True
        '
        'EstSettingGroupBox_ATS
        '
        Me.EstSettingGroupBox_ATS.Controls.Add(Me.FixCombo_ATS)
        Me.EstSettingGroupBox_ATS.Controls.Add(Me.ModelCombo_ATS)
        Me.EstSettingGroupBox_ATS.Location = New System.Drawing.Point(6, 6)
        Me.EstSettingGroupBox_ATS.Name = "EstSettingGroupBox_ATS"
        Me.EstSettingGroupBox_ATS.Size = New System.Drawing.Size(258, 222)
        '
        'ModelCombo_ATS
        '
        Me.ModelCombo_ATS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModelCombo_ATS.FormattingEnabled = True
        Me.ModelCombo_ATS.Location = New System.Drawing.Point(10, 22)
        Me.ModelCombo_ATS.Name = "ModelCombo_ATS"
        Me.ModelCombo_ATS.Size = New System.Drawing.Size(238, 20)
        '
        'FixCombo_ATS
        '
        Me.FixCombo_ATS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FixCombo_ATS.FormattingEnabled = True
        Me.FixCombo_ATS.Location = New System.Drawing.Point(10, 52)
        Me.FixCombo_ATS.Name = "FixCombo_ATS"
        Me.FixCombo_ATS.Size = New System.Drawing.Size(238, 20)
        '
        'OutputOptionGroupBox_ATS
        '
        Me.OutputOptionGroupBox_ATS.Controls.Add(Me.DisplayButton_ATS)
        Me.OutputOptionGroupBox_ATS.Controls.Add(Me.ItemSortCheckBox_ATS)
        Me.OutputOptionGroupBox_ATS.Controls.Add(Me.ColoringCheckBox_ATS)
        Me.OutputOptionGroupBox_ATS.Location = New System.Drawing.Point(270, 6)
        Me.OutputOptionGroupBox_ATS.Name = "OutputOptionGroupBox_ATS"
        Me.OutputOptionGroupBox_ATS.Size = New System.Drawing.Size(252, 184)
        '
        'ColoringCheckBox_ATS
        '
        Me.ColoringCheckBox_ATS.Location = New System.Drawing.Point(10, 22)
        Me.ColoringCheckBox_ATS.Name = "ColoringCheckBox_ATS"
        Me.ColoringCheckBox_ATS.Size = New System.Drawing.Size(232, 18)
        Me.ColoringCheckBox_ATS.UseVisualStyleBackColor = True
        '
        'ItemSortCheckBox_ATS
        '
        Me.ItemSortCheckBox_ATS.Location = New System.Drawing.Point(10, 48)
        Me.ItemSortCheckBox_ATS.Name = "ItemSortCheckBox_ATS"
        Me.ItemSortCheckBox_ATS.Size = New System.Drawing.Size(232, 18)
        Me.ItemSortCheckBox_ATS.UseVisualStyleBackColor = True
        '
        'DisplayButton_ATS
        '
        Me.DisplayButton_ATS.Enabled = False
        Me.DisplayButton_ATS.Location = New System.Drawing.Point(10, 74)
        Me.DisplayButton_ATS.Name = "DisplayButton_ATS"
        Me.DisplayButton_ATS.Size = New System.Drawing.Size(232, 23)
        Me.DisplayButton_ATS.UseVisualStyleBackColor = True
        '
        'AnalysisButton_ATS
        '
        Me.AnalysisButton_ATS.Location = New System.Drawing.Point(270, 198)
        Me.AnalysisButton_ATS.Name = "AnalysisButton_ATS"
        Me.AnalysisButton_ATS.Size = New System.Drawing.Size(252, 30)
        Me.AnalysisButton_ATS.UseVisualStyleBackColor = True
        '
        'EstSettingGroupBox_CDA
        '
        Me.EstSettingGroupBox_CDA.Controls.Add(Me.ModelCombo_CDA)
        Me.EstSettingGroupBox_CDA.Location = New System.Drawing.Point(6, 6)
        Me.EstSettingGroupBox_CDA.Name = "EstSettingGroupBox_CDA"
        Me.EstSettingGroupBox_CDA.Size = New System.Drawing.Size(258, 222)
        '
        'ModelCombo_CDA
        '
        Me.ModelCombo_CDA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModelCombo_CDA.FormattingEnabled = True
        Me.ModelCombo_CDA.Location = New System.Drawing.Point(10, 22)
        Me.ModelCombo_CDA.Name = "ModelCombo_CDA"
        Me.ModelCombo_CDA.Size = New System.Drawing.Size(238, 20)
        '
        'OutputOptionGroupBox_CDA
        '
        Me.OutputOptionGroupBox_CDA.Controls.Add(Me.ItemSortCheckBox_CDA)
        Me.OutputOptionGroupBox_CDA.Controls.Add(Me.ColoringCheckBox_CDA)
        Me.OutputOptionGroupBox_CDA.Controls.Add(Me.TetraCheckBox_CDA)
        Me.OutputOptionGroupBox_CDA.Controls.Add(Me.BiserialCheckBox_CDA)
        Me.OutputOptionGroupBox_CDA.Location = New System.Drawing.Point(270, 6)
        Me.OutputOptionGroupBox_CDA.Name = "OutputOptionGroupBox_CDA"
        Me.OutputOptionGroupBox_CDA.Size = New System.Drawing.Size(252, 184)
        '
        'BiserialCheckBox_CDA
        '
        Me.BiserialCheckBox_CDA.Location = New System.Drawing.Point(10, 22)
        Me.BiserialCheckBox_CDA.Name = "BiserialCheckBox_CDA"
        Me.BiserialCheckBox_CDA.Size = New System.Drawing.Size(232, 18)
        Me.BiserialCheckBox_CDA.UseVisualStyleBackColor = True
        '
        'TetraCheckBox_CDA
        '
        Me.TetraCheckBox_CDA.Location = New System.Drawing.Point(10, 48)
        Me.TetraCheckBox_CDA.Name = "TetraCheckBox_CDA"
        Me.TetraCheckBox_CDA.Size = New System.Drawing.Size(232, 18)
        Me.TetraCheckBox_CDA.UseVisualStyleBackColor = True
        '
        'ColoringCheckBox_CDA
        '
        Me.ColoringCheckBox_CDA.Location = New System.Drawing.Point(10, 74)
        Me.ColoringCheckBox_CDA.Name = "ColoringCheckBox_CDA"
        Me.ColoringCheckBox_CDA.Size = New System.Drawing.Size(232, 18)
        Me.ColoringCheckBox_CDA.UseVisualStyleBackColor = True
        '
        'ItemSortCheckBox_CDA
        '
        Me.ItemSortCheckBox_CDA.Location = New System.Drawing.Point(10, 100)
        Me.ItemSortCheckBox_CDA.Name = "ItemSortCheckBox_CDA"
        Me.ItemSortCheckBox_CDA.Size = New System.Drawing.Size(232, 18)
        Me.ItemSortCheckBox_CDA.UseVisualStyleBackColor = True
        '
        'AnalysisButton_CDA
        '
        Me.AnalysisButton_CDA.Location = New System.Drawing.Point(270, 198)
        Me.AnalysisButton_CDA.Name = "AnalysisButton_CDA"
        Me.AnalysisButton_CDA.Size = New System.Drawing.Size(252, 30)
        Me.AnalysisButton_CDA.UseVisualStyleBackColor = True
        '
        'EstPhaseLabel
        '
        Me.EstPhaseLabel.Location = New System.Drawing.Point(14, 370)
        Me.EstPhaseLabel.Name = "EstPhaseLabel"
        Me.EstPhaseLabel.Size = New System.Drawing.Size(180, 14)
        Me.EstPhaseLabel.AutoSize = False
        '
        'IterationLabel
        '
        Me.IterationLabel.Location = New System.Drawing.Point(200, 370)
        Me.IterationLabel.Name = "IterationLabel"
        Me.IterationLabel.Size = New System.Drawing.Size(180, 14)
        Me.IterationLabel.AutoSize = False
        '
        'NTTLinkLabel
        '
        Me.NTTLinkLabel.Text = "Web site"
        Me.NTTLinkLabel.Location = New System.Drawing.Point(14, 392)
        Me.NTTLinkLabel.Name = "NTTLinkLabel"
        Me.NTTLinkLabel.Size = New System.Drawing.Size(120, 14)
        Me.NTTLinkLabel.AutoSize = False
        '
        'TelrelixLabel
        '
        Me.TelrelixLabel.Location = New System.Drawing.Point(200, 392)
        Me.TelrelixLabel.Name = "TelrelixLabel"
        Me.TelrelixLabel.Size = New System.Drawing.Size(348, 14)
        Me.TelrelixLabel.AutoSize = False
        '
        'TopForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 414)
        Me.Controls.Add(Me.DataGroupBox)
        Me.Controls.Add(Me.AnalysisTabControl)
        Me.Controls.Add(Me.EstPhaseLabel)
        Me.Controls.Add(Me.IterationLabel)
        Me.Controls.Add(Me.NTTLinkLabel)
        Me.Controls.Add(Me.TelrelixLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "TopForm"
        Me.OutputOptionGroupBox_CDA.ResumeLayout(False)
        Me.OutputOptionGroupBox_CDA.PerformLayout()
        Me.EstSettingGroupBox_CDA.ResumeLayout(False)
        Me.EstSettingGroupBox_CDA.PerformLayout()
        Me.OutputOptionGroupBox_ATS.ResumeLayout(False)
        Me.OutputOptionGroupBox_ATS.PerformLayout()
        Me.EstSettingGroupBox_ATS.ResumeLayout(False)
        Me.EstSettingGroupBox_ATS.PerformLayout()
        Me.OutputOptionGroupBox_IRT.ResumeLayout(False)
        Me.OutputOptionGroupBox_IRT.PerformLayout()
        Me.EstSettingGroupBox_IRT.ResumeLayout(False)
        Me.EstSettingGroupBox_IRT.PerformLayout()
        Me.OutputOptionGroupBox_SOM.ResumeLayout(False)
        Me.OutputOptionGroupBox_SOM.PerformLayout()
        Me.EstSettingGroupBox_SOM.ResumeLayout(False)
        Me.EstSettingGroupBox_SOM.PerformLayout()
        Me.OutputOptionGroupBox_GTM.ResumeLayout(False)
        Me.OutputOptionGroupBox_GTM.PerformLayout()
        Me.EstSettingGroupBox_GTM.ResumeLayout(False)
        Me.EstSettingGroupBox_GTM.PerformLayout()
        Me.CDATabPage.ResumeLayout(False)
        Me.ATSTabPage.ResumeLayout(False)
        Me.IRTTabPage.ResumeLayout(False)
        Me.SOMTabPage.ResumeLayout(False)
        Me.GTMTabPage.ResumeLayout(False)
        Me.AnalysisTabControl.ResumeLayout(False)
        Me.DataGroupBox.ResumeLayout(False)
        Me.DataGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FilePathText As System.Windows.Forms.TextBox
    Friend WithEvents NTTLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents FileRefButton As System.Windows.Forms.Button
    Friend WithEvents AnalysisButton_GTM As System.Windows.Forms.Button
    Friend WithEvents DataGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LogoGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents AnalysisTabControl As System.Windows.Forms.TabControl
    Friend WithEvents GTMTabPage As System.Windows.Forms.TabPage
    Friend WithEvents MonoIncCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents NRankLabel_GTM As System.Windows.Forms.Label
    Friend WithEvents ORPCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents FitCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents NRankTextBox_GTM As System.Windows.Forms.TextBox
    Friend WithEvents EstPhaseLabel As System.Windows.Forms.Label
    Friend WithEvents IterationLabel As System.Windows.Forms.Label
    Friend WithEvents ColoringCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents ItemSelectionButton As System.Windows.Forms.Button
    Friend WithEvents FixCombo_GTM As System.Windows.Forms.ComboBox
    Friend WithEvents DataSheetNameCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ItemSortCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents OutputOptionGroupBox_GTM As System.Windows.Forms.GroupBox
    Friend WithEvents EstSettingGroupBox_GTM As System.Windows.Forms.GroupBox
    Friend WithEvents GraphCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents ModelCombo_GTM As System.Windows.Forms.ComboBox
    Friend WithEvents SOMTabPage As System.Windows.Forms.TabPage
    Friend WithEvents AnalysisButton_SOM As System.Windows.Forms.Button
    Friend WithEvents OutputOptionGroupBox_SOM As System.Windows.Forms.GroupBox
    Friend WithEvents GraphCheckBox_SOM As System.Windows.Forms.CheckBox
    Friend WithEvents ItemSortCheckBox_SOM As System.Windows.Forms.CheckBox
    Friend WithEvents FitCheckBox_SOM As System.Windows.Forms.CheckBox
    Friend WithEvents ORPCheckBox_SOM As System.Windows.Forms.CheckBox
    Friend WithEvents ColoringCheckBox_SOM As System.Windows.Forms.CheckBox
    Friend WithEvents EstSettingGroupBox_SOM As System.Windows.Forms.GroupBox
    Friend WithEvents ModelCombo_SOM As System.Windows.Forms.ComboBox
    Friend WithEvents NRankLabel_SOM As System.Windows.Forms.Label
    Friend WithEvents FixCombo_SOM As System.Windows.Forms.ComboBox
    Friend WithEvents MonoIncCheckBox_SOM As System.Windows.Forms.CheckBox
    Friend WithEvents NRankTextBox_SOM As System.Windows.Forms.TextBox
    Friend WithEvents IRTTabPage As System.Windows.Forms.TabPage
    Friend WithEvents EstSettingGroupBox_IRT As System.Windows.Forms.GroupBox
    Friend WithEvents ModelCombo_IRT As System.Windows.Forms.ComboBox
    Friend WithEvents FixCombo_IRT As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents OutputOptionGroupBox_IRT As System.Windows.Forms.GroupBox
    Friend WithEvents ItemSortCheckBox_IRT As System.Windows.Forms.CheckBox
    Friend WithEvents FitCheckBox_IRT As System.Windows.Forms.CheckBox
    Friend WithEvents AnalysisButton_IRT As System.Windows.Forms.Button
    Friend WithEvents ParamCombo_IRT As System.Windows.Forms.ComboBox
    Friend WithEvents GraphCheckBox_IRT As System.Windows.Forms.CheckBox
    Friend WithEvents TargetCombo_SOM As System.Windows.Forms.ComboBox
    Friend WithEvents TargetCombo_GTM As System.Windows.Forms.ComboBox
End Class
