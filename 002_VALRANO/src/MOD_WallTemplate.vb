Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Reflection.Emit
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports System.Xml.XPath
Imports DevExpress
Imports Elegant.Ui
Imports ZedGraph

Module MOD_WallTemplate

    '     Middle wall instance
    Public Class WallInstance
        ''' <summary>
        ''' Holds the settings of one wall placed in the design. Section data such as W, S and
        ''' WallType is looked up through MyWallIndex.
        ''' </summary>
        Public Name As String = "Wall"


        'WAll specs
        Public MyWallIndex As Integer
        Public MyWallIndexTag As String
        Public MyRT_WallIndex As Integer
        Public UseRT_Wall As Boolean        'use real time wall instead of a one from the design section
        Public Top As Double
        Public X As Double
        Public Y As Double
        Public Nd As Integer
        Public L As Double
        Public UseElPass As Boolean
        Public ELpass As Double
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath  'specify if wall is a wall or something else (internal 3D)
        '--------------------------------
        'Inclined Wall option 
        Public GlobalXY As New List(Of NODE)
        '----------------------------------
        'Properties of soil-structure interface
        Public DFrictionType As Integer
        Public DFR As Double
        Public DFRP As Double
        Public OptUseDifferentActiveDelta As Boolean
        Public DFR_A As Double
        Public DFR_AP As Double
        Public adhesionPer As Double      'percent adh used as default
        Public BaseDeltaPercent As Double      'percent adh used as default
        Public adhesionPerSu As Double      'percent adh used as default

        Public IsSlave As Boolean
        Public WallIsInclined As Boolean
        Public BetaWall As Double     'inclination of wall 

        'properties of restrains
        Public FIX_ROT_top As Boolean
        Public FIX_ROT_bot As Boolean
        Public FIX_TR_top As Boolean
        Public FIX_TR_bot As Boolean

        Public CIRC_TOL As ModMain.ToleranceLimits

        ' ******************************************************************************************com
        Public Function W() As Double
            Try
                ' When the section lookup throws for any reason, including a bad MyWallIndex, 0.5
                ' is returned.
                W = Project3D.WallSections(MyWallIndex).W
            Catch ex As Exception
                Return 0.5

            End Try

        End Function
        '''SPAN
        Public Function S() As Double
            Try
                ' When the section lookup throws for any reason, S falls back to 1, which leaves
                ' per-unit-length divisions unscaled.
                Return Project3D.WallSections(MyWallIndex).S

            Catch ex As Exception
                Return 1

            End Try
        End Function

        ''' <summary>
        ''' This overload copies every group: restraints, tag, dimensions and friction.
        ''' </summary>
        Public Sub Copy(ByRef w As WallInstance, ByVal OptCopyName As Boolean)
            '******************************************************************
            Copy(w, OptCopyName, True, True, True, True)
        End Sub


        Public Function WallType() As Integer
            ' With a real time wall the result is always 7, and MyWallIndex is not consulted.
            If UseRT_Wall = True Then Return 7 Else Return Project3D.WallSections(MyWallIndex).WallType
        End Function

        ''' <summary>
        ''' The index fields are always copied, whatever the options. GlobalXY and DetectPath are
        ''' not copied under any option.
        ''' </summary>
        Public Sub Copy(ByRef w As WallInstance, ByVal OptCopyName As Boolean, ByVal OptCopyRestrains As Boolean, ByVal OptCopyTag As Boolean, ByRef OptCopyDimensions As Boolean, ByVal OptCopyFriction As Boolean)
            'copy procedure between two missed elements
            '*****************************************************************************************
            If OptCopyName = True Then w.Name = Me.Name

            w.MyWallIndex = Me.MyWallIndex
            w.MyWallIndexTag = Me.MyWallIndexTag
            w.MyRT_WallIndex = Me.MyRT_WallIndex
            w.UseRT_Wall = Me.UseRT_Wall
            If OptCopyDimensions = True Then
                w.Top = Me.Top
                w.X = Me.X
                w.Y = Me.Y
                w.L = Me.L
                w.UseElPass = Me.UseElPass
                w.ELpass = Me.ELpass
                w.WallIsInclined = Me.WallIsInclined
                w.BetaWall = Me.BetaWall
                w.IsSlave = Me.IsSlave
                w.Nd = Me.Nd
                ' A new ToleranceLimits is created on the target, and only TOL_MIN, TOL_PERCENT
                ' and TOL_TYPE are carried over.
                w.CIRC_TOL = New ModMain.ToleranceLimits
                w.CIRC_TOL.TOL_MIN = Me.CIRC_TOL.TOL_MIN
                w.CIRC_TOL.TOL_PERCENT = Me.CIRC_TOL.TOL_PERCENT
                w.CIRC_TOL.TOL_TYPE = Me.CIRC_TOL.TOL_TYPE
            End If
            If OptCopyFriction = True Then
                w.DFrictionType = Me.DFrictionType
                w.DFR = Me.DFR
                w.DFRP = Me.DFRP
                w.OptUseDifferentActiveDelta = Me.OptUseDifferentActiveDelta
                w.DFR_A = Me.DFR_A
                w.DFR_AP = Me.DFR_AP
                w.adhesionPer = Me.adhesionPer
                w.BaseDeltaPercent = Me.BaseDeltaPercent
                w.adhesionPerSu = Me.adhesionPerSu

            End If
            If OptCopyRestrains = True Then
                w.FIX_ROT_top = Me.FIX_ROT_top
                w.FIX_ROT_bot = Me.FIX_ROT_bot
                w.FIX_TR_top = Me.FIX_TR_top
                w.FIX_TR_bot = Me.FIX_TR_bot
            End If
        End Sub

        ' ******************************************************************************************
        Public Function xAtElev(ByRef z1 As Double, ByRef MySide As Double, ByRef Wsec As Wall) As Double
            'give x at elev of point P
            If MySide = -1 Then
                ' MySide = -1 selects the face at X. Any other value selects the face at X plus
                ' the section width. BetaWall goes through RAD because Math.Tan and Math.Cos take
                ' radians.
                xAtElev = Me.X
                ' The horizontal shift grows with depth below Top. At z1 = Top it is zero, and
                ' above Top it changes sign.
                If Me.WallIsInclined = True Then xAtElev = Me.X + (Me.Top - z1) * Math.Tan(RAD(BetaWall))
            Else
                xAtElev = Me.X + Wsec.GetSectionWidth
                ' On the face away from X, an inclined wall projects the section width
                ' horizontally by cos(BetaWall) and shifts with depth by tan(BetaWall). Example
                ' with BetaWall 10 degrees, Top 100, z1 90 and width 2: 1.970 + 1.763, so X +
                ' 3.733.
                If Me.WallIsInclined = True Then xAtElev = Me.X + Wsec.GetSectionWidth * Math.Cos(RAD(BetaWall)) + (Me.Top - z1) * Math.Tan(RAD(BetaWall))

            End If
        End Function
        ' ******************************************************************************************
        Public Sub SetDefault()
            'set default
            ' ******************************************************************************************
            Nd = 200
            ' Only these fields are set. Every other field keeps its current value.
            X = 0
            IsSlave = False
            Top = 100
            L = 60
            DFrictionType = 0
            DFR = 0
            adhesionPer = 0.66
            FIX_ROT_bot = True
            FIX_ROT_top = True
            FIX_TR_bot = True
            FIX_TR_top = True
        End Sub

        ' ******************************************************************************************
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            'change units
            ' ******************************************************************************************


            Top *= U.L
            L *= U.L
            X *= U.L
            Y *= U.L
            ELpass *= U.L
            ' TOL_MIN uses the Dx factor and rounds to rDx decimals, unlike the lengths, which use
            ' L and rL. BetaWall, the friction values and the percentages are not scaled.
            CIRC_TOL.TOL_MIN *= U.Dx

            ' Rounding is applied only after scaling, so the stored values keep full precision
            ' when DoRound is False.
            If DoRound = True Then
                Top = Math.Round(Top, U.rL)
                L = Math.Round(L, U.rL)
                CIRC_TOL.TOL_MIN = Math.Round(CIRC_TOL.TOL_MIN, U.rDx)
                X = Math.Round(X, U.rL)
                Y = Math.Round(Y, U.rL)
                ELpass = Math.Round(ELpass, U.rL)
            End If
        End Sub
        '--------------------------------------------------------------com
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            '************************************************************

            w.WriteStartElement("WallInstance")
            ' The element names must match the Case labels in ReadXML exactly. Values go through
            ' implicit string conversion, so booleans are written as True or False and numbers
            ' follow the current culture.
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)


            'WAll specs
            w.WriteElementString("MyWallIndex", MyWallIndex)
            w.WriteElementString("MyWallIndexTag", MyWallIndexTag)
            w.WriteElementString("MyRT_WallIndex", MyRT_WallIndex)
            w.WriteElementString("UseRT_Wall", UseRT_Wall)
            w.WriteElementString("Top", Top)
            w.WriteElementString("X", X)
            w.WriteElementString("Y", Y)
            w.WriteElementString("L", L)
            w.WriteElementString("UseElPass", UseElPass)
            w.WriteElementString("ELpass", ELpass)

            w.WriteElementString("WallIsInclined", WallIsInclined)
            w.WriteElementString("BetaWall", BetaWall)     'inclination of wall 

            w.WriteElementString("IsSlave", IsSlave)
            w.WriteElementString("Nd", Nd)

            'properties of moving tolerance

            w.WriteElementString("CIRC_TOL.TOL_MIN", CIRC_TOL.TOL_MIN)
            w.WriteElementString("CIRC_TOL.TOL_PERCENT", CIRC_TOL.TOL_PERCENT)
            w.WriteElementString("CIRC_TOL.TOL_TYPE", CIRC_TOL.TOL_TYPE)

            'Properties of soil-structure interface
            w.WriteElementString("DFrictionType", DFrictionType)
            w.WriteElementString("DFR", DFR)
            w.WriteElementString("DFRP", DFRP)
            w.WriteElementString("OptUseDifferentActiveDelta", OptUseDifferentActiveDelta)
            w.WriteElementString("DFR_A", DFR_A)
            w.WriteElementString("DFR_AP", DFR_AP)
            w.WriteElementString("adhesionPer", adhesionPer)      'percent adh used as default
            w.WriteElementString("BaseDeltaPercent", BaseDeltaPercent)      'percent adh used as default
            w.WriteElementString("adhesionPerSu", adhesionPerSu)      'percent adh used as default

            'properties of restrains
            w.WriteElementString("FIX_ROT_top", FIX_ROT_top)
            w.WriteElementString("FIX_ROT_bot", FIX_ROT_bot)
            w.WriteElementString("FIX_TR_top", FIX_TR_top)
            w.WriteElementString("FIX_TR_bot", FIX_TR_bot)

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unknown elements are ignored, and missing elements leave the current field values
        ''' untouched. Text that cannot be converted to the field's type throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xn As XmlNode In wn
                Select Case xn.LocalName

                    Case Is = "Name" : Name = xn.InnerText

                    Case Is = "MyWallIndex" : MyWallIndex = xn.InnerText
                    Case Is = "MyWallIndexTag" : MyWallIndexTag = xn.InnerText

                    Case Is = "MyRT_WallIndex" : MyRT_WallIndex = xn.InnerText
                    Case Is = "UseRT_Wall" : UseRT_Wall = xn.InnerText

                    Case Is = "Top" : Top = xn.InnerText
                    Case Is = "X" : X = xn.InnerText
                    Case Is = "Y" : Y = xn.InnerText
                    Case Is = "L" : L = xn.InnerText
                    Case Is = "UseElPass" : UseElPass = xn.InnerText
                    Case Is = "ELpass" : ELpass = xn.InnerText

                        'Inclined
                    Case Is = "WallIsInclined" : WallIsInclined = xn.InnerText
                    Case Is = "BetaWall" : BetaWall = xn.InnerText
                    Case Is = "IsSlave" : IsSlave = xn.InnerText
                    Case Is = "Nd" : Nd = xn.InnerText

                        'properties of moving tolerance
                    Case Is = "CIRC_TOL.TOL_MIN" : CIRC_TOL.TOL_MIN = xn.InnerText
                    Case Is = "CIRC_TOL.TOL_PERCENT" : CIRC_TOL.TOL_PERCENT = xn.InnerText
                    Case Is = "CIRC_TOL.TOL_TYPE" : CIRC_TOL.TOL_TYPE = xn.InnerText

                    Case Is = "DFrictionType" : DFrictionType = xn.InnerText
                    Case Is = "DFR" : DFR = xn.InnerText
                    Case Is = "DFRP" : DFRP = xn.InnerText
                    Case Is = "OptUseDifferentActiveDelta" : OptUseDifferentActiveDelta = xn.InnerText
                    Case Is = "DFR_A" : DFR_A = xn.InnerText
                    Case Is = "DFR_AP" : DFR_AP = xn.InnerText
                    Case Is = "adhesionPer" : adhesionPer = xn.InnerText
                    Case Is = "BaseDeltaPercent" : BaseDeltaPercent = xn.InnerText
                    Case Is = "adhesionPerSu" : adhesionPerSu = xn.InnerText

                    Case Is = "FIX_ROT_top" : FIX_ROT_top = xn.InnerText
                    Case Is = "FIX_ROT_bot" : FIX_ROT_bot = xn.InnerText
                    Case Is = "FIX_TR_top" : FIX_TR_top = xn.InnerText
                    Case Is = "FIX_TR_bot" : FIX_TR_bot = xn.InnerText

                End Select

            Next
        End Sub
    End Class

    ''' <summary>
    ''' Holds one wall's results per node and per stage. Two-dimensional arrays are indexed (node,
    ''' stage), with nodes following EL.
    ''' </summary>
    Public Class WallResults
        Public x As Double        'x location of the wall
        Public y As Double        'y location of the wall
        Public S As Double       'spacing from common section
        Public Sact As Double       'spacing from common of actaul active + surcar section
        Public Spass As Double       'spacing from common of passive section
        Public Swater As Double       'spacing from common of water acting between walls section

        Public Top As Double      'top of wall  
        Public L As Double        'embedment of wall
        ' results arrays
        'MULTI pile
        Public BaseWallIsActive() As Boolean       'set if base wall is active
        Public EL() As Double       'elevations of spring nodes  (base wall)
        Public iPass As Integer
        Public iExc() As Integer
        Public iSur() As Integer

        Public EI(,) As Double   'EI of base wall
        Public MultL(,) As Double       'ultimate moment left
        Public MultR(,) As Double     '   ultimate moment right
        Public VultL(,) As Double       'ultimate moment left
        Public VultR(,) As Double     '   ultimate moment right


        Public Mcrack() As Double       'critical moment left
        Public StressCheck(,) As Double       'stress check (base wall)
        Public StressCheckM(,) As Double       'stress check for moment (base wall)
        Public StressCheckV(,) As Double       'stress check for shear (base wall)
        Public BMSTL_Check As BEAM_Check       'detailing results
        Public RT_Istem As Integer
        Public WI(,) As Double       'deflection due to excavation
        Public WJ(,) As Double       'deflection due to excavation
        Public WIL(,) As Double       'deflection due to excavation
        Public WJL(,) As Double       'deflection due to excavation
        Public DoNotUseBaseWall(,) As Boolean       'do not use this base wall (if for example the  middle wall does not clash with the wall)
        Public TpresI(,) As Double        'soil pressure
        Public TpresJ(,) As Double        'soil pressure
        Public QpresI(,) As Double        'soil pressure
        Public QpresJ(,) As Double        'soil pressure
        Public ArchPressI(,) As Double        'soil pressure from arching
        Public ArchPressJ(,) As Double        'soil pressure from arching

        Public WpresL(,) As Double        'water pressure 
        Public WpresR(,) As Double        'water pressure
        Public HTL(,) As Double        'JT soil pressure
        Public HTR(,) As Double        'JT soil pressure
        Public Wnet(,) As Double        'net pressure

        Public SvTL(,) As Double        'vertical stress at the left side
        Public SvTR(,) As Double        'vertical stress at the right side
        Public SvL(,) As Double        'vertical stress at the left side
        Public SvR(,) As Double        'vertical stress at the right side
        Public Sur(,,) As Double     'soil pressure from surcharge
        Public uWaveL(,) As Double        'wave pressure
        Public uWaveR(,) As Double        'wave pressure
        Public EQI(,) As Double        'seismic pressure at node I (base wall)
        Public EQJ(,) As Double        'seismic pressure at node J (base wall)
        Public EQIw(,) As Double        'seismic pressure at node I ONLY FROM WATER (base wall)
        Public EQJw(,) As Double        'seismic pressure at node J ONLY FROM WATER (base wall)
        Public DXmax As Double        'max deflection
        Public DXmin As Double        'min deflection
        Public iST_DXmax As Integer       'stage where the DX max occurs
        Public iST_DXmin As Integer       'stage where the DX min occurs
        Public SpLI() As ModMain.SoilSpring      'springs specs left side
        Public SpLJ() As ModMain.SoilSpring      'springs specs left side
        Public SpRI() As ModMain.SoilSpring      'springs specs left side
        Public SpRJ() As ModMain.SoilSpring      'springs specs left side

        Public EIeff(,) As Double        'equivalent EI_eff  (base wall)
        Public P(,) As Double        'axial load on base wall. Checked for all nodes/stages. Positive value case is compression   (multipile case)
        Public M(,) As Double        'moment at the base wall (multipile case)
        Public VI(,) As Double        'shear at the base wall (multipile case)
        Public VJ(,) As Double        'shear at the base wall (multipile case)
        Public dx(,) As Double        'deflection at the base wall (multipile case)
        Public dxSlave(,) As Double        'deflection in case the wall is linked with other walls
        Public an(,) As Double        ' rotation at the base wall (multipile case)
        Public MenvP() As Double      '  at the base wall (multipile case)
        Public MenvN() As Double      '  at the base wall (multipile case)
        Public VIenvP() As Double      '  at the base wall (multipile case)
        Public VJenvP() As Double      '  at the base wall (multipile case)
        Public VIenvN() As Double      '  at the base wall (multipile case)
        Public VJenvN() As Double      '  at the base wall (multipile case)
        Public DXenvP() As Double      '  at the base wall (multipile case)
        Public DXenvN() As Double      '  at the base wall (multipile case)
        Public HoopI(,) As Double        ' hoop force at the base wall (multipile case)
        Public HoopJ(,) As Double        ' hoop force at the base wall (multipile case)
        Public MmaxP As Double        'max pos moment at the base wall (multipile case)
        Public MmaxN As Double        'max neg moment at the base wall (multipile case)
        Public iMaxP As Integer
        Public iMaxN As Integer
        Public McapCritL As Double        'critical capacity moment at the base wall (multipile case)
        Public McapCritR As Double
        Public VmaxN As Double        'max neg shear at the base wall (multipile case)
        Public VmaxP As Double        'max pos shear at the base wall (multipile case)
        Public VcapCritL As Double        'critical capacity moment at the base wall (multipile case)
        Public VcapCritR As Double        'critical capacity moment at the base wall (multipile case)
        Public nPoissonI() As Double       'Poisson coeff
        Public nPoissonJ() As Double       'Poisson coeff
        Public SlabIndex() As Integer       'Poisson coeff at top and bot of slab
        Public BL() As Double       'Poisson coeff
        Public BR() As Double       'Poisson coeff
        Public MyXML(,) As MyXML_Result

        Public LagMcap() As Double
        Public LagVcap() As Double
        Public LagFSm() As Double
        Public LagFSv() As Double
        Public LagM() As Double
        Public LagV() As Double
        Public LagP() As Double
        Public LagPressure() As Double

        Public LagSpan As Double      'actual span
        Public MmaxST() As Double        'max pos moment at the base wall (multipile case)
        Public MminST() As Double        'max neg moment at the base wall (multipile case)
        Public VmaxST() As Double        'max pos shear at the base wall (multipile case)
        Public VminST() As Double        'max neg shear at the base wall (multipile case)

        Public MenvPglobal() As Double      '  at the base wall (multipile case)
        Public MenvNglobal() As Double      '  at the base wall (multipile case)
        Public MmaxNglobal As Double        'max neg moment at the base wall (multipile case)
        Public MmaxPglobal As Double        'max pos moment at the base wall (multipile case)
        Public DXenvPglobal() As Double      '  at the base wall (multipile case)
        Public DXenvNglobal() As Double      '  at the base wall (multipile case)
        Public VIenvGlobalP() As Double      '  at the base wall (multipile case)
        Public VJenvGlobalP() As Double      '  at the base wall (multipile case)
        Public VIenvGlobalN() As Double      '  at the base wall (multipile case)
        Public VJenvGlobalN() As Double      '  at the base wall (multipile case)
        Public VmaxGlobal As Double        'max abs shear at the base wall (multipile case)
        Public VminGlobal As Double        'max abs shear at the base wall (multipile case)
        Public STRmaxM As Double       ' max strictural constrains
        Public STRmaxV As Double       ' max strictural constrains
        Public STRmax As Double       ' max strictural constrains
        Public STRmaxMST() As Double       ' max strictural constrains
        Public STRmaxVST() As Double       ' max strictural constrains
        Public STRmaxST() As Double       ' max strictural constrains
        Public iST_STRmaxM As Integer
        Public iST_STRmaxV As Integer
        Public iST_STRmax As Integer
        Public i_STRmaxM As Integer
        Public i_STRmaxV As Integer
        Public i_STRmax As Integer

        Public iST_MMaxP As Integer
        Public iST_MMaxN As Integer
        Public ServiceStressesExistB As Boolean        'set if service stresses exists
        Public FIC(,) As Double        'factor of safety  stresses
        Public FIS(,) As Double        'factor of safety stresses
        Public FICmaxST() As Double       ' max concrete stresses
        Public FICmaxENV As Double       ' max concrete stresses
        Public FISmaxST() As Double       ' max rebar stress
        Public FISmaxENV As Double       ' max rebar stress
        Public PmaxST() As Double        'max pos axial load at the base wall (multipile case)
        Public PminST() As Double        'max neg axial load at the base wall (multipile case)

        Public HoopMax() As Double      'max hoop per unit length
        Public HoopMin() As Double      'min hoop per unit length
        Public HoopMaxSigma() As Double      'max Hoop sigma
        Public HoopMinSigma() As Double      'max Hoop sigma

        Public HoopMaxALL As Double
        Public HoopMinAll As Double
        Public HoopMaxSigmaALL As Double
        Public HoopMinSigmaAll As Double
        Public Pmax As Double       'max pos axial load at the base wall (multipile case)
        Public Pmin As Double       'max neg axial load at the base wall (multipile case)
        Public iHydL(,) As Double
        Public iHydR(,) As Double
        'results for concrete walls
        Public Shear_ReinforcementIsChecked As Boolean
        Public Shear_MeetsMinArea As Boolean
        Public Shear_MinShearAreaCode As Double
        Public Shear_ShearAreaProvided As Double
        Public Shear_MaxSpaceV As Double
        Public Shear_MinSpaceV As Double
        Public Shear_MeetsSpacing As Boolean
        Public Shear_MinSize As Double
        Public Shear_MeetsMinSize As Boolean

        Public Crack_Checked() As Boolean
        Public Crack_Width() As Double
        Public Crack_IsTop() As Double
        Public Crack_Good() As Double   '-1 un x negative 0 not enough reinforcement 1 minumum if it's good




        'last CIPP

        'PILE ANALYSIS

        'Load settings
        Public PaxialCapCompressionGEO(,) As Double        'axial load on base wall. Checked for all nodes/stages. Positive value case is compression. This is GEO capacity at 2 ft
        Public PaxialCapCompressionGEO_DES(,) As Double        'axial load on base wall. Checked for all nodes/stages. Positive value case is compression. This is DES capacity linearly derated to 10 ft
        Public PaxialCapTensionGEO(,) As Double        'axial load on base wall. Checked for all nodes/stages. Positive value case is compression. This is DES capacity linearly derated to 10 ft
        Public PaxialCapTensionGEO_DES(,) As Double        'axial load on base wall. Checked for all nodes/stages. Positive value case is compression. This is DES capacity linearly derated to 10 ft
        Public PaxialBearingCap() As Double       'Axial bearning cap for each stave
        Public PaxialBearingCap_DES() As Double       'Axial bearning cap for each stave after linear derating
        Public Secant_StressRo() As Double       'Soil stress at ro
        Public Secant_StressRi() As Double       'soil stress at ri
        Public Secant_QuCap() As Double       'average skin tension, turn into qu
        Public Secant_QuCapT() As Double       'average skin tension at the tip, turn into qu
        Public PdesignComp(,) As Double        'design axial load for compression
        Public PdesignTension(,) As Double        'design axial load for tension
        Public PileCapIsCalculated() As Boolean       'set if pile cap is calculated
        Public PileCap_Comp() As Double       'comp cap for each spring
        Public PileCap_Tension() As Double       'tension capacity for each spring
        Public PileCap_CompMIN As Double       'comp cap for each spring
        Public PileCap_TensionMIN As Double       'tension capacity for each spring
        Public PileCap_CompGlobal As Double       'comp cap for each spring
        Public PileCap_TensionGlobal As Double       'tension capacity for each spring
        Public RAT_PileComp() As Double       'factor of safety for comp capacity for each spring
        Public RAT_PileTension() As Double       'factor of safety for tension capacity for each spring
        Public RAT_PileCompENV As Double       'min factor of safety for comp capacity for stem
        Public RAT_PileTensionENV As Double       'min factor of safety for tension capacity for all springs
        Public RAT_PileCompGlobal As Double       'min factor of safety for comp capacity for stem
        Public RAT_PileTensionGlobal As Double       'min factor of safety for tension capacity for all springs
        Public TotalApparentEnv() As ApparentPressureEnvelope      'lagging is designed on total appatment pressure envelope
        Public ConcreteLaggingMinMaxR As ConcreteLagging_MinMaxReinforcement       'stores passive/active reinforcement
        Public FEMinterTleft(,) As Double  'FEM inter, Tact
        Public FEMinterNleft(,) As Double  'FEM inter, N
        Public FEMinterTright(,) As Double  'FEM inter, Tact
        Public FEMinterNright(,) As Double  'FEM inter, N
        Public pu_wave_baseL() As Double       'wave pressure at base, left
        Public pu_wave_baseR() As Double       'wave pressure at base, right
        Public q_overtop() As Double       'overtopping pressure at base 
        Public overTopEQ() As Integer       'set if overtopping is seismic
#Region "REDIM"
        '----------------------------------------------------------com
        Public Sub RedimWallResults(ByRef n As Integer, ByRef nD As Integer)
            ' Only iExc, iSur, EL and BaseWallIsActive keep their values when resized. Every other
            ' array below is cleared to zeros, False or Nothing. The first index is the node along
            ' EL (0 to nD) and the second index is the stage (0 to n).
            ReDim Preserve iExc(0 To n), iSur(0 To n)

            ReDim EI(0 To nD, 0 To n)
            ReDim Preserve EL(0 To nD)
            ReDim Preserve EI(0 To nD, 0 To n)

            ReDim Preserve BaseWallIsActive(0 To n)
            ReDim DoNotUseBaseWall(0 To nD, 0 To n)

            ReDim TpresI(0 To nD, 0 To n)
            ReDim TpresJ(0 To nD, 0 To n)
            ReDim WpresL(0 To nD, 0 To n)
            ReDim WpresR(0 To nD, 0 To n)
            'wave
            ReDim uWaveL(0 To nD, 0 To n)
            ReDim uWaveR(0 To nD, 0 To n)

            ReDim QpresI(0 To nD, 0 To n)
            ReDim QpresJ(0 To nD, 0 To n)
            ReDim ArchPressI(0 To nD, 0 To n)
            ReDim ArchPressJ(0 To nD, 0 To n)

            ReDim SvL(0 To nD, 0 To n)
            ReDim SvR(0 To nD, 0 To n)
            ReDim SvTL(0 To nD, 0 To n)
            ReDim SvTR(0 To nD, 0 To n)

            ReDim HTL(0 To nD, 0 To n)
            ReDim HTR(0 To nD, 0 To n)


            ReDim MultL(0 To nD, 0 To n)
            ReDim MultR(0 To nD, 0 To n)
            ReDim VultL(0 To nD, 0 To n)
            ReDim VultR(0 To nD, 0 To n)

            ReDim EIeff(0 To nD, 0 To n)
            ReDim an(0 To nD, 0 To n)

            ReDim StressCheck(0 To nD, 0 To n)
            ReDim StressCheckM(0 To nD, 0 To n)
            ReDim StressCheckV(0 To nD, 0 To n)

            ReDim FIC(0 To nD, 0 To n)
            ReDim FIS(0 To nD, 0 To n)
            ReDim STRmaxMST(0 To n)
            ReDim STRmaxVST(0 To n)
            ReDim STRmaxST(0 To n)

            ReDim EQI(0 To nD, 0 To n)
            ReDim EQJ(0 To nD, 0 To n)
            ReDim EQIw(0 To nD, 0 To n)
            ReDim EQJw(0 To nD, 0 To n)

            ReDim WI(0 To nD, 0 To n)
            ReDim WJ(0 To nD, 0 To n)
            ReDim WIL(0 To nD, 0 To n)
            ReDim WJL(0 To nD, 0 To n)
            ReDim Wnet(0 To nD, 0 To n)

            ReDim nPoissonI(0 To nD), nPoissonJ(0 To nD), SlabIndex(0 To nD), BL(0 To nD), BR(0 To nD)
            ' The spring arrays must be sized before the loop, which then sizes each node's stage
            ' data to n.
            ReDim SpLI(0 To nD)
            ReDim SpLJ(0 To nD)
            ReDim SpRI(0 To nD)
            ReDim SpRJ(0 To nD)
            For i As Integer = 0 To nD
                Redim_SoilSpringStages(SpLI(i), n)
                Redim_SoilSpringStages(SpLJ(i), n)
                Redim_SoilSpringStages(SpRI(i), n)
                Redim_SoilSpringStages(SpRJ(i), n)
            Next

            ReDim P(0 To nD, 0 To n)
            ReDim PmaxST(0 To n)
            ReDim PminST(0 To n)

            ReDim HoopMax(0 To n)
            ReDim HoopMin(0 To n)
            ReDim HoopMaxSigma(0 To n)
            ReDim HoopMinSigma(0 To n)

            ReDim HoopI(0 To nD, 0 To n)
            ReDim HoopJ(0 To nD, 0 To n)

            ReDim VI(0 To nD, 0 To n)
            ReDim VJ(0 To nD, 0 To n)
            ReDim M(0 To nD, 0 To n)
            ReDim dx(0 To nD, 0 To n)
            ReDim dxSlave(0 To nD, 0 To n)

            ReDim an(0 To nD, 0 To n)


            ReDim HTL(0 To nD, 0 To n)
            ReDim HTR(0 To nD, 0 To n)

            ReDim WpresL(0 To nD, 0 To n)
            ReDim WpresR(0 To nD, 0 To n)

            ReDim iHydL(0 To nD, 0 To n)
            ReDim iHydR(0 To nD, 0 To n)

            ' MenvN and MenvP are cleared here without Preserve. The shear and deflection
            ' envelopes are not sized here but in RedimPreserveEnvelopeResults.
            ReDim MenvN(0 To nD)
            ReDim MenvP(0 To nD)
            ReDim Mcrack(0 To nD)
            ReDim EIeff(0 To nD, 0 To n)

            ReDim PaxialCapCompressionGEO(0 To nD, 0 To n)
            ReDim PaxialCapCompressionGEO_DES(0 To nD, 0 To n)
            ReDim PaxialCapTensionGEO(0 To nD, 0 To n)
            ReDim PaxialCapTensionGEO_DES(0 To nD, 0 To n)
            ReDim PaxialBearingCap(0 To n)
            ReDim PaxialBearingCap_DES(0 To n)

            ' The peak moments are reset so that a new analysis does not compare against the old
            ' peaks.
            MmaxN = 0
            MmaxP = 0

            ReDim LagPressure(0 To n)
            ReDim LagMcap(0 To n)
            ReDim LagVcap(0 To n)
            ReDim LagM(0 To n)
            ReDim LagV(0 To n)
            ReDim LagFSv(0 To n)
            ReDim LagFSm(0 To n)
            ReDim LagP(0 To n)

            ReDim Secant_StressRo(0 To n)
            ReDim Secant_StressRi(0 To n)
            '-------------            
            ReDim Secant_QuCap(0 To n)
            ReDim Secant_QuCapT(0 To n)

            Shear_ReinforcementIsChecked = False
            Shear_MeetsMinArea = False
            ' A value of -1 together with False flags marks the shear reinforcement check as not
            ' yet done for the new sizing.
            Shear_MinShearAreaCode = -1
            Shear_MaxSpaceV = -1
            Shear_MinSpaceV = -1
            Shear_MeetsSpacing = False
            Shear_MinSize = -1
            Shear_MeetsMinSize = False

            ReDim Crack_Checked(0 To n)
            ReDim Crack_Good(0 To n)
            ReDim Crack_Width(0 To n)
            ReDim Crack_IsTop(0 To n)

            ReDim PdesignComp(0 To nD, 0 To n)
            ReDim PdesignTension(0 To nD, 0 To n)
            ReDim PileCapIsCalculated(0 To n)
            ReDim PileCap_Comp(0 To n)
            ReDim PileCap_Tension(0 To n)

            ReDim RAT_PileComp(0 To n)
            ReDim RAT_PileTension(0 To n)

            ReDim TotalApparentEnv(0 To n)
            ' Each slot gets a new envelope object, so later code can use any stage without
            ' checking for Nothing.
            For i = 0 To n
                TotalApparentEnv(i) = New ApparentPressureEnvelope
            Next

            ReDim FEMinterTleft(0 To nD, 0 To n)
            ReDim FEMinterNleft(0 To nD, 0 To n)
            ReDim FEMinterTright(0 To nD, 0 To n)
            ReDim FEMinterNright(0 To nD, 0 To n)

            ReDim pu_wave_baseL(0 To n)
            ReDim pu_wave_baseR(0 To n)
            ReDim q_overtop(0 To n)
            ReDim overTopEQ(0 To n)
        End Sub

        '-----------------------------------------com
        Public Sub RedimPoissonEtc(ByRef n1 As Integer, ByRef nST As Integer)
            '*******
            ReDim nPoissonI(0 To n1)
            ReDim nPoissonJ(0 To n1)
            ' Only the springs at node n1 get their IsActive resized, so SpLI, SpLJ, SpRI and SpRJ
            ' must already hold index n1. The Poisson arrays above lose their contents.
            ReDim SpLI(n1).IsActive(0 To nST), SpLJ(n1).IsActive(0 To nST), SpRI(n1).IsActive(0 To nST), SpRJ(n1).IsActive(0 To nST)
            ReDim EQI(0 To n1, 0 To nST), EQJ(0 To n1, 0 To nST), EQIw(0 To n1, 0 To nST), EQJw(0 To n1, 0 To nST)

        End Sub

        '''''redim MYXML
        Public Sub Reset_Wall_XMLresults(ByRef nD As Integer, ByRef n As Integer)
            'xml results
            ReDim MyXML(0 To nD, 0 To n)
            ' Every cell receives its own new MyXML_Result, so no cell is ever Nothing after this
            ' call.
            For J = 0 To nD
                For IST = 0 To n
                    MyXML(J, IST) = New MyXML_Result
                Next
            Next
        End Sub



        '     --------------------------------------------------------com
        Public Sub RedimPreserveEnvelopeResults(ByRef n As Integer)
            '*******************************************************
            ReDim Preserve MenvN(0 To n)
            ' Preserve keeps existing envelope values. Growing the arrays adds zeros, and
            ' shrinking them drops the values at the tail.
            ReDim Preserve MenvP(0 To n)
            ReDim Preserve VIenvN(0 To n)
            ReDim Preserve VJenvN(0 To n)
            ReDim Preserve VIenvP(0 To n)
            ReDim Preserve VJenvP(0 To n)

            ReDim Preserve DXenvP(0 To n)
            ReDim Preserve DXenvN(0 To n)
        End Sub


        '------------------------------------------------------------------com
        Public Sub RedimCapacityAndStressCheckResults(ByRef n As Integer, ByRef nStages As Integer, OptResetAxial As Boolean)
            'capacity
            ReDim DoNotUseBaseWall(0 To n, 0 To nStages)
            ReDim MultL(0 To n, 0 To nStages), MultR(0 To n, 0 To nStages)
            ReDim VultL(0 To n, 0 To nStages), VultR(0 To n, 0 To nStages)
            ' The axial loads P are cleared only on request, so a capacity rerun can keep the
            ' loads already computed.
            If OptResetAxial = True Then ReDim P(0 To n, 0 To nStages)
            ReDim PaxialCapCompressionGEO(0 To n, 0 To nStages)
            ReDim PaxialCapTensionGEO(0 To n, 0 To nStages)
            ReDim PaxialBearingCap(0 To nStages)

            'stress check
            ReDim StressCheck(0 To n, 0 To nStages)
            ReDim StressCheckV(0 To n, 0 To nStages)
            ReDim StressCheckM(0 To n, 0 To nStages)
            ReDim STRmaxMST(0 To nStages)
            ReDim STRmaxVST(0 To nStages)
            ' FIC and FIS take their node count from Nd, which is the current upper bound of EL,
            ' not from n. EL must therefore exist before this call.
            ReDim FIC(0 To Nd, 0 To nStages)
            ReDim FIS(0 To Nd, 0 To nStages)
        End Sub
