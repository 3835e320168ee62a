Partial Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CBX_SEM_liningsection As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage15 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents PCB_SEM_side As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TXT_SEM_partialDeact As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents LBL_k4 As System.Windows.Forms.Label
    Friend WithEvents TXT_SEM_HS_Kb As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox19 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox20 As System.Windows.Forms.GroupBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage16 As System.Windows.Forms.TabPage
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents TabPage17 As System.Windows.Forms.TabPage
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox21 As System.Windows.Forms.GroupBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents LBL_k5 As System.Windows.Forms.Label
    Friend WithEvents TXT_SEM_HS_Ki As System.Windows.Forms.TextBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents hi As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents k As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents TXT_SEM_Nrb As System.Windows.Forms.TextBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents LBL_L18 As System.Windows.Forms.Label
    Friend WithEvents TXT_SEM_Lrb As System.Windows.Forms.TextBox
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents LBL_L17 As System.Windows.Forms.Label
    Friend WithEvents TXT_SEM_Srb As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label

    Friend Sub New(ByRef DS As MOD_DesignSectionClass.DesignSection, Optional ByRef TIwizMode As Boolean = False)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        DSref = DS
        updateLiningSectionCombos()
        NewComboboxUpdate()
        initializeForm()
        returnTunnelInstanceModel = TIwizMode
        If returnTunnelInstanceModel Then
            txt_tbm_xc.Visible = False
            TXT_tbm_zc.Visible = False
            TXT_HDD_xc.Visible = False
            TXT_HDD_zc.Visible = False
            TXT_SEM_xo.Visible = False
            TXT_SEM_zo.Visible = False
        End If

        HasInitialized = True
    End Sub
    Public Sub initializeForm()
        initializeUnits()
        CBX_tunnelType.SelectedIndex = 0
        TAB_tunneltype.ItemSize = New Drawing.Size(0, 1)
        TAB_tunneltype.SizeMode = TabSizeMode.Fixed
        initializeTBM()
        initializeHDD()
        initializeSEM()
    End Sub


End Class
