<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ATSDomeForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ATSDomeForm))
        Me.RadialPicBox = New System.Windows.Forms.PictureBox
        Me.RadialDrawButton = New System.Windows.Forms.Button
        Me.RadialUpButton = New System.Windows.Forms.Button
        Me.RadialDownButton = New System.Windows.Forms.Button
        Me.RadialToRightButton = New System.Windows.Forms.Button
        Me.RadialToLeftButton = New System.Windows.Forms.Button
        Me.RadialCopyButton = New System.Windows.Forms.Button
        Me.CopyToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.FontSizeLabel = New System.Windows.Forms.Label
        Me.FSUpButton = New System.Windows.Forms.Button
        Me.FSDownButton = New System.Windows.Forms.Button
        Me.LabelDisplayCheckBox = New System.Windows.Forms.CheckBox
        Me.ControlGroupBox = New System.Windows.Forms.GroupBox
        Me.LabelGroupBox = New System.Windows.Forms.GroupBox
        Me.LabelColorButton = New System.Windows.Forms.Button
        Me.LabelColorDialog = New System.Windows.Forms.ColorDialog
        Me.RadialCloseButton = New System.Windows.Forms.Button
        Me.MapColorGroupBox = New System.Windows.Forms.GroupBox
        Me.MapColorButton3 = New System.Windows.Forms.Button
        Me.MapColorButton2 = New System.Windows.Forms.Button
        Me.MapColorButton1 = New System.Windows.Forms.Button
        CType(Me.RadialPicBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ControlGroupBox.SuspendLayout()
        Me.LabelGroupBox.SuspendLayout()
        Me.MapColorGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'RadialPicBox
        '
        Me.RadialPicBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadialPicBox.BackColor = System.Drawing.Color.White
        Me.RadialPicBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.RadialPicBox.Location = New System.Drawing.Point(12, 12)
        Me.RadialPicBox.Name = "RadialPicBox"
        Me.RadialPicBox.Size = New System.Drawing.Size(470, 470)
        Me.RadialPicBox.TabIndex = 0
        Me.RadialPicBox.TabStop = False
        '
        'RadialDrawButton
        '
        Me.RadialDrawButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadialDrawButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
        Me.RadialDrawButton.Location = New System.Drawing.Point(36, 38)
        Me.RadialDrawButton.Name = "RadialDrawButton"
        Me.RadialDrawButton.Size = New System.Drawing.Size(42, 32)
        Me.RadialDrawButton.TabIndex = 1
        Me.RadialDrawButton.UseVisualStyleBackColor = True
        '
        'RadialUpButton
        '
        Me.RadialUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadialUpButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadialUpButton.Location = New System.Drawing.Point(32, 10)
        Me.RadialUpButton.Name = "RadialUpButton"
        Me.RadialUpButton.Size = New System.Drawing.Size(50, 25)
        Me.RadialUpButton.TabIndex = 2
        Me.RadialUpButton.Text = "▲"
        Me.RadialUpButton.UseVisualStyleBackColor = True
        '
        'RadialDownButton
        '
        Me.RadialDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadialDownButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadialDownButton.Location = New System.Drawing.Point(32, 73)
        Me.RadialDownButton.Name = "RadialDownButton"
        Me.RadialDownButton.Size = New System.Drawing.Size(50, 25)
        Me.RadialDownButton.TabIndex = 4
        Me.RadialDownButton.Text = "▼"
        Me.RadialDownButton.UseVisualStyleBackColor = True
        '
        'RadialToRightButton
        '
        Me.RadialToRightButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadialToRightButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadialToRightButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RadialToRightButton.Location = New System.Drawing.Point(81, 34)
        Me.RadialToRightButton.Name = "RadialToRightButton"
        Me.RadialToRightButton.Size = New System.Drawing.Size(25, 40)
        Me.RadialToRightButton.TabIndex = 3
        Me.RadialToRightButton.Text = ">"
        Me.RadialToRightButton.UseVisualStyleBackColor = True
        '
        'RadialToLeftButton
        '
        Me.RadialToLeftButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadialToLeftButton.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadialToLeftButton.Location = New System.Drawing.Point(8, 34)
        Me.RadialToLeftButton.Name = "RadialToLeftButton"
        Me.RadialToLeftButton.Size = New System.Drawing.Size(25, 40)
        Me.RadialToLeftButton.TabIndex = 5
        Me.RadialToLeftButton.Text = "<"
        Me.RadialToLeftButton.UseVisualStyleBackColor = True
        '
        'RadialCopyButton
        '
        Me.RadialCopyButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadialCopyButton.Location = New System.Drawing.Point(407, 488)
        Me.RadialCopyButton.Name = "RadialCopyButton"
        Me.RadialCopyButton.Size = New System.Drawing.Size(75, 23)
        Me.RadialCopyButton.TabIndex = 20
        Me.RadialCopyButton.UseVisualStyleBackColor = True
        '
        'FontSizeLabel
        '
        Me.FontSizeLabel.AutoSize = True
        Me.FontSizeLabel.Location = New System.Drawing.Point(7, 49)
        Me.FontSizeLabel.Name = "FontSizeLabel"
        Me.FontSizeLabel.Size = New System.Drawing.Size(0, 12)
        Me.FontSizeLabel.TabIndex = 1
        '
        'FSUpButton
        '
        Me.FSUpButton.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FSUpButton.Location = New System.Drawing.Point(76, 43)
        Me.FSUpButton.Name = "FSUpButton"
        Me.FSUpButton.Size = New System.Drawing.Size(25, 23)
        Me.FSUpButton.TabIndex = 2
        Me.FSUpButton.Text = "▲"
        Me.FSUpButton.UseVisualStyleBackColor = True
        '
        'FSDownButton
        '
        Me.FSDownButton.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FSDownButton.Location = New System.Drawing.Point(101, 43)
        Me.FSDownButton.Name = "FSDownButton"
        Me.FSDownButton.Size = New System.Drawing.Size(25, 23)
        Me.FSDownButton.TabIndex = 3
        Me.FSDownButton.Text = "▼"
        Me.FSDownButton.UseVisualStyleBackColor = True
        '
        'LabelDisplayCheckBox
        '
        Me.LabelDisplayCheckBox.AutoSize = True
        Me.LabelDisplayCheckBox.Checked = True
        Me.LabelDisplayCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.LabelDisplayCheckBox.Location = New System.Drawing.Point(9, 22)
        Me.LabelDisplayCheckBox.Name = "LabelDisplayCheckBox"
        Me.LabelDisplayCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.LabelDisplayCheckBox.TabIndex = 1
        Me.LabelDisplayCheckBox.UseVisualStyleBackColor = True
        '
        'ControlGroupBox
        '
        Me.ControlGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ControlGroupBox.Controls.Add(Me.RadialUpButton)
        Me.ControlGroupBox.Controls.Add(Me.RadialDrawButton)
        Me.ControlGroupBox.Controls.Add(Me.RadialDownButton)
        Me.ControlGroupBox.Controls.Add(Me.RadialToRightButton)
        Me.ControlGroupBox.Controls.Add(Me.RadialToLeftButton)
        Me.ControlGroupBox.Location = New System.Drawing.Point(12, 488)
        Me.ControlGroupBox.Name = "ControlGroupBox"
        Me.ControlGroupBox.Size = New System.Drawing.Size(114, 102)
        Me.ControlGroupBox.TabIndex = 1
        Me.ControlGroupBox.TabStop = False
        '
        'LabelGroupBox
        '
        Me.LabelGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupBox.Controls.Add(Me.LabelColorButton)
        Me.LabelGroupBox.Controls.Add(Me.LabelDisplayCheckBox)
        Me.LabelGroupBox.Controls.Add(Me.FontSizeLabel)
        Me.LabelGroupBox.Controls.Add(Me.FSDownButton)
        Me.LabelGroupBox.Controls.Add(Me.FSUpButton)
        Me.LabelGroupBox.Location = New System.Drawing.Point(270, 488)
        Me.LabelGroupBox.Name = "LabelGroupBox"
        Me.LabelGroupBox.Size = New System.Drawing.Size(132, 102)
        Me.LabelGroupBox.TabIndex = 3
        Me.LabelGroupBox.TabStop = False
        '
        'LabelColorButton
        '
        Me.LabelColorButton.Location = New System.Drawing.Point(9, 71)
        Me.LabelColorButton.Name = "LabelColorButton"
        Me.LabelColorButton.Size = New System.Drawing.Size(116, 23)
        Me.LabelColorButton.TabIndex = 4
        Me.LabelColorButton.UseVisualStyleBackColor = True
        '
        'LabelColorDialog
        '
        Me.LabelColorDialog.AnyColor = True
        Me.LabelColorDialog.FullOpen = True
        '
        'RadialCloseButton
        '
        Me.RadialCloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadialCloseButton.Location = New System.Drawing.Point(407, 567)
        Me.RadialCloseButton.Name = "RadialCloseButton"
        Me.RadialCloseButton.Size = New System.Drawing.Size(75, 23)
        Me.RadialCloseButton.TabIndex = 21
        Me.RadialCloseButton.UseVisualStyleBackColor = True
        '
        'MapColorGroupBox
        '
        Me.MapColorGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MapColorGroupBox.Controls.Add(Me.MapColorButton3)
        Me.MapColorGroupBox.Controls.Add(Me.MapColorButton2)
        Me.MapColorGroupBox.Controls.Add(Me.MapColorButton1)
        Me.MapColorGroupBox.Location = New System.Drawing.Point(132, 488)
        Me.MapColorGroupBox.Name = "MapColorGroupBox"
        Me.MapColorGroupBox.Size = New System.Drawing.Size(132, 102)
        Me.MapColorGroupBox.TabIndex = 5
        Me.MapColorGroupBox.TabStop = False
        '
        'MapColorButton3
        '
        Me.MapColorButton3.Location = New System.Drawing.Point(8, 71)
        Me.MapColorButton3.Name = "MapColorButton3"
        Me.MapColorButton3.Size = New System.Drawing.Size(116, 23)
        Me.MapColorButton3.TabIndex = 3
        Me.MapColorButton3.UseVisualStyleBackColor = True
        '
        'MapColorButton2
        '
        Me.MapColorButton2.Location = New System.Drawing.Point(8, 44)
        Me.MapColorButton2.Name = "MapColorButton2"
        Me.MapColorButton2.Size = New System.Drawing.Size(116, 23)
        Me.MapColorButton2.TabIndex = 2
        Me.MapColorButton2.UseVisualStyleBackColor = True
        '
        'MapColorButton1
        '
        Me.MapColorButton1.Location = New System.Drawing.Point(8, 17)
        Me.MapColorButton1.Name = "MapColorButton1"
        Me.MapColorButton1.Size = New System.Drawing.Size(116, 23)
        Me.MapColorButton1.TabIndex = 1
        Me.MapColorButton1.UseVisualStyleBackColor = True
        '
        'ATSDomeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 597)
        Me.ControlBox = False
        Me.Controls.Add(Me.MapColorGroupBox)
        Me.Controls.Add(Me.RadialCloseButton)
        Me.Controls.Add(Me.LabelGroupBox)
        Me.Controls.Add(Me.ControlGroupBox)
        Me.Controls.Add(Me.RadialCopyButton)
        Me.Controls.Add(Me.RadialPicBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(510, 613)
        Me.Name = "ATSDomeForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.RadialPicBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ControlGroupBox.ResumeLayout(False)
        Me.LabelGroupBox.ResumeLayout(False)
        Me.LabelGroupBox.PerformLayout()
        Me.MapColorGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RadialPicBox As System.Windows.Forms.PictureBox
    Friend WithEvents RadialDrawButton As System.Windows.Forms.Button
    Friend WithEvents RadialUpButton As System.Windows.Forms.Button
    Friend WithEvents RadialDownButton As System.Windows.Forms.Button
    Friend WithEvents RadialToRightButton As System.Windows.Forms.Button
    Friend WithEvents RadialToLeftButton As System.Windows.Forms.Button
    Friend WithEvents RadialCopyButton As System.Windows.Forms.Button
    Friend WithEvents CopyToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents FontSizeLabel As System.Windows.Forms.Label
    Friend WithEvents FSUpButton As System.Windows.Forms.Button
    Friend WithEvents FSDownButton As System.Windows.Forms.Button
    Friend WithEvents LabelDisplayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ControlGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LabelGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LabelColorButton As System.Windows.Forms.Button
    Friend WithEvents LabelColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents RadialCloseButton As System.Windows.Forms.Button
    Friend WithEvents MapColorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents MapColorButton1 As System.Windows.Forms.Button
    Friend WithEvents MapColorButton3 As System.Windows.Forms.Button
    Friend WithEvents MapColorButton2 As System.Windows.Forms.Button
End Class
