Partial Class form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox49 As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog12 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CheckBox95 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox23 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton24 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton23 As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip3 As System.Windows.Forms.ToolTip
    Friend WithEvents RadioButton25 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton22 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton21 As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox22 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox19 As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton222 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton221 As System.Windows.Forms.RadioButton
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog13 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RadioButton20 As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox20 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox251 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox253 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox252 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton201 As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox23 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox96 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox401 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox401 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton151 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton46 As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox462 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox461 As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents CheckBox97 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents RadioButton84 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton82 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton83 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton81 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox99 As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButton202 As System.Windows.Forms.RadioButton
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents TextBox25 As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents TextBox24 As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents TextBox26 As System.Windows.Forms.TextBox

End Class
