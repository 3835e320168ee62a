' Supports picking and editing 3D struts in plan view. DetectNodes3D hit-tests a pointer position
' against each node's detection path, updates the selection flags and reports whether the
' selection changed. Delete_Strut3D removes a strut by index, then can rebuild steel connections
' and refresh the model supports. Strut3DD holds the strut's construction data. It can number
' itself from a counter passed by reference, copy its listed fields onto another strut, and draw
' itself in plan when its support is active.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Collections.Generic
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_3D_Global
Imports VALRANO.MOD_XYZ
Imports netDxf
Imports netDxf.Entities
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Partial Module MOD_Struts3D
    ''' <summary>
    ''' Returns the indices of every node whose detection path contains the point (MyX, MyY), and
    ''' leaves exactly those nodes selected. ChangeHasOccured is only ever set to True and never
    ''' cleared here, so the caller must reset it before the call.
    ''' </summary>
    Public Function DetectNodes3D(ByRef STR() As NODE,
                                  ByRef MyX As Integer,
                                  ByRef MyY As Integer,
                                  ByRef ChangeHasOccured As Boolean) As Generic.List(Of Integer)
        Dim n As Integer
        Dim ActiveArray() As Boolean
        Dim DetectedList As New Generic.List(Of Integer)

        ' A missing array gives an empty list and leaves ChangeHasOccured untouched.
        If STR Is Nothing Then Return DetectedList
        n = STR.GetUpperBound(0)
        ' Holds each node's selection state from before this call, so it can be compared with the
        ' new state.
        ReDim ActiveArray(n)
        For i As Integer = 0 To n
            ' Creates a detection path where none exists, so the later loops can read IsSelected
            ' without null checks.
            If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New MOD_NewDrawingFunctions.DetectionPath
            ActiveArray(i) = STR(i).DetectPath.IsSelected
            STR(i).DetectPath.IsSelected = False
        Next


        For j As Integer = 0 To n
            ' A failing hit test is swallowed, and that node stays unselected. If node 3 was
            ' selected, and the point now hits only node 5 (or node 3's test throws), the result
            ' is {5} and the state differs at index 3, so the flag becomes True.
            Try
                If STR(j).DetectPath.IsDetected(MyX, MyY) Then
                    DetectedList.Add(j)
                    STR(j).DetectPath.IsSelected = True
                End If
            Catch ex As Exception

            End Try
        Next

        ' The first difference is enough to report a change, so the loop stops there.
        For i As Integer = 0 To n
            If ActiveArray(i) <> STR(i).DetectPath.IsSelected Then
                ChangeHasOccured = True
                Exit For
            End If
        Next

        Return DetectedList

    End Function


    ''' <summary>
    ''' n is passed ByRef but is not altered. An out-of-range index is swallowed, and the
    ''' regeneration and model update below still run.
    ''' </summary>
    Public Sub Delete_Strut3D(ByRef A3D As Generic.List(Of Strut3DD),
                               ByRef n As Integer,
                               ByVal OptionUpdate3DmodelDX As Boolean,
                               ByRef P3 As MOD_3D_Project.Project3D_Deep,
                               Optional RegenSteelConnect As Boolean = True)

        Try
            A3D.RemoveAt(n)
        Catch ex As Exception

        End Try

        ' Steel connections are regenerated before the supports in the 3D model are refreshed.
        If RegenSteelConnect Then MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)
        If OptionUpdate3DmodelDX Then MOD_3D_Project.Project3D.UpdateSupportsInModel(False)
    End Sub


    Partial Public Class Strut3DD

        '   contruction data
        Public Name As String                   '   Strut Name or Code
        Public IsConcrete As Boolean            '   True if Concrete
        ''' <summary>
        ''' CopyTo clears the target's list and adds this strut's elements, so the two lists are
        ''' separate objects holding the same items.
        ''' </summary>
        Public HYDcomponents As New Generic.List(Of HYDstrutComponent)  '   list of components in case Steel (use components.clear and .add for components control)
        '   points N1 and N2 are used as a base to define the strut position (they can be walls or wales or nodes, on each end)
        Public UseWaleN1 As Boolean ' True if N1 is a Wale segment
        Public UseWaleN2 As Boolean
        Public UserActive As Boolean            '   Active/Deacive for reduced length strut analysis
        ''' <summary>
        ''' One flag per stage, copied into the target by Mod_Math.Array_Copy in CopyTo.
        ''' </summary>
        Public IsActive() As Boolean            '   indicating if active or reduced at each stage (if Timeline active)


        '   values for multiple generation 
        Public GenMultiple As Boolean

        '   General auxiliary values
        Public Const GENERALTYPE_STRUT As Integer = 0
        Public Const GENERALTYPE_RAKER As Integer = 1
        Public Const GENERALTYPE_SPLAY As Integer = 2
        Public UseCustomL As Boolean

        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
        Public MySupport As MOD_Supports.Support
        Public LengthPTS As New Generic.List(Of MOD_StrutLengthPoint.StrutLengthPoint)

        ''' <summary>
        ''' These tags default to the string "-1" rather than Nothing.
        ''' </summary>
        Public AttachedStartPlateTag As String = "-1"
        Public AttachedEndPlateTag As String = "-1"
        Public EndConnectionItemTag As String = "-1"
        Public OffsetFromEnd As Boolean
        Public TimeLineActiveState As Integer = 0

        ''' <summary>
        ''' Name and Tag start as a single space, so neither is Nothing after construction.
        ''' </summary>
        Public Sub New()
            Me.Name = " "
            Me.Tag = " "
        End Sub
        ''' <summary>
        ''' When tagging is requested, the project's CounterNextStrut3D is passed to SetTag, which
        ''' numbers this strut and increments the counter.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Me.Name = " "
            Me.Tag = " "
            If OptionSetTag Then SetTag(P3.CounterNextStrut3D)
        End Sub

        ''' <summary>
        ''' Works the same with a counter held by the caller. For example, nextTag = 7 gives Tag
        ''' "STR3DD_7" and leaves nextTag at 8.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef nextTag As Integer)
            Me.Name = " "
            Me.Tag = " "
            If OptionSetTag Then SetTag(nextTag)
        End Sub

        ''' <summary>
        ''' Copies only the fields assigned below. Because of On Error Resume Next, a failing
        ''' assignment is skipped and the rest are still copied. Tag is copied only when
        ''' OptionCopyTag is True, so otherwise the target keeps its own tag. DetectPath and
        ''' MySupport are not copied.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As Strut3DD, ByVal OptionCopyTag As Boolean)    ' UserEdited
            '
            ' procedure to copy this strut LP to another
            '
            On Error Resume Next
            '
            ' ONLY WHEN ALL DATA in STRUT ARE INCLUDED in THIS procedure they will be copied to the new struct (S2)
            S2.Name = Name
            If OptionCopyTag Then
                S2.Tag = Tag
            End If
            S2.SP_Index = SP_Index
            S2.IsConcrete = IsConcrete
            '
            S2.StrutSectionType = StrutSectionType
            '
            S2.EndConnectionItemTag = EndConnectionItemTag
            S2.OffsetFromEnd = OffsetFromEnd
            '
            S2.N1 = N1
            S2.UseWaleN1 = UseWaleN1
            S2.WL1_Index = WL1_Index
            S2.OFFset1 = OFFset1
            '
            S2.N2 = N2
            S2.UseWaleN2 = UseWaleN2
            S2.WL2_Index = WL2_Index
            S2.OFFset2 = OFFset2
            '
            S2.UserActive = UserActive
            Mod_Math.Array_Copy(IsActive, S2.IsActive, -1)

            '
            S2.GenMultiple = GenMultiple
            S2.S = S

            S2.GENERALTYPE = GENERALTYPE
            S2.AngleZ = AngleZ
            S2.AngleXY = AngleXY

            S2.UseCustomL = UseCustomL
            S2.Luser = Luser


            '
            '   none of all these values below will be used in actions from FormSTRUTEdit
            S2.HYDcomponents.Clear()
            S2.HYDcomponents.AddRange(HYDcomponents)
            S2.LengthPTS.Clear()
            S2.LengthPTS.AddRange(LengthPTS)
            S2.AttachedEndPlateTag = AttachedEndPlateTag
            S2.AttachedStartPlateTag = AttachedStartPlateTag
            S2.TimeLineActiveState = TimeLineActiveState
            '
        End Sub

        ''' <summary>
        ''' Builds the tag from the current counter value and then advances the caller's counter, so
        ''' successive calls yield distinct numbered tags.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            Me.Tag = "STR3DD_" & NextTag
            NextTag += 1
        End Sub


        ''' <summary>
        ''' Draws only when SupportIsActive reports the support active for MyN. In that case it
        ''' draws from P3.NODES rather than NN and uses tempBETA as the angle.
        ''' </summary>
        Public Sub DrawPlan(ByRef MyN As Integer,
                            ByRef tempBETA As Double,
                            ByRef g As Graphics,
                            ByRef NN() As NODE,
                            ByRef MyG As MODgraphs.GraphSetting,
                            ByRef MyI As MODprojectInfo.ProjectInformation,
                            ByRef MyHeight As Integer,
                            ByRef MyWidth As Integer,
                            ByRef Xo As Double,
                            ByRef Yo As Double,
                            ByRef SCLP As Double,
                            ByRef SCL As Double,
                            ByRef BETA As Double,
                            ByRef C_Off As Double,
                            ByRef AutoC_off As Boolean,
                            ByRef WLS As Generic.List(Of MOD_Wales3D.WaleSegment),
                            ByRef WP As Generic.List(Of MOD_WallPerimeters.WallPerimeter),
                            ByRef PER As Generic.List(Of MOD_Perimeters3D.Perimeter3D),
                            ByRef NV() As NODE_VAR,
                            ByRef MyDrawResults() As Boolean,
                            ByRef OptDrawBlackWhite As Boolean,
                            ByRef OptShowName As Boolean,
                            ByRef OptShowSTRsection As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)    ' UserEdited


            If SupportIsActive(MyN, WP, WLS, P3.DesignSections) Then
                DrawPlan_3DStrut(g, P3.NODES, MyG, MyI, MyHeight, MyWidth,
                                 Xo, Yo, SCLP, SCL, tempBETA, 0,
                                 True,
                                 WLS, MyN, MyDrawResults, OptDrawBlackWhite, OptShowName, WP, OptShowSTRsection, P3)   ' UserEdited

            End If

        End Sub

    End Class
End Module
