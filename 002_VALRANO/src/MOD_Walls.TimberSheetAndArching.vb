' Checks two kinds of retaining wall. The first routine works out the unbraced lengths of a timber
' sheet wall at each node, from the active supports down to the excavation level. It then asks a
' timber pile design object for the moment capacity and stress check at each node and stage. The
' second routine treats the unreinforced concrete between secant piles as a curved arch spanning
' between the primary piles. It finds the arch geometry once, then for every active stage writes
' the shear and the inner and outer fibre stress ratios into the wall results. Both routines only
' fill arrays in the result objects passed in, and the second one echoes each step of its working
' to the scratch writer when one is given.
Imports System.Math
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_Materials
Imports System.Collections.Generic
Imports VALRANO.MOD_SteelBeamFlex
Imports VALRANO.MOD_Loads
Partial Module MOD_Walls

    ''' <summary>
    ''' Fills MultL, MultR and StressCheck for every wall node of stage MyN. Two length arrays are
    ''' built first: LLocal is the span between supports, used as Lx, and LLocal2 is the section's
    ''' Lb, used as Lb and Ly. Each node is then sent through TimberPileSTRdesign.Analyze with its
    ''' factored moment and axial load.
    ''' </summary>
    Sub TIMBERSHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByRef MyU As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef FS_STR_WALL As Double, ByRef MyWsec As Wall, ByRef P3 As Project3D_Deep)
        ' Each support found gets an entry in both arrays at the same index, so the sort below
        ' must swap both arrays together to keep a node paired with its support.
        Dim arch2beam(), tap2sup() As Integer 'Using arch2beam(IT) track the top iAtEL index identifyng the pile in X location where IT is the iAtEL index
        'Using tap2sup(N) tracks support N index in the support object 
        Dim NT As Integer = -1
        ' LLocal and LLocal2 are sized 0..Nd, so they have one slot per wall node index used in
        ' the loops below.
        Dim Nd As Integer = MyW.Nd
        Dim LLocal(Nd), LLocal2(Nd) As Double
        'find supports within X local
        Try
            ' Only supports active in this stage and attached at either end to this wall are
            ' collected; any exception while collecting is treated as having no supports.
            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) Then
                    If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                        NT += 1
                        ReDim Preserve arch2beam(NT), tap2sup(NT)
                        arch2beam(NT) = Find_iAtEL(MyW, MySP(i).Z) 'get approximate locaiton in the wall that is closest to top of pile
                        tap2sup(NT) = i 'track support index location
                    End If
                End If
            Next
        Catch
            NT = -1
        End Try
        Dim ELST As Double
        Try
            ' With no supports, nodes at or above ELST take the full height from the wall top down
            ' to ELST, at least 1.0, as their span. Lower nodes get 1.0. The jump skips the
            ' support-based spans.
            If NT < 0 Then 'no supports
                Dim Elo As Integer = MyST.SurfaceL.GetUpperBound(0)
                ' ELST is the lower of the last point of the left surface and the first point of
                ' the right surface, which are the two surface points closest to the wall.
                ELST = Min(MyST.SurfaceL(Elo).Y, MyST.SurfaceR(0).Y)
                For i = 0 To MyW.Nd
                    If MyW.EL(i) >= ELST Then
                        LLocal(i) = Max(MyW.EL(0) - ELST, 1.0#)
                        LLocal2(i) = MyWsec.Lb
                    Else
                        LLocal(i) = 1.0#
                        LLocal2(i) = 1.0#
                    End If
                Next
                GoTo GoNoSupports
            End If
        Catch
        End Try
        'There are supports
        Dim A, FEL As Integer
        ' Sorts supports by node index from top to bottom, swapping support indexes in step. For
        ' example, nodes [7,3] with supports [0,1] become [3,7] with [1,0].
        For j = 0 To NT
            For i = j To NT
                If arch2beam(j) > arch2beam(i) Then
                    A = arch2beam(j)
                    FEL = tap2sup(j)
                    arch2beam(j) = arch2beam(i)
                    tap2sup(j) = tap2sup(i)
                    arch2beam(i) = A
                    tap2sup(i) = FEL
                End If
            Next
        Next
        ' Because the list is sorted, the first support past the excavation node truncates the
        ' rest. If even the first one is below, NT becomes -1 and only the excavation entry added
        ' next remains.
        Dim EXC As Integer = MyW.iExc(MyN)
        For i = 0 To NT
            If arch2beam(i) > EXC Then 'remove any support below the excavation line
                NT = i - 1
                ReDim Preserve arch2beam(NT), tap2sup(NT)
                Exit For
            End If
        Next
        'add elevation of the excavation line bottom
        NT += 1
        ReDim Preserve arch2beam(NT)
        arch2beam(NT) = MyW.iExc(MyN)
        Dim jt As Integer = MyST.SurfaceL.GetUpperBound(0)
        ELST = Min(MyST.SurfaceL(jt).Y, MyST.SurfaceR(0).Y)
        Dim LIL As Double
        Try
            ' Spans are assigned walking down the nodes. For example, with arch2beam = [3,7,10],
            ' nodes 0..4 get EL(0)-EL(3), nodes 5..8 get EL(3)-EL(7), and nodes 9..10 get
            ' EL(7)-EL(10). The node right after a support still gets the span above it, because
            ' the span is advanced after assignment.
            LIL = MyW.EL(0) - MyW.EL(arch2beam(0)) 'initial distance from top (st surface) to first support
            Dim T As Integer = 0
            For i = 0 To MyW.Nd
                If i <= MyW.iExc(MyN) Then 'only until excavation inclusive
                    LLocal(i) = LIL
                    LLocal2(i) = MyWsec.Lb 'Initial distance from top to first support
                    If i > arch2beam(T) And NT > 0 Then
                        T += 1
                        LIL = MyW.EL(arch2beam(T - 1)) - MyW.EL(arch2beam(T))
                    End If
                Else
                    LLocal(i) = 1.0#
                    LLocal2(i) = 1.0#
                End If
                ' Clamping to Lb means no node, including those below the excavation set to 1.0,
                ' is checked with a length shorter than the section's Lb.
                LLocal(i) = Max(LLocal(i), MyWsec.Lb)
                LLocal2(i) = Max(LLocal2(i), MyWsec.Lb)
            Next
        Catch
            ' Fallback when span assignment fails: every node down to the excavation uses the
            ' whole height from the top to the excavation level.
            LIL = MyW.EL(0) - MyW.EL(MyW.iExc(MyN))
            For i = 0 To MyW.Nd 'only until excavation inclusive
                If i <= MyW.iExc(MyN) Then
                    LLocal(i) = LIL
                    LLocal2(i) = MyWsec.Lb 'Initial distance from top to first support
                Else
                    LLocal(i) = 1.0#
                    LLocal2(i) = 1.0#
                End If
            Next
        End Try
GoNoSupports:
        Dim Bch As Beam_Check
        ' Effective length factors, moment coefficients and Cb are all fixed at 1.0, so the
        ' lengths above are used unmodified.
        Bch.Kx = 1.0#
        Bch.Ky = 1.0#
        Bch.CmX = 1.0#
        Bch.CmY = 1.0#
        Bch.Cb = 1.0#
        'determine a factor to be applied to all wall loads
        Dim ReductionFactorOnAllAnchorLoads As Double = 1.0#
        Dim StrAnchorLoads As String = ""
        ' For codes that are not service-level, moment and axial load are both multiplied by
        ' FS_STR_WALL. For example, FS=1.5 turns M=10 into Mx=15.
        If TimberCodes(DS.TimberCodeIndex).IsService = False Then
            ReductionFactorOnAllAnchorLoads *= FS_STR_WALL
            StrAnchorLoads = "Safety factor applied on wall loads FS= " + Round(FS_STR_WALL, 3).ToString
        End If
        Dim AT As New TimberPileSTRdesign
        ' Width and spacing are converted with ConvLD, and Area is their product. SS is also
        ' passed to Analyze as a separate argument.
        Dim AA As Double = MyWsec.W * DS.ProjectInfo.ConvLD
        Dim SS As Double = MyWsec.S * DS.ProjectInfo.ConvLD
        Dim Area As Double = SS * AA
        Dim WallComp As Boolean = False 'test if pile is under tension, if pile is under compression walls are laterally supported
        ' Only WallConditions = 1 marks the pile as in compression, which is passed to Analyze as
        ' WallComp.
        If MyST.WallConditions = 1 Then WallComp = True 'under compression
        Dim Fv As Double
        Dim BLoad As BeamLoad
        For j = 0 To MyW.Nd
            ' Nodes flagged by DoNotUseBaseWall for this stage are skipped and keep whatever
            ' values their result arrays already hold.
            If MyW.DoNotUseBaseWall(j, MyN) = True Then Continue For
            Bch.Lb = LLocal2(j)
            Bch.Lx = LLocal(j)
            Bch.Ly = LLocal2(j)
            Fv = Max(Abs(MyW.VI(j, MyN)), Abs(MyW.VJ(j, MyN)))
            MyW.MyXML(j, MyN).Add_SimpleText("Examine wall moment capacity at El. " + Round(MyW.EL(j), 3).ToString + DS.ProjectInfo.UnitL + " stage " + MyN.ToString)
            If StrAnchorLoads <> "" Then MyW.MyXML(j, MyN).Add_SimpleText(StrAnchorLoads)
            BLoad.Mx = Abs(MyW.M(j, MyN) * ReductionFactorOnAllAnchorLoads)
            BLoad.P = MyP(j) * ReductionFactorOnAllAnchorLoads
            ' Analyze receives Bch and BLoad, and the capacity and stress check are read back from
            ' Bch afterwards, so the results rely on Analyze updating Bch.
            AT.Analyze(AA, Area, Bch.Lx, BLoad, Bch, DS.ProjectInfo, P3.Timber(MyWsec.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), SS, 1, Bch.Lx, False, WallComp, False, 0, 0)
            ' The same capacity is stored for both faces, since the moment was taken as an
            ' absolute value.
            MyW.MultL(j, MyN) = Bch.MaX
            MyW.MultR(j, MyN) = Bch.MaX
            MyW.StressCheck(j, MyN) = Bch.StressCheck
        Next
    End Sub


    ''' <summary>
    ''' Works out the arch geometry once from the pile diameter, spacing and either the steel beam
    ''' or the reinforced pile. It then loops over all stages and stores in MyWres the lag pressure,
    ''' shear, shear ratio, moment, axial force, fibre stresses, capacities and governing stress
    ''' ratio of each active stage.
    ''' </summary>
    Sub SecantPile_Wall_CheckArching(ByRef MyW As Wall, ByRef DS As DesignSection, ByRef MyWres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim x1, y1, x2, y2, x3, y3 As Double, Xc, Yc, Ri, L1, Ro, Ro1, Ro2, RA, RC, H1, Rn, e1, Co, Ci, ALF2 As Double
        Dim s1, CapC, CapT, THI1, fvau, Ath_pile_for_shear, Vcap, p_use As Double
        Dim S90 As String
        s1 = MyW.S 'clear span of beam between piles
        S90 = vbNewLine + "*******************************************************************************************" + vbNewLine
        S90 += "* Start calculations for secant pile wall: determine internal arching stresses on unreinforced pile" + " with simplified method." + vbNewLine
        ' Half-angle of the overlap between two piles, from spacing and diameter. For example,
        ' S=0.8 and W=1.0 give acos(0.4), about 66.4 degrees. Acos needs S/(2W) to be at most 1.
        Dim TH1 As Double = Acos(MyW.S / 2 / MyW.W)
        Dim numberOfNonIntersectingPlilesOnPilePair As Double
        If MyW.Secant_MultipleEmptyPiles And MyW.Secant_NemptyPiles > 1 Then
            Dim CoverPileToPile As Double
            numberOfNonIntersectingPlilesOnPilePair = SecantWall_MultiplePilesOffset(MyW, MyW.S, CoverPileToPile)
            S90 += "   wall has " + MyW.Secant_NemptyPiles.ToString + " unreinf. piles" + vbNewLine
            S90 += " cover pile to pile = " + Round(CoverPileToPile, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
            If CoverPileToPile > 0.0# Then
                ' With several unreinforced piles, the angle comes from the pile-to-pile cover
                ' instead: acos((D-cover)/D). Zero or negative cover means no overlap, and TH1 =
                ' 0.
                TH1 = Acos(((MyW.W - CoverPileToPile) / MyW.W))
                S90 += "   multiple piles intersection angle a= acos((D-Cover)/D) = " + Round(TH1 * 180.0# / PI, 2).ToString + " deg"
            Else
                TH1 = 0
                S90 += "   secant piles do not intersect"
            End If
        Else
            S90 += "   pile intersection angle a= acos(0.5 x wall spacing/ pile diameter) = " + Round(TH1 * 180.0# / PI, 2).ToString + " deg"
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        If Not MyW.UseReinforcement Then 'use steel beam
            If Not MyW.UseDoubleChannel Then 'use steel beam
                ' s1 is the clear arch span. For example, S=1.2 with a flange of 12 units and
                ' ConvDX of 0.0254 gives s1 = 1.2 - 0.3048 = 0.8952.
                s1 = s1 - MyW.Beam.bf * DS.ProjectInfo.ConvDX 'clear spacing between beams considering beam flange
                S90 = "   Primary pile uses a single beam, clear spacing s1= Wall spacing - beam flange = "
                S90 += Round(MyW.S, 3).ToString + " - " + Round(MyW.Beam.bf, 3).ToString + DS.ProjectInfo.UnitD + " x " + Round(DS.ProjectInfo.ConvDX, 5).ToString + " = " + Round(s1, 3).ToString + DS.ProjectInfo.UnitL
            Else
                s1 = s1 - (MyW.Beam.bf + MyW.ChannelOffset) * DS.ProjectInfo.ConvDX 'clear spacing between beams considering beam flange
                S90 = "   Primary pile uses a double channel beam, clear spacing s1= Wall spacing -  ( beam flange + channel offset) = "
                S90 += Round(MyW.S, 3).ToString + " -(" + Round(MyW.Beam.bf, 3).ToString + "+" + Round(MyW.ChannelOffset, 3).ToString + ")" + DS.ProjectInfo.UnitD + " x " + Round(DS.ProjectInfo.ConvDX, 5).ToString + " = " + Round(s1, 3).ToString + DS.ProjectInfo.UnitL
            End If
        Else
            S90 = "   Pile uses a reinforced concrete, clear spacing s1= Wall spacing - pile diameter = "
            s1 = s1 - MyW.W
            S90 += Round(MyW.S, 3).ToString + " - " + Round(MyW.W, 3).ToString + " = " + Round(s1, 3).ToString + DS.ProjectInfo.UnitL
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        ' Three points define the inside face of the arch: both ends at the flange or pile edge,
        ' and the midpoint raised to half that depth. The points are symmetric about x = 0.
        x1 = -s1 / 2.0#
        x2 = 0.0#
        x3 = s1 / 2.0#
        MyWres.LagSpan = s1

        If Not MyW.UseReinforcement Then
            y1 = -MyW.Beam.D / 2.0# * DS.ProjectInfo.ConvDX
            y2 = 0.0#
            y3 = y1
            y2 = y1 / 2.0#
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Determine point locations: x1, y1 left inside flange, x2,y2 at center of arch inside radius, x3, y3, right inside flange")
            S90 = "    x1 = - s1/2 = " + Round(x1, 3).ToString + DS.ProjectInfo.UnitL + ", y1= - Beam.D/2 = " + Round(y1, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
            S90 += "    x2 = 0      = " + Round(x2, 3).ToString + DS.ProjectInfo.UnitL + ", y2=   y1/2 = " + Round(y2, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
            S90 += "    x3 = + s1/2 = " + Round(x3, 3).ToString + DS.ProjectInfo.UnitL + ", y3= - Beam.D/2 = " + Round(y3, 3).ToString + DS.ProjectInfo.UnitL
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        Else
            ' For reinforced piles the end depth is half the pile diameter times sin(TH1), which
            ' is the height of the pile intersection.
            y1 = -MyW.W * 0.5 * Sin(TH1)
            y2 = 0.0#
            y3 = y1
            y2 = y1 / 2.0#
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Determine point locations: x1, y1 left inside flange, x2,y2 at center of arch inside radius, x3, y3, right inside flange")
            S90 = "    x1 = - s1/2 = " + Round(x1, 3).ToString + DS.ProjectInfo.UnitL + ", y1= - radius sin(alpha) = " + Round(y1, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
            S90 += "    x2 = 0      = " + Round(x2, 3).ToString + DS.ProjectInfo.UnitL + ", y2=   y1/2 = " + Round(y2, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
            S90 += "    x3 = + s1/2 = " + Round(x3, 3).ToString + DS.ProjectInfo.UnitL + ", y3= y1 = " + Round(y3, 3).ToString + DS.ProjectInfo.UnitL
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        End If
        ' Solves for the circle through the three points. Xc is then set to 0 because the points
        ' are symmetric, so Ri is the inner arch radius and Yc its centre height.
        Mod_Math.Circle_FindRadiusAndCenterFrom3Points(x1, y1, x2, y2, x3, y3, Ri, Xc, Yc)
        Xc = 0.0#
        S90 = "   Center of circle, determined from points 1, 2, 3: Xc = 0, Yc= " + Round(Yc, 3).ToString + DS.ProjectInfo.UnitL + ", radius Ri= " + Round(Ri, 3).ToString + DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        Dim Yinter, Xinter As Double 'intersection of two piles
        If MyW.UseReinforcement Then
            Yinter = 0.5 * Sin(TH1) * MyW.W
            'distance from intersection to center of arch (outside radius part 1)
            Ro1 = Sqrt((x1 - Xc) ^ 2 + (Yinter - Yc) ^ 2)
            S90 = "   Outside arch radius Ro.1 = ((x1 - Xc) ^ 2 + (Yinter - Yc) ^ 2)^1/2 = " + Round(Ro1, 3).ToString + DS.ProjectInfo.UnitL
        Else
            Ro1 = Sqrt((x1 - Xc) ^ 2 + (MyW.Beam.D / 2.0# * DS.ProjectInfo.ConvDX - Yc) ^ 2)
            S90 = "   Outside arch radius Ro.1 = ((x1 - Xc) ^ 2 + (MyW.Beam.D / 2 - Yc) ^ 2)^1/2 = " + Round(Ro1, 3).ToString + DS.ProjectInfo.UnitL
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        Xinter = MyW.W * 0.5 * Cos(TH1)
        Yinter = MyW.W * 0.5 * Sin(TH1)
        Ro2 = Sqrt((Xinter - Xc) ^ 2 + (Yinter - Yc) ^ 2)
        S90 += "   Outside arch radius from pile intersects Ro.2 = ((D cos(a) - Xc) ^ 2 + (D sin(a) - Yc) ^ 2)^1/2 = " + Round(Ro2, 3).ToString + DS.ProjectInfo.UnitL
        Ro = Min(Ro2, Ro1)
        S90 += "   Outside radius determined as Ro = Min(Ro.1, Ro.2) = " + Round(Ro, 3).ToString + DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        ' Curved-beam properties of a rectangular section: thickness h, centroid radius rC,
        ' neutral radius rNA = h/ln(Ro/Ri), and eccentricity e. The stress formulas divide by H1
        ' and e1, so Ro must differ from Ri.
        H1 = Ro - Ri
        Rn = (Ro + Ri) / 2
        RA = H1 / Log(Ro / Ri)
        e1 = Rn - RA
        L1 = H1
        ALF2 = Exp(1.0#)
        Co = Ro - RA
        Ci = RA - Ri
        S90 = "   Equivalent arch height:                 h= Ro - Ri = " + Round(H1, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
        S90 += "   Radius to center of arch:          rC= 0.5 (Ro+Ri) = " + Round(Rn, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
        S90 += "   Radius distance to neutral axis: rNA = h/ln(Ro/Ri) = " + Round(RA, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
        S90 += "   Eccentricity center radius to neutral e= rC - rNA  = " + Round(e1, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
        S90 += "   Distance from neutral axis to outer fiber Co=Ro-rNA= " + Round(Co, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
        S90 += "   Distance from neutral axis to inner fiber Ci=rNA-Ri= " + Round(Ci, 3).ToString + DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)

        'calculate concrete design stresses 
        THI1 = FindAnglefromX(x3, y3, Xc, Yc)
        Dim FVc0, Fc0 As Double
        ' Tension capacity is the compression capacity scaled by FcTP as a percentage. For
        ' example, Fa=0.45, Fc=30 and FcTP=10 give Fc0=13.5 and FVc0=1.35.
        FVc0 = ConcreteCodes(DS.ConcCodeIndex).Fa * P3.Concrete(MyW.ConcMatIndex).Fc * P3.Concrete(MyW.ConcMatIndex).FcTP / 100.0#
        Fc0 = ConcreteCodes(DS.ConcCodeIndex).Fa * P3.Concrete(MyW.ConcMatIndex).Fc
        S90 = "   Concrete material design capacity in compression:   CapC = Mat.Fc x Reduction factor by code = " + Round(ConcreteCodes(DS.ConcCodeIndex).Fa, 3).ToString + " x " + Round(P3.Concrete(MyW.ConcMatIndex).Fc, 3).ToString + "= " + Round(Fc0, 3).ToString + DS.ProjectInfo.UnitFy + vbNewLine
        S90 += "   Concrete material design capacity in tension (approx):   CapT = Mat.Fc x Reduction factor by code x Tension reduction factor = "
        S90 += Round(ConcreteCodes(DS.ConcCodeIndex).Fa, 3).ToString + " x " + Round(P3.Concrete(MyW.ConcMatIndex).Fc, 3).ToString + " x" + Round(P3.Concrete(MyW.ConcMatIndex).FcTP, 3).ToString + "% = " + Round(FVc0, 3).ToString + DS.ProjectInfo.UnitFy + vbNewLine
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
        Dim REDphi = 0.75 'strength reduction factor for plain concrete in shear
        fvau = VFrFvc_ACI318(0, MyW.Fc, REDphi, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
        S90 = "   Ultimate design shear strength stress for plain concrete According to ACI 318, PHI=0.75: FVc.ult = " + Round(fvau, 3).ToString + DS.ProjectInfo.UnitF + "/" + DS.ProjectInfo.UnitD + "2"
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)

        'calculate shear depth of pile from intersection line subjected to shear
        Ath_pile_for_shear = 0.5 * MyW.W * Sin(TH1) * 2.0#
        Vcap = 2.0# * Ath_pile_for_shear * DS.ProjectInfo.ConvLD * fvau * DS.ProjectInfo.ConvLD
        S90 = "   Depth of pile subjected to shear: Dvc= 0.5 Pile.D x sin(a) x 2 = " + Round(Ath_pile_for_shear, 3).ToString + DS.ProjectInfo.UnitL + vbNewLine
        S90 += "        (this depth is determined at the intersection of the two piles)" + vbNewLine
        S90 += "   Shear capacity Vcap = 2 sides x Dvc x FVc.ult x (" + DS.ProjectInfo.UnitL + " to " + DS.ProjectInfo.UnitD + " unit conversion factor^2) = "
        S90 += "   Vcap = " + Round(Ath_pile_for_shear, 3).ToString + " x " + Round(fvau, 4).ToString + " x " + Round(DS.ProjectInfo.ConvLD, 7).ToString + "^2 = " + Round(Vcap, 3).ToString + DS.ProjectInfo.UnitF + "/" + DS.ProjectInfo.UnitL
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)

        ' Stage indexes run from 0 to GetNumberOfStages inclusive. Stages whose base wall is
        ' inactive keep their previous result values.
        For N = 0 To DS.GetNumberOfStages
            If MyWres.BaseWallIsActive(N) Then
                S90 = "   Calculate arch stress checks for secant pile and stage " + N.ToString + vbNewLine
                p_use = FindMaxTotalLateralStress(MyWres, N)
                MyWres.LagPressure(N) = p_use
                ' Shear demand is pressure times clear span, and LagFSv is demand over capacity,
                ' so values above 1 exceed capacity. For example, p=50 and s1=0.4 give V=20.
                MyWres.LagV(N) = s1 * p_use
                MyWres.LagVcap(N) = Vcap
                MyWres.LagFSv(N) = MyWres.LagV(N) / MyWres.LagVcap(N)
                S90 += "       Max. net lateral stress:     sh.net = " + Round(p_use, 3).ToString + DS.ProjectInfo.UnitS + vbNewLine
                S90 += "       shear on arch:  V.crit= s1 x sh.net = " + Round(s1, 3).ToString + DS.ProjectInfo.UnitL + " x " + Round(p_use, 3).ToString + DS.ProjectInfo.UnitS + " = " + Round(MyWres.LagV(N), 3).ToString + DS.ProjectInfo.UnitF + "/" + DS.ProjectInfo.UnitL + vbNewLine
                S90 += "       Shear check ratio:      V.crit/Vcap = " + Round(MyWres.LagV(N), 3).ToString + "/" + Round(MyWres.LagVcap(N), 3).ToString + " = " + Round(MyWres.LagFSv(N), 3).ToString + vbNewLine
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)

                ' Moment treats the arch as a simply supported span under uniform pressure. For
                ' example, p=50 and s1=0.4 give 50·0.16/8 = 1.0. Thrust is half the span load
                ' divided by cos(THI1).
                Dim Mdes = p_use * s1 ^ 2 / 8.0#
                Dim Pdes As Double = p_use * s1 * 0.5 / Cos(THI1)
                MyWres.LagM(N) = Mdes
                MyWres.LagP(N) = Pdes
                S90 = "       Design moment for arch: Mdes = sh.net x s1^2/8 = " + Round(p_use, 3).ToString + " x " + Round(s1, 3).ToString + "^2/8= " + Round(MyWres.LagM(N), 3).ToString + DS.ProjectInfo.UnitM + "/" + DS.ProjectInfo.UnitL + vbNewLine
                S90 += "       Design axial load on arch: Pdes = 0.5 x sh.net x s1 x cos(TH1) = 0.5 x " + Round(p_use, 3).ToString + " x " + Round(s1, 3).ToString + "x cos(" + Round(THI1 * 180.0# / PI, 2).ToString + ") = " + Round(MyWres.LagP(N), 3).ToString + DS.ProjectInfo.UnitF + "/" + DS.ProjectInfo.UnitL + vbNewLine
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)

                ' Curved-beam fibre stresses with compression positive: bending reduces the outer
                ' fibre and adds to the inner one. Dividing by ConvLD²·ConvE·ConvAE puts both
                ' stresses in the same units as Fc0 and FVc0.
                Dim SigmaRo As Double = -Mdes * Co / (H1 * e1 * Ro) + Pdes / H1
                Dim SigmaRi As Double = Mdes * Ci / (H1 * e1 * Ri) + Pdes / H1
                SigmaRi *= 1 / (DS.ProjectInfo.ConvLD ^ 2 * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE)
                SigmaRo *= 1 / (DS.ProjectInfo.ConvLD ^ 2 * DS.ProjectInfo.ConvE * DS.ProjectInfo.ConvAE)
                S90 = "       Stress on outer fiber: SigmaRo = -Mdes x Co/(h x e x Ro) + Pdes /h = " + Round(SigmaRo, 5).ToString + DS.ProjectInfo.UnitFy + vbNewLine
                S90 += "       Stress on inner fiber: SigmaRi = Mdes x Ci/(h x e x Ro) + Pdes /h = " + Round(SigmaRi, 5).ToString + DS.ProjectInfo.UnitFy + vbNewLine
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)

                MyWres.Secant_StressRi(N) = SigmaRi
                MyWres.Secant_StressRo(N) = SigmaRo
                ' The outer fibre capacity follows the sign of its stress: compression is checked
                ' against Fc0 and tension against FVc0. The inner fibre is always checked against
                ' Fc0.
                If MyWres.Secant_StressRo(N) >= 0 Then 'outer stress is compressive, use design Ca
                    MyWres.Secant_QuCapT(N) = Fc0
                    S90 = "       Outer stress is compressive, design capacity Cap.Ro=  outer determined from CapC = " + Round(Fc0, 3).ToString + vbNewLine
                Else 'outer stress is tensile, use design Ta
                    MyWres.Secant_QuCapT(N) = FVc0
                    S90 = "       Outer stress is tensile, design capacity Cap.Ro= outer determined from CapT = " + Round(FVc0, 3).ToString + vbNewLine
                End If
                MyWres.Secant_QuCap(N) = Fc0
                ' The governing ratio is the larger of the two fibre ratios. The inner ratio keeps
                ' its sign, while the outer one uses the absolute stress.
                MyWres.LagFSm(N) = Max(SigmaRi / MyWres.Secant_QuCap(N), Abs(SigmaRo) / MyWres.Secant_QuCapT(N))
                S90 += "       Critical stress ratio = Max(SigmaRi/CapC, |SigmaRo|/Cap.Ro) = " + Round(MyWres.LagFSm(N), 3).ToString + vbNewLine
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
            End If
        Next
        S90 = "* End calculations for secant pile wall: determine internal arching stresses on unreinforced pile" + vbNewLine
        S90 += "*******************************************************************************************" + vbNewLine
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(S90)
    End Sub


End Module
