' Turns parsed voice-command results into edits of the DesignSection array and the Project3D_Deep
' object, both passed in by reference and changed in place. The Handle* methods read reason codes
' and numbers from MyVoiceCommandActionResult, choose a side and default sizes by unit system and
' driving side, and either open a dialog or call the AddNew* builders. Those builders append a
' Surcharge, TrainTrackLoad or Soil, size its per-stage arrays to the current stage count, and
' activate it from the given stage. Separate helpers cap water elevations at the lowest point of a
' ground surface unless stage zero already has water above that surface.
Imports ValraNo.MOD_StripSurcharges.Surcharge
Imports ValraNo.MODdraw
Imports ValraNo.MODgraphs
Imports ValraNo.MODgeneral
Imports ValraNo.MODsoils
Imports ValraNo.MOD_WallTemplate
Imports ValraNo.MOD_BlockClass
Imports ValraNo.MOD_DeepSpeech
Imports ValraNo.MODwater
Imports ValraNo.MOD_DesignSectionClass
Imports ValraNo.ModMain
Imports ValraNo.DeepSpeechDataLink
Imports System.Math
Imports ValraNo.MOD_Soil_Equations
Imports ValraNo.MOD_SupportDeep
Imports ValraNo.MOD_ConcreteSections
Imports ValraNo.MOD_TrainLoads
Imports ValraNo.MOD_DeepCalculator
Imports ValraNo.MODplaxis
Imports ValraNo.MOD_ForcesDrivingDemand
Imports ValraNo.MOD_LimitEquilibriumSpringDeep
Imports ValraNo.MODsectionGeneral
Imports ValraNo.MODsectionTypes
Imports ValraNo.MOD_SoilVisuals
Imports ValraNo.MOD_BoringTypeUtilities
Imports ValraNo.MOD_Commands
Imports ValraNo.MOD_DeepFoundationGeometry
Imports ValraNo.MODplotPTS
Imports ValraNo.MOD_DeepCADcom
Imports ValraNo.MOD_SectionViewGeneric
Imports ValraNo.MOD_SupportGroup
Imports ValraNo.MOD_ObserveSystemData
Imports ValraNo.MOD_DesignSections
Imports ValraNo.DeepExDataLink
Imports System.Linq
Imports ValraNo.MODmesh
Imports ValraNo.MODcode
Imports ValraNo.MOD_3D_Project
Imports ValraNo.MOD_BoringClass

Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters
        ''' <summary>
        ''' Lowers the water elevation for stage MyN on the chosen side to the lowest point of that
        ''' side's surface. For example, water at 15 over a surface whose lowest Y is 12 becomes 12,
        ''' while water at 10 stays at 10. Water is never raised.
        ''' </summary>
        Public Sub SetWaterLevelsIfNotDredge(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef isSide As Integer)
            ' If stage zero already has water above its surface, nothing is changed, so standing
            ' water is left as it is for every stage.
            If DredgeScenarioStageZero(DS, isSide) Then
                Exit Sub
            End If
            ' isSide -1 works on the left surface and the Z level. Cases 0 and 1 work on the right
            ' surface and the Zexc level. Any other value changes nothing.
            Select Case isSide
                Case -1
                    If DS.Water(0, MyN).Z > FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceL) Then
                        DS.Water(0, MyN).Z = FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceL)
                    End If
                Case 0
                    If DS.Water(0, MyN).Zexc > FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR) Then
                        DS.Water(0, MyN).Zexc = FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR)
                        ' With a right wall, the capped excavation level of wall 0 is also copied
                        ' to the retained level Z of wall 1, so the two walls share one water
                        ' line.
                        If DS.UseRightWall Then
                            DS.Water(1, MyN).Z = DS.Water(0, MyN).Zexc
                        End If
                    End If
                Case 1
                    ' Case 1 uses wall 1's staging only when a right wall exists; otherwise it
                    ' falls back to the same check as case 0.
                    If DS.UseRightWall Then
                        If DS.Water(1, MyN).Zexc > FindMinElevForSurface(DS.Staging(1).S(MyN).SurfaceR) Then
                            DS.Water(1, MyN).Zexc = FindMinElevForSurface(DS.Staging(1).S(MyN).SurfaceR)
                        End If
                    Else
                        If DS.Water(0, MyN).Zexc > FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR) Then
                            DS.Water(0, MyN).Zexc = FindMinElevForSurface(DS.Staging(0).S(MyN).SurfaceR)
                        End If
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Returns True when the stage-zero water on the chosen side sits above the lowest point of
        ''' the stage-zero surface. It uses the same side mapping as SetWaterLevelsIfNotDredge. Any
        ''' other side value, or water at or below the surface, leaves the default False.
        ''' </summary>
        Public Function DredgeScenarioStageZero(ByRef DS As DesignSection, ByRef IsSide As Integer) As Boolean
            Select Case IsSide
                Case -1
                    If DS.Water(0, 0).Z > FindMinElevForSurface(DS.Staging(0).S(0).SurfaceL) Then
                        DredgeScenarioStageZero = True
                    End If
                Case 0
                    If DS.Water(0, 0).Zexc > FindMinElevForSurface(DS.Staging(0).S(0).SurfaceR) Then
                        DredgeScenarioStageZero = True
                    End If
                Case 1
                    If DS.UseRightWall Then
                        If DS.Water(1, 0).Zexc > FindMinElevForSurface(DS.Staging(1).S(0).SurfaceR) Then
                            DredgeScenarioStageZero = True
                        End If
                    Else
                        If DS.Water(0, 0).Zexc > FindMinElevForSurface(DS.Staging(0).S(0).SurfaceR) Then
                            DredgeScenarioStageZero = True
                        End If
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Returns the smallest Y among the points, for example 8 for Y values 12, 8 and 10. D must
        ''' hold at least one point, because D(0) is read first.
        ''' </summary>
        Private Function FindMinElevForSurface(ByRef D() As Dpoint) As Double
            FindMinElevForSurface = D(0).Y
            For I = 1 To D.GetUpperBound(0)
                FindMinElevForSurface = Math.Min(FindMinElevForSurface, D(I).Y)
            Next
        End Function
        ''' <summary>
        ''' Routes an edit command to a dialog. Reason 500 opens the soil data form and reason 502
        ''' opens the layer form for the section's boring. Otherwise the command opens the support
        ''' form or the quick wall form, chosen by support type and side. Commands without an
        ''' editable item are ignored.
        ''' </summary>
        Public Sub HandleEditItem(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer)
            Dim ToUpdateModel As Boolean
            Dim ToUpdateOrdering As Boolean
            If Not MyVC.HasEditableItem Then
                Exit Sub
            End If
            Dim IsSide As Integer
            Dim SType As Integer
            Dim ListOfElementsToEdit As List(Of Integer)
            Dim ItemToEdit As Integer
            If MyVC.MyReasonActs.Contains(500) Then
                Dim SoilsF As New SoilData(DSindex, 1, False)
                SoilsF.ShowDialog()
            ElseIf MyVC.MyReasonActs.Contains(502) Then
                Dim LayerF As New LayerData(DS(DSindex).BoringIndex, DSindex, ToUpdateOrdering, True)
                LayerF.ShowDialog()
            Else
                ' Side starts at -1, meaning no side was named. Reason 8 sets it to 1 and reason 7
                ' to 0; because 7 is checked last, it wins when both are present.
                IsSide = -1
                If MyVC.MyReasonActs.Contains(8) Then
                    IsSide = 1
                End If
                If MyVC.MyReasonActs.Contains(7) Then
                    IsSide = 0
                End If
                SType = -1
                SType = MyVC.ReturnSupportType
                ListOfElementsToEdit = New List(Of Integer)
                ListOfElementsToEdit = MyVC.ReturnEditableItemList
                ItemToEdit = -1
                ' A non-negative support type selects a support edit. With no supports the method
                ' exits before any model reset.
                If SType >= 0 Then
                    If DS(DSindex).Supports.Count = 0 Then Exit Sub
                    Dim PosInTheList As Integer = -1
                    If MyVC.MyOrder.Count > 0 Then
                        ' MyOrder holds a 1-based position, so an order of 2 picks index 1 of the
                        ' ordered support list. With no order given the position stays -1 and no
                        ' form opens.
                        PosInTheList = MyVC.MyOrder(0) - 1
                    End If
                    Dim SupportIndexList As New List(Of Integer)
                    Dim RealSupportIndex As Integer = -1
                    If MyVC.HasSide Then
                        If MyVC.MyReasonActs.Contains(0) Then IsSide = 0
                        If MyVC.MyReasonActs.Contains(1) Then IsSide = 1
                    End If
                    ' The side is clamped into the range of the Supports collection. A -1 becomes
                    ' 0, and a 1 becomes 0 when there is only one support list.
                    IsSide = Max(0, IsSide)
                    IsSide = Min(IsSide, DS(DSindex).Supports.Count - 1)
                    ' Support indices are looked up in the order given by
                    ' GenerateOrderedSupportList for this side and type, so the spoken position
                    ' follows that ordering and not raw storage order.
                    SupportIndexList = GenerateOrderedSupportList(DS(DSindex), IsSide, SType)
                    ' A position beyond the list leaves RealSupportIndex at -1, and no form is
                    ' created.
                    If PosInTheList >= 0 AndAlso PosInTheList < SupportIndexList.Count Then
                        RealSupportIndex = SupportIndexList(PosInTheList)
                    End If
                    If RealSupportIndex >= 0 Then
                        Dim SupportF As New FRM_ModSupport(RealSupportIndex, MyN, DSindex, ToUpdateModel)
                    End If
                ElseIf ItemToEdit >= 0 Then
                    Exit Sub
                Else
                    ' The wall form opens only when reason 7 or 8 gave a side; explicit side
                    ' reasons 0 and 1 can then override it.
                    If IsSide >= 0 Then
                        If MyVC.HasSide Then
                            If MyVC.MyReasonActs.Contains(0) Then IsSide = 0
                            If MyVC.MyReasonActs.Contains(1) Then IsSide = 1
                        End If
                        IsSide = Max(0, IsSide)
                        IsSide = Min(IsSide, DS(DSindex).GetNumberOfWalls)
                        Dim WallF As New FRM_QuickWall(DSindex, IsSide, ToUpdateModel, False)
                    End If
                End If
            End If
            ' The calculated results are reset only when ToUpdateModel is True after the dialogs.
            ' Otherwise earlier results remain.
            If ToUpdateModel Then
                ResetCalculatedDesignSection(DS)
            End If
        End Sub
        ''' <summary>
        ''' Reason 300 adds a surface surcharge and reason 302 adds wall surcharges. When LaunchForm
        ''' is set, the views are redrawn and the edit form opens on the last surcharge in the list,
        ''' which is the new one when a branch ran.
        ''' </summary>
        Public Sub HandleAddSurchargeItems(ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchForm As Boolean = False)
            If MyVC.MyReasonActs.Contains(300) Then
                HandleAddSurcharge(MyVC, DS(DSindex), MyN, P3)
            ElseIf MyVC.MyReasonActs.Contains(302) Then
                HandleAddWallSurcharge(MyVC, DS(DSindex), MyN)
            End If
            If LaunchForm Then
                UpdateBitmapsNow(DS, False, DSindex)
                If LaunchForm Then
                    Dim druS As New FRM_EditSurfaceLoad(DS(DSindex).Surcharges.Count - 1, MyN, DSindex)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Places a default strip surcharge of width Slength at distance Adistance from the wall on
        ''' the driving side, with its ends on the ground surface. For example, with wall X = 0 and
        ''' the driving side at the left, it spans X = -32 to -2 with a vertical value of 0.6.
        ''' </summary>
        Public Sub HandleAddSurcharge(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            Dim MyX1 As Double
            Dim MyX2 As Double
            Dim Xdrive As Double = 0.6
            Dim Slength As Double = 30
            Dim Adistance As Double = 2
            ' For UnitSystem above 1, the magnitude becomes 1.5 times Staging(0).Water.g, rounded
            ' to a whole number, and the distances shrink to 10 and 0.5.
            If DS.ProjectInfo.UnitSystem > 1 Then
                Xdrive = Round(DS.Staging(0).Water.g * 1.5, 0)
                Slength = 10
                Adistance = 0.5
            End If
            Dim IsSide As Integer = 0
            If MyVC.MyReasonActs.Contains(8) Then IsSide = 1
            ' Reason 8 targets wall 1, otherwise wall 0. DrivingSideBasic then returns -1 or 1,
            ' and that decides which side of the wall receives the load. Any other value leaves
            ' both X values at 0.
            Dim DrivingSide As Integer = MOD_DeepCalculator.DrivingSideBasic(DS, IsSide, MyN)
            Select Case IsSide
                Case 0
                    If DrivingSide = -1 Then
                        MyX2 = DS.Staging(0).MyWall.X - Adistance
                        MyX1 = MyX2 - Slength
                    ElseIf DrivingSide = 1 Then
                        MyX1 = DS.Staging(0).S(MyN).SurfaceR(0).X + Adistance
                        MyX2 = MyX1 + Slength
                        ' On the right side of wall 0, the strip is cut at wall 1 so it does not
                        ' run past the second wall.
                        If DS.UseRightWall Then
                            MyX2 = Min(MyX2, DS.Staging(1).MyWall.X)
                        End If
                    End If
                Case 1
                    If DrivingSide = -1 Then
                        MyX2 = DS.Staging(1).MyWall.X - Adistance
                        MyX1 = MyX2 - Slength
                    ElseIf DrivingSide = 1 Then
                        MyX1 = DS.Staging(1).S(MyN).SurfaceR(0).X + Adistance
                        MyX2 = MyX1 + Slength
                        ' Behind wall 1 the strip is cut at the project's right limit.
                        MyX2 = Min(MyX2, DS.ProjectInfo.Right)
                    End If
            End Select
            ' Both ends get their Y from the ground surface at stage MyN, so the load lies on the
            ' current surface.
            Dim MyY1 As Double = Y_SurfaceGeneral(MyN, MyX1, DS, P3)
            Dim MyY2 As Double = Y_SurfaceGeneral(MyN, MyX2, DS, P3)
            AddNewSurfaceSurcharge(DS.Surcharges, MyX1, MyY1, MyX2, MyY2, Xdrive, 0, DS, MyN)
        End Sub
        ''' <summary>
        ''' Adds a surface surcharge to section DS_Index, redraws its views, and optionally opens
        ''' the edit form on the new last surcharge.
        ''' </summary>
        Public Sub AddNewSurfaceSurchargeWithForm(ByRef DS() As DesignSection, DS_Index As Integer, MyX1 As Double, MyY1 As Double, MyX2 As Double, MyY2 As Double, MyQz As Double, MyQx As Double, ByRef StageCur As Integer, Optional LaunchForm As Boolean = False)
            AddNewSurfaceSurcharge(DS(DS_Index).Surcharges, MyX1, MyY1, MyX2, MyY2, MyQz, MyQx, DS(DS_Index), StageCur)
            UpdateBitmapsNow(DS, False, DS_Index)
            If LaunchForm Then
                Dim FRM = New FRM_EditSurfaceLoad(DS(DS_Index).Surcharges.Count - 1, StageCur, DS_Index)
            End If
        End Sub
        ''' <summary>
        ''' Appends a surface surcharge to MySUR with the same qZ and qX values at both ends and in
        ''' every stage. It is active from StageCur onward. The stage count is refreshed first so
        ''' the arrays match the section.
        ''' </summary>
        Public Sub AddNewSurfaceSurcharge(ByRef MySUR As List(Of Surcharge), MyX1 As Double, MyY1 As Double, MyX2 As Double, MyY2 As Double, MyQz As Double, MyQx As Double, ByRef DS As DesignSection, ByRef StageCur As Integer)
            DS.Nstages = DS.GetNumberOfStages
            Dim NumberOfStages As Integer = DS.Nstages
            Dim I As Integer
            MySUR.Add(New Surcharge)
            Dim newIndex As Integer = MySUR.Count - 1
            ' The name is the list index as text, for example "3" for the fourth surcharge.
            MySUR(newIndex).Name = newIndex
            Dim tmpX2 As Double = MyX2
            ' The ends are swapped so X(0) is never greater than X(1). For example, 5 and -3 are
            ' stored as -3 and 5.
            If MyX1 > MyX2 Then
                tmpX2 = MyX2
                MyX2 = MyX1
                MyX1 = tmpX2
            End If
            ReDim Preserve MySUR(newIndex).X(1)
            MySUR(newIndex).X(0) = MyX1
            MySUR(newIndex).X(1) = MyX2
            ' A strip starting at or left of wall 0 counts as left. The keep-back distance is then
            ' measured from the wall to the strip end nearest it. A left strip at -32 to -2 with
            ' the wall at 0 gives 2.
            If MyX1 <= DS.Staging(0).MyWall.X Then
                MySUR(newIndex).IsAtLeft = True
            Else
                MySUR(newIndex).IsAtLeft = False
            End If
            MySUR(newIndex).IsSurface = True
            MySUR(newIndex).IsElastic = True
            MySUR(newIndex).IsOnWall = False
            MySUR(newIndex).KeepBehindWall = False
            If MySUR(newIndex).IsAtLeft Then
                MySUR(newIndex).XkeepBack = Abs(DS.Staging(0).MyWall.X - MyX2)
            Else
                MySUR(newIndex).XkeepBack = Abs(DS.Staging(0).MyWall.X - MyX1)
            End If
            ' Per-stage arrays run from 0 to NumberOfStages inclusive. IsActive is rebuilt empty,
            ' and the load arrays keep existing values before being filled.
            ReDim MySUR(newIndex).IsActive(NumberOfStages)
            ReDim Preserve MySUR(newIndex).qX(1, NumberOfStages)
            ReDim Preserve MySUR(newIndex).qZ(1, NumberOfStages)
            ReDim Preserve MySUR(newIndex).Z(1, NumberOfStages)
            ' Every stage gets the same load and starts inactive. AdjustSurfaceSurcharge is called
            ' on each pass so the surcharge is fitted to the section before activation.
            For I = 0 To NumberOfStages
                MySUR(newIndex).qX(0, I) = MyQx
                MySUR(newIndex).qX(1, I) = MyQx
                MySUR(newIndex).qZ(0, I) = MyQz
                MySUR(newIndex).qZ(1, I) = MyQz
                MySUR(newIndex).IsActive(I) = False
                AdjustSurfaceSurcharge(MySUR(newIndex), DS)
            Next
            ' ActivateSurcharge switches the surcharge on from StageCur, using the stage count;
            ' the stages before it stay inactive.
            ActivateSurcharge(MySUR(newIndex), True, StageCur, NumberOfStages)
        End Sub
        ''' <summary>
        ''' Adds default lateral pressure on a wall as two stacked segments, each LoadLength long,
        ''' starting at the active wall top. A top of 100 gives segments 100 to 90 with Qx 0.24 and
        ''' 90 to 80 with Qx 0.1.
        ''' </summary>
        Public Sub HandleAddWallSurcharge(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef MyN As Integer)
            Dim Xdrive As Double = 0.24
            Dim Xdrive2 As Double = 0.1
            Dim LoadLength As Double = 10
            Dim DrivingPressure2P As Boolean = True
            Dim TwallM As Double = 2
            ' For UnitSystem above 1, the two pressures become Staging(0).Water.g times 1.1 and
            ' times 0.5, each rounded to a whole number, and the segment length is 3.5.
            If DS.ProjectInfo.UnitSystem > 1 Then
                Xdrive = Round(DS.Staging(0).Water.g * 1.1, 0)
                Xdrive2 = Round(DS.Staging(0).Water.g * 0.5, 0)
                LoadLength = 3.5
            End If
            Dim IsSide As Integer = 0
            If MyVC.MyReasonActs.Contains(8) Then IsSide = 1
            Dim DrivingSide As Integer = MOD_DeepCalculator.DrivingSideBasic(DS, IsSide, MyN)
            Dim MyX1 As Double
            Dim MyY1 As Double
            Dim MYy2 As Double
            Dim Myy3 As Double
            ' The top comes from ReturnActiveWallTop for the chosen wall at stage MyN, so the load
            ' starts at the wall top active in that stage.
            MyY1 = DS.ReturnActiveWallTop(DS.MyWall(IsSide), MyN, IsSide, True)
            MYy2 = MyY1 - LoadLength
            Myy3 = MYy2 - LoadLength
            Select Case IsSide
                Case 0
                    If DrivingSide = -1 Then
                        MyX1 = DS.Staging(0).MyWall.X
                    ElseIf DrivingSide = 1 Then
                        MyX1 = DS.Staging(0).S(MyN).SurfaceR(0).X + TwallM
                        ' When the driving side is to the right, both pressures change sign so
                        ' they push toward the left.
                        Xdrive *= -1
                        Xdrive2 *= -1
                    End If
                Case 1
                    If DrivingSide = -1 Then
                        MyX1 = DS.Staging(1).MyWall.X - TwallM
                    ElseIf DrivingSide = 1 Then
                        MyX1 = DS.Staging(1).S(MyN).SurfaceR(0).X + TwallM
                        Xdrive *= -1
                        Xdrive2 *= -1
                    End If
            End Select
            AddNewWallSurcharge(DS, MyN, MyX1, MyY1, MyX1, MYy2, 0, Xdrive, IsSide)
            ' DrivingPressure2P is set True above, so the second, lower segment is always added
            ' with the smaller pressure.
            If DrivingPressure2P Then
                AddNewWallSurcharge(DS, MyN, MyX1, MYy2, MyX1, Myy3, 0, Xdrive2, IsSide)
            End If
        End Sub
        ''' <summary>
        ''' Adds one wall surcharge tied to wall Windx, redraws the views, and optionally opens the
        ''' edit form on the new last surcharge.
        ''' </summary>
        Public Sub AddNewWallSurchargeWithForm(ByRef DS() As DesignSection, DS_Index As Integer, MyX1 As Double, MyY1 As Double, _
                                               MyX2 As Double, MyY2 As Double, MyQz As Double, MyQx As Double, _
                                               ByRef StageCur As Integer, ByRef Windx As Integer, Optional LaunchForm As Boolean = False)
            AddNewWallSurcharge(DS(DS_Index), StageCur, MyX1, MyY1, MyX2, MyY2, MyQz, MyQx, Windx)
            UpdateBitmapsNow(DS, False, DS_Index)
            If LaunchForm Then
                Dim FRM = New FRM_EditSurfaceLoad(DS(DS_Index).Surcharges.Count - 1, StageCur, DS_Index)
            End If
        End Sub
        ''' <summary>
        ''' Adds the surcharge to the section's own Surcharges list.
        ''' </summary>
        Public Sub AddNewWallSurcharge(ByRef DS As DesignSection, ByRef StageCur As Integer,
                                MyX1 As Double, MyY1 As Double,
                                MyX2 As Double, MyY2 As Double,
                                MyQz As Double, MyQx As Double, ByVal Windx As Integer)
            AddNewWallSurcharge(DS.Surcharges, MyX1, MyY1, MyX2, MyY2, MyQz, MyQx, DS, StageCur, Windx)
        End Sub
        ''' <summary>
        ''' Appends a wall surcharge: a vertical segment from Y1 down to Y2 with fixed qX and qZ
        ''' values in every stage. It is tied to wall Windx and active from StageCur onward.
        ''' </summary>
        Public Sub AddNewWallSurcharge(ByRef MySUR As List(Of Surcharge), MyX1 As Double, MyY1 As Double, MyX2 As Double, MyY2 As Double, MyQz As Double, MyQx As Double, ByRef DS As DesignSection, ByRef StageCur As Integer, ByRef Windx As Integer)
            DS.Nstages = DS.GetNumberOfStages
            Dim NumberOfStages As Integer = DS.Nstages
            Dim I As Integer
            MySUR.Add(New Surcharge)
            Dim newIndex As Integer = MySUR.Count - 1
            MySUR(newIndex).Name = newIndex
            Dim tmpX2 As Double = MyX2
            ' The elevations are swapped so Z(0) is never below Z(1). For example, inputs 80 and
            ' 90 are stored as 90 and 80.
            If MyY1 <= MyY2 Then
                tmpX2 = MyY2
                MyY2 = MyY1
                MyY1 = tmpX2
            End If
            ReDim Preserve MySUR(newIndex).X(1)
            MySUR(newIndex).WallIndex = Windx
            MySUR(newIndex).X(0) = MyX1
            MySUR(newIndex).X(1) = MyX2
            ' Wall surcharges are always marked as left, so the keep-back distance is taken from
            ' wall 0 to X(1).
            MySUR(newIndex).IsAtLeft = True
            MySUR(newIndex).IsSurface = False
            MySUR(newIndex).IsElastic = True
            MySUR(newIndex).IsOnWall = True
            MySUR(newIndex).KeepBehindWall = False
            If MySUR(newIndex).IsAtLeft Then
                MySUR(newIndex).XkeepBack = Abs(DS.Staging(0).MyWall.X - MyX2)
            Else
                MySUR(newIndex).XkeepBack = Abs(DS.Staging(0).MyWall.X - MyX1)
            End If
            ReDim MySUR(newIndex).IsActive(NumberOfStages)
            ReDim Preserve MySUR(newIndex).qX(1, NumberOfStages)
            ReDim Preserve MySUR(newIndex).qZ(1, NumberOfStages)
            ReDim Preserve MySUR(newIndex).Z(1, NumberOfStages)
            ' Every stage gets the same top, bottom and pressures, all inactive, before
            ' ActivateSurcharge turns them on from StageCur.
            For I = 0 To NumberOfStages
                MySUR(newIndex).Z(0, I) = MyY1
                MySUR(newIndex).Z(1, I) = MyY2
                MySUR(newIndex).qX(0, I) = MyQx
                MySUR(newIndex).qX(1, I) = MyQx
                MySUR(newIndex).qZ(0, I) = MyQz
                MySUR(newIndex).qZ(1, I) = MyQz
                MySUR(newIndex).IsActive(I) = False
            Next
            ActivateSurcharge(MySUR(newIndex), True, StageCur, NumberOfStages)
        End Sub
        ''' <summary>
        ''' Train loads are added to the parent section returned by GetMyDSparent, while the redraw
        ''' uses DS_Index. After the optional form, the new train's embankment base points are set
        ''' for all stages and the section links are re-examined.
        ''' </summary>
        Public Sub AddNewTrainSurchargeWithForm(ByRef P3 As Project3D_Deep, ByRef DS() As DesignSection, DS_Index As Integer, MyX1 As Double, ByRef StageCur As Integer, Optional LaunchForm As Boolean = False)
            Dim DS_Parent As Integer = GetMyDSparent(DS, DS_Index)
            AddNewTrainLoad(DS(DS_Parent), StageCur, MyX1, P3)
            UpdateBitmapsNow(DS, False, DS_Index)
            If LaunchForm Then
                Dim FRM = New FRM_TrainForm(DS(DS_Parent).Trains(DS(DS_Parent).Trains.Count - 1), DS_Parent)
            End If
            ' The train is found again as the last entry, so this follows AddNewTrainLoad
            ' appending it.
            Dim TrainIndex As Integer = DS(DS_Parent).Trains.Count - 1
            DS(DS_Parent).Trains(TrainIndex).SetEmbankmentBasePTSallStages(DS(DS_Parent), P3)
            ExamineAllLinks(DS_Parent, DS)
        End Sub
        ''' <summary>
        ''' Builds a default double-track load with an embankment at X1 and appends it to the
        ''' section's Trains.
        ''' </summary>
        Public Sub AddNewTrainLoad(ByRef DS As DesignSection, ByRef StageCur As Integer, ByRef MyX1 As Double, ByRef P3 As Project3D_Deep)
            ' When the project has no train sections, one is created with defaults for the unit
            ' system and tagged "TRAINSEC_0", so the index-0 lookup below has an entry.
            If P3.TrainSections.Count = 0 Then
                Dim MyTS As New TrainSection
                MyTS.SetUSstandard(DS.ProjectInfo.UnitSystem)
                MyTS.TAG = "TRAINSEC_" & "0"
                P3.TrainSections.Add(MyTS)
            End If
            Dim TT As New TrainTrackLoad()
            TT.HasEmbankment = True
            ' The rail level sits DefElevation above the ground at X1: ground 100 gives 103, or
            ' 100.9 when UnitSystem > 1.
            Dim DefElevation As Double = 3
            If P3.GeneralInfo.UnitSystem > 1 Then DefElevation = 0.9
            Dim MyZground As Double = Y_SurfaceGeneral(StageCur, MyX1, DS, P3)
            Dim MyEL As Double = MyZground + DefElevation
            TT.EL = MyEL
            TT.HasEmbankment = True
            TT.SetDefatultDoubleTrackWithEmbankment(DS.ProjectInfo)
            Dim NumberOfStages As Integer = DS.GetNumberOfStages
            ' The stage count is set before ActivateFrom, so activation covers the current stages
            ' from StageCur onward.
            TT.SetNumberOfStages(NumberOfStages, False)
            TT.ActivateFrom(StageCur)
            TT.x = MyX1
            ' Every train in the new load refers to the first train section by its tag.
            For I = 0 To TT.Trains.Count - 1
                TT.Trains(I).TrainSectionTag = P3.TrainSections(0).TAG
            Next
            DS.Trains.Add(TT)
        End Sub
        ''' <summary>
        ''' Reason 501 creates a soil layer when a soil type was spoken, and otherwise opens the
        ''' describe-soil-from-text form. All other create commands go to the model wizard.
        ''' </summary>
        Public Sub HandleCreateCommand(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            If MyVC.MyReasonActs.Contains(501) Then
                If MyVC.HasSoilTypeItem Then
                    HandleCreateSoilLayer(MyVC, DS(DSindex), P3.Borings(DS(DSindex).BoringIndex), P3.Soils, P3.Slabs, P3)
                Else
                    Dim ASoiL As New FRM_SoilsFromTextDescribe
                End If
            Else
                HandleCreateModel(MyVC, DS, DSindex, MyN, P3)
            End If
        End Sub
        ''' <summary>
        ''' The first number is the excavation height and an optional second number is the support
        ''' count; both are taken as absolute values. Without a valid number the wizard is not
        ''' opened.
        ''' </summary>
        Public Sub HandleCreateModel(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            If Not MyVC.HasValidNumber Then
                Exit Sub
            End If
            Dim MyHeight As Double = Abs(MyVC.MyNumber(0))
            Dim nSupports As Integer = -1
            If MyVC.MyNumber.Count > 1 Then
                nSupports = CInt(Abs(MyVC.MyNumber(1)))
            End If
            Dim H1 As Double = 10
            If P3.GeneralInfo.UnitSystem > 1 Then
                H1 = 3.5
            End If
            ' Without a given count, supports are estimated as one per H1 of height beyond the
            ' first H1, but only above 1.35·H1. With H1 = 10, height 30 gives 2, height 12 gives
            ' -1, and height 14 gives CInt(0.4) = 0, stored as -1. CInt rounds halves to even, so
            ' height 35 gives 2.
            If nSupports <= 0 Then
                If MyHeight > 1.35 * H1 Then
                    nSupports = CInt(Max((MyHeight - H1) / H1, 0))
                    If nSupports = 0 Then nSupports = -1
                End If
            End If
            Dim SupportType As Integer = MyVC.ReturnSupportType
            ' A missing support type (-1) defaults to type 0.
            If SupportType < 0 Then SupportType = 0
            Dim WallF As New FRM_Wizard(DSindex, MyHeight, nSupports, SupportType, False, -1)
        End Sub
        ''' <summary>
        ''' Creates a soil from a spoken soil type, an SPT count and one or two elevations, appends
        ''' it to SL, and inserts it into the boring. Numbers are consumed in order: SPT (reason
        ''' 503), top (reason -1000), then bottom (reason -999).
        ''' </summary>
        Public Sub HandleCreateSoilLayer(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef B As Boring, ByRef SL() As Soil, ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep)
            If Not MyVC.HasSoilTypeItem Then
                Exit Sub
            End If
            Dim ST As Integer = MyVC.ReturnGeneralSoilType
            Dim nSPT As Integer = -1
            Dim I As Integer = 0
            Dim Z1 As Double
            Dim Z2 As Double
            Dim Zm As Double
            Dim NewZ As Boolean = False
            ' With reason 503 the first number is the SPT count. Without it, the count is 1, or an
            ' estimate from the spoken characterization for type 1 and for types other than 5.
            If MyVC.MyReasonActs.Contains(503) Then
                If MyVC.MyNumber.Count > 0 Then
                    nSPT = CInt(MyVC.MyNumber(I))
                    I += 1
                End If
            Else
                nSPT = 1
                If ST = 1 Then
                    If MyVC.HasClayTypeCharacterization Then
                        nSPT = CInt(EstimateSPTfromClayCharacterization(MyVC.GetClayCharacterization))
                    End If
                ElseIf ST <> 5 Then
                    If MyVC.HasSandTypeCharacterization Then
                        nSPT = CInt(EstimateSPTfromSandCharacterization(MyVC.GetClayCharacterization))
                    End If
                End If
            End If
            ' Without reason -1000 there is no top elevation and nothing is created.
            If MyVC.MyReasonActs.Contains(-1000) Then
                If MyVC.MyNumber.Count >= I + 1 Then
                    Z1 = MyVC.MyNumber(I)
                    Zm = Z1
                    I += 1
                End If
            Else
                Exit Sub
            End If
            ' Reason -999 with no number left ends the command without a layer. Without reason
            ' -999, the layer is built from the top elevation alone.
            If MyVC.MyReasonActs.Contains(-999) Then
                If MyVC.MyNumber.Count >= I + 1 Then
                    Z2 = MyVC.MyNumber(I)
                    NewZ = True
                    I += 1
                Else
                    NewZ = False
                    Exit Sub
                End If
            End If
            ' The soil is estimated at mid-layer. Numbers 15, 100 and 90 give SPT 15 and Zm 95.
            ' With only a top of 100, Zm is 95, or 98.5 when UnitSystem is above 1.
            If NewZ Then
                Zm = 0.5 * (Z1 + Z2)
            Else
                Dim AprevDist As Double = 5
                If DS.ProjectInfo.UnitSystem > 1 Then AprevDist = 1.5
                Zm = Z1 - AprevDist
            End If
            Dim mySoil As New Soil()
            ' SL(1) serves as the template and reference soil, so SL must have an index 1.
            SL(1).CopyTo(mySoil, False)
            Dim soilEq As New Soil_Equations
            soilEq.SoilFrictionSPT_Equation = 3
            soilEq.EstimateE_FromSPT = True
            soilEq.EstimateSu_FromSPT = True
            mySoil.SoilType = ST
            mySoil = EstimateSoilFromSPT(DS, B, ST, soilEq, nSPT, Zm, SL(1), SL, Slabs, P3)
            ' Type 1 is set up undrained, with Eu equal to E and the coefficients favouring
            ' vertical. Other types use the drained defaults.
            If ST = 1 Then
                mySoil.IsUndrained = True
                mySoil.IsDrained = False
                mySoil.Coefh = 0
                mySoil.Coefv = 1
                mySoil.m = 1
                mySoil.Eu = mySoil.E
            Else
                mySoil.Coefh = 1
                mySoil.Coefv = 0
                mySoil.m = 0.4
            End If

            ' The soil array grows by one and the new soil takes the last slot. With indices 0 to
            ' 3, the new soil is index 4, named "soil 4", with a color picked by that index. SL is
            ' passed by reference, so the caller's array changes size.
            Dim SoilIndex As Integer = SL.GetUpperBound(0)
            SoilIndex += 1
            ReDim Preserve SL(SoilIndex)
            mySoil.SetNextDBIDNegative()
            mySoil.CopyTo(SL(SoilIndex), False)
            SL(SoilIndex).Name = "soil " & SoilIndex
            SL(SoilIndex).Description = " "
            SL(SoilIndex).nSPT = nSPT
            SL(SoilIndex).Color = GetSystemColor(SoilIndex)
            SL(SoilIndex).SoilType = ST
            If ST = 1 Then
                SL(SoilIndex).IsUndrained = True
                SL(SoilIndex).IsDrained = False
                SL(SoilIndex).Coefh = 0
                SL(SoilIndex).Coefv = 1
                SL(SoilIndex).nOCR = 0.8
            Else
                SL(SoilIndex).Coefh = 1
                SL(SoilIndex).Coefv = 0
                SL(SoilIndex).nOCR = 0.5
            End If
            ResetSoilsToRankine(SL(SoilIndex))
            ' For type 1, the bond estimate uses modes 3 and 2 instead of 1. Types 3 and 2 scale
            ' the bond by 1.45 and 0.7, and other types keep 1.
            Dim SB_EST As Integer = 1
            Dim Ask_SB As Integer = 1 'Ask NC =0, OC =1
            Dim BondCoeff As Double = 1 'as sand
            Select Case ST
                Case 1
                    SB_EST = 3
                    Ask_SB = 2
                Case 3
                    BondCoeff = 1.45
                Case 2
                    BondCoeff = 0.7
            End Select
            ' The bond is the coefficient times a Bustamante-style estimate built from a limit
            ' pressure that is itself estimated from the SPT count.
            SL(SoilIndex).Bond = BondCoeff * Soil_EST_BondPL_Bustamante(EstimatePLfromSPT(nSPT, DS.ProjectInfo.UnitSystem, Ask_SB), DS.ProjectInfo.UnitSystem, SB_EST)
            SL(SoilIndex).Kz = EstimatePermeability(MyVC, DS.ProjectInfo)
            ' Horizontal permeability is three times the vertical value, rounded to 12 decimals so
            ' very small values are kept.
            SL(SoilIndex).Kx = Round(3 * SL(SoilIndex).Kz, 12)
            ' With two elevations the layer spans Z1 to Z2; otherwise it is inserted from Z1
            ' alone.
            If NewZ Then
                InsertLayerWithTwoElevations(Z1, Z2, B, SL(SoilIndex), SoilIndex, DS)
            Else
                InsertLayerFromElevation(Z1, B, SL(SoilIndex), SoilIndex, DS)
            End If

        End Sub

    End Class
End Module
