''' <summary>
''' Concrete sections: the section (shape, dimensions, rebar sets, materials), its reinforcement
''' sets and user reinforcement layers, and the section type codes.
''' Type codes: 0 rectangle, 1 T section, 2 reversed T, 3 general, 4 circular, 7 round hollow
''' (pipe), 8 pole (octagon).
''' </summary>
Module MOD_ConcreteSections

    Public Enum ConcreteSectionType
        Rectangle = 0
        Tsection = 1
        ReversedT = 2
        General = 3
        Circular = 4
        Round = 7
        Octagon = 8
    End Enum

    ''' <summary>A set of equal bars along one face: bar, cover to the bar face, number of bars,
    ''' total area placed and spacing.</summary>
    Public Structure ReinforcementSet
        Public R As Rebar
        Public C As Double
        Public N As Double
        Public Ast As Double
        Public Space As Double
    End Structure

    ''' <summary>A user line of bars placed from (X1, Y1) to (X2, Y2), section coordinates from the
    ''' bottom left corner; C is the cover used when the line is laid along a face.</summary>
    Public Class ReinforcementLayer
        Public R As Rebar
        Public nBars As Double
        Public X1 As Double
        Public Y1 As Double
        Public X2 As Double
        Public Y2 As Double
        Public C As Double
        Public Placement As Integer

        Public Function Clone() As ReinforcementLayer
            Return DirectCast(Me.MemberwiseClone, ReinforcementLayer)
        End Function
    End Class

    ''' <summary>Copies section A into section B (B becomes an independent copy of A).</summary>
    Public Sub CopySections(ByRef A As ConcreteSection, ByRef B As ConcreteSection)
        If B Is Nothing Then B = New ConcreteSection(0)
        A.Copy(B)
    End Sub

    Public Class ConcreteSection
        Public Enum enumSectionType
            IBeam = 0
            UDC = 3
        End Enum

        Public Name As String = ""
        ''' <summary>Section type code (see ConcreteSectionType).</summary>
        Public Type As Integer
        Public Section As String = ""
        ''' <summary>Height (circular: diameter) and web width.</summary>
        Public H As Double
        Public Tw As Double
        ''' <summary>Flange width and thickness (T sections); for walls Bf is the width per unit.</summary>
        Public Bf As Double
        Public Tf As Double
        ''' <summary>Inside diameter of round hollow sections.</summary>
        Public Dinside As Double
        Public A As Double
        Public Ixx As Double
        Public Iyy As Double
        Public W As Double
        Public E As Double
        Public Fc As Double
        Public Fy As Double
        Public Fcd As Double
        Public Fyd As Double
        Public Fall As Double
        Public Fmax As Double
        Public Mmax As Double
        Public Alpha As Double = 90
        Public Theta As Double = 45
        ''' <summary>Shear bar spacing (Sv vertical / along the member, Sh horizontal) and their
        ''' spacings in critical zones.</summary>
        Public Sv As Double
        Public Sh As Double
        Public Sv_crit As Double
        Public Sh_crit As Double
        Public Shear_Spacing As Double
        Public Shear_Spacing_Critical As Double
        Public NbarsColumnRequired As Integer
        Public VcapX As Double
        Public N_stirrup_legs As Integer = 2
        Public IsSpiral As Boolean
        Public IsColumn As Boolean
        Public IsBeam As Boolean
        Public TreatAsSlab As Boolean
        Public UseMultipleLayers As Boolean
        Public nLtop As Integer
        Public nLbot As Integer
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        Public UseGFRP As Boolean
        Public GFRPmatIndex As Integer
        Public PrestressType As Integer
        Public Rv As Rebar
        Public RStop() As ReinforcementSet
        Public RSbot() As ReinforcementSet
        Public RSleft() As ReinforcementSet
        Public RSright() As ReinforcementSet
        Public UseUserRebars As Boolean
        Public UserRebars As New List(Of ReinforcementLayer)
        Public SteelBMS As List(Of MOD_ConcreteDetailSection.SteelBeamPositioned)
        ''' <summary>Interaction envelope (moment, axial) copied from the detailed section.</summary>
        Public Menv() As Double
        Public Nenv() As Double
        Public Tsection_HasInnerFlangeReinf As Boolean
        Public Tsection_InnerFlange As New ReinforcementLayer
        Public Tsection_UseWeb2ndLayer As Boolean
        Public Tsection_Web2ndLayer As New ReinforcementLayer
        Public Tsection_DefineSideBars As Boolean
        Public Tsection_RBside As Rebar
        Public Tsection_RBspace As Double

        ''' <summary>MyU: unit system of the default dimensions (0 or 1 US, 2 and up metric).</summary>
        Public Sub New(ByVal MyU As Integer)
            Throw New NotImplementedException
        End Sub

        Public ReadOnly Property HasSteelBeams As Boolean
            Get
                Return SteelBMS IsNot Nothing AndAlso SteelBMS.Count > 0
            End Get
        End Property

        Public Sub Copy(ByRef Target As ConcreteSection)
            Throw New NotImplementedException
        End Sub

        Public Function Matches(ByRef Other As ConcreteSection) As Boolean
            Throw New NotImplementedException
        End Function

        Public Sub AddReinforcementLine()
            Throw New NotImplementedException
        End Sub

        Public Sub DeleteUserReinforcementLayer(ByVal Index As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub PassClosestUSbars(ByRef MyRebars() As Rebar, ByVal Standard As Integer)
            Throw New NotImplementedException
        End Sub

        Public Function RectBeam_Ixx() As Double
            Throw New NotImplementedException
        End Function

        Public Function Return_Ixx(ByVal OptGross As Boolean, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Function Return_Area(ByVal OptNet As Boolean, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Function Return_ACI_pw(ByRef d As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function ReturnMaxBar() As Rebar
            Throw New NotImplementedException
        End Function

        ''' <summary>Number of longitudinal bars of all top, bottom and side sets.</summary>
        Public Function ReturnNumberOfBars() As Integer
            Throw New NotImplementedException
        End Function

        Public Function ReturnTotalLongBarArea() As Double
            Throw New NotImplementedException
        End Function

        Public Sub ResetBasedOnExternalCasing(ByVal OptKeepBars As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub ResetUserBarLinesFromGeneral(ByRef D As MOD_ConcreteDetailSection.ConcreteDetailedSection)
            Throw New NotImplementedException
        End Sub

        Public Sub SetFcFy(ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial)
            Throw New NotImplementedException
        End Sub

        Public Sub SetDefaultConcreteSections_for_Beams(ByRef S() As ConcreteSection, ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial)
            Throw New NotImplementedException
        End Sub

        Public Sub SetDefaultConcreteSections_for_Columns(ByRef S() As ConcreteSection, ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial)
            Throw New NotImplementedException
        End Sub

        Public Sub Update_Section_PropertiesWall(ByVal Wwall As Double, ByVal Spacing As Double, ByVal OptPerUnitLength As Boolean, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ByRef S As ConcreteSection, ByRef M_P_minus As Double, ByRef M_P_plus As Double,
                                                                              ByRef N_P_minus As Double, ByRef N_P_plus As Double,
                                                                              ByVal M As Double, ByVal P As Double, ByVal OptInvert As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub WriteConcreteSectionToXML(ByRef wn As System.Xml.XmlWriter, ByVal Id As String, ByVal ElementName As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadConcreteSectionXML(ByRef Node As System.Xml.XmlNode, ByVal MaxLayers As Integer)
            Throw New NotImplementedException
        End Sub
    End Class
End Module
