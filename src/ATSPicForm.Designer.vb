Partial Class ATSPicForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ATSPicForm))
        Me.MapPicBox = New System.Windows.Forms.PictureBox()
        Me.MapDrawButton = New System.Windows.Forms.Button()
        Me.MapUpButton = New System.Windows.Forms.Button()
        Me.MapDownButton = New System.Windows.Forms.Button()
        Me.MapToRightButton = New System.Windows.Forms.Button()
        Me.MapToLeftButton = New System.Windows.Forms.Button()
        Me.MapCopyButton = New System.Windows.Forms.Button()
        Me.FontSizeLabel = New System.Windows.Forms.Label()
        Me.FSUpButton = New System.Windows.Forms.Button()
        Me.FSDownButton = New System.Windows.Forms.Button()
        Me.ControlGroupBox = New System.Windows.Forms.GroupBox()
        Me.MapColorDialog = New System.Windows.Forms.ColorDialog()
        Me.MapCloseButton = New System.Windows.Forms.Button()
        Me.PropertyGroupBox = New System.Windows.Forms.GroupBox()
        Me.MapColorComboBox = New System.Windows.Forms.ComboBox()
        Me.MapTypeCombo = New System.Windows.Forms.ComboBox()
        Me.DisplayCheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.MasteryMapGroupBox = New System.Windows.Forms.GroupBox()
        Me.ToLabel = New System.Windows.Forms.Label()
        Me.FromLabel = New System.Windows.Forms.Label()
        Me.ToTextBox = New System.Windows.Forms.TextBox()
        Me.FromTextBox = New System.Windows.Forms.TextBox()
        Me.MasterySaveButton = New System.Windows.Forms.Button()
        CType(Me.MapPicBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ControlGroupBox.SuspendLayout()
        Me.PropertyGroupBox.SuspendLayout()
        Me.MasteryMapGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'MapPicBox
        '
        Me.MapPicBox.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.MapPicBox.BackColor = System.Drawing.Color.White
        Me.MapPicBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MapPicBox.Location = New System.Drawing.Point(12, 40)
        Me.MapPicBox.Name = "MapPicBox"
        Me.MapPicBox.Size = New System.Drawing.Size(520, 520)
        Me.MapPicBox.TabIndex = 0
        Me.MapPicBox.TabStop = False
        '
        'MapDrawButton
        '
        Me.MapDrawButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.MapDrawButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
        Me.MapDrawButton.Location = New System.Drawing.Point(34, 39)
        Me.MapDrawButton.Name = "MapDrawButton"
        Me.MapDrawButton.Size = New System.Drawing.Size(55, 30)
        Me.MapDrawButton.TabIndex = 1
        Me.MapDrawButton.UseVisualStyleBackColor = True
        '
        'MapUpButton
        '
        Me.MapUpButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.MapUpButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapUpButton.Location = New System.Drawing.Point(31, 10)
        Me.MapUpButton.Name = "MapUpButton"
        Me.MapUpButton.Size = New System.Drawing.Size(61, 25)
        Me.MapUpButton.TabIndex = 2
        Me.MapUpButton.Text = "▲"
        Me.MapUpButton.UseVisualStyleBackColor = True
        '
        'MapDownButton
        '
        Me.MapDownButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.MapDownButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapDownButton.Location = New System.Drawing.Point(31, 73)
        Me.MapDownButton.Name = "MapDownButton"
        Me.MapDownButton.Size = New System.Drawing.Size(61, 25)
        Me.MapDownButton.TabIndex = 4
        Me.MapDownButton.Text = "▼"
        Me.MapDownButton.UseVisualStyleBackColor = True
        '
        'MapToRightButton
        '
        Me.MapToRightButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.MapToRightButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapToRightButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MapToRightButton.Location = New System.Drawing.Point(92, 33)
        Me.MapToRightButton.Name = "MapToRightButton"
        Me.MapToRightButton.Size = New System.Drawing.Size(25, 43)
        Me.MapToRightButton.TabIndex = 3
        Me.MapToRightButton.Text = ">"
        Me.MapToRightButton.UseVisualStyleBackColor = True
        '
        'MapToLeftButton
        '
        Me.MapToLeftButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.MapToLeftButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapToLeftButton.Location = New System.Drawing.Point(6, 33)
        Me.MapToLeftButton.Name = "MapToLeftButton"
        Me.MapToLeftButton.Size = New System.Drawing.Size(25, 43)
        Me.MapToLeftButton.TabIndex = 5
        Me.MapToLeftButton.Text = "<"
        Me.MapToLeftButton.UseVisualStyleBackColor = True
        '
        'MapCopyButton
        '
        Me.MapCopyButton.Location = New System.Drawing.Point(6, 73)
        Me.MapCopyButton.Name = "MapCopyButton"
        Me.MapCopyButton.Size = New System.Drawing.Size(116, 23)
        Me.MapCopyButton.TabIndex = 4
        Me.MapCopyButton.UseVisualStyleBackColor = True
        '
        'FontSizeLabel
        '
        Me.FontSizeLabel.AutoSize = True
        Me.FontSizeLabel.Location = New System.Drawing.Point(6, 50)
        Me.FontSizeLabel.Name = "FontSizeLabel"
        Me.FontSizeLabel.Size = New System.Drawing.Size(0, 12)
        Me.FontSizeLabel.TabIndex = 1
        '
        'FSUpButton
        '
        Me.FSUpButton.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FSUpButton.Location = New System.Drawing.Point(97, 44)
        Me.FSUpButton.Name = "FSUpButton"
        Me.FSUpButton.Size = New System.Drawing.Size(25, 23)
        Me.FSUpButton.TabIndex = 3
        Me.FSUpButton.Text = "▲"
        Me.FSUpButton.UseVisualStyleBackColor = True
        '
        'FSDownButton
        '
        Me.FSDownButton.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FSDownButton.Location = New System.Drawing.Point(73, 44)
        Me.FSDownButton.Name = "FSDownButton"
        Me.FSDownButton.Size = New System.Drawing.Size(25, 23)
        Me.FSDownButton.TabIndex = 2
        Me.FSDownButton.Text = "▼"
        Me.FSDownButton.UseVisualStyleBackColor = True
        '
        'ControlGroupBox
        '
        Me.ControlGroupBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.ControlGroupBox.Controls.Add(Me.MapUpButton)
        Me.ControlGroupBox.Controls.Add(Me.MapDrawButton)
        Me.ControlGroupBox.Controls.Add(Me.MapDownButton)
        Me.ControlGroupBox.Controls.Add(Me.MapToRightButton)
        Me.ControlGroupBox.Controls.Add(Me.MapToLeftButton)
        Me.ControlGroupBox.Location = New System.Drawing.Point(12, 567)
        Me.ControlGroupBox.Name = "ControlGroupBox"
        Me.ControlGroupBox.Size = New System.Drawing.Size(123, 102)
        Me.ControlGroupBox.TabIndex = 1
        Me.ControlGroupBox.TabStop = False
        '
        'MapColorDialog
        '
        Me.MapColorDialog.AnyColor = True
        Me.MapColorDialog.FullOpen = True
        '
        'MapCloseButton
        '
        Me.MapCloseButton.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.MapCloseButton.Location = New System.Drawing.Point(445, 12)
        Me.MapCloseButton.Name = "MapCloseButton"
        Me.MapCloseButton.Size = New System.Drawing.Size(88, 23)
        Me.MapCloseButton.TabIndex = 21
        Me.MapCloseButton.UseVisualStyleBackColor = True
        '
        'PropertyGroupBox
        '
        Me.PropertyGroupBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.PropertyGroupBox.Controls.Add(Me.MapColorComboBox)
        Me.PropertyGroupBox.Controls.Add(Me.FontSizeLabel)
        Me.PropertyGroupBox.Controls.Add(Me.FSDownButton)
        Me.PropertyGroupBox.Controls.Add(Me.FSUpButton)
        Me.PropertyGroupBox.Controls.Add(Me.MapCopyButton)
        Me.PropertyGroupBox.Location = New System.Drawing.Point(140, 567)
        Me.PropertyGroupBox.Name = "PropertyGroupBox"
        Me.PropertyGroupBox.Size = New System.Drawing.Size(130, 102)
        Me.PropertyGroupBox.TabIndex = 2
        Me.PropertyGroupBox.TabStop = False
        '
        'MapColorComboBox
        '
        Me.MapColorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MapColorComboBox.FormattingEnabled = True
        Me.MapColorComboBox.Location = New System.Drawing.Point(6, 18)
        Me.MapColorComboBox.Name = "MapColorComboBox"
        Me.MapColorComboBox.Size = New System.Drawing.Size(116, 20)
        Me.MapColorComboBox.TabIndex = 1
        '
        'MapTypeCombo
        '
        Me.MapTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MapTypeCombo.FormattingEnabled = True
        Me.MapTypeCombo.Location = New System.Drawing.Point(12, 12)
        Me.MapTypeCombo.Name = "MapTypeCombo"
        Me.MapTypeCombo.Size = New System.Drawing.Size(140, 20)
        Me.MapTypeCombo.TabIndex = 1
        '
        'DisplayCheckedListBox
        '
        Me.DisplayCheckedListBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.DisplayCheckedListBox.CheckOnClick = True
        Me.DisplayCheckedListBox.FormattingEnabled = True
        Me.DisplayCheckedListBox.Location = New System.Drawing.Point(274, 567)
        Me.DisplayCheckedListBox.Name = "DisplayCheckedListBox"
        Me.DisplayCheckedListBox.Size = New System.Drawing.Size(131, 102)
        Me.DisplayCheckedListBox.TabIndex = 3
        '
        'MasteryMapGroupBox
        '
        Me.MasteryMapGroupBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.MasteryMapGroupBox.Controls.Add(Me.ToLabel)
        Me.MasteryMapGroupBox.Controls.Add(Me.FromLabel)
        Me.MasteryMapGroupBox.Controls.Add(Me.ToTextBox)
        Me.MasteryMapGroupBox.Controls.Add(Me.FromTextBox)
        Me.MasteryMapGroupBox.Controls.Add(Me.MasterySaveButton)
        Me.MasteryMapGroupBox.Location = New System.Drawing.Point(409, 567)
        Me.MasteryMapGroupBox.Name = "MasteryMapGroupBox"
        Me.MasteryMapGroupBox.Size = New System.Drawing.Size(123, 102)
        Me.MasteryMapGroupBox.TabIndex = 4
        Me.MasteryMapGroupBox.TabStop = False
        '
        'ToLabel
        '
        Me.ToLabel.AutoSize = True
        Me.ToLabel.Location = New System.Drawing.Point(6, 48)
        Me.ToLabel.Name = "ToLabel"
        Me.ToLabel.Size = New System.Drawing.Size(0, 12)
        Me.ToLabel.TabIndex = 4
        '
        'FromLabel
        '
        Me.FromLabel.AutoSize = True
        Me.FromLabel.Location = New System.Drawing.Point(6, 21)
        Me.FromLabel.Name = "FromLabel"
        Me.FromLabel.Size = New System.Drawing.Size(0, 12)
        Me.FromLabel.TabIndex = 3
        '
        'ToTextBox
        '
        Me.ToTextBox.Location = New System.Drawing.Point(40, 45)
        Me.ToTextBox.Name = "ToTextBox"
        Me.ToTextBox.Size = New System.Drawing.Size(77, 19)
        Me.ToTextBox.TabIndex = 2
        Me.ToTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FromTextBox
        '
        Me.FromTextBox.Location = New System.Drawing.Point(40, 18)
        Me.FromTextBox.Name = "FromTextBox"
        Me.FromTextBox.Size = New System.Drawing.Size(77, 19)
        Me.FromTextBox.TabIndex = 1
        Me.FromTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'MasterySaveButton
        '
        Me.MasterySaveButton.Location = New System.Drawing.Point(8, 70)
        Me.MasterySaveButton.Name = "MasterySaveButton"
        Me.MasterySaveButton.Size = New System.Drawing.Size(110, 23)
        Me.MasterySaveButton.TabIndex = 3
        Me.MasterySaveButton.UseVisualStyleBackColor = True
        '
        'ATSPicForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(545, 676)
        Me.ControlBox = False
        Me.Controls.Add(Me.MasteryMapGroupBox)
        Me.Controls.Add(Me.DisplayCheckedListBox)
        Me.Controls.Add(Me.MapTypeCombo)
        Me.Controls.Add(Me.PropertyGroupBox)
        Me.Controls.Add(Me.MapCloseButton)
        Me.Controls.Add(Me.ControlGroupBox)
        Me.Controls.Add(Me.MapPicBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(512, 613)
        Me.Name = "ATSPicForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.MapPicBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ControlGroupBox.ResumeLayout(False)
        Me.PropertyGroupBox.ResumeLayout(False)
        Me.PropertyGroupBox.PerformLayout()
        Me.MasteryMapGroupBox.ResumeLayout(False)
        Me.MasteryMapGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MapPicBox As System.Windows.Forms.PictureBox
    Friend WithEvents MapDrawButton As System.Windows.Forms.Button
    Friend WithEvents MapUpButton As System.Windows.Forms.Button
    Friend WithEvents MapDownButton As System.Windows.Forms.Button
    Friend WithEvents MapToRightButton As System.Windows.Forms.Button
    Friend WithEvents MapToLeftButton As System.Windows.Forms.Button
    Friend WithEvents MapCopyButton As System.Windows.Forms.Button
    Friend WithEvents FontSizeLabel As System.Windows.Forms.Label
    Friend WithEvents FSUpButton As System.Windows.Forms.Button
    Friend WithEvents FSDownButton As System.Windows.Forms.Button
    Friend WithEvents ControlGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MapColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents MapCloseButton As System.Windows.Forms.Button
    Friend WithEvents PropertyGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MapTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents MapColorComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DisplayCheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents MasteryMapGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MasterySaveButton As System.Windows.Forms.Button
    Friend WithEvents ToLabel As System.Windows.Forms.Label
    Friend WithEvents FromLabel As System.Windows.Forms.Label
    Friend WithEvents ToTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromTextBox As System.Windows.Forms.TextBox
End Class