#End Region
        '-----------------------------------------------------com
        Public Function GetNd() As Integer
            ' The number of nodes is this value + 1. The call throws when EL has not been sized.
            Return EL.GetUpperBound(0)
        End Function
        ''' <summary>
        ''' This has the same result as GetNd. It is unrelated to the Nd field of WallInstance.
        ''' </summary>
        Public Function Nd() As Integer
            Return EL.GetUpperBound(0)
        End Function

        '-----------------------------------------------------------------com
        Public Sub SetEnvelopeMoments(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef Mneg() As Double, ByRef Mpos() As Double, ByVal OptPerUnitLength As Boolean, ByRef OptSetUltimate As Boolean, ByRef DS As DesignSection)
            ' Builds the positive and negative moment envelopes over a stage range, optionally
            ' multiplied by each stage's FS_STR_Wall and divided by S.
            Dim LB As Integer = 0    'Lbase
            Dim Ub As Integer = M.GetUpperBound(1) 'ubase
            Dim Sfact As Double
            ' A negative iST1 or iST2 means the range starts at stage 0 or runs to the last stage
            ' of M.
            If iST2 >= 0 Then Ub = iST2
            If iST1 >= 0 Then LB = iST1
            Dim NlenEL = M.GetUpperBound(0)
            ' The node count comes from the first dimension of M, not from EL. The ReDim replaces
            ' the caller's arrays through ByRef, so their earlier contents and sizes are
            ' discarded.
            ReDim Mneg(0 To NlenEL), Mpos(0 To NlenEL)
            For i As Integer = LB To Ub
                'find worse case in each stage
                Sfact = 1
                If OptSetUltimate = True Then Sfact = DS.Stages(i).FS_STR_Wall
                For J As Integer = 0 To NlenEL
                    ' The stored moment sign is flipped here. Because Mneg and Mpos start at zero
                    ' after the ReDim, Mpos is never below 0 and Mneg never above 0. Example: M =
                    ' -50 and FS_STR_Wall = 1.5 give Mpos 75, and with S = 2 the per-unit value is
                    ' 37.5.
                    Mpos(J) = Math.Max(Mpos(J), -M(J, i) * Sfact)
                    Mneg(J) = Math.Min(Mneg(J), -M(J, i) * Sfact)
                Next
            Next
            If OptPerUnitLength = True Then
                For J As Integer = 0 To NlenEL
                    Mpos(J) *= 1 / S
                    Mneg(J) *= 1 / S
                Next
            End If
        End Sub

        Public Sub SetEnvelopeShears(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef Vshear() As Double, ByVal OptPerUnitLength As Boolean, ByRef OptSetUltimate As Boolean, ByRef DS As DesignSection)
            Dim LB As Integer = 0    'Lbase
            ' Stage and node bounds are taken from M, so VI and VJ must be at least as large as M
            ' in both dimensions.
            Dim Ub As Integer = M.GetUpperBound(1) 'ubase
            Dim Sfact As Double
            If iST2 >= 0 Then Ub = iST2
            If iST1 >= 0 Then LB = iST1
            Dim NlenEL = M.GetUpperBound(0)
            ReDim Vshear(0 To NlenEL)
            For i As Integer = LB To Ub
                'find worse case in each stage
                Sfact = 1
                ' Sfact is read per stage as in the moment envelope.
                If OptSetUltimate = True Then Sfact = DS.Stages(i).FS_STR_Wall
                For J As Integer = 0 To NlenEL
                    Vshear(J) = Math.Max(Vshear(J), Math.Abs(VI(J, i)) * Sfact)
                    Vshear(J) = Math.Max(Vshear(J), Math.Abs(VJ(J, i)) * Sfact)
                Next
            Next
            If OptPerUnitLength = True Then
                For J As Integer = 0 To NlenEL
                    ' Per-unit values divide by S, the spacing from the section lookup, which
                    ' falls back to 1 when that lookup throws.
                    Vshear(J) *= 1 / S
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns a text table with elevation, negative moment, positive moment and shear for each
        ''' node, over the chosen stage range.
        ''' </summary>
        Public Function GenerateEnvelopeCustomTable(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef MyI As ProjectInformation, OptPerUnitL As Boolean, OptGenUltimate As Boolean, ByRef DS As DesignSection) As String(,)
            'generate a table from env for pile or lagging fact of safety
            Dim NEl As Integer = -1
            If EL IsNot Nothing Then NEl = EL.GetUpperBound(0)
            Dim NTOT As Integer = 1 + NEl
            Dim sp As String
            ' sp stays empty when values are not per unit length, so the unit label then has no
            ' "/length" part.
            If OptPerUnitL = True Then sp = "/" & MyI.UnitL
            ' Row 0 of the second index holds the headers, and node i goes to row i + 1. With no
            ' EL the table has only the header row.
            Dim imp(0 To 3, 0 To NTOT) As String
            imp(0, 0) = "Elevation (" & MyI.UnitL & ")"
            imp(1, 0) = "Neg. Moment (" & MyI.UnitM & sp & ")"
            imp(2, 0) = "Pos. Moment (" & MyI.UnitM & sp & ")"
            imp(3, 0) = "Shear (" & MyI.UnitF & sp & ")"

            If NEl >= 0 Then
                Dim MpEnv(0 To NEl) As Double, MNenv(0 To NEl) As Double
                Dim VenvP(0 To NEl) As Double
                SetEnvelopeMoments(iST1, iST2, MNenv, MpEnv, OptPerUnitL, OptGenUltimate, DS)

                SetEnvelopeShears(iST1, iST2, VenvP, OptPerUnitL, OptGenUltimate, DS)

                Dim iP As Integer
                For i = 0 To NEl
                    iP = i + 1
                    ' Numbers are stored as text through implicit conversion, so the format
                    ' follows the current culture.
                    imp(0, iP) = Math.Round(EL(i), 3)
                    imp(1, iP) = Math.Round(MNenv(i), MyI.RoundM)
                    imp(2, iP) = Math.Round(MpEnv(i), MyI.RoundM)

                    imp(3, iP) = Math.Round(VenvP(i), MyI.RoundF)
                Next
            End If

            Return imp
        End Function

        '------------------------------------com
        Public Function FindValAtEL(ByRef MyN As Integer, ByRef r(,) As Double, ByRef myEL As Double) As Double
            '*******************************************************************************************
            Dim TOP As Integer = GetNd()

            For i = TOP To 1 Step -1
                ' EL is taken as descending (EL(i) <= EL(i-1)) and scanned from the bottom node
                ' up, so an elevation sitting exactly on a node uses the lower bracketing segment.
                ' Outside the EL range no branch returns and the result is 0.
                If myEL >= EL(i) And myEL <= EL(i - 1) Then
                    Return Find_VALinBetweenX(myEL, EL(i), r(i, MyN), EL(i - 1), r(i - 1, MyN))
                End If

            Next
        End Function
        '------------------------------------------------------------------------------------com
        Public Shared Function ForceAndLocation(ByRef val(,) As Double, ByRef EL() As Double, ByRef MyN As Integer, ByRef ELcut As Double, ByRef ELave As Double) As Double
            'Print tabl  
            '******************************************************************************
            Dim DF, SomDF, SomM As Double
            ' With no value table the force is zero and ELave keeps its incoming value.
            If val Is Nothing = True Then Return 0
            For I As Integer = 0 To val.GetUpperBound(0) - 1
                ' A segment counts in full when its upper node is at or above ELcut; it is not
                ' clipped at ELcut. EL must be descending and hold at least as many entries as the
                ' first dimension of val.
                If EL(I) >= ELcut Then
                    DF = EL(I) - EL(I + 1)
                    SomDF += DF * (val(I, MyN) + val(I + 1, MyN)) * 0.5
                    ' SomM is the moment of the pressure block about ELcut, split into a rectangle
                    ' of height val(I) with its centroid at DF/2 above EL(I+1) and a triangle of
                    ' height val(I+1)-val(I) with its centroid at DF/3 above the lower node
                    ' EL(I+1). Example: EL 10 and 8, val 0 and 4, ELcut 8 gives SomDF 4, SomM
                    ' 2.667 and ELave 8.667.
                    SomM += val(I, MyN) * DF * (0.5 * DF + EL(I + 1) - ELcut) +
                         0.5 * (val(I + 1, MyN) - val(I, MyN)) * DF * (DF / 3 + EL(I + 1) - ELcut)
                End If

            Next
            ' ELave is the elevation of the resultant and is left unchanged when the integrated
            ' force is zero.
            If SomDF <> 0 Then ELave = ELcut + SomM / SomDF
            Return SomDF

        End Function

    End Class


End Module
