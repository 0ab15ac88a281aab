<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ItemSelectionForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ItemSelectionForm))
        Me.AllItemCheckRadioButton = New System.Windows.Forms.RadioButton()
        Me.AllItemUncheckRadioButton = New System.Windows.Forms.RadioButton()
        Me.ItemSelectSetButton = New System.Windows.Forms.Button()
        Me.Data11Button = New System.Windows.Forms.Button()
        Me.Data11GridView = New System.Windows.Forms.DataGridView()
        Me.ScoringCheckBox = New System.Windows.Forms.CheckBox()
        Me.ItemSelectionGridView = New System.Windows.Forms.DataGridView()
        Me.ItemSelectionCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ItemLabelColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NExamineesColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NCategoryColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C1Column = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ItemSelectionLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.MissingCombo = New System.Windows.Forms.ComboBox()
        Me.MissIndicatorToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ItemSelectReturnButton = New System.Windows.Forms.Button()
        CType(Me.Data11GridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSelectionGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AllItemCheckRadioButton
        '
        Me.AllItemCheckRadioButton.AutoSize = True
        Me.AllItemCheckRadioButton.Checked = True
        Me.AllItemCheckRadioButton.Location = New System.Drawing.Point(421, 13)
        Me.AllItemCheckRadioButton.Name = "AllItemCheckRadioButton"
        Me.AllItemCheckRadioButton.Size = New System.Drawing.Size(14, 13)
        Me.AllItemCheckRadioButton.TabIndex = 6
        Me.AllItemCheckRadioButton.TabStop = True
        Me.AllItemCheckRadioButton.UseVisualStyleBackColor = True
        '
        'AllItemUncheckRadioButton
        '
        Me.AllItemUncheckRadioButton.AutoSize = True
        Me.AllItemUncheckRadioButton.Location = New System.Drawing.Point(421, 35)
        Me.AllItemUncheckRadioButton.Name = "AllItemUncheckRadioButton"
        Me.AllItemUncheckRadioButton.Size = New System.Drawing.Size(14, 13)
        Me.AllItemUncheckRadioButton.TabIndex = 7
        Me.AllItemUncheckRadioButton.UseVisualStyleBackColor = True
        '
        'ItemSelectSetButton
        '
        Me.ItemSelectSetButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSelectSetButton.Location = New System.Drawing.Point(625, 378)
        Me.ItemSelectSetButton.Name = "ItemSelectSetButton"
        Me.ItemSelectSetButton.Size = New System.Drawing.Size(75, 23)
        Me.ItemSelectSetButton.TabIndex = 9
        Me.ItemSelectSetButton.UseVisualStyleBackColor = True
        '
        'Data11Button
        '
        Me.Data11Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Data11Button.Location = New System.Drawing.Point(340, 378)
        Me.Data11Button.Name = "Data11Button"
        Me.Data11Button.Size = New System.Drawing.Size(75, 23)
        Me.Data11Button.TabIndex = 4
        Me.Data11Button.UseVisualStyleBackColor = True
        '
        'Data11GridView
        '
        Me.Data11GridView.AllowUserToAddRows = False
        Me.Data11GridView.AllowUserToDeleteRows = False
        Me.Data11GridView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Data11GridView.BackgroundColor = System.Drawing.Color.White
        Me.Data11GridView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Data11GridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Data11GridView.ColumnHeadersHeight = 25
        Me.Data11GridView.ColumnHeadersVisible = False
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Data11GridView.DefaultCellStyle = DataGridViewCellStyle2
        Me.Data11GridView.EnableHeadersVisualStyles = False
        Me.Data11GridView.Location = New System.Drawing.Point(0, 57)
        Me.Data11GridView.Name = "Data11GridView"
        Me.Data11GridView.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Data11GridView.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Data11GridView.RowHeadersVisible = False
        Me.Data11GridView.RowHeadersWidth = 100
        Me.Data11GridView.RowTemplate.Height = 21
        Me.Data11GridView.Size = New System.Drawing.Size(415, 310)
        Me.Data11GridView.TabIndex = 3
        '
        'ScoringCheckBox
        '
        Me.ScoringCheckBox.AutoSize = True
        Me.ScoringCheckBox.Location = New System.Drawing.Point(12, 35)
        Me.ScoringCheckBox.Name = "ScoringCheckBox"
        Me.ScoringCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ScoringCheckBox.TabIndex = 2
        Me.ScoringCheckBox.UseVisualStyleBackColor = True
        '
        'ItemSelectionGridView
        '
        Me.ItemSelectionGridView.AllowUserToAddRows = False
        Me.ItemSelectionGridView.AllowUserToDeleteRows = False
        Me.ItemSelectionGridView.AllowUserToResizeRows = False
        Me.ItemSelectionGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSelectionGridView.BackgroundColor = System.Drawing.Color.White
        Me.ItemSelectionGridView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ItemSelectionGridView.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.ItemSelectionGridView.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ItemSelectionGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.ItemSelectionGridView.ColumnHeadersHeight = 25
        Me.ItemSelectionGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ItemSelectionCheckBoxColumn, Me.ItemLabelColumn, Me.NExamineesColumn, Me.NCategoryColumn, Me.C1Column})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ItemSelectionGridView.DefaultCellStyle = DataGridViewCellStyle5
        Me.ItemSelectionGridView.Location = New System.Drawing.Point(421, 57)
        Me.ItemSelectionGridView.Name = "ItemSelectionGridView"
        Me.ItemSelectionGridView.RowHeadersVisible = False
        Me.ItemSelectionGridView.RowTemplate.Height = 21
        Me.ItemSelectionGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ItemSelectionGridView.Size = New System.Drawing.Size(279, 310)
        Me.ItemSelectionGridView.TabIndex = 8
        '
        'ItemSelectionCheckBoxColumn
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.NullValue = False
        Me.ItemSelectionCheckBoxColumn.DefaultCellStyle = DataGridViewCellStyle6
        Me.ItemSelectionCheckBoxColumn.FalseValue = "0"
        Me.ItemSelectionCheckBoxColumn.Frozen = True
        Me.ItemSelectionCheckBoxColumn.HeaderText = ""
        Me.ItemSelectionCheckBoxColumn.Name = "ItemSelectionCheckBoxColumn"
        Me.ItemSelectionCheckBoxColumn.TrueValue = "1"
        Me.ItemSelectionCheckBoxColumn.Width = 25
        '
        'ItemLabelColumn
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.ItemLabelColumn.DefaultCellStyle = DataGridViewCellStyle7
        Me.ItemLabelColumn.Frozen = True
        Me.ItemLabelColumn.HeaderText = ""
        Me.ItemLabelColumn.MinimumWidth = 25
        Me.ItemLabelColumn.Name = "ItemLabelColumn"
        Me.ItemLabelColumn.ReadOnly = True
        Me.ItemLabelColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'NExamineesColumn
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.NExamineesColumn.DefaultCellStyle = DataGridViewCellStyle8
        Me.NExamineesColumn.HeaderText = "N"
        Me.NExamineesColumn.MinimumWidth = 25
        Me.NExamineesColumn.Name = "NExamineesColumn"
        Me.NExamineesColumn.ReadOnly = True
        Me.NExamineesColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.NExamineesColumn.Width = 70
        '
        'NCategoryColumn
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.NCategoryColumn.DefaultCellStyle = DataGridViewCellStyle9
        Me.NCategoryColumn.HeaderText = "K"
        Me.NCategoryColumn.MinimumWidth = 25
        Me.NCategoryColumn.Name = "NCategoryColumn"
        Me.NCategoryColumn.ReadOnly = True
        Me.NCategoryColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.NCategoryColumn.Width = 50
        '
        'C1Column
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.C1Column.DefaultCellStyle = DataGridViewCellStyle10
        Me.C1Column.HeaderText = "C1"
        Me.C1Column.MinimumWidth = 25
        Me.C1Column.Name = "C1Column"
        Me.C1Column.ReadOnly = True
        Me.C1Column.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.C1Column.Width = 50
        '
        'ItemSelectionLinkLabel
        '
        Me.ItemSelectionLinkLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ItemSelectionLinkLabel.AutoSize = True
        Me.ItemSelectionLinkLabel.Location = New System.Drawing.Point(667, 15)
        Me.ItemSelectionLinkLabel.Name = "ItemSelectionLinkLabel"
        Me.ItemSelectionLinkLabel.Size = New System.Drawing.Size(33, 12)
        Me.ItemSelectionLinkLabel.TabIndex = 8
        Me.ItemSelectionLinkLabel.TabStop = True
        Me.ItemSelectionLinkLabel.Text = "HELP"
        '
        'MissingCombo
        '
        Me.MissingCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MissingCombo.FormattingEnabled = True
        Me.MissingCombo.Location = New System.Drawing.Point(12, 7)
        Me.MissingCombo.Name = "MissingCombo"
        Me.MissingCombo.Size = New System.Drawing.Size(116, 20)
        Me.MissingCombo.TabIndex = 1
        '
        'MissIndicatorToolTip
        '
        '
        'ItemSelectReturnButton
        '
        Me.ItemSelectReturnButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ItemSelectReturnButton.Location = New System.Drawing.Point(12, 378)
        Me.ItemSelectReturnButton.Name = "ItemSelectReturnButton"
        Me.ItemSelectReturnButton.Size = New System.Drawing.Size(75, 23)
        Me.ItemSelectReturnButton.TabIndex = 10
        Me.ItemSelectReturnButton.UseVisualStyleBackColor = True
        '
        'ItemSelectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(712, 407)
        Me.ControlBox = False
        Me.Controls.Add(Me.ItemSelectReturnButton)
        Me.Controls.Add(Me.MissingCombo)
        Me.Controls.Add(Me.ItemSelectionLinkLabel)
        Me.Controls.Add(Me.ItemSelectionGridView)
        Me.Controls.Add(Me.ScoringCheckBox)
        Me.Controls.Add(Me.Data11GridView)
        Me.Controls.Add(Me.Data11Button)
        Me.Controls.Add(Me.ItemSelectSetButton)
        Me.Controls.Add(Me.AllItemUncheckRadioButton)
        Me.Controls.Add(Me.AllItemCheckRadioButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ItemSelectionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.Data11GridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSelectionGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AllItemCheckRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AllItemUncheckRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ItemSelectSetButton As System.Windows.Forms.Button
    Friend WithEvents Data11Button As System.Windows.Forms.Button
    Friend WithEvents Data11GridView As System.Windows.Forms.DataGridView
    Friend WithEvents ScoringCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ItemSelectionGridView As System.Windows.Forms.DataGridView
    Friend WithEvents ItemSelectionLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents MissingCombo As System.Windows.Forms.ComboBox
    Friend WithEvents MissIndicatorToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ItemSelectReturnButton As System.Windows.Forms.Button
    Friend WithEvents ItemSelectionCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ItemLabelColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NExamineesColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NCategoryColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C1Column As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
