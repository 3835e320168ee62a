''' <summary>
''' Concrete design codes, the rebar catalogue and the reinforced-concrete section formulas
''' (flexure, axial, shear) used by the wall, slab and support checks.
''' Units follow the project unit system MyU (1 US: kip, ft, in, ksi; 2 and up metric: kN, m,
''' cm, MPa); section dimensions and bar data are in the section units (in or cm).
''' </summary>
Module MOD_Concrete

    ''' <summary>A concrete design code: its strength reduction (phi) or partial (gamma) factors
    ''' and the options that select the code's formulas.</summary>
    Public Class ConcreteCode
        Public Name As String = ""
        Public Index As Integer
        Public IsACI As Boolean
        Public IsEC2 As Boolean
        Public IsAS3600 As Boolean
        ''' <summary>Uses partial factors on materials (gamma) rather than phi factors.</summary>
        Public UsesGamma As Boolean
        ''' <summary>Phi factors: bending, shear, compression with ties, with spirals, plain concrete.</summary>
        Public Fb As Double = 0.9
        Public Fv As Double = 0.75
        Public Fa As Double = 0.65
        Public FaSpriral As Double = 0.75
        Public Fc_Plain As Double = 0.6
        ''' <summary>Partial factors and long-term coefficients (EC2).</summary>
        Public gConc As Double = 1.5
        Public gSteel As Double = 1.15
        Public acc As Double = 0.85
        Public accBending As Double = 0.85
        Public kt As Double = 0.85
        ''' <summary>Steel strain at the tension-controlled limit.</summary>
        Public eTension As Double = 0.005
        ''' <summary>Maximum cot(theta) of the strut angle in variable-angle shear design.</summary>
        Public cot_th As Double = 2.5
        Public FS_Dead As Double = 1.2
        Public FS_Live As Double = 1.6
        Public Crack_AllowWidth_ShortTerm As Double = 0.3
        Public Crack_AllowWidth_LongTerm As Double = 0.2
        Public UseDeepShearCodes As Boolean

        Public Function Return_gammaSteel(ByVal Fy As Double, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Function ExamineIfHighSeismicApplies(ByRef DS As DesignSection, ByRef S As Stage) As Boolean
            Throw New NotImplementedException
        End Function

        Public Sub ExamineWallShearSpacing(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef CheckSpacing As Boolean, ByRef CC As ConcreteCode, ByRef Wres As WallResults)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>A reinforcing bar: name, diameter D and area Ast (section units), size
    ''' standard (1 US, 2 metric).</summary>
    Public Structure Rebar
        Public Name As String
        Public D As Double
        Public Ast As Double
        Public Standard As Integer
    End Structure

    Public ConcreteCodes() As ConcreteCode
    Public Rebars() As Rebar

    Public Sub SetDefaultConcreteCodes()
        Throw New NotImplementedException
    End Sub

    Public Sub SetUpAllDefaultRebars(ByRef R() As Rebar, ByRef n As Integer)
        Throw New NotImplementedException
    End Sub

    Public Sub SetUpMETRICrebars(ByRef R() As Rebar, ByVal MyU As Integer)
        Throw New NotImplementedException
    End Sub

    ''' <summary>The bar of the list with this name (a bar named so with no size when none is).</summary>
    Public Function RebarFrom(ByRef R() As Rebar, ByVal Name As String) As Rebar
        Throw New NotImplementedException
    End Function

    ''' <summary>The bar of the list with the diameter closest to D.</summary>
    Public Function RebarFromDiameter(ByRef R() As Rebar, ByVal D As Double) As Rebar
        Throw New NotImplementedException
    End Function

    Public Sub UploadARebarCBX(ByRef CBX As System.Windows.Forms.ComboBox, ByRef R() As Rebar, ByVal SizeStandard As Integer, ByVal nDecimal As Integer)
        Throw New NotImplementedException
    End Sub

    Public Sub WriteRebarToXML(ByRef w As System.Xml.XmlWriter, ByVal Id As String, ByRef R As Rebar, ByVal ElementName As String)
        Throw New NotImplementedException
    End Sub

    Public Sub ReadRebarXML(ByRef Node As System.Xml.XmlNode, ByRef R As Rebar)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Moment of inertia of a b x h rectangle about its centroid.</summary>
    Public Function I_rect(ByVal b As Double, ByVal h As Double) As Double
        Return b * h ^ 3 / 12.0#
    End Function

    Public Function W_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByVal Gamma As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function Mn_Conc_Rect(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal OptTopInTension As Boolean, ByVal PhiB As Double, ByVal MyU As Integer) As Double
        Throw New NotImplementedException
    End Function

    Public Function Mu_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal P As Double, ByVal OptBotInTension As Boolean, ByVal MyU As Integer, ByVal PhiB As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function Pu_RectSlab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal Ma As Double, ByVal MyU As Integer) As Double
        Throw New NotImplementedException
    End Function

    Public Function Vconc_Cap_Rect(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Ash As Double, ByVal Sv As Double, ByVal M As Double, ByVal V As Double, ByVal P As Double,
                                   ByVal OptIncludeAxial As Boolean, ByVal OptLookAtX As Boolean) As Double
        Throw New NotImplementedException
    End Function

    Public Function Vconc_Cap_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Ash As Double, ByVal Sv As Double, ByVal V As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function Vconc_Cap_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Vu As Double, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    Public Function VFrFvc_ACI318(ByVal Mode As Integer, ByVal Fc As Double, ByVal Phi As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    Public Function PlainConcrete_Mcap(ByVal Ixx As Double, ByVal A As Double, ByVal P As Double, ByVal ftd As Double, ByVal Fc As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    Public Function PlainConcrete_McapMinFc(ByVal Ixx As Double, ByVal A As Double, ByVal P As Double, ByVal M As Double, ByVal FcTP As Double, ByVal MyU As Integer, ByVal FS As Double, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    Public Function CIRCOL_MultCONV(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal P As Double, ByVal MyU As Integer, ByVal OptCompressionPositive As Boolean, ByVal Ft As Double, ByVal Dummy As Double,
                                    ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    Public Function Pipe_CIRCOL_Mult(ByRef TS As Object, ByVal MyU As Integer, ByVal tP As Double, ByVal D As Double, ByVal P As Double, ByVal OptCompressionPositive As Boolean,
                                     ByVal Fy As Double, ByVal Dummy As Double, ByRef Pn As Double, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>Bar positions (BV vertical, BH horizontal from the centre) of Nr bars evenly on a
    ''' circle of radius Dr.</summary>
    Public Sub CONC_COL_DetRebarXY(ByRef BV() As Double, ByRef BH() As Double, ByVal Nr As Integer, ByVal Dr As Double)
        Throw New NotImplementedException
    End Sub

    Public Sub SlabResetReinforcementLayers(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal nTop As Integer, ByVal nBot As Integer)
        Throw New NotImplementedException
    End Sub

    Public Sub SlabToString(ByRef e As String, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal DIVS As String, ByVal MyVER As Double)
        Throw New NotImplementedException
    End Sub

    Public Function StringToSlab(ByRef e As String, ByVal n As Integer, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal DIVS As String, ByVal MyVER As Double, ByRef MyI As ProjectInformation) As Integer
        Throw New NotImplementedException
    End Function

    Public Function Slab_VerticalStressAtXZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef DS As DesignSection, ByRef UserCode As General_SoilCode,
                                            ByRef Slabs() As MOD_ConcreteSections.ConcreteSection) As Double
        Throw New NotImplementedException
    End Function

    Public Function Redesign_WallSlab_Top(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal FS As Double, ByVal Lu As Double, ByRef R() As Rebar,
                                          ByVal Smin As Double, ByVal Smax As Double, ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal Dminus As Double,
                                          ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function Redesign_WallSlab_Bottom(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal FS As Double, ByVal Lu As Double, ByRef R() As Rebar,
                                             ByVal Smin As Double, ByVal Smax As Double, ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal Dminus As Double,
                                             ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function Redesign_WallSlab_CIRcolTop(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal FS As Double, ByVal Lu As Double, ByRef R() As Rebar,
                                                ByVal Smin As Double, ByVal Smax As Double, ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal Dminus As Double,
                                                ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial) As Boolean
        Throw New NotImplementedException
    End Function

    Public Sub VSP_Wall(ByRef Wres As WallResults, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByVal OptionExamineWithExistingCap As Boolean, ByRef MyW As Wall)
        Throw New NotImplementedException
    End Sub

    Public Sub VSP_CIRCOL_NEW(ByRef Wres As WallResults, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef CC As ConcreteCode, ByVal IncludeAxial As Boolean, ByRef MyW As Wall, ByVal IsService As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub VSP_SECANT_SECONDARY(ByRef MyW As Wall, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef CC As ConcreteCode, ByVal IncludeAxial As Boolean, ByRef Wres As WallResults, ByVal IsService As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub VSP_DIAPHRAGM_RECT(ByRef MyW As Wall, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef CC As ConcreteCode, ByVal IncludeAxial As Boolean, ByRef Wres As WallResults, ByVal IsService As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub SPTC_WALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByVal MyU As Integer,
                                   ByVal Windex As Integer, ByRef DS As DesignSection, ByVal FS_STR_WALL As Double, ByRef MyWsec As Wall)
        Throw New NotImplementedException
    End Sub
End Module
