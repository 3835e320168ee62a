' Declares the designer-generated half of a Windows Forms user control. This half holds the
' control's menu items, context menus, list boxes and a GMap.NET map control, plus the drawing and
' selection state that the rest of the partial class reads and writes. The Dispose override
' releases the designer's component container before handing off to the base control. The public
' integer constants give callers fixed selection codes to compare against.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports ZedGraph
Imports System.Collections.Generic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, not during finalization, and
        ' components stays Nothing when the designer added no components, so both checks are
        ' needed to avoid a null reference.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs after the container is released, so the control's own handle and
        ' child controls are also freed.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods declared with Handles on these fields attach to their events
    ''' automatically.
    ''' </summary>
    Friend WithEvents DeactivateSupport As MenuItem
    Friend WithEvents EditSupport As MenuItem
    Friend WithEvents PrestressSupport As MenuItem
    Friend WithEvents Menu6 As MenuItem
    Friend WithEvents ActivateFromStage As MenuItem
    Friend WithEvents DeactivateFromStage As MenuItem
    Friend WithEvents Menu7 As MenuItem
    Friend WithEvents ActivateBeforeStage As MenuItem
    Friend WithEvents DeactivateBeforeStage As MenuItem
    Friend WithEvents Menu8 As MenuItem
    Friend WithEvents ActivateAllStages As MenuItem
    Friend WithEvents DeactivateAllStages As MenuItem
    Friend WithEvents ShowXMLcalcs As MenuItem
    Friend WithEvents MNU_ReplicateSupportLevel As MenuItem
    Friend WithEvents MNU_OptStrutsFromExist As MenuItem
    Friend WithEvents MNU_ActPrevious As MenuItem
    Friend WithEvents MNU_DeactPreviousStage As MenuItem
    Friend WithEvents GMP As GMap.NET.WindowsForms.GMapControl
    Friend WithEvents CNTM_Sections As ContextMenuStrip
    Friend WithEvents ViewSectionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteSectionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CoordinatesSelectionBox As Elegant.Ui.ListBox
    Friend WithEvents PointSelection As Elegant.Ui.ListBox
    Friend WithEvents CNTM_SubwayAlignment As ContextMenuStrip
    Friend WithEvents CNTM_SUB_ELEV_PROFILE As ToolStripMenuItem
    Friend WithEvents CNTM_SUB_Genarate3D As ToolStripMenuItem
    Friend WithEvents GenerateExcavationForSelectedStationToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' These Point values hold integer pixel coordinates, unlike the Double fields below.
    ''' </summary>
    Dim MouseCur As System.Drawing.Point
    Dim MouseCurSelected As System.Drawing.Point
    Dim SCL As Double
    Dim SCLP As Double
    Dim SCL1 As Double
    Dim myG As MODgraphs.GraphSetting
    Dim MyXc As Double
    Dim MyYc As Double
    Dim MyXcur As Double
    Dim MyYcur As Double
    Dim MyWidth As Integer
    Dim MyHeight As Integer

    Dim TrackCommand As Integer


    Dim Sel_Act As Integer

    ''' <summary>
    ''' A BufferedGraphicsContext allocates off-screen buffers for double-buffered painting.
    ''' </summary>
    Dim currentContext As System.Drawing.BufferedGraphicsContext
    Dim Object_X As Integer
    Dim Object_Y As Integer

    Dim nSectionCur As Integer

    Dim iStage As Integer
    Dim IsProjectPlan As Boolean

    Dim InitialX As Double
    Dim InitialY As Double

    Dim Xcur As Double
    Dim Ycur As Double

    Dim ClickIs As Integer

    ''' <summary>
    ''' The codes 20 through 25 are all distinct, and Public Const makes them readable without an
    ''' instance.
    ''' </summary>
    Public Const SEL_ITEM_TOPOGRAPH As Integer = 20
    Public Const SEL_ITEM_SENSORGRAPH As Integer = 21

    Public Const SEL_ITEM_INCLINOGRAPH As Integer = 22


    Public Const SEL_ITEM_SUBWAYLINE As Integer = 23
    Public Const SEL_ITEM_SUBWAYSTATION As Integer = 24

    Public Const SEL_ITEM_UTILITYLINE As Integer = 25


    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until ReDim sizes them, so any indexing must
    ''' allocate them first.
    ''' </summary>
    Dim MyClickedX() As Double
    Dim MyClickedY() As Double
    Dim MyClickedItem() As Integer

    Dim MyClickIs As Integer
    Dim SetFirstTimeG As Boolean


    Dim MapBMP As Bitmap
    Dim IsGMAP As Boolean

    ''' <summary>
    ''' Unlike the Dim fields, which are Private in a class, these PointF fields are visible to
    ''' outside code.
    ''' </summary>
    Public PosInit As System.Drawing.PointF
    Public PosTemp As System.Drawing.PointF
    Dim PosInitNode As Dpoint
    Dim PosTempNode As Dpoint
    Dim tempSubwayLineIsVisible As Boolean
    Dim currentSubwayLineIndx As Integer
    Dim tempStationIsVisible As Boolean
    Private tempShapeType As Integer


End Class
