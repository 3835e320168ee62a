Partial Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents PBX_Tie_Setback As System.Windows.Forms.PictureBox
    Friend WithEvents LAB_AngleB As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents LAB_Q1 As System.Windows.Forms.Label
    Friend WithEvents LAB_L11 As System.Windows.Forms.Label
    Friend WithEvents LAB_L12 As System.Windows.Forms.Label
    Friend WithEvents LAB_Q2 As System.Windows.Forms.Label
    Friend WithEvents LAB_L13 As System.Windows.Forms.Label
    Friend WithEvents LAB_Q3 As System.Windows.Forms.Label
    Friend WithEvents TBC_Wizard As System.Windows.Forms.TabControl
    Friend WithEvents DATE_1 As System.Windows.Forms.DateTimePicker
End Class
