Partial Class TopForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ATSTabPage As System.Windows.Forms.TabPage
    Friend WithEvents AnalysisButton_ATS As System.Windows.Forms.Button
    Friend WithEvents OutputOptionGroupBox_ATS As System.Windows.Forms.GroupBox
    Friend WithEvents EstSettingGroupBox_ATS As System.Windows.Forms.GroupBox
    Friend WithEvents ModelCombo_ATS As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox
    Friend WithEvents ItemSortCheckBox_ATS As System.Windows.Forms.CheckBox
    Friend WithEvents ColoringCheckBox_ATS As System.Windows.Forms.CheckBox
    Friend WithEvents ExmkPicBox As System.Windows.Forms.PictureBox
    Friend WithEvents DisplayButton_ATS As System.Windows.Forms.Button
    Friend WithEvents FixCombo_ATS As System.Windows.Forms.ComboBox
    Friend WithEvents CDATabPage As System.Windows.Forms.TabPage
    Friend WithEvents AnalysisButton_CDA As System.Windows.Forms.Button
    Friend WithEvents OutputOptionGroupBox_CDA As System.Windows.Forms.GroupBox
    Friend WithEvents ColoringCheckBox_CDA As System.Windows.Forms.CheckBox
    Friend WithEvents ItemSortCheckBox_CDA As System.Windows.Forms.CheckBox
    Friend WithEvents TetraCheckBox_CDA As System.Windows.Forms.CheckBox
    Friend WithEvents EstSettingGroupBox_CDA As System.Windows.Forms.GroupBox
    Friend WithEvents ModelCombo_CDA As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox9 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox10 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox11 As System.Windows.Forms.ComboBox
    Friend WithEvents BiserialCheckBox_CDA As System.Windows.Forms.CheckBox
    Friend WithEvents TelrelixLabel As System.Windows.Forms.Label
    Friend WithEvents PriorCheckBox_GTM As System.Windows.Forms.CheckBox
    Friend WithEvents PriorCheckBox_SOM As System.Windows.Forms.CheckBox
End Class
