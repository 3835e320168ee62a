' Partial half of a Windows Forms form class, holding its designer-declared controls together with
' its own working state. The controls include a plate grid with five text columns, buttons for
' adding and deleting plates, a Kt button with a context menu of eight Kt entries, and a Magnum
' button. The state is a working array of helical anchors, a list of deleted anchor positions, two
' Boolean flags and three integer counters.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CHK_UseDifferentPlates As System.Windows.Forms.CheckBox
    Friend WithEvents Panel_PlateTable As Elegant.Ui.Panel
    ''' <summary>
    ''' Grid whose five text columns are declared on the following lines.
    ''' </summary>
    Friend WithEvents DGV_Plates As System.Windows.Forms.DataGridView
    Friend WithEvents COL_Dh As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_S As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_TH As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_AEFF As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Qs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents BTN_DelPlate As Elegant.Ui.Button
    Friend WithEvents BTN_AddPlate As Elegant.Ui.Button
    Friend WithEvents BTN_KT_EST As Elegant.Ui.Button
    Friend WithEvents CNTM_Kt As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents InchKt10ftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InchKt9ft30mToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InchKt8ft26mToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InchKt7ft23mToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NCClayKt10ft33mToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OCClayKt12ftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SensitiveClayKt10ftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SandsKt12ft396mToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTN_Magnum As Elegant.Ui.Button

    ''' <summary>
    ''' Both flags start as False, since VB initializes Boolean fields to False.
    ''' </summary>
    Private DGV_PlatesIsUpdating As Boolean
    Private GetValues As Boolean

    ''' <summary>
    ''' Integer fields such as this one start at 0.
    ''' </summary>
    Dim nLST As Integer
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is dimensioned or assigned.
    ''' </summary>
    Dim Htemp() As MOD_Helical.Helical_Anchor
    ''' <summary>
    ''' The positions deleted from Htemp, in the order of deletion, so that OK can move the
    ''' supports' indices down as the anchors were moved.
    ''' </summary>
    Dim DeletedAnchors As New List(Of Integer)

    Dim nSectionCur As Integer
    Dim nPlate As Integer

End Class
