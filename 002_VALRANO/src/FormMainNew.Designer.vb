<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormMainNew
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents MenuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents SPLIT_Main As System.Windows.Forms.SplitContainer
    Friend WithEvents SPLIT_Right As System.Windows.Forms.SplitContainer
    Friend WithEvents PIC_Section As System.Windows.Forms.PictureBox
    Friend WithEvents TXT_Anal_PRG As System.Windows.Forms.TextBox
    Friend WithEvents PBAR As System.Windows.Forms.ProgressBar
    Friend WithEvents LBL_Status As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.MenuMain = New System.Windows.Forms.MenuStrip()
        Me.SPLIT_Main = New System.Windows.Forms.SplitContainer()
        Me.SPLIT_Right = New System.Windows.Forms.SplitContainer()
        Me.PIC_Section = New System.Windows.Forms.PictureBox()
        Me.TXT_Anal_PRG = New System.Windows.Forms.TextBox()
        Me.PBAR = New System.Windows.Forms.ProgressBar()
        Me.LBL_Status = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'MenuMain
        '
        Me.MenuMain.Name = "MenuMain"
        Me.MenuMain.Dock = System.Windows.Forms.DockStyle.Top
        '
        'SPLIT_Main: the project plan on the left, the current design section on the right
        '
        Me.SPLIT_Main.Name = "SPLIT_Main"
        Me.SPLIT_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPLIT_Main.SplitterDistance = 560
        '
        'SPLIT_Right: the section view above the analysis log
        '
        Me.SPLIT_Right.Name = "SPLIT_Right"
        Me.SPLIT_Right.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPLIT_Right.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SPLIT_Right.SplitterDistance = 420
        Me.SPLIT_Main.Panel2.Controls.Add(Me.SPLIT_Right)
        '
        'PIC_Section
        '
        Me.PIC_Section.Name = "PIC_Section"
        Me.PIC_Section.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PIC_Section.BackColor = System.Drawing.Color.White
        Me.SPLIT_Right.Panel1.Controls.Add(Me.PIC_Section)
        '
        'TXT_Anal_PRG
        '
        Me.TXT_Anal_PRG.Name = "TXT_Anal_PRG"
        Me.TXT_Anal_PRG.Multiline = True
        Me.TXT_Anal_PRG.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_Anal_PRG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPLIT_Right.Panel2.Controls.Add(Me.TXT_Anal_PRG)
        '
        'PBAR
        '
        Me.PBAR.Name = "PBAR"
        Me.PBAR.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PBAR.Height = 12
        Me.SPLIT_Right.Panel2.Controls.Add(Me.PBAR)
        '
        'LBL_Status
        '
        Me.LBL_Status.Name = "LBL_Status"
        Me.LBL_Status.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LBL_Status.Height = 20
        '
        'FormMainNew
        '
        Me.ClientSize = New System.Drawing.Size(1200, 760)
        Me.Controls.Add(Me.SPLIT_Main)
        Me.Controls.Add(Me.LBL_Status)
        Me.Controls.Add(Me.MenuMain)
        Me.MainMenuStrip = Me.MenuMain
        Me.Name = "FormMainNew"
        Me.Text = "VALRANO"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
