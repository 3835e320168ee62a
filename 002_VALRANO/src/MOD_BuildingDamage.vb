Imports System.Xml
''' <summary>
''' Settlement damage of building walls: per wall and stage the settlement profile under the wall,
''' the strains derived from it (Burland deflection ratio, Boscardin-Cording angular distortion
''' with horizontal strain) and the damage category; the global settlement surfaces of the project.
''' </summary>
Module MOD_BuildingDamage

    ''' <summary>Damage measures of a wall (one stage) or the worst of several.</summary>
    Public Class Building_SettlementDamage
        ''' <summary>Horizontal strain, bending strain, diagonal (shear) strain, total (critical) strain, principal strain.</summary>
        Public eH As Double
        Public eM As Double
        Public eP As Double
        Public eT As Double
        ''' <summary>Angular distortion (rad), out of plane rotation, max and average shear distortion.</summary>
        Public Beta As Double
        Public ROToutOfPlane As Double
        Public gammaMax As Double
        Public gammaAve As Double
        ''' <summary>Crack widths: bending Cp, shear Ct; the largest single cracks CrPmax, CrTmax (displacement units).</summary>
        Public Cp As Double
        Public Ct As Double
        Public CrPmax As Double
        Public CrTmax As Double
        ''' <summary>Deflection ratio Δ/L (hogging &lt; 0 ... sagging &gt; 0 by magnitude) and largest settlement.</summary>
        Public DeflectionRatio As Double
        Public DZmax As Double
        ''' <summary>Damage categories 0 negligible ... 5 very severe; -1 not computed.</summary>
        Public DamageIndex_Hogging As Integer = -1
        Public DamageIndex_Cr As Integer = -1
        Public DamageIndex_BoscardinCording As Integer = -1
        Public DamageIndexMax As Integer = -1
        Public UnitAreaCostAverage As Double
        Public UnitAreaCost95percent As Double
        Public TotalCostAverageMax As Double
        Public TotalCost95percentMax As Double

        Public Function Clone() As Building_SettlementDamage
            Return DirectCast(Me.MemberwiseClone, Building_SettlementDamage)
        End Function
        Private Shared ReadOnly Fields() As String = {"eH", "eM", "eP", "eT", "Beta", "ROToutOfPlane", "gammaMax", "gammaAve", "Cp", "Ct", "CrPmax", "CrTmax",
            "DeflectionRatio", "DZmax", "DamageIndex_Hogging", "DamageIndex_Cr", "DamageIndex_BoscardinCording", "DamageIndexMax",
            "UnitAreaCostAverage", "UnitAreaCost95percent", "TotalCostAverageMax", "TotalCost95percentMax"}

        ''' <summary>Every field as an element of its own name.</summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            For Each f In Fields
                Dim fi = GetType(Building_SettlementDamage).GetField(f)
                w.WriteElementString(f, Convert.ToString(fi.GetValue(Me), ic))
            Next
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            For Each x As XmlNode In xl
                If Not Fields.Contains(x.LocalName) Then Continue For
                Dim fi = GetType(Building_SettlementDamage).GetField(x.LocalName)
                fi.SetValue(Me, Convert.ChangeType(x.InnerText, fi.FieldType, ic))
            Next
        End Sub
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of Building_SettlementDamage), ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            If L IsNot Nothing Then
                For i = 0 To L.Count - 1
                    L(i).WriteToXML(w, "Damage", CStr(i))
                Next
            End If
            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef xl As XmlNodeList, ByRef L As List(Of Building_SettlementDamage))
            L.Clear()
            For Each x As XmlNode In xl
                If x.LocalName = "Damage" Then
                    Dim d As New Building_SettlementDamage
                    d.ReadXML(x.ChildNodes)
                    L.Add(d)
                End If
            Next
        End Sub
    End Class

    ''' <summary>One stage of a wall: points along the wall, their settlement DV and horizontal movement DH along the wall, and the damage.</summary>
    Public Class BuildingWallStageResult
        Public X() As Double
        Public Y() As Double
        Public Z As Double
        ''' <summary>Position along the wall (0 at the first end).</summary>
        Public L() As Double
        Public DV() As Double
        Public DH() As Double
        Public SettleDamage As New Building_SettlementDamage
    End Class

    ''' <summary>Category names and strain limits of the damage methods.</summary>
    Public Class BuildingDamageAssessmentMethods
        ''' <summary>Methods of BuildingDamageCalculator.DamageMethods.</summary>
        Public Const Method_DeflectionRatio As Integer = 0
        Public Const Method_BoscardinCording As Integer = 1
        Public Const Method_CrackWidth As Integer = 2

        ''' <summary>Limiting tensile strain (Burland) at the upper end of categories 0 to 3; above the last, category 4 (severe) and above ten times it 5 (very severe).</summary>
        Public Shared ReadOnly StrainLimits() As Double = {0.0005, 0.00075, 0.0015, 0.003, 0.03}
        ''' <summary>Crack width (mm) at the upper end of categories 0 to 4.</summary>
        Public Shared ReadOnly CrackLimitsMM() As Double = {0.1, 1, 5, 15, 25}

        Public Shared ReadOnly Names() As String = {"0: Negligible", "1: Very slight", "2: Slight", "3: Moderate", "4: Severe", "5: Very severe"}

        Public Function ReturnDamageCatDescribe(ByVal Index As Integer) As String
            If Index < 0 Then Return "-"
            Return Names(Math.Min(Index, Names.Length - 1))
        End Function
        Public Shared Function CategoryFromStrain(ByVal e As Double) As Integer
            e = Math.Abs(e)
            For i = 0 To StrainLimits.Length - 1
                If e < StrainLimits(i) Then Return i
            Next
            Return StrainLimits.Length
        End Function
        Public Shared Function CategoryFromCrackMM(ByVal c As Double) As Integer
            c = Math.Abs(c)
            For i = 0 To CrackLimitsMM.Length - 1
                If c < CrackLimitsMM(i) Then Return i
            Next
            Return CrackLimitsMM.Length
        End Function
    End Class

    ''' <summary>Settlement damage of one wall of a building or extruded structure over all stages.</summary>
    Public Class BuildingWallSettlementResults
        Public Index As Integer
        Public Describe As String
        Public RES As New List(Of BuildingWallStageResult)
        Public X1 As Double
        Public Y1 As Double
        Public X2 As Double
        Public Y2 As Double
        Public Zbase As Double
        Public Hwall As Double
        Public HwallCLEAR As Double
        Public LwallCLEAR As Double
        Public LoadBearingType As Integer
        Public IsLocationType As Integer
        Public WallType As Integer
        Public MatCritIndex As Integer
        Public eCrit As Double = 0.00075
        Public DZmax As Double

        ''' <summary>Number of wall divisions: 1 / DL1 (DL1 the relative spacing, 0 to 1), at least 10.</summary>
        Public nDiv As Integer = 10

        ''' <summary>Sets the wall (X1, Y1)-(X2, Y2) with base Z1 and height H, and one stage result (points along the wall) for stages 0 to nST.</summary>
        Public Sub SetAll(ByVal nST As Integer, ByVal DL1 As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Z1 As Double, ByVal H As Double)
            Me.X1 = X1 : Me.Y1 = Y1 : Me.X2 = X2 : Me.Y2 = Y2
            Zbase = Z1
            Hwall = H
            HwallCLEAR = H
            LwallCLEAR = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            nDiv = 10
            If DL1 > 0 AndAlso DL1 < 1 Then nDiv = Math.Max(10, CInt(Math.Ceiling(1 / DL1)))
            RES.Clear()
            For i = 0 To Math.Max(nST, 0)
                Dim R As New BuildingWallStageResult
                SetXYfromWallFromNodes(R)
                RES.Add(R)
            Next
        End Sub
        ''' <summary>The nDiv + 1 points of the wall, their distance along it, and zero movements.</summary>
        Public Sub SetXYfromWallFromNodes(ByRef R As BuildingWallStageResult)
            ReDim R.X(nDiv), R.Y(nDiv), R.L(nDiv), R.DV(nDiv), R.DH(nDiv)
            Dim Lw As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            For i = 0 To nDiv
                R.X(i) = X1 + (X2 - X1) * i / nDiv
                R.Y(i) = Y1 + (Y2 - Y1) * i / nDiv
                R.L(i) = Lw * i / nDiv
            Next
            R.Z = Zbase
        End Sub

        ''' <summary>
        ''' The settlement and horizontal movement of every wall point and stage from the stage
        ''' settlements of design section DS (wall 0: SETTL_xy, SETTL_dv, SETTL_dH; the point
        ''' projected on the section axis). The horizontal movement along the wall is the section
        ''' movement times the cosine of the angle between wall and section axis; at a depth d below
        ''' the ground surface it is the mean of the surface movements within d·tan(angl_RAD) of the
        ''' point. Then the damage of each stage (DamageMethods).
        ''' </summary>
        Public Sub SetSettlementAndDHbasedOnDS(ByRef B As Object, ByRef DS As DesignSection, ByRef DamageMethods As List(Of Integer), ByVal angl_RAD As Double, ByVal EXP1 As Double)
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim A As Double = DS.AngleFromY * Math.PI / 180
            Dim Lw As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            Dim cosWS As Double = 1
            If Lw > 0 Then cosWS = ((X2 - X1) * Math.Cos(A) + (Y2 - Y1) * Math.Sin(A)) / Lw
            Dim nS As Integer = DS.GetNumberOfStages
            For iST = 0 To RES.Count - 1
                Dim R As BuildingWallStageResult = RES(iST)
                Dim ST As MOD_StageClass.Stage = DS.Staging(0).S(Math.Max(0, Math.Min(iST, Math.Min(nS, DS.Staging(0).S.Count - 1))))
                Dim xs() As Double = Nothing, dv() As Double = Nothing, dh() As Double = Nothing
                If ST.SETTL_xy IsNot Nothing AndAlso ST.SETTL_dv IsNot Nothing AndAlso ST.SETTL_xy.Length > 1 Then
                    Dim n As Integer = Math.Min(ST.SETTL_xy.GetUpperBound(0), ST.SETTL_dv.GetUpperBound(0))
                    ReDim xs(n), dv(n), dh(n)
                    For k = 0 To n
                        xs(k) = ST.SETTL_xy(k).X
                        dv(k) = ST.SETTL_dv(k)
                        If ST.SETTL_dH IsNot Nothing AndAlso k <= ST.SETTL_dH.GetUpperBound(0) Then dh(k) = ST.SETTL_dH(k)
                    Next
                End If
                For i = 0 To nDiv
                    R.DV(i) = 0 : R.DH(i) = 0
                    If xs Is Nothing Then Continue For
                    Dim x As Double = DS.GetProjectedXCoordinateToDSlocalXaxis(R.X(i), R.Y(i))
                    R.DV(i) = InterpolateClamped(xs, dv, x)
                    Dim d As Double = Math.Max(0, InterpolateClamped(xs, xs.Select(Function(q) SurfaceYatX(ST, q)).ToArray, x) - Zbase)
                    Dim half As Double = d * Math.Tan(Math.Max(0, angl_RAD))
                    If half > 0 AndAlso Math.Abs(angl_RAD) < Math.PI / 2 Then
                        Dim s As Double = 0
                        For k = 0 To 10
                            s += InterpolateClamped(xs, dh, x - half + 2 * half * k / 10)
                        Next
                        R.DH(i) = s / 11 * cosWS
                    Else
                        R.DH(i) = InterpolateClamped(xs, dh, x) * cosWS
                    End If
                Next
                CalculateStageDamage(R, MyI, DamageMethods)
            Next
        End Sub

        Private Shared Function SurfaceYatX(ByVal ST As MOD_StageClass.Stage, ByVal x As Double) As Double
            For Each S In {ST.SurfaceL, ST.SurfaceR}
                If S Is Nothing OrElse S.Length = 0 Then Continue For
                If x >= S(0).X AndAlso x <= S(S.GetUpperBound(0)).X Then
                    Dim xs() As Double = S.Select(Function(p) p.X).ToArray, ys() As Double = S.Select(Function(p) p.Y).ToArray
                    Return InterpolateClamped(xs, ys, x)
                End If
            Next
            If ST.SurfaceR IsNot Nothing AndAlso ST.SurfaceR.Length > 0 AndAlso x > ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X Then Return ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).Y
            If ST.SurfaceL IsNot Nothing AndAlso ST.SurfaceL.Length > 0 Then Return ST.SurfaceL(0).Y
            Return 0
        End Function

        ''' <summary>Linear interpolation of Y at x over increasing X, constant beyond the ends.</summary>
        Public Shared Function InterpolateClamped(ByVal X() As Double, ByVal Y() As Double, ByVal xv As Double) As Double
            If X Is Nothing OrElse X.Length = 0 Then Return 0
            Dim n As Integer = Math.Min(X.Length, Y.Length) - 1
            If xv <= X(0) Then Return Y(0)
            If xv >= X(n) Then Return Y(n)
            For k = 0 To n - 1
                If xv >= X(k) AndAlso xv <= X(k + 1) Then
                    If X(k + 1) = X(k) Then Return Y(k)
                    Return Y(k) + (Y(k + 1) - Y(k)) * (xv - X(k)) / (X(k + 1) - X(k))
                End If
            Next
            Return Y(n)
        End Function

        ''' <summary>
        ''' The settlement and horizontal movement of every wall point and stage from the global
        ''' settlements G (stage settlement points: DV, DX, DY), interpolated in the triangle of the
        ''' stage surface nDTM(stage) that holds the point (UseDTM), else from the nearest points
        ''' (inverse distance, 4 points). Then the damage of each stage.
        ''' </summary>
        Public Sub SetSettlementAndDXFromGlobalStageSettlement(ByRef B As Object, ByRef G As GlobalSettlements, ByRef MyI As ProjectInformation, ByVal angl_RAD As Double, ByRef WP As List(Of WallPerimeter), ByRef DS() As DesignSection, ByRef DamageMethods As List(Of Integer), ByRef P3 As Project3D_Deep, ByRef nDTM As List(Of calnotoCad.Dtm.sDtm), ByVal UseDTM As Boolean, ByVal EXP1 As Double)
            Dim Lw As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            Dim ux As Double = 1, uy As Double = 0
            If Lw > 0 Then ux = (X2 - X1) / Lw : uy = (Y2 - Y1) / Lw
            For iST = 0 To RES.Count - 1
                Dim R As BuildingWallStageResult = RES(iST)
                If G Is Nothing OrElse G.StageSettl Is Nothing OrElse G.StageSettl.Count = 0 Then Exit For
                Dim S As StageGlobalSettlement = G.StageSettl(Math.Min(iST, G.StageSettl.Count - 1))
                Dim D As calnotoCad.Dtm.sDtm = Nothing
                If UseDTM AndAlso nDTM IsNot Nothing AndAlso iST < nDTM.Count Then D = nDTM(iST)
                For i = 0 To nDiv
                    Dim dv, dx, dy As Double
                    S.InterpolateAt(R.X(i), R.Y(i), D, dv, dx, dy)
                    R.DV(i) = dv
                    R.DH(i) = dx * ux + dy * uy
                Next
                CalculateStageDamage(R, MyI, DamageMethods)
            Next
        End Sub

        ''' <summary>
        ''' Damage of a wall stage from its settlements DV and horizontal movements DH (displacement
        ''' units, settlement positive downward): horizontal strain eH, angular distortion Beta with
        ''' the shear distortions gammaMax / gammaAve (slopes less the tilt), deflection ratio and the
        ''' bending and diagonal strains of a deep beam of height HwallCLEAR (Burland and Wroth,
        ''' E/G = 2.6, neutral axis at mid height when sagging and at the base when hogging), the
        ''' critical strain eT = max of bending + eH and the diagonal strain combined with eH
        ''' (Poisson 0.3), the principal strain eP of eH and Beta (Boscardin and Cording), the crack
        ''' widths Cp, Ct (strain above eCrit over the clear length) and the damage categories of
        ''' the methods in DamageMethods.
        ''' </summary>
        Public Sub CalculateStageDamage(ByRef R As BuildingWallStageResult, ByRef MyI As ProjectInformation, ByRef DamageMethods As List(Of Integer))
            Dim D As New Building_SettlementDamage
            R.SettleDamage = D
            If R.DV Is Nothing OrElse R.DV.Length < 2 Then Exit Sub
            Dim cLD As Double = If(MyI.ConvLD > 0, MyI.ConvLD, 1.0#)
            Dim n As Integer = R.DV.GetUpperBound(0)
            Dim Lw As Double = R.L(n)
            For i = 0 To n
                D.DZmax = Math.Max(D.DZmax, R.DV(i))
            Next
            If Lw <= 0 Then Exit Sub
            ' movements in length units
            Dim v(n) As Double, h(n) As Double
            For i = 0 To n
                v(i) = R.DV(i) / cLD
                h(i) = R.DH(i) / cLD
            Next
            ' horizontal strain (extension positive)
            D.eH = Math.Max(0, (h(n) - h(0)) / Lw)
            ' slopes relative to the tilt
            Dim tilt As Double = (v(n) - v(0)) / Lw
            Dim gsum As Double = 0
            For i = 0 To n - 1
                Dim dl As Double = R.L(i + 1) - R.L(i)
                If dl <= 0 Then Continue For
                Dim g As Double = Math.Abs((v(i + 1) - v(i)) / dl - tilt)
                D.gammaMax = Math.Max(D.gammaMax, g)
                gsum += g * dl
            Next
            D.gammaAve = gsum / Lw
            D.Beta = D.gammaMax
            ' deflection ratio: largest departure from the chord (sagging: below it)
            Dim dSag As Double = 0, dHog As Double = 0
            For i = 0 To n
                Dim chord As Double = v(0) + tilt * R.L(i)
                dSag = Math.Max(dSag, v(i) - chord)
                dHog = Math.Max(dHog, chord - v(i))
            Next
            Dim Hb As Double = If(HwallCLEAR > 0, HwallCLEAR, If(Hwall > 0, Hwall, Lw / 2))
            Dim Lb As Double = If(LwallCLEAR > 0, LwallCLEAR, Lw)
            Const EG As Double = 2.6
            Dim eb As Double = 0, ed As Double = 0
            For Each hog In {False, True}
                Dim delta As Double = If(hog, dHog, dSag)
                If delta <= 0 Then Continue For
                Dim I As Double = If(hog, Hb ^ 3 / 3, Hb ^ 3 / 12)
                Dim t As Double = If(hog, Hb, Hb / 2)
                Dim ebi As Double = (delta / Lb) / (Lb / (12 * t) + 3 * I * EG / (2 * t * Lb * Hb))
                Dim edi As Double = (delta / Lb) / (1 + Hb * Lb ^ 2 / (18 * I * EG))
                If ebi > eb OrElse edi > ed Then D.DeflectionRatio = If(hog, -delta / Lb, delta / Lb)
                eb = Math.Max(eb, ebi)
                ed = Math.Max(ed, edi)
            Next
            D.eM = eb
            Const nu As Double = 0.3
            Dim ebr As Double = eb + D.eH
            Dim edr As Double = D.eH * (1 - nu) / 2 + Math.Sqrt((D.eH * (1 + nu) / 2) ^ 2 + ed ^ 2)
            D.eT = Math.Max(ebr, edr)
            D.eP = D.eH / 2 + Math.Sqrt((D.eH / 2) ^ 2 + (D.Beta / 2) ^ 2)
            ' cracks: strain above the critical one over the clear length (displacement units)
            Dim ec As Double = If(eCrit > 0, eCrit, 0.00075)
            D.Cp = Math.Max(0, D.eP - ec) * Lb * cLD
            D.Ct = Math.Max(0, D.eT - ec) * Lb * cLD
            Dim nCr As Double = Math.Max(1.0#, Math.Floor(Lb / Hb))
            D.CrPmax = D.Cp / nCr
            D.CrTmax = D.Ct / nCr
            Dim mmPerD As Double = MMperLength(MyI) / cLD
            D.DamageIndexMax = -1
            If DamageMethods Is Nothing OrElse DamageMethods.Contains(BuildingDamageAssessmentMethods.Method_DeflectionRatio) Then
                D.DamageIndex_Hogging = BuildingDamageAssessmentMethods.CategoryFromStrain(D.eT)
                D.DamageIndexMax = Math.Max(D.DamageIndexMax, D.DamageIndex_Hogging)
            End If
            If DamageMethods Is Nothing OrElse DamageMethods.Contains(BuildingDamageAssessmentMethods.Method_BoscardinCording) Then
                D.DamageIndex_BoscardinCording = BuildingDamageAssessmentMethods.CategoryFromStrain(D.eP)
                D.DamageIndexMax = Math.Max(D.DamageIndexMax, D.DamageIndex_BoscardinCording)
            End If
            If DamageMethods IsNot Nothing AndAlso DamageMethods.Contains(BuildingDamageAssessmentMethods.Method_CrackWidth) Then
                D.DamageIndex_Cr = BuildingDamageAssessmentMethods.CategoryFromCrackMM(Math.Max(D.CrPmax, D.CrTmax) * mmPerD)
                D.DamageIndexMax = Math.Max(D.DamageIndexMax, D.DamageIndex_Cr)
            End If
        End Sub

        ''' <summary>Millimetres in one length unit (foot in US units, else metre).</summary>
        Public Shared Function MMperLength(ByRef MyI As ProjectInformation) As Double
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then Return 304.8
            Return 1000.0#
        End Function

        ''' <summary>The worst value of each measure over all stages.</summary>
        Public Function SetMaxBLDGsettlementDamage() As Building_SettlementDamage
            Dim D As New Building_SettlementDamage
            For Each R In RES
                If R.SettleDamage IsNot Nothing Then D = SetMaxBLDGsettlementDamage(R.SettleDamage, D)
            Next
            Return D
        End Function
        ''' <summary>A new damage holding the larger of each measure of D and DOut.</summary>
        Public Function SetMaxBLDGsettlementDamage(ByRef D As Building_SettlementDamage, ByRef DOut As Building_SettlementDamage) As Building_SettlementDamage
            Dim o As Building_SettlementDamage = DOut.Clone
            o.eH = Math.Max(o.eH, D.eH) : o.eM = Math.Max(o.eM, D.eM) : o.eP = Math.Max(o.eP, D.eP) : o.eT = Math.Max(o.eT, D.eT)
            o.Beta = Math.Max(o.Beta, D.Beta) : o.ROToutOfPlane = Math.Max(o.ROToutOfPlane, D.ROToutOfPlane)
            o.gammaMax = Math.Max(o.gammaMax, D.gammaMax) : o.gammaAve = Math.Max(o.gammaAve, D.gammaAve)
            o.Cp = Math.Max(o.Cp, D.Cp) : o.Ct = Math.Max(o.Ct, D.Ct) : o.CrPmax = Math.Max(o.CrPmax, D.CrPmax) : o.CrTmax = Math.Max(o.CrTmax, D.CrTmax)
            If Math.Abs(D.DeflectionRatio) > Math.Abs(o.DeflectionRatio) Then o.DeflectionRatio = D.DeflectionRatio
            o.DZmax = Math.Max(o.DZmax, D.DZmax)
            o.DamageIndex_Hogging = Math.Max(o.DamageIndex_Hogging, D.DamageIndex_Hogging)
            o.DamageIndex_Cr = Math.Max(o.DamageIndex_Cr, D.DamageIndex_Cr)
            o.DamageIndex_BoscardinCording = Math.Max(o.DamageIndex_BoscardinCording, D.DamageIndex_BoscardinCording)
            o.DamageIndexMax = Math.Max(o.DamageIndexMax, D.DamageIndexMax)
            o.UnitAreaCostAverage = Math.Max(o.UnitAreaCostAverage, D.UnitAreaCostAverage)
            o.UnitAreaCost95percent = Math.Max(o.UnitAreaCost95percent, D.UnitAreaCost95percent)
            Return o
        End Function
        ''' <summary>Horizontal movements DX, DY at plan point (x, y) interpolated linearly in the triangle of settlement points P0, P1, P2.</summary>
        Public Shared Sub SetDXDY(ByRef P0 As MOD_SettlementSegment.SettlementPoint, ByRef P1 As MOD_SettlementSegment.SettlementPoint, ByRef P2 As MOD_SettlementSegment.SettlementPoint, ByVal x As Double, ByVal y As Double, ByRef DX As Double, ByRef DY As Double)
            Dim det As Double = (P1.y - P2.y) * (P0.x - P2.x) + (P2.x - P1.x) * (P0.y - P2.y)
            If Math.Abs(det) < 0.000000000001 Then
                DX = (P0.DX + P1.DX + P2.DX) / 3
                DY = (P0.DY + P1.DY + P2.DY) / 3
                Exit Sub
            End If
            Dim l0 As Double = ((P1.y - P2.y) * (x - P2.x) + (P2.x - P1.x) * (y - P2.y)) / det
            Dim l1 As Double = ((P2.y - P0.y) * (x - P2.x) + (P0.x - P2.x) * (y - P2.y)) / det
            Dim l2 As Double = 1 - l0 - l1
            DX = l0 * P0.DX + l1 * P1.DX + l2 * P2.DX
            DY = l0 * P0.DY + l1 * P1.DY + l2 * P2.DY
        End Sub
        ''' <summary>The largest settlement of the wall over all stages.</summary>
        Public Function ReturnMaxSettlement() As Double
            Dim m As Double = 0
            For Each R In RES
                If R.DV Is Nothing Then Continue For
                For Each v In R.DV
                    m = Math.Max(m, v)
                Next
            Next
            Return m
        End Function
    End Class

    ''' <summary>Settlement points of one stage (surface movements) and their terrain model.</summary>
    Public Class StageGlobalSettlement
        Public StageIndex As Integer
        Public pointList As New List(Of MOD_SettlementSegment.SettlementPoint)

        ''' <summary>The triangulated settlement surface: one vertex per point of pointList (same order, z the settlement DV); Nothing below 3 points.</summary>
        Public Function ReturnDTM() As calnotoCad.Dtm.sDtm
            If pointList Is Nothing OrElse pointList.Count < 3 Then Return Nothing
            Dim D As New calnotoCad.Dtm.sDtm
            For i = 0 To pointList.Count - 1
                D.vertexList.Add(New calnotoCad.Dtm.sDtmVertexL With {.x = pointList(i).x, .y = pointList(i).y, .z = pointList(i).DV, .id = i})
            Next
            D.Triangulate()
            Return D
        End Function
        ''' <summary>The index of the vertex of nDTM nearest in plan to P (-1 when there is none); Elev its z.</summary>
        Public Shared Function ReturnClosestPoint(ByRef nDTM As calnotoCad.Dtm.sDtm, ByRef P As calnotoCad.Dtm.sDtmVertexL, ByRef Elev As Double) As Integer
            If nDTM Is Nothing OrElse nDTM.vertexList.Count = 0 Then Return -1
            Dim iB As Integer = -1, dB As Double = Double.MaxValue
            For i = 0 To nDTM.vertexList.Count - 1
                Dim d As Double = (nDTM.vertexList(i).x - P.x) ^ 2 + (nDTM.vertexList(i).y - P.y) ^ 2
                If d < dB Then dB = d : iB = i
            Next
            Elev = nDTM.vertexList(iB).z
            Return iB
        End Function
        ''' <summary>
        ''' Settlement DV and horizontal movements DX, DY at plan point (x, y): linear in the triangle
        ''' of D holding the point when D is given and holds it, else inverse distance weighting of
        ''' the 4 nearest points.
        ''' </summary>
        Public Sub InterpolateAt(ByVal x As Double, ByVal y As Double, ByVal D As calnotoCad.Dtm.sDtm, ByRef DV As Double, ByRef DX As Double, ByRef DY As Double)
            DV = 0 : DX = 0 : DY = 0
            If pointList Is Nothing OrElse pointList.Count = 0 Then Exit Sub
            If D IsNot Nothing AndAlso D.triangleList.Count > 0 Then
                Dim M As New calnotoCad.Dtm.sDtmVertexL With {.x = x, .y = y}
                Dim Tr As List(Of calnotoCad.Dtm.sDtmTriangleL) = D.FindTriangleContainingPointInRange(M, True, D.VertexSearchRange)
                If Tr IsNot Nothing AndAlso Tr.Count > 0 Then
                    Dim P0 = pointList(Tr(0).v0), P1 = pointList(Tr(0).v1), P2 = pointList(Tr(0).v2)
                    DV = D.InterpolatePointElevationInTriangle(x, y, Tr(0).id)
                    BuildingWallSettlementResults.SetDXDY(P0, P1, P2, x, y, DX, DY)
                    Exit Sub
                End If
            End If
            Dim near = pointList.Select(Function(p) New With {.P = p, .d = Math.Sqrt((p.x - x) ^ 2 + (p.y - y) ^ 2)}).OrderBy(Function(q) q.d).Take(4).ToList
            If near(0).d < 0.000000001 Then
                DV = near(0).P.DV : DX = near(0).P.DX : DY = near(0).P.DY
                Exit Sub
            End If
            Dim ws As Double = 0
            For Each q In near
                Dim w As Double = 1 / q.d ^ 2
                ws += w
                DV += w * q.P.DV : DX += w * q.P.DX : DY += w * q.P.DY
            Next
            DV /= ws : DX /= ws : DY /= ws
        End Sub
    End Class

    ''' <summary>The global (project) settlement analysis: one StageGlobalSettlement per stage.</summary>
    Public Class GlobalSettlements
        Public StageSettl As New List(Of StageGlobalSettlement)
        Public MaxDV As Double

        ''' <summary>Largest settlement over all stages (and MaxDV set to it).</summary>
        Public Function SetMaxDV() As Double
            MaxDV = 0
            For Each S In StageSettl
                For Each p In S.pointList
                    MaxDV = Math.Max(MaxDV, Math.Abs(p.DV))
                Next
            Next
            Return MaxDV
        End Function
        Private Function StageAt(ByVal MyN As Integer) As StageGlobalSettlement
            If StageSettl Is Nothing OrElse StageSettl.Count = 0 Then Return Nothing
            Return StageSettl(Math.Max(0, Math.Min(MyN, StageSettl.Count - 1)))
        End Function
        ''' <summary>The settlement points of stage MyN as dots coloured from blue (none) to red (MaxDV), with the values when ShowValues.</summary>
        Public Sub DrawSettlementPointPlan_DV(ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal MyN As Integer, ByVal ShowValues As Boolean)
            Dim S As StageGlobalSettlement = StageAt(MyN)
            If S Is Nothing Then Exit Sub
            If MaxDV <= 0 Then SetMaxDV()
            Dim CG As New ColorGradient With {.MinValue = 0, .MaxValue = If(MaxDV > 0, MaxDV, 1)}
            For Each p In S.pointList
                Dim px As Single = CSng(Xo + (p.x - MyG.Xmin) * MyG.ScaleX), py As Single = CSng(Yo + (MyG.Ymax - p.y) * MyG.ScaleY)
                Using b As New SolidBrush(CG.GetColor(Math.Abs(p.DV)))
                    g.FillEllipse(b, px - 3, py - 3, 6, 6)
                End Using
                If ShowValues Then g.DrawString(Math.Round(p.DV, 2).ToString, SystemFonts.DefaultFont, Brushes.Black, px + 3, py)
            Next
        End Sub
        ''' <summary>The horizontal movements of stage MyN as arrows, GlobalSettlementMaxMin.MaxDHshow drawn 20 pixels long.</summary>
        Public Sub DrawSettlementPointPlan_DXY_Arrows(ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal MyN As Integer, ByVal ShowValues As Boolean)
            Dim S As StageGlobalSettlement = StageAt(MyN)
            If S Is Nothing Then Exit Sub
            Dim F As Double = 20 / If(GlobalSettlementMaxMin.MaxDHshow > 0, GlobalSettlementMaxMin.MaxDHshow, 1)
            Using pen As New Pen(Color.DarkRed, 1)
                pen.CustomEndCap = New Drawing2D.AdjustableArrowCap(3, 3)
                For Each p In S.pointList
                    If p.DX = 0 AndAlso p.DY = 0 Then Continue For
                    Dim px As Single = CSng(Xo + (p.x - MyG.Xmin) * MyG.ScaleX), py As Single = CSng(Yo + (MyG.Ymax - p.y) * MyG.ScaleY)
                    g.DrawLine(pen, px, py, CSng(px + p.DX * F), CSng(py - p.DY * F))
                    If ShowValues Then g.DrawString(Math.Round(Math.Sqrt(p.DX ^ 2 + p.DY ^ 2), 2).ToString, SystemFonts.DefaultFont, Brushes.DarkRed, px + 3, py)
                Next
            End Using
        End Sub
    End Class

    ''' <summary>Display scale of the global settlements.</summary>
    Public Class GlobalSettlementMaxMin
        Public Shared MaxDHshow As Double = 1
        Public Shared ShowDXYarrows As Boolean
    End Class

    ''' <summary>Options of the global settlement analysis: distribution angle of horizontal movements.</summary>
    Public Class GlobalSettlementAnalysisOption
        Public DistributionAngleDX As Double = 45

        Public Function ReturnDistributionAngleForDX() As Double
            Return DistributionAngleDX
        End Function
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("DistributionAngleDX", CStr(DistributionAngleDX))
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "DistributionAngleDX" : DistributionAngleDX = CDbl(x.InnerText)
                End Select
            Next
        End Sub
    End Class

    ''' <summary>A named set of damage category strain limits.</summary>
    Public Class BuildingDamageClassProfile
        Public Name As String
        Public TAG As String
        Public StrainLimits As New List(Of Double)
    End Class

    ''' <summary>A named set of displacement limits per building score.</summary>
    Public Class BuildingScoreDisplacementLimitProfile
        Public Name As String
        Public TAG As String
        Public Limits As New List(Of Double)
    End Class

    ''' <summary>The global settlements of the project (all stages).</summary>
    Public GlobalSettlements3D As New GlobalSettlements

End Module
