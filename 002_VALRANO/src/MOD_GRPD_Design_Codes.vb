''' <summary>
''' Design of concrete sections reinforced with GFRP bars (AASHTO LRFD guide specifications for
''' GFRP-reinforced concrete): resistance factors, shear and cracking-moment checks.
''' Section units are US (in, kip, ksi) inside these functions; other systems are converted.
''' </summary>
Module MOD_GRPD_Design_Codes
    Public Class GFRP_DesignCode

        ''' <summary>Resistance factor of GFRP bars: service (IsService) or strength, tension-controlled
        ''' (OptTension).</summary>
        Public Shared Function Return_PHI_MAT(ByVal IsService As Boolean, ByVal OptTension As Boolean) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Function ReturnConcreteShearArea(ByRef C As MOD_ConcreteSections.ConcreteSection, ByVal LookAtX As Boolean, ByVal OptLookAtBot As Boolean,
                                                       ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Function Return_Vf_LRFD(ByRef M As MOD_GFRP_Material.GFRP_Material, ByVal PHI_MAT As Double, ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation,
                                              ByVal OptLookAtBot As Boolean, ByRef MyXML As MyXML_Result, ByVal OptTreatAsSlab As Boolean, ByRef Vf As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Function MaxShearReinfSpacing(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Function MeetsMinShearReinfSize(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation, ByRef Dmin As Double) As Boolean
            Throw New NotImplementedException
        End Function

        Public Shared Function MinShearReinfArea(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef M As MOD_GFRP_Material.GFRP_Material, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Function AASHTO_MinFactoredMoment_FromConcCracking(ByRef MCONC() As StructuralMaterial, ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef MyI As ProjectInformation,
                                                                         ByVal P As Double) As Double
            Throw New NotImplementedException
        End Function
    End Class
End Module
