' Declares one part of a designer-marked partial form class: the DataGridView text and check-box
' columns the form shows, plus private lookup arrays and flags. Nothing here is initialized, so
' the columns, arrays and container stay Nothing, and the flag stays False, until other code in
' the class assigns them.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these columns are declared WithEvents, any handler tied to them with a Handles
    ''' clause is moved to the new object each time a column field is reassigned.
    ''' </summary>
    Friend WithEvents Col11 As DataGridViewTextBoxColumn
    Friend WithEvents Col12 As DataGridViewTextBoxColumn
    Friend WithEvents Col13 As DataGridViewTextBoxColumn
    Friend WithEvents COL_FSearthRes As DataGridViewTextBoxColumn
    Friend WithEvents COL_FdriveEarth As DataGridViewTextBoxColumn
    Friend WithEvents COL_WatDR As DataGridViewTextBoxColumn
    Friend WithEvents COL_WatRES As DataGridViewTextBoxColumn
    Friend WithEvents COL_FHYD As DataGridViewTextBoxColumn
    Friend WithEvents COL_FHYD_dSTAB As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Check-box columns hold Boolean cell values, while the text-box columns around them hold free
    ''' text that must be parsed before use as numbers.
    ''' </summary>
    Friend WithEvents COL_MultInParatie As DataGridViewCheckBoxColumn
    Friend WithEvents COL_UseWallFS As DataGridViewCheckBoxColumn
    Friend WithEvents CBX_Qskin As DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_Qskin As DataGridViewTextBoxColumn
    Friend WithEvents COL_Qnails As DataGridViewTextBoxColumn
    Friend WithEvents COL_PL As DataGridViewTextBoxColumn
    Friend WithEvents COL_NailsFR As DataGridViewTextBoxColumn
    Friend WithEvents COL_Cnails As DataGridViewTextBoxColumn
    Friend WithEvents COL_SuNail As DataGridViewTextBoxColumn
    Friend WithEvents COL_UseFS_STR_Nails As DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_STR_NAILS As DataGridViewTextBoxColumn
    Friend WithEvents COL_DivideRatEnd As DataGridViewCheckBoxColumn
    Friend WithEvents COL_UseFS_Str_SNFacing As DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_SNFacing As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_SNFacingPermanent As DataGridViewTextBoxColumn
    Friend WithEvents COL_Use_SR_FS As DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_steelstrips_static As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_steelstrips_eq As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_steelgrids_static As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_steelgrids_eq As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_geosynthetic_static As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_geosynthetic_eq As DataGridViewTextBoxColumn
    Friend WithEvents COL_DoNotUseNetWater As DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_Bearing As DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_Sliding As DataGridViewTextBoxColumn
    Friend WithEvents COL_F_VAR_FAR As DataGridViewTextBoxColumn
    Friend WithEvents COL_F_PERM_FAV As DataGridViewTextBoxColumn

    ''' <summary>
    ''' These four index arrays have no size, so each is Nothing until it is given one, and indexing
    ''' it before then throws a NullReferenceException.
    ''' </summary>
    Private RowDSindex() As Integer
    Private RowStageIndex() As Integer
    Private RowSoilCodeIndex() As Integer
    Private RowSoilCaseIndex() As Integer

    'to be used in the giving of the values :)
    ''' <summary>
    ''' The current Used soilcodes and the combinations for all design situations
    ''' </summary>
    Private UserSoilCodes1() As MOD_SoilCodes.General_SoilCode
    ''' <summary>
    ''' This two-dimensional table's elements start as False once it is sized, so every soil code
    ''' reads as unused until set.
    ''' </summary>
    Private DSuserCodeUsage(,) As Boolean
    Private DSuseMulti() As Boolean

    ''' <summary>
    ''' The flag starts as False, the default for a Boolean field.
    ''' </summary>
    Private DGVSareUpdating As Boolean

End Class
