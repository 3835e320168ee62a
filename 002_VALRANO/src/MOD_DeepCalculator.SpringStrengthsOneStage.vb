Imports System.Windows.Forms
Imports System.Math
Imports System.Environment
Imports VALRANO.MOD_YP_Integration
Imports YieldPointLink
Imports VALRANO.MOD_INCA2
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_LayerClass
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MyN and L both carry the stage number: Fr, c, IsActive and IsSubmerged are indexed by L,
    ''' most other arrays by MyN, and OCR always at index 0. Nodes run from 0 to MyW.Nd, and layers
    ''' run from 1 to MyB.Nlayers, with each layer's EL used as its top elevation. A layer count of
    ''' 0 or less writes no soil properties, but the activation and submergence flags below are
    ''' still set.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsOneStage_BASE(ByRef MyN As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil)

        ' This code will calculate the various strengths for each wall spring and record them into the MyW wall data structure 
        ' Which is a results structure for this particular stage for only 
        ' Actual shear stresses, angles of friction, or modulus of within the layers are going to be determined at runtime.  

        Dim jlay As Integer = 1
        Dim LN As Integer = MyB.Nlayers
        Dim L As Integer = MyN

        Dim ii As Integer

        ' FC divides cohesion, FR divides the tangent of the friction angle and Fsu divides Su;
        ' all three are reset to 1 at every node, so a factor never carries over from one node to
        ' the next.
        Dim FC As Double = 1.0

        Dim FR As Double
        Dim Fsu As Double = 1.0
        FR = 1.0

        ' The starting 1000 and 144 are always replaced on the next two lines; dividing a stored
        ' value by UnitCon multiplies it by ConvC.
        Dim UnitCon As Double = 1000.0
        Dim UnitConKx As Double = 144.0
        UnitCon = 1 / DS.ProjectInfo.ConvC
        ' UnitConKx is ConvLD squared, so k below becomes kReese * ConvC * ConvLD^2: with ConvC =
        ' 2 and ConvLD = 3, a kReese of 10 becomes 180.
        UnitConKx = (DS.ProjectInfo.ConvLD) ^ 2

        Dim S1 As Integer
        Dim S2 As Integer
        Dim Fric As Double
        Dim Coh As Double
        Select Case LN
            Case Is = 1
                Try


                    ' With a single layer every node gets layer 1, so all four springs at a node
                    ' hold identical values.
                    For ii = 0 To MyW.Nd
                        FC = 1.0
                        Fsu = 1.0
                        FR = 1.0
                        Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).c / UnitCon
                        ' The stage-wide code applies only when the stage enables codes, the soil
                        ' is marked for variation and multiple codes are off; its factors come
                        ' from the SoilCodes entry picked by SoilCode_Index and SoilCode_Case.
                        If MyST.SoilCode_Use And MySoils(MyB.MyLayers(jlay).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                            Fsu = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            FC = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            FR = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                            ' The tangent of the angle is divided by FR and the result is in
                            ' radians: 30 degrees with FR = 1.25 gives atan(0.5774 / 1.25) =
                            ' atan(0.4619), about 0.4327 rad or 24.8 degrees. The angle is read
                            ' from Soils, while the other properties come from MySoils.
                            Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)) / FR)

                        ElseIf MySoils(MyB.MyLayers(jlay).LayerIndx).UseInVariation And MyST.UseMultipleCodes = True Then
                            Fsu = UserSoilCode1.S(0).F_Su
                            FC = UserSoilCode1.S(0).F_C
                            FR = UserSoilCode1.S(0).F_Fr
                            Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)) / FR)
                        Else
                            ' When no code applies, the angle is only converted to radians and FC
                            ' stays 1, so the later division by FC leaves cohesion unchanged.
                            Fric = MySoils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)
                            Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).c / UnitCon
                        End If
                        ' Only type 1 soils can start undrained; every other type forces the flag
                        ' False on all four springs.
                        If MySoils(MyB.MyLayers(jlay).LayerIndx).SoilType <> 1 Then
                            MyW.SpLI(ii).InitialUndrained(MyN) = False
                            MyW.SpRI(ii).InitialUndrained(MyN) = False
                            MyW.SpLJ(ii).InitialUndrained(MyN) = False
                            MyW.SpRJ(ii).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLI(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                            MyW.SpRI(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                            MyW.SpLJ(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                            MyW.SpRJ(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                        End If
                        If MySoils(MyB.MyLayers(jlay).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(ii).SoilType(MyN) = 1
                            MyW.SpLJ(ii).SoilType(MyN) = 1
                            MyW.SpRI(ii).SoilType(MyN) = 1
                            MyW.SpRJ(ii).SoilType(MyN) = 1
                            ' Type 1 soils take their strength model from UndrainedAnalysis: 0
                            ' keeps the drained angle and divides cohesion by FC; 1 uses Su with
                            ' zero friction; 2 does so only for soils flagged IsUndrained; 3 pairs
                            ' Su with the undrained angle FRu. Any other value leaves Fric and Coh
                            ' as set above.
                            Select Case MyST.UndrainedAnalysis
                                Case Is = 0
                                    Coh = Coh / FC
                                Case Is = 1
                                    Fric = 0
                                    ' Su is divided by both UnitCon and Fsu: Su = 50 with UnitCon
                                    ' = 1 and Fsu = 1.25 gives 40.
                                    Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (UnitCon * Fsu)
                                Case Is = 2
                                    If MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained Then
                                        Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (UnitCon * Fsu)
                                        Fric = 0
                                    End If
                                Case Is = 3
                                    ' The undrained angle is divided by Fsu, not FR.
                                    Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FRu * (PI() / 180)) / Fsu)
                                    Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (Fsu * UnitCon)
                            End Select

                        Else
                            ' Soils of any type other than 1 keep the drained angle and get
                            ' cohesion divided by FC; their SoilType entry is not written here.
                            Coh = Coh / FC
                        End If
                        MyW.SpLI(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                        ' Every spring at the node gets the same Fric and Coh, stored in slot L.
                        MyW.SpLI(ii).Fr(L) = Fric
                        MyW.SpLI(ii).c(L) = Coh
                        MyW.SpLJ(ii).Fr(L) = Fric
                        MyW.SpLJ(ii).c(L) = Coh
                        MyW.SpRJ(ii).Fr(L) = Fric
                        MyW.SpRJ(ii).c(L) = Coh
                        MyW.SpRI(ii).Fr(L) = Fric
                        MyW.SpRI(ii).c(L) = Coh

                        MyW.SpLI(ii).gT(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).gt / UnitCon
                        MyW.SpLI(ii).gD(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).gd / UnitCon
                        ' e50 is divided by 100, so a stored 2 becomes 0.02.
                        MyW.SpLI(ii).e50(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).e50 / 100
                        MyW.SpLI(ii).k(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).kReese / UnitCon * UnitConKx
                        ' OCR goes to index 0 rather than the stage index, so every stage writes
                        ' the same entry.
                        MyW.SpLI(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                        MyW.SpLI(ii).Ko(MyN) = MyB.MyLayers(jlay).Ko

                        MyW.SpLJ(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                        ' The other three springs copy the values just written to SpLI, so SpLI
                        ' has to be filled first.
                        MyW.SpLJ(ii).gT(MyN) = MyW.SpLI(ii).gT(MyN)
                        MyW.SpLJ(ii).gD(MyN) = MyW.SpLI(ii).gD(MyN)
                        MyW.SpLJ(ii).e50(MyN) = MyW.SpLI(ii).e50(MyN)
                        MyW.SpLJ(ii).k(MyN) = MyW.SpLI(ii).k(MyN)
                        MyW.SpLJ(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                        MyW.SpLJ(ii).Ko(MyN) = MyW.SpLI(ii).Ko(MyN)

                        MyW.SpRJ(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                        MyW.SpRJ(ii).gT(MyN) = MyW.SpLI(ii).gT(MyN)
                        MyW.SpRJ(ii).gD(MyN) = MyW.SpLI(ii).gD(MyN)
                        MyW.SpRJ(ii).e50(MyN) = MyW.SpLI(ii).e50(MyN)
                        MyW.SpRJ(ii).k(MyN) = MyW.SpLI(ii).k(MyN)
                        MyW.SpRJ(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                        MyW.SpRJ(ii).Ko(MyN) = MyW.SpLI(ii).Ko(MyN)

                        MyW.SpRI(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                        MyW.SpRI(ii).gT(MyN) = MyW.SpLI(ii).gT(MyN)
                        MyW.SpRI(ii).gD(MyN) = MyW.SpLI(ii).gD(MyN)
                        MyW.SpRI(ii).e50(MyN) = MyW.SpLI(ii).e50(MyN)
                        MyW.SpRI(ii).k(MyN) = MyW.SpLI(ii).k(MyN)
                        MyW.SpRI(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                        MyW.SpRI(ii).Ko(MyN) = MyW.SpLI(ii).Ko(MyN)
                        MyW.nPoissonI(ii) = MySoils(MyB.MyLayers(jlay).LayerIndx).v
                        MyW.nPoissonJ(ii) = MySoils(MyB.MyLayers(jlay).LayerIndx).v
                        MyW.SpRI(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                        MyW.SpRJ(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                        MyW.SpLI(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                        MyW.SpLJ(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                        MyW.SpLI(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx
                        MyW.SpLJ(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx
                        MyW.SpRI(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx
                        MyW.SpRJ(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx
                    Next

                Catch myError As Exception
                    ' An error in the one-layer case is shown in a message box titled from
                    ' Reports.lstr, and the method then goes on to the flagging below; the
                    ' multi-layer passes have no handler, so their errors reach the caller.
                    MsgBox(myError.ToString, , Reports.lstr(5281))
                End Try


            Case Is > 1
                '''Assume within layer variation is LINEAR.  changing submergence conditions INSIDE the layer is a L I T T L E has become sloppy

                jlay = 1
                ' J-spring pass. jlay only ever increases, so nodes must run from top to bottom.
                ' jlay may move down several layers at one node.
                For ii = 0 To MyW.Nd
                    ' On the last layer there is no next top to compare with, so jlay stays there
                    ' for every remaining node.
                    If (jlay + 1) <= LN Then
                        If MyW.EL(ii) < MyB.MyLayers(jlay).EL And MyW.EL(ii) > MyB.MyLayers(jlay + 1).EL Then
                            jlay = jlay
                        End If
                        ' The <= test moves a node sitting exactly on the next layer's top into
                        ' that layer: with tops at 0, -10 and -20, nodes at -10 and at -15 both
                        ' get layer 2.
                        Do While (jlay + 1) <= LN AndAlso MyW.EL(ii) <= MyB.MyLayers(jlay + 1).EL
                            jlay = jlay + 1
                        Loop
                    End If
                    ' Caps jlay at the layer count before it is used as an index.
                    jlay = Min(jlay, LN)
                    FC = 1.0
                    Fsu = 1.0
                    FR = 1.0

                    ' The factor and strength rules repeat the single-layer case, applied to the
                    ' layer found for this node.
                    Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).c / UnitCon
                    If MyST.SoilCode_Use And MySoils(MyB.MyLayers(jlay).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                        Fsu = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                        FC = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                        FR = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                        Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)) / FR)
                    ElseIf MySoils(MyB.MyLayers(jlay).LayerIndx).UseInVariation And MyST.UseMultipleCodes = True Then
                        Fsu = UserSoilCode1.S(0).F_Su
                        FC = UserSoilCode1.S(0).F_C
                        FR = UserSoilCode1.S(0).F_Fr
                        Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)) / FR)
                    Else
                        Fric = MySoils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)
                        Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).c / UnitCon
                    End If
                    If MySoils(MyB.MyLayers(jlay).LayerIndx).SoilType <> 1 Then
                        MyW.SpLJ(ii).InitialUndrained(MyN) = False
                        MyW.SpRJ(ii).InitialUndrained(MyN) = False
                    Else
                        MyW.SpLJ(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                        MyW.SpRJ(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                    End If

                    If MySoils(MyB.MyLayers(jlay).LayerIndx).SoilType = 1 Then
                        MyW.SpLJ(ii).SoilType(MyN) = 1
                        MyW.SpRJ(ii).SoilType(MyN) = 1
                        Select Case MyST.UndrainedAnalysis
                            Case Is = 0
                                Coh = Coh / (FC)
                            Case Is = 1
                                Fric = 0
                                Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (Fsu * UnitCon)
                            Case Is = 2
                                If MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained Then
                                    Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (Fsu * UnitCon)
                                    Fric = 0
                                End If
                            Case Is = 3
                                Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FRu * (PI() / 180)) / Fsu)
                                Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (Fsu * UnitCon)
                        End Select

                    Else
                        Coh = Coh / FC
                    End If
                    MyW.SpLJ(ii).Fr(L) = Fric
                    MyW.SpLJ(ii).c(L) = Coh
                    MyW.SpRJ(ii).Fr(L) = Fric
                    MyW.SpRJ(ii).c(L) = Coh

                    MyW.SpLJ(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                    ' Here the J values are computed for SpLJ and then copied to SpRJ.
                    MyW.SpLJ(ii).gT(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).gt / UnitCon
                    MyW.SpLJ(ii).gD(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).gd / UnitCon
                    MyW.SpLJ(ii).e50(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).e50 / 100
                    MyW.SpLJ(ii).k(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).kReese / UnitCon * UnitConKx
                    MyW.SpLJ(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                    MyW.SpLJ(ii).Ko(MyN) = MyB.MyLayers(jlay).Ko
                    MyW.SpLJ(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                    MyW.SpLJ(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx
                    MyW.SpRJ(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                    MyW.SpRJ(ii).gT(MyN) = MyW.SpLJ(ii).gT(MyN)
                    MyW.SpRJ(ii).gD(MyN) = MyW.SpLJ(ii).gD(MyN)
                    MyW.SpRJ(ii).e50(MyN) = MyW.SpLJ(ii).e50(MyN)
                    MyW.SpRJ(ii).k(MyN) = MyW.SpLJ(ii).k(MyN)
                    MyW.SpRJ(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                    MyW.SpRJ(ii).Ko(MyN) = MyB.MyLayers(jlay).Ko
                    MyW.nPoissonJ(ii) = MySoils(MyB.MyLayers(jlay).LayerIndx).v
                    MyW.SpRJ(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                    MyW.SpRJ(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx

                Next

                ' The I-spring pass starts again from the top layer.
                jlay = 1
                For ii = 0 To MyW.Nd

                    If (jlay + 1) <= LN Then
                        If MyW.EL(ii) < MyB.MyLayers(jlay).EL And MyW.EL(ii) >= MyB.MyLayers(jlay + 1).EL Then
                            jlay = jlay
                        End If
                        ' The strict < keeps a node that sits on a layer top in the upper layer:
                        ' with tops at 0, -10 and -20, a node at -10 stays in layer 1 here while
                        ' its J springs got layer 2, and a node at -10.5 moves to layer 2.
                        Do While (jlay + 1) <= LN AndAlso MyW.EL(ii) < MyB.MyLayers(jlay + 1).EL
                            jlay = jlay + 1
                        Loop
                    End If

                    jlay = Min(jlay, LN)
                    FC = 1.0
                    Fsu = 1.0
                    FR = 1.0

                    Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).c / UnitCon
                    If MyST.SoilCode_Use And MySoils(MyB.MyLayers(jlay).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                        Fsu = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                        FC = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                        FR = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                        Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)) / FR)
                    ElseIf MySoils(MyB.MyLayers(jlay).LayerIndx).UseInVariation And MyST.UseMultipleCodes = True Then
                        Fsu = UserSoilCode1.S(0).F_Su
                        FC = UserSoilCode1.S(0).F_C
                        FR = UserSoilCode1.S(0).F_Fr
                        Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)) / FR)
                    Else
                        Fric = MySoils(MyB.MyLayers(jlay).LayerIndx).FR * (PI() / 180)
                        Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).c / UnitCon
                    End If

                    If MySoils(MyB.MyLayers(jlay).LayerIndx).SoilType <> 1 Then
                        MyW.SpLI(ii).InitialUndrained(MyN) = False
                        MyW.SpRI(ii).InitialUndrained(MyN) = False
                    Else
                        MyW.SpLI(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                        MyW.SpRI(ii).InitialUndrained(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained
                    End If

                    If MySoils(MyB.MyLayers(jlay).LayerIndx).SoilType = 1 Then
                        MyW.SpLI(ii).SoilType(MyN) = 1
                        MyW.SpRI(ii).SoilType(MyN) = 1
                        Select Case MyST.UndrainedAnalysis
                            Case Is = 0
                                Coh = Coh / FC
                            Case Is = 1
                                Fric = 0
                                Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (UnitCon * Fsu)
                            Case Is = 2
                                If MySoils(MyB.MyLayers(jlay).LayerIndx).IsUndrained Then
                                    Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (UnitCon * Fsu)
                                    Fric = 0
                                End If
                            Case Is = 3
                                Coh = MySoils(MyB.MyLayers(jlay).LayerIndx).Su / (Fsu * UnitCon)
                                Fric = ATan(Tan(Soils(MyB.MyLayers(jlay).LayerIndx).FRu * (PI() / 180)) / Fsu)
                        End Select

                    Else
                        Coh = Coh / FC
                    End If
                    MyW.SpLI(ii).Fr(L) = Fric
                    MyW.SpLI(ii).c(L) = Coh
                    MyW.SpRI(ii).Fr(L) = Fric
                    MyW.SpRI(ii).c(L) = Coh

                    MyW.SpLI(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                    MyW.SpLI(ii).gT(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).gt / UnitCon
                    MyW.SpLI(ii).gD(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).gd / UnitCon
                    MyW.SpLI(ii).e50(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).e50 / 100
                    MyW.SpLI(ii).k(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).kReese / UnitCon * UnitConKx
                    MyW.SpLI(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                    MyW.SpLI(ii).Ko(MyN) = MyB.MyLayers(jlay).Ko
                    MyW.SpLI(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                    MyW.SpLI(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx
                    MyW.SpRI(ii).SoilIndex(MyN) = MyB.MyLayers(jlay).LayerIndx
                    MyW.SpRI(ii).gT(MyN) = MyW.SpLI(ii).gT(MyN)
                    MyW.SpRI(ii).gD(MyN) = MyW.SpLI(ii).gD(MyN)
                    MyW.SpRI(ii).e50(MyN) = MyW.SpLI(ii).e50(MyN)
                    MyW.SpRI(ii).k(MyN) = MyW.SpLI(ii).k(MyN)
                    MyW.SpRI(ii).OCR(0) = MyB.MyLayers(jlay).OCR
                    MyW.SpRI(ii).Ko(MyN) = MyB.MyLayers(jlay).Ko
                    ' nPoissonI takes the layer found in this pass, while nPoissonJ keeps the
                    ' layer from the J pass.
                    MyW.nPoissonI(ii) = MySoils(MyB.MyLayers(jlay).LayerIndx).v
                    MyW.SpRI(ii).fDM7 = MySoils(MyB.MyLayers(jlay).LayerIndx).f
                    MyW.SpRI(ii).Kx(MyN) = MySoils(MyB.MyLayers(jlay).LayerIndx).Kx

                Next

        End Select
        'EPA issue code begin who knows what this even does?

        Dim LL As Integer
        Dim jt As Integer

        Try
            LL = DS.Soil_Changes.Count - 1
            For jt = 0 To LL

            Next
        Catch ex As Exception

        End Try

        ' End code
        'Okay, for now, we need to track activation or deactivation of springs at the toe exclusively based upon two things, what's
        'ACTUALLY closest to the toe, e.g. what type of neighboring spring is ACTUALLY defining the toe.  This also denotes
        'lock activation or deactivation of toe springs
        S1 = MyST.SurfaceL.GetUpperBound(0)
        S2 = 0
        Dim ZWT As Double
        Dim ZWTx As Double
        ' Without a custom surface, the left side uses Water.Z and the right side uses Water.Zexc.
        ZWT = MyST.Water.Z
        ZWTx = MyST.Water.Zexc
        If MyST.Water.UseCustomSurface = True Then

            ' With a custom water surface, the left level is read at the wall's x and the right
            ' level at the x of the first right-surface point.
            ZWT = MyST.Water.CustomSurface.Y_Surface(MyW.x)
            ZWTx = MyST.Water.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)

        End If
        For ii = 0 To MyW.Nd
            If MyW.EL(ii) < MyST.SurfaceL(S1).Y Then
                MyW.SpLI(ii).IsActive(L) = True
                MyW.SpLJ(ii).IsActive(L) = True

            End If
            If MyW.EL(ii) > MyST.SurfaceL(S1).Y Then
                MyW.SpLI(ii).IsActive(L) = False
                MyW.SpLJ(ii).IsActive(L) = False
            End If
            If MyW.EL(ii) = MyST.SurfaceL(S1).Y Then
                MyW.SpLI(ii).IsActive(L) = False
                MyW.SpLJ(ii).IsActive(L) = True
            End If


            ' The right side follows the same three-way rule against SurfaceR(S2).Y.
            If MyW.EL(ii) < MyST.SurfaceR(S2).Y Then
                MyW.SpRI(ii).IsActive(L) = True
                MyW.SpRJ(ii).IsActive(L) = True

            End If
            If MyW.EL(ii) > MyST.SurfaceR(S2).Y Then
                MyW.SpRI(ii).IsActive(L) = False
                MyW.SpRJ(ii).IsActive(L) = False
            End If
            If MyW.EL(ii) = MyST.SurfaceR(S2).Y Then
                MyW.SpRI(ii).IsActive(L) = False
                MyW.SpRJ(ii).IsActive(L) = True
            End If

            ' The flags are reset before each test so any earlier value is cleared; a node exactly
            ' at the water level counts as not submerged.
            MyW.SpLI(ii).IsSubmerged(L) = False
            MyW.SpLJ(ii).IsSubmerged(L) = False
            If MyW.EL(ii) < ZWT Then
                MyW.SpLI(ii).IsSubmerged(L) = True
                MyW.SpLJ(ii).IsSubmerged(L) = True
            End If


            MyW.SpRI(ii).IsSubmerged(L) = False
            MyW.SpRJ(ii).IsSubmerged(L) = False
            ' Right springs are compared with ZWTx, which can differ from the left level, so the
            ' two sides of one node may differ in submergence.
            If MyW.EL(ii) < ZWTx Then
                MyW.SpRI(ii).IsSubmerged(L) = True
                MyW.SpRJ(ii).IsSubmerged(L) = True
            End If


        Next
        Try
            'We need to verify this has been called every time and in the correct location in the search.  Cannot believe this hasn't 
            'always been a problem before but just realized it was not called when I changed the number of layers in the profile.
            If Not DS.WallElements Is Nothing Then
                ' This runs after the surface-based flags, so a spring it deactivates above the
                ' wall top is not switched back on by the loop above. It is skipped when
                ' WallElements is Nothing, and any exception it throws is ignored.
                DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(L, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
            End If
        Catch ex As Exception

        End Try
    End Sub
End Module
