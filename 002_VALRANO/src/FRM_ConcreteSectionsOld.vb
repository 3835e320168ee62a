Imports System.Math, System.IO, System.Xml, System.Xml.Serialization, System.Globalization, System.Threading, System.Text, GeometryLibNet
Imports MOD_LYNPAD, VALRANO.MOD_TABLES, correlationControl, CBIOS4NET.Interfaces, CBIOS4NET.Structures.Concrete
Imports VALRANO.FRM_LinEngInquiry

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FRM_ConcreteSectionsOld
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Variables and Properties"
    ''' <summary>
    ''' Declared without bounds, so this array is Nothing until it is ReDim'd or assigned. Check for
    ''' Nothing before reading Length or indexing it, or a NullReferenceException follows.
    ''' </summary>
    Private MyC1() As MOD_ConcreteSections.ConcreteSection

    ''' <summary>
    ''' Like MyC1, this array is Nothing until allocated, so any access must allow for that state.
    ''' </summary>
    Private DetailSec() As MOD_ConcreteDetailSection.ConcreteDetailedSection
    ''' <summary>
    ''' Public, unlike the other state here, so code outside this class can read or set it directly.
    ''' </summary>
    Public GetVals As Boolean
    Private Wtemp As MOD_ConcreteSections.ConcreteSection


#End Region

#Region "Local Stuff"
    ''' <summary>
    ''' Starts at 0 until assigned, so code reading it early sees 0 rather than a chosen element
    ''' type.
    ''' </summary>
    Private El_Type As Integer
    ''' <summary>
    ''' Public like GetVals, so callers can read it once the dialog has closed, and any code can
    ''' overwrite it.
    ''' </summary>
    Public ValuesChanged As Boolean
    Private LocalInfo As MODprojectInfo.ProjectInformation

    'drawing
    Private SCL As Double 'value used as scale factor for drawing the section

    ''' <summary>
    ''' COMM_Current starts at 0, selection, until a drawing toggle sets one of the command codes.
    ''' </summary>
    Private COMM_Current As Integer '0 is selection
    Private COMM_Draw_RebarLine As Integer = 1 'command: draw a line or grid of rebars
    Private COMM_Draw_RebarSingle As Integer = 2 'command: place a single rebar
    Private COMM_Draw_RebarCircle As Integer = 3 'command: draw a rebar circle
    ''' <summary>
    ''' This array is also Nothing until the first allocation. Growing it with ReDim without
    ''' Preserve would discard rebars already placed.
    ''' </summary>
    Private tempBars() As MOD_ConcreteDetailSection.RebarPositioned 'stores temporary detailed rebar inserted with mouse click
    Private tempLR As MOD_ConcreteSections.ReinforcementLayer

    Private Spos1 As MOD_ConcreteDetailSection.sNode
    Private Spos2 As MOD_ConcreteDetailSection.sNode
    ''' <summary>
    ''' Starts at 0 like every Integer field. Any click sequence that counts on it must reset it to
    ''' 0 before starting over.
    ''' </summary>
    Private ClickIs As Integer 'increments at each click on the drawing panel
    ''' <summary>
    ''' Indicates which type of geometric  (idealized) representation is shown
    ''' </summary>
    Private CUR_SEC_VIEW As Integer
    ''' <summary>
    ''' Starts as False until assigned.
    ''' </summary>
    Private isBeam As Boolean

    ''' <summary>
    ''' Number of webs to be considered in shear (0=not applicable; 1=beam; 2=single wall; 3=double wall)
    ''' </summary>
    Private nWgeneral As Integer

    ''' <summary>
    ''' Starts at 0 until assigned, so code reading it before then sees 0 rather than a selected
    ''' code.
    ''' </summary>
    Private CurrentConcreteCode As Integer
#End Region

End Class
