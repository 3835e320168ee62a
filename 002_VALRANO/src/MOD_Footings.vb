''' <summary>
''' Footings of the model (on the ground or on piles), the piles of a footing, steel bearing plates,
''' and the stresses footings give on walls and in the soil.
''' </summary>
Module MOD_Footings

    ''' <summary>
    ''' A rectangular footing: plan centre (X, Y), sides Bx x By rotated THETA degrees in plan,
    ''' thickness T, base elevation Z and vertical load P (force) per stage, activity IsActive per
    ''' stage; IsSurface keeps it on the ground; ElasticityEquation selects the elastic solution
    ''' (0 point load); Piles when it stands on piles. Dx, Dy: spacing of the stress points.
    ''' </summary>
    Public Class Footing
        Public Name As String = ""
        Public X As Double
        Public Y As Double
        Public Z() As Double = {0.0}
        Public P() As Double = {0.0}
        Public IsActive() As Boolean = {False}
        Public Bx As Double = 1
        Public By As Double = 1
        Public THETA As Double
        Public T As Double = 0.5
        Public L As Double
        Public Dx As Double = 0.5
        Public Dy As Double = 0.5
        Public IsSurface As Boolean
        Public IsRectangular As Boolean = True
        Public ElasticityEquation As Integer
        Public nMin As Double = 5
        Public Piles As New List(Of FootingPile)
        Public PilesAreFixed As Boolean

        Public Sub New()
        End Sub

        ''' <summary>A footing used only for its equations (bearing capacity, CIRIA), or a full default one.</summary>
        Public Sub New(ByVal IsEmpty As Boolean)
        End Sub

        Public Sub RedimStages(ByVal nStages As Integer, ByVal OptPreserve As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub SetDefault(ByVal X As Double, ByVal EL As Double, ByVal Pnew As Double, ByVal Y As Double, ByRef Stages As List(Of Stage), ByVal UnitSystem As Integer,
                              ByRef MyWall As WallInstance, ByVal nStages As Integer, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Function DetectPlan(ByVal Xp As Double, ByVal Yp As Double, ByVal MyN As Integer) As Boolean
            Throw New NotImplementedException
        End Function

        Public Function ReturnPlanNodeList(ByVal MyN As Integer) As List(Of Dpoint)
            Throw New NotImplementedException
        End Function

        Public Function IntersectionPTSalongLine(ByVal AngleFromY As Double, ByVal X0 As Double, ByVal Y0 As Double) As List(Of Double)
            Throw New NotImplementedException
        End Function

        Public Sub DrawPlan(ByRef g As Graphics, ByVal MyColor As Color, ByVal MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByVal SCLP As Double,
                            ByVal ShowName As Boolean, ByVal OptB As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawOnRotatedAxis(ByRef g As Graphics, ByVal SCLX As Double, ByVal SCLY As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer,
                                     ByRef MyI As ProjectInformation, ByVal OptB1 As Boolean, ByVal IncludeText As Boolean, ByVal AngleDeg As Double, ByVal Xint As Double, ByVal Yint As Double,
                                     ByVal OptB2 As Boolean, ByVal IncludeText2 As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub UnitConvert_Footing(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadXML(ByRef xl As System.Xml.XmlNodeList)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Bearing capacity factor Nq for friction angle FR (radians).</summary>
        Public Function FOOT_Nq(ByVal FR As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function BearingCapacityEquation_qU(ByRef MyScratch As ScratchWriter, ByVal B As Double, ByVal L As Double, ByVal IsStrip As Boolean, ByVal IsCircular As Boolean, ByVal Df As Double,
                                                   ByVal BetaDeg As Double, ByVal Gamma As Double, ByVal C As Double, ByVal FR As Double, ByVal q As Double, ByVal BaseTilt As Double,
                                                   ByVal cACotPHI As Double, ByVal FX As Double, ByVal N As Double, ByVal EquationIndex As Integer) As Double
            Throw New NotImplementedException
        End Function

        Public Function BearingCapacityEquation_qU(ByRef MyScratch As ScratchWriter, ByVal B As Double, ByVal L As Double, ByVal IsStrip As Boolean, ByVal IsCircular As Boolean, ByVal Df As Double,
                                                   ByVal BetaDeg As Double, ByVal Gamma As Double, ByVal C As Double, ByVal FR As Double, ByVal q As Double,
                                                   ByVal Nc As Double, ByVal Nq As Double, ByVal Ng As Double, ByVal Fcs As Double, ByVal Fqs As Double, ByVal Fgs As Double,
                                                   ByVal Fcd As Double, ByVal Fqd As Double, ByVal Fgd As Double, ByVal Fci As Double, ByVal Fqi As Double, ByVal Fgi As Double,
                                                   ByVal cACotPHI As Double, ByVal FX As Double, ByVal N As Double, ByVal EquationIndex As Integer, ByVal Fcb As Double, ByVal Fqb As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function CIRIA_METHOD_depthA(ByVal FootLen As Double, ByVal FR As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function CIRIA_METHOD_depthCD(ByVal FootLen As Double, ByVal Delta As Double, ByVal FR As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function CIRIA_Pn_Footing_Svo(ByVal q As Double, ByVal FootLen As Double, ByVal Delta As Double, ByVal Pn As Double, ByVal Mt As Double, ByVal FR As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Sub CIRIA_SetSVinc(ByRef MyW As WallResults, ByRef SVI() As Double, ByRef SVJ() As Double, ByVal ZI As Double, ByVal ZJ As Double, ByVal Mb As Double,
                                  Optional ByVal qL As Double = 0, Optional ByVal qR As Double = 0)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>
    ''' A pile of a footing (or a support element): the pile, its position in the footing (localX,
    ''' localY from the footing centre) and whether its head is fixed.
    ''' </summary>
    Public Class FootingPile
        Public Pile As New MOD_PILE_DEEPFND.Helical_Pile
        Public localX As Double
        Public localY As Double
        Public PileIsFixed As Boolean

        Public Sub Copy(ByRef P2 As FootingPile)
            Throw New NotImplementedException
        End Sub

        Public Sub ResetDetailedSection(ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Function GetPileName(ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As String
            Throw New NotImplementedException
        End Function

        Public Sub DrawSide(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyI As ProjectInformation,
                            ByRef NonHelicalSections As List(Of Object), ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer,
                            ByRef MyFont As Font, ByVal ResultOptionB As Boolean, ByVal IsActiveB As Boolean, ByVal Offset As Double)
            Throw New NotImplementedException
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadFromXML(ByRef x As System.Xml.XmlNode)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Draws the pile in plan at its position in the footing (footing rotated THETArad).</summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyI As ProjectInformation,
                        ByRef P3 As Project3D_Deep, ByVal THETArad As Double)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of FootingPile), ByVal ID As String, ByVal ElementName As String)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub ReadXMLlist(ByRef xn As System.Xml.XmlNode, ByRef L As List(Of FootingPile))
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>A steel bearing (base / cover) plate: bottom width B, top width Btop, thickness t1, shape, steel material, identified by Tag.</summary>
    Public Class BearingPlate
        Public Name As String = ""
        Public Tag As String = ""
        Public B As Double
        Public Btop As Double
        Public t1 As Double
        Public ShapeType As Integer
        Public SteelMatIndex As Integer

        Public Shared Function ReturnPlateBasedOnTag(ByRef L As List(Of BearingPlate), ByVal Tag As String) As BearingPlate
            If L Is Nothing OrElse String.IsNullOrEmpty(Tag) Then Return Nothing
            For Each P As BearingPlate In L
                If P IsNot Nothing AndAlso P.Tag = Tag Then Return P
            Next
            Return Nothing
        End Function

        Public Shared Function ReturnPlateBasedIndexOnTag(ByRef L As List(Of BearingPlate), ByVal Tag As String) As Integer
            If L Is Nothing OrElse String.IsNullOrEmpty(Tag) Then Return -1
            For i As Integer = 0 To L.Count - 1
                If L(i) IsNot Nothing AndAlso L(i).Tag = Tag Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Indices of the plates of L whose width B lies between L1 and L1max and top width Btop
        ''' between L2 and L2max, each range widened by Tol below and Excess above, smallest plate
        ''' (B x Btop) first.
        ''' </summary>
        Public Shared Function ReturnListOfMatchingPlates(ByVal L As List(Of BearingPlate), ByVal L1 As Double, ByVal L1max As Double, ByVal L2 As Double, ByVal L2max As Double,
                                                          ByVal Tol As Double, ByVal Excess As Double) As List(Of Integer)
            Dim R As New List(Of Integer)
            If L Is Nothing Then Return R
            For i As Integer = 0 To L.Count - 1
                Dim P As BearingPlate = L(i)
                If P Is Nothing Then Continue For
                If P.B >= L1 - Tol AndAlso P.B <= L1max + Excess AndAlso P.Btop >= L2 - Tol AndAlso P.Btop <= L2max + Excess Then R.Add(i)
            Next
            R.Sort(Function(a, b) (L(a).B * L(a).Btop).CompareTo(L(b).B * L(b).Btop))
            Return R
        End Function

        Public Sub DrawPlan(ByRef g As Graphics, ByVal P0 As Object, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyI As ProjectInformation,
                            ByVal AngleRad As Double, ByVal MyColor As Color, ByRef GP As Drawing2D.GraphicsPath)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Analyses the piles of a footing (group and soil-structure effects).</summary>
    Public Class FootingCalculator
        ''' <summary>Index of the last stress point of pile MyNpile's results in stage 0 (the pile tip).</summary>
        Public Shared Function FindIsurPile(ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByVal MyNpile As Integer) As Integer
            Throw New NotImplementedException
        End Function

        Public Sub AnalyzeAllPiles(ByRef P3 As Project3D_Deep, ByRef F As Footing, ByVal nStages As Integer, ByRef PileRes() As MOD_HelicalPileResults.HelicalPileResults,
                                   ByRef DS As DesignSection, ByVal DSindex As Integer, ByRef MySoils() As Soil, ByVal ConsiderSOEeffect As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Function CalculateInteractionEffectBetweenPileAndPileList(ByRef P As MOD_PILE_DEEPFND.Helical_Pile, ByRef Piles As List(Of FootingPile), ByVal iPile As Integer, ByVal AngleRad As Double,
                                                                         ByVal RATIO_D As Double, ByVal RED_SIDE As Double, ByVal RED_FRONT As Double, ByVal RED_BACK As Double,
                                                                         ByRef MyI As ProjectInformation, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As Double
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>Lateral pressures on the wall of stage MyN from the footings of the list (those applicable to the section).</summary>
    Public Sub Calculate_FootingStressesOnWall(ByRef Footings As List(Of Footing), ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection,
                                               ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                               ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWi As WallInstance,
                                               ByVal OptB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Lateral pressures on the wall from one footing (at its base).</summary>
    Public Sub Calculate_FootingStressesOnWallBase(ByRef F As Footing, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection,
                                                   ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                                   ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByVal iFooting As Integer, ByRef Windex As Integer, ByRef MySoils() As Soil,
                                                   ByRef MyWi As WallInstance, ByVal OptB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Horizontal stress at (X, Y, Z) from footing F in stage MyN (returned in SXX).</summary>
    Public Sub Footing_Sx(ByRef F As Footing, ByVal MyN As Integer, ByRef ST As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef SXX As Double, ByVal DR As Double,
                          ByRef MyWi As WallInstance, ByVal Poisson As Double, ByVal OS_X As Double, ByVal LF As Double, ByVal FavorableVertDown As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Vertical stress at (X, Y, Z) from footing F in stage MyN (returned in SZ).</summary>
    Public Sub Footing_Sz(ByRef F As Footing, ByVal MyN As Integer, ByRef ST As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef SZ As Double,
                          ByRef MyWi As WallInstance, ByVal Poisson As Double, Optional ByVal LF As Double = 1, Optional ByRef P3 As Project3D_Deep = Nothing)
        Throw New NotImplementedException
    End Sub

End Module
