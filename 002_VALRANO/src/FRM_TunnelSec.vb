' Declares the designer-generated half of a Windows Forms dialog, built from standard controls and
' Elegant.Ui buttons and skinning. It holds a list box with new, delete and clone buttons, name
' and shape-type inputs, tabbed pages of text boxes, combo boxes and a check box, two data grids,
' a picture box with a timer, and a context menu. Every control is declared WithEvents, so event
' handlers in the other half of the partial class can attach to them with Handles clauses. Three
' public fields at the end hold state that other code reads and sets between calls.
Imports System.Windows.Forms
Imports System.Math
Imports MOD_Tunnels
Imports DeepEx
Imports ZedGraph
Imports netDxf.Header
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports VALRANO.MOD_TUN_Types
Imports VALRANO.MOD_LAYERS
Imports System.Drawing.Imaging
Imports VALRANO.MOD_GEO_PROFILE
Imports TopoMarkMapProjections
Imports DeepEx2.MOD_IMPRT
Imports DeepEx2.MOD_GEO_PROFILE
Imports DeepEx2.MOD_Functions
Imports Elegant.Ui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_TunnelSec
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list (the render timer stops with it).
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base Form cleanup still runs even if disposing the
        ' component container throws.
        Try
            ' Components are released only on an explicit Dispose call, not from the finalizer.
            ' The container stays Nothing when the designer placed no components in it, so the
            ' null check avoids a NullReferenceException.
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            ' The base Form releases its window handle and disposes the child controls it owns.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' The skinner is a component rather than a control. Because it is declared WithEvents,
    ''' renaming or retyping it here will break any Handles clauses that refer to it in the other
    ''' half of the class.
    ''' </summary>
    Friend WithEvents FormFrameSkinner1 As Elegant.Ui.FormFrameSkinner
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LST As System.Windows.Forms.ListBox
    Friend WithEvents RBTN_New1 As Elegant.Ui.Button
    Friend WithEvents RBTN_Delete1 As Elegant.Ui.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BTNOk As Elegant.Ui.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents BTNCancel As Elegant.Ui.Button
    Friend WithEvents TXT_Name As System.Windows.Forms.TextBox
    Friend WithEvents CBX_SHAPE_TYPE As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_MAIN As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GRB_DRAW As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' ErrorProvider shows an icon and message beside a control when code sets an error on it, and
    ''' clears it when the error text is set back to empty.
    ''' </summary>
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents BTN_CLONE As Elegant.Ui.Button
    ''' <summary>
    ''' The picture box is the drawing surface. Its image or Paint output comes from code in the
    ''' other half of the class.
    ''' </summary>
    Friend WithEvents DrawWindow As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch DrawWindow and
    ''' the other controls without marshalling.
    ''' </summary>
    Friend WithEvents RenderTimer As System.Windows.Forms.Timer
    Friend WithEvents TAB_sections As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents BTN_Circ_edit_Final_I As System.Windows.Forms.Button
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents GRP_user As System.Windows.Forms.GroupBox
    Friend WithEvents GRPB_segmentLining As System.Windows.Forms.GroupBox
    Friend WithEvents BTN_SEG_delete As Elegant.Ui.Button
    Friend WithEvents BTN_SEG_add As Elegant.Ui.Button
    ''' <summary>
    ''' Both grids declare their columns here at design time, so code that reads cells by index
    ''' depends on the column order set in the designer.
    ''' </summary>
    Friend WithEvents DGV_linings As System.Windows.Forms.DataGridView
    Friend WithEvents DGV_segments As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents CBX_cirFinalLining As System.Windows.Forms.ComboBox
    Friend WithEvents GRP_circ_InitialLining As System.Windows.Forms.GroupBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents CBX_cirInitialLining As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents CHK_CircHasInitialLining As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LAB_L5 As System.Windows.Forms.Label
    Friend WithEvents TXT_CirR As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents LAB_L6 As System.Windows.Forms.Label
    Friend WithEvents TXT_HS_B As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents LAB_L8 As System.Windows.Forms.Label
    Friend WithEvents TXT_HS_H As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents LAB_L7 As System.Windows.Forms.Label
    ''' <summary>
    ''' The three menu items below belong to this context menu and are only shown when it is opened
    ''' on a control that uses it.
    ''' </summary>
    Friend WithEvents CNTM_Perm As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConcreteLining10E10MsecToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConcreteWithGrouting1510E10MsecToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Permeable0001MsecToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' A public Boolean with no initializer starts as False, so values are copied back by default
    ''' until a caller sets this flag.
    ''' </summary>
    Public GetVals As Boolean 'If true then Values in textboxes are not put back to our section structures.

    'HANDLING SECTIONS Used my the FRM_TUnnel Form (the list of the shapes)
    Public InitialTagNumber As Integer 'this is updated each time we create a new shape DRAWING -> This is needed to properly set "z" for each point and line ....
    ''' <summary>
    ''' Starts as False, so updates run until a caller sets this flag and then resets it.
    ''' </summary>
    Public IsUpdating As Boolean 'If true then procedures aborts when execProgramNew is called.
    'Definitions here of what is the active rendering window


    'this instance is specific to this form in tunneling extension

End Class
