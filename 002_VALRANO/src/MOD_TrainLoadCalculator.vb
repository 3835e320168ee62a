' Turns train track loads into surcharges for the wall analysis and for the finite element model.
' For one stage, CalculateTrainTrackLoads passes each track load to CalculateTrainTrackLoad. That
' method checks stage activity and whether the wall is involved, then picks load factors and a
' distribution approach from the type codes. It then calls CalculateTrainTrackStageLoads for the
' rail loads and CalculateTrainEmbankmentLoad for the ballast weight. Both build line or strip
' surcharges and pass them to Calculate_LineSurcharge or Calculate_StripSurcharge together with
' the by-reference wall results. The FEM methods instead build stage-indexed load objects for
' every stage and append them to a caller-supplied list, running no calculation.
Option Explicit On

Imports ValraNo.MOD_TrainLoads
Imports ValraNo.ModMain
Imports ValraNo.MODsoils
Imports ValraNo.MOD_Walls
Imports ValraNo.MOD_SoilCodes
Imports ValraNo.MOD_StageClass
Imports ValraNo.MOD_BoringClass
Imports ValraNo.MOD_WallTemplate
Imports ValraNo.MOD_XmlResults
Imports ValraNo.MOD_ScratchWriter
Imports VALRANO.MOD_3D_Project
Module MOD_TrainLoadCalculator
    ''' <summary>
    ''' Holds only shared methods and no instance fields, so every call works solely on the
    ''' arguments it receives.
    ''' </summary>
    Public Class TrainLoadCalculator
        ''' <summary>
        ''' Runs the limit-equilibrium train load calculation for one stage MyN and one wall Windex
        ''' over every track load in T, forwarding all remaining arguments unchanged.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackLoads(ByRef T As List(Of TrainTrackLoad), ByVal MyN As Integer, ByRef MyW As WallResults,
                                                   ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection,
                                                   ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                                   ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                                   ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils() As Soil,
                                                   ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' An empty list does nothing and leaves the wall results untouched.
            If T.Count = 0 Then Exit Sub
            ' Loads are handled in list order with the same by-reference arguments, so their
            ' contributions to MyW, EchoString and the XML record build up one after another.
            For sidx As Integer = 0 To T.Count - 1
                CalculateTrainTrackLoad(T(sidx), MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side,
                                        UseStandardFactorB, StandardFactor, OptRecordXML, MyXML, MyB, MySoils, MyWinst, MyWsec, MyScratch, P3)
            Next

        End Sub
        ''' <summary>
        ''' Filters one track load by stage and wall, derives the factors for its rail and
        ''' embankment parts, and runs those two parts in sequence.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackLoad(ByRef T As TrainTrackLoad, ByVal MyN As Integer, ByRef MyW As WallResults,
                                                  ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection,
                                                  ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                                  ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                                  ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyB As Boring, ByRef MySoils() As Soil,
                                                  ByRef MyWinst As WallInstance, ByRef MyWsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' Stages past the end of the activity list reuse its last flag; with three flags and
            ' MyN = 5, Nidx becomes 2.
            Dim Nidx As Integer = Math.Min(MyN, T.IsActive.Count - 1)
            If T.IsActive(Nidx) = False Then Exit Sub
            ' The load only affects walls that the section reports at the load's reference x, so
            ' other walls return without change.
            Dim WList As List(Of Integer) = DS.ListOfWallsAtX(T.X, 0)
            If WList.Contains(Windex) = False Then Exit Sub
            Dim LoadFactor As Double = 1.0
            Dim OptUseDistributionApproach As Integer = 0
            ' TrainLoadType selects the factor for the rail loads. Codes 0 to 3 are fixed here,
            ' and any other code falls back to the section's surcharge distribution option.
            Select Case T.TrainLoadType
                Case 0
                    ' Type 0 doubles the rail load and keeps distribution approach 0.
                    LoadFactor = 2.0
                Case 1
                    LoadFactor = 1.0
                Case 2
                    'LinearLoadConsistent
                    OptUseDistributionApproach = 2
                ' Type 2 keeps factor 1.0 and forces distribution approach 2.
                Case 3
                    ' Type 3 doubles the load and scales it by T.LoadFactorArema; for example, 1.2
                    ' gives a factor of 2.4.
                    LoadFactor = 2.0 * T.LoadFactorArema
                Case Else
                    OptUseDistributionApproach = DS.OptUseDistributionSurchargeApproachLEM
            End Select
            ' Rigidity equations are switched off for the rail part. LoadFactor scales every rail
            ' load inside the called method.
            CalculateTrainTrackStageLoads(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side,
                                         UseStandardFactorB, StandardFactor, False, OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, MyWsec, LoadFactor, MyScratch, P3)
            ' The factor and the approach are reset so that the rail part's choice does not carry
            ' into the embankment part.
            Dim LoadFactorE As Double = 1.0
            OptUseDistributionApproach = 0
            ' EmbankmentLoadType chooses separately for the ballast. Code 3 doubles the weight,
            ' code 0 selects approach 2, code 1 selects approach 3, and other codes use the
            ' section option.
            Select Case T.EmbankmentLoadType
                Case 3
                    LoadFactorE = 2.0
                ' Code 2 keeps factor 1.0 and approach 0.
                Case 2

                Case 0
                    OptUseDistributionApproach = 2
                Case 1
                    OptUseDistributionApproach = 3
                Case Else
                    OptUseDistributionApproach = DS.OptUseDistributionSurchargeApproachLEM
            End Select
            ' Runs after the rail loads so that both contributions land on the same wall results
            ' for this stage.
            CalculateTrainEmbankmentLoad(T, MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side,
                                         UseStandardFactorB, StandardFactor, False, OptRecordXML, MyXML, OptUseDistributionApproach, MyB, MySoils, MyWinst, LoadFactorE, MyScratch, P3)


        End Sub
        ''' <summary>
        ''' Models the embankment above its base line as a chain of trapezoidal surface strips, one
        ''' per pair of adjacent base points, each carrying the weight of the soil column above it.
        ''' </summary>
        Public Shared Sub CalculateTrainEmbankmentLoad(ByRef T As TrainTrackLoad, ByVal MyN As Integer, ByRef MyW As WallResults,
                                                  ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection,
                                                  ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                                  ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean,
                                                  ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef MyWinst As WallInstance,
                                                  ByRef LF_ADDITIONAL As Double,
                                                  ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            ' Without an embankment flag, base point data, or base points for this stage, no load
            ' is added.
            If T.HasEmbankment = False Then Exit Sub
            If T.EmbankBasePT Is Nothing Then Exit Sub
            If T.EmbankBasePT(MyN).PT.Count = 0 Then Exit Sub
            Dim Ytop1 As Double, Ytop2 As Double
            Dim a, b As Double, qL As Double, qR As Double
            ' Ballast unit weight converted by the project's conversion factor, so strip
            ' intensities come out in the project's pressure units.
            Dim gammaE As Double = T.gammaBallast * DS.ProjectInfo.ConvG
            ' Each segment runs from point i to point i+1, so a base line with a single point
            ' produces no strips.
            For i = 0 To T.EmbankBasePT(MyN).PT.Count - 2
                Dim MyS As New Surcharge
                MyS.Type = 0
                MyS.IsSurface = True
                ModMain.Redim_SurchargeNstages(MyS, DS.GetNumberOfStages)
                MyS.X(0) = T.EmbankBasePT(MyN).PT(i).X
                MyS.X(1) = T.EmbankBasePT(MyN).PT(i + 1).X
                MyS.Name = "Embankment load from x=" & Math.Round(MyS.X(0), 3) & " to x=" & Math.Round(MyS.X(1), 3)
                ' The top of the embankment is sampled at each end of the segment to get the
                ' column height there.
                Ytop1 = T.TopEmbankmentElevAtX(MyS.X(0), MyN)
                Ytop2 = T.TopEmbankmentElevAtX(MyS.X(1), MyN)
                ' Intensity is unit weight times height times factor, clipped at zero where the
                ' top lies below the base. For example, gammaE 20, top 5 and base 3 give 40 when
                ' the factor is 1.
                a = Math.Max(gammaE * (Ytop1 - T.EmbankBasePT(MyN).PT(i).Y) * LF_ADDITIONAL, 0)
                b = Math.Max(gammaE * (Ytop2 - T.EmbankBasePT(MyN).PT(i + 1).Y) * LF_ADDITIONAL, 0)
                MyS.qZ(0, MyN) = a
                MyS.qZ(1, MyN) = b
                ' The strip is live only at the current stage and belongs only to this wall.
                MyS.IsActive(MyN) = True
                MyS.WallIndex = Windex
                MyS.WallIndexList = New List(Of Integer)
                MyS.WallIndexList.Add(Windex)
                ' Adjusted against the section before the strip calculation uses it.
                AdjustSurfaceSurcharge(MyS, DS)

                ' Rigidity equations are passed on from the caller, and the segment index i
                ' identifies the strip to the calculation.
                Calculate_StripSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side,
                                     UseStandardFactorB, StandardFactor, False, True, UseRigidityEquationsB, OptRecordXML, MyXML, OptUseDistributionApproach,
                                     MyB, MySoils, MyWinst, MyS, i, 1.0,
                                     MyScratch, P3)
            Next
        End Sub

        ''' <summary>
        ''' Builds one entry per track position, holding its x, its ground elevation and its load.
        ''' It then applies each entry either as a line load or, when the embankment spreads train
        ''' load to its base, as a linear strip between two ground points.
        ''' </summary>
        Public Shared Sub CalculateTrainTrackStageLoads(ByRef T As TrainTrackLoad, ByVal MyN As Integer, ByRef MyW As WallResults,
                                                  ByRef MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection,
                                                  ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                                  ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef UseRigidityEquationsB As Boolean,
                                                  ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef MyWinst As WallInstance,
                                                  ByRef MyWsec As Wall, ByRef LF_ADDITIONAL As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim y As Double
            Dim Lindex As Integer
            Dim LineGroundY As List(Of Double) = New List(Of Double)
            Dim LineGroundX As List(Of Double) = New List(Of Double)
            Dim LineGroundP As List(Of Double) = New List(Of Double)
            ' Stays False unless the load has an embankment set to distribute train load to its
            ' base.
            Dim ApplyAsEmbankmentLoad As Boolean
            ' With an embankment, every track sits at the fixed elevation T.EL, whether or not the
            ' load is later spread to the base.
            If T.HasEmbankment Then
                If T.EmbankTrain_DistributeToBase = True Then ApplyAsEmbankmentLoad = True
                y = T.EL
                For i = 0 To T.Trains.Count - 1
                    Dim XL As List(Of Double) = T.Trains(i).GetListOfTrackPositions(T.X)
                    LineGroundX.AddRange(XL)
                    ' Y and P get exactly two entries per train here, so the three lists stay
                    ' index-aligned only when each train yields two track positions.
                    LineGroundY.Add(T.EL)
                    LineGroundY.Add(T.EL)
                    LineGroundP.Add(T.Trains(i).F)
                    LineGroundP.Add(T.Trains(i).F)
                Next
            Else
                ' Without an embankment, each track position takes the ground surface elevation at
                ' its x for stage MyN.
                For i = 0 To T.Trains.Count - 1
                    Dim XL As List(Of Double) = T.Trains(i).GetListOfTrackPositions(T.X)
                    LineGroundX.AddRange(XL)
                    For j = 0 To XL.Count - 1
                        y = Y_SurfaceGeneral(MyN, XL(j), DS, P3)
                        LineGroundY.Add(y)
                        LineGroundP.Add(T.Trains(i).F)
                    Next
                Next
            End If
            ' Line load path: each track becomes a surface line load of the train's force times
            ' LF_ADDITIONAL.
            If ApplyAsEmbankmentLoad = False Then
                For Lindex = 0 To LineGroundX.Count - 1
                    Dim myL As New LineLoad
                    ' Stage arrays are sized from MyN here, which is enough because only index MyN
                    ' is written.
                    RedimLineLoad(myL, MyN)
                    myL.X = LineGroundX(Lindex)
                    myL.Z(MyN) = LineGroundY(Lindex)
                    myL.IsSurface = True
                    myL.IsActive(MyN) = True
                    myL.WallIndex = Windex
                    myL.Pz(MyN) = LineGroundP(Lindex) * LF_ADDITIONAL
                    myL.name = "Track from left " & Lindex + 1 & ", Load= " & Math.Round(myL.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    ' Lindex identifies the load to the line surcharge calculation; the extra
                    ' factor is 1.0 because LF_ADDITIONAL is already applied to Pz.
                    Calculate_LineSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side,
                                        UseStandardFactorB, StandardFactor, False, MyXML, OptUseDistributionApproach,
                                        MyB, MySoils, MyWinst, MyWsec, myL, Lindex, 1.0, MyScratch, P3)
                Next

            Else
                ' The ground surface for stage MyN is turned into coordinate arrays for the
                ' intersection searches below.
                Dim MySlidingSurfaceGround As New SlidingSurface
                Dim GSx() As Double, GSy() As Double
                MySlidingSurfaceGround.SetGroundSurfaceArray(MyN, DS, GSx, GSy, True)
                For Lindex = 0 To LineGroundX.Count - 1
                    Dim myL As New LineLoad
                    RedimLineLoad(myL, DS.GetNumberOfStages)
                    myL.X = LineGroundX(Lindex)
                    myL.Z(MyN) = LineGroundY(Lindex)
                    myL.IsSurface = True
                    myL.IsActive(MyN) = True
                    myL.WallIndex = Windex
                    myL.Pz(MyN) = LineGroundP(Lindex) * LF_ADDITIONAL
                    myL.name = "Track from left " & Lindex + 1 & ", Load= " & Math.Round(myL.Pz(MyN), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    Dim FlagFind As Boolean, CodeIndex As Integer
                    Dim BBleft As Dpoint, BBright As Dpoint, LeftXmin As Integer
                    'find the point on the ground to the left
                    FlagFind = Find_Line_SurfaceIntersectionFromPoint(LineGroundX(Lindex), LineGroundY(Lindex), 1.0, BBleft.X, BBleft.Y, GSx, GSy, True, CodeIndex, LeftXmin)
                    If FlagFind = True Then
                    Else
                        BBleft.X = LineGroundX(Lindex)
                        BBleft.Y = LineGroundY(Lindex)
                    End If
                    'find the point on the ground to the right
                    FlagFind = Find_Line_SurfaceIntersectionFromPoint(LineGroundX(Lindex), LineGroundY(Lindex), -1.0, BBright.X, BBright.Y, GSx, GSy, True, CodeIndex, LeftXmin)
                    If FlagFind = True Then
                    Else
                        BBright.X = LineGroundX(Lindex)
                        BBright.Y = LineGroundY(Lindex)
                    End If
                    ' Average intensity is the factored load spread over the horizontal distance
                    ' between the two ground points.
                    Dim g As Double = myL.Pz(MyN) / (BBright.X - BBleft.X)
                    ' Mid-height of the two ground points, used to skew the intensity toward the
                    ' side with the larger drop.
                    Dim yC As Double = 0.5 * (BBright.Y + BBleft.Y)
                    ' Each side's intensity scales g by the track's height above yC relative to
                    ' its height above that side's point. For example, with the load at y = 2 and
                    ' both points at y = 0, both sides equal g. A side level with the track gets
                    ' plain g.
                    Dim qLz As Double = If(LineGroundY(Lindex) = BBleft.Y, g, g * (LineGroundY(Lindex) - yC) / (LineGroundY(Lindex) - BBleft.Y))
                    Dim qRz As Double = If(LineGroundY(Lindex) = BBright.Y, g, g * (LineGroundY(Lindex) - yC) / (LineGroundY(Lindex) - BBright.Y))

                    ' The intensities found above are applied as a linearly varying surface strip
                    ' from BBleft.X to BBright.X, active only at MyN.
                    Dim MyS As New Surcharge
                    MyS.Type = 1        'linearly distributed
                    MyS.IsSurface = True
                    Redim_SurchargeNstages(MyS, DS.GetNumberOfStages)
                    MyS.X(0) = BBleft.X
                    MyS.X(1) = BBright.X
                    MyS.Name = "Train load distributed from x=" & Math.Round(MyS.X(0), 3) & " to x=" & Math.Round(MyS.X(1), 3)
                    MyS.qZ(0, MyN) = qLz
                    MyS.qZ(1, MyN) = qRz
                    MyS.IsActive(MyN) = True
                    MyS.WallIndex = Windex
                    MyS.WallIndexList = New List(Of Integer)
                    MyS.WallIndexList.Add(Windex)
                    AdjustSurfaceSurcharge(MyS, DS)
                    ' Rigidity equations come from the caller; Lindex identifies the strip.
                    Calculate_StripSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side,
                                     UseStandardFactorB, StandardFactor, False, True, UseRigidityEquationsB, OptRecordXML, MyXML, OptUseDistributionApproach,
                                     MyB, MySoils, MyWinst, MyS, Lindex, 1.0,
                                     MyScratch, P3)
                Next
            End If

        End Sub

        ''' <summary>
        ''' FEM entry point. It appends the rail loads first and then the embankment strips for all
        ''' stages, both with factor 1.0.
        ''' </summary>
        Shared Sub CalculateTrainTrackLoadFEM(ByRef Loads As List(Of Object), ByRef T As TrainTrackLoad, ByRef DS As DesignSection,
                                           ByRef P3 As Project3D_Deep)
            'add list of loading elements to project
            'line load
            CalculateTrainTrackStageLoadsFEM(Loads, T, DS, 1.0, P3)
            CalculateTrainEmbankmentLoadFEM(Loads, T, DS, 1.0)
        End Sub

        ''' <summary>
        ''' FEM counterpart of CalculateTrainEmbankmentLoad. It creates separate strips for every
        ''' stage where the load is active, instead of for one stage.
        ''' </summary>
        Shared Sub CalculateTrainEmbankmentLoadFEM(ByRef Loads As List(Of Object), ByRef T As TrainTrackLoad, ByRef DS As DesignSection,
                                            ByRef LF_ADDITIONAL As Double)

            If T.HasEmbankment = False Then Exit Sub
            If T.EmbankBasePT Is Nothing Then Exit Sub
            Dim Ytop1 As Double, Ytop2 As Double
            Dim a, b As Double, qL As Double, qR As Double
            ' Stages run from 0 through GetNumberOfStages inclusive, so IsActive and EmbankBasePT
            ' must hold that many plus one entries.
            For StageIndex = 0 To DS.GetNumberOfStages
                If T.IsActive(StageIndex) = True Then
                    Dim gammaE As Double = T.gammaBallast * DS.ProjectInfo.ConvG
                    For i = 0 To T.EmbankBasePT(StageIndex).PT.Count - 2
                        Dim MyS As New Surcharge
                        MyS.Type = 0
                        MyS.IsSurface = False
                        Redim_SurchargeNstages(MyS, DS.GetNumberOfStages)
                        ' Each strip is switched on only for the stage whose geometry it carries.
                        For StageIndexJ As Integer = 0 To DS.GetNumberOfStages
                            If StageIndexJ <> StageIndex Then
                                MyS.IsActive(StageIndexJ) = False
                            Else
                                MyS.IsActive(StageIndexJ) = True
                            End If
                        Next
                        MyS.Type = 0
                        MyS.IsSurface = True
                        Redim_SurchargeNstages(MyS, DS.GetNumberOfStages)
                        MyS.X(0) = T.EmbankBasePT(StageIndex).PT(i).X
                        MyS.X(1) = T.EmbankBasePT(StageIndex).PT(i + 1).X
                        MyS.Name = "Embankment load from x=" & Math.Round(MyS.X(0), 3) & " to x=" & Math.Round(MyS.X(1), 3)
                        Ytop1 = T.TopEmbankmentElevAtX(MyS.X(0), StageIndex)
                        Ytop2 = T.TopEmbankmentElevAtX(MyS.X(1), StageIndex)
                        a = Math.Max(gammaE * (Ytop1 - T.EmbankBasePT(StageIndex).PT(i).Y) * LF_ADDITIONAL, 0)
                        b = Math.Max(gammaE * (Ytop2 - T.EmbankBasePT(StageIndex).PT(i + 1).Y) * LF_ADDITIONAL, 0)
                        MyS.qZ(0, StageIndex) = a
                        MyS.qZ(1, StageIndex) = b
                        MyS.IsActive(StageIndex) = True
                        ' A wall index of -1 and an empty wall list leave the strip attached to no
                        ' particular wall.
                        MyS.WallIndex = -1
                        MyS.WallIndexList = New List(Of Integer)
                        AdjustSurfaceSurcharge(MyS, DS)
                        ' Wrapped as a distributed soil load and appended to the shared FEM load
                        ' list.
                        Loads.Add(New DistributedLoadSoil(MyS))
                    Next

                End If
            Next

        End Sub

        ''' <summary>
        ''' FEM counterpart of CalculateTrainTrackStageLoads. One set of line loads and strips,
        ''' sized two per train, is reused across all stages, and each stage writes its own indexed
        ''' slots. Loads is a reference type, so Add reaches the caller's list even though it is
        ''' passed ByVal.
        ''' </summary>
        Shared Sub CalculateTrainTrackStageLoadsFEM(ByVal Loads As List(Of Object), ByRef T As TrainTrackLoad, ByRef DS As DesignSection,
                                         ByRef LF_ADDITIONAL As Double, ByRef P3 As Project3D_Deep)
            Dim y As Double
            Dim Tindex As Integer
            ' Two line loads per train, matching the two track positions expected per train;
            ' position index Tindex maps directly to array index.
            Dim MyL(2 * T.Trains.Count - 1) As LineLoad
            For i = 0 To T.Trains.Count - 1
                MyL(2 * i) = New LineLoad
                MyL(2 * i + 1) = New LineLoad
                RedimLineLoad(MyL(2 * i), DS.GetNumberOfStages)
                RedimLineLoad(MyL(2 * i + 1), DS.GetNumberOfStages)
            Next
            ' A parallel set of linearly distributed surface strips, used only when train load is
            ' spread to the embankment base.
            Dim MyS(2 * T.Trains.Count - 1) As Surcharge
            For i = 0 To T.Trains.Count - 1
                MyS(2 * i) = New Surcharge
                MyS(2 * i).Type = 1
                MyS(2 * i).IsSurface = True
                MyS(2 * i).IsOnWall = False
                Redim_SurchargeNstages(MyS(2 * i), DS.GetNumberOfStages)
                MyS(2 * i + 1) = New Surcharge
                MyS(2 * i + 1).Type = 1
                MyS(2 * i + 1).IsSurface = True
                MyS(2 * i + 1).IsOnWall = False
                Redim_SurchargeNstages(MyS(2 * i + 1), DS.GetNumberOfStages)
            Next
            ' For each stage the position lists are rebuilt from scratch, and only that stage's
            ' slots are filled.
            For StageIndex = 0 To DS.GetNumberOfStages
                Dim LineGroundY As List(Of Double) = New List(Of Double)
                Dim LineGroundX As List(Of Double) = New List(Of Double)
                Dim LineGroundP As List(Of Double) = New List(Of Double)
                ' When the track load is active at this stage, every prepared line load and strip
                ' is marked active there too, whichever set is used at the end.
                If T.IsActive(StageIndex) = True Then
                    For j = 0 To MyL.GetUpperBound(0)
                        MyL(j).IsActive(StageIndex) = True
                        MyS(j).IsActive(StageIndex) = True
                    Next
                End If
                Dim ApplyAsEmbankmentLoad As Boolean
                If T.HasEmbankment Then
                    If T.EmbankTrain_DistributeToBase = True Then

                        ApplyAsEmbankmentLoad = True
                        y = T.EL
                        For i = 0 To T.Trains.Count - 1
                            Dim XL As List(Of Double) = T.Trains(i).GetListOfTrackPositions(T.X)
                            LineGroundX.AddRange(XL)
                            LineGroundY.Add(T.EL)
                            LineGroundY.Add(T.EL)
                            LineGroundP.Add(T.Trains(i).F)
                            LineGroundP.Add(T.Trains(i).F)
                        Next
                    Else
                        ' Unlike the single-stage method, an embankment that does not spread to
                        ' its base takes the surface elevation at each track here rather than
                        ' T.EL.
                        For i = 0 To T.Trains.Count - 1
                            Dim XL As List(Of Double) = T.Trains(i).GetListOfTrackPositions(T.X)
                            LineGroundX.AddRange(XL)
                            For j = 0 To XL.Count - 1
                                y = Y_SurfaceGeneral(StageIndex, XL(j), DS, P3)
                                LineGroundY.Add(y)
                                LineGroundP.Add(T.Trains(i).F)
                            Next
                        Next
                    End If
                Else
                    For i = 0 To T.Trains.Count - 1
                        Dim XL As List(Of Double) = T.Trains(i).GetListOfTrackPositions(T.X)
                        LineGroundX.AddRange(XL)
                        For j = 0 To XL.Count - 1
                            y = Y_SurfaceGeneral(StageIndex, XL(j), DS, P3)
                            LineGroundY.Add(y)
                            LineGroundP.Add(T.Trains(i).F)
                        Next
                    Next
                End If
                If ApplyAsEmbankmentLoad = False Then
                    For Tindex = 0 To LineGroundX.Count - 1
                        ' X and name hold a single value per object, so each stage overwrites
                        ' them; Z and Pz keep per-stage values.
                        MyL(Tindex).X = LineGroundX(Tindex)
                        MyL(Tindex).Z(StageIndex) = LineGroundY(Tindex)
                        MyL(Tindex).IsSurface = True
                        MyL(Tindex).Pz(StageIndex) = LineGroundP(Tindex) * LF_ADDITIONAL
                        MyL(Tindex).name = "Track from left " & Tindex + 1 & ", Load= " & Math.Round(MyL(Tindex).Pz(StageIndex), DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitWL
                    Next
                Else
                    ' Ground surface arrays for this stage, used to find the strip ends on each
                    ' side of the track.
                    Dim MySlidingSurfaceGround As New SlidingSurface
                    Dim GSx() As Double, GSy() As Double
                    MySlidingSurfaceGround.SetGroundSurfaceArray(StageIndex, DS, GSx, GSy, True)
                    For Tindex = 0 To LineGroundX.Count - 1
                        Dim TotalLoad As Double = LineGroundP(Tindex) * LF_ADDITIONAL
                        Dim FlagFind As Boolean, CodeIndex As Integer
                        Dim BBleft As Dpoint, BBright As Dpoint, LeftXmin As Integer
                        'find the point on the ground to the left
                        FlagFind = Find_Line_SurfaceIntersectionFromPoint(LineGroundX(Tindex), LineGroundY(Tindex), 1.0, BBleft.X, BBleft.Y, GSx, GSy, True, CodeIndex, LeftXmin)
                        If FlagFind = True Then
                        Else
                            BBleft.X = LineGroundX(Tindex)
                            BBleft.Y = LineGroundY(Tindex)
                        End If
                        'find the point on the ground to the right
                        FlagFind = Find_Line_SurfaceIntersectionFromPoint(LineGroundX(Tindex), LineGroundY(Tindex), -1.0, BBright.X, BBright.Y, GSx, GSy, True, CodeIndex, LeftXmin)
                        If FlagFind = True Then
                        Else
                            BBright.X = LineGroundX(Tindex)
                            BBright.Y = LineGroundY(Tindex)
                        End If
                        ' The same average intensity as in the single-stage method, using the
                        ' factored load over the strip width.
                        Dim g As Double = TotalLoad / (BBright.X - BBleft.X)
                        Dim yC As Double = 0.5 * (BBright.Y + BBleft.Y)
                        ' Traced as in the single-stage method. For example, a track at y = 2
                        ' between ground points both at y = 0 gives qLz = qRz = g.
                        Dim qLz As Double = g * (LineGroundY(Tindex) - yC) / (LineGroundY(Tindex) - BBleft.Y)
                        Dim qRz As Double = g * (LineGroundY(Tindex) - yC) / (LineGroundY(Tindex) - BBright.Y)

                        MyS(Tindex).X(0) = BBleft.X
                        MyS(Tindex).X(1) = BBright.X
                        MyS(Tindex).Name = "Train load distributed from x=" & Math.Round(MyS(Tindex).X(0), 3) & " to x=" & Math.Round(MyS(Tindex).X(1), 3)
                        ' Here the strip ends also record their ground elevations for this stage.
                        MyS(Tindex).Z(0, StageIndex) = BBleft.Y
                        MyS(Tindex).Z(1, StageIndex) = BBright.Y
                        MyS(Tindex).qZ(0, StageIndex) = qLz
                        MyS(Tindex).qZ(1, StageIndex) = qRz

                        AdjustSurfaceSurcharge(MyS(Tindex), DS)

                    Next

                End If
            Next
            ' Only one set is handed to the FEM list: strips when train load is spread to the
            ' embankment base, otherwise the line loads as point soil loads.
            If T.HasEmbankment = True And T.EmbankTrain_DistributeToBase = True Then
                For Tindex = 0 To MyS.GetUpperBound(0)
                    Loads.Add(New DistributedLoadSoil(MyS(Tindex)))
                Next

            Else
                For Tindex = 0 To MyL.GetUpperBound(0)
                    Loads.Add(New PointLoadSoil(MyL(Tindex)))
                Next
            End If


        End Sub


    End Class

End Module
