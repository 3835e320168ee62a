Partial Module MOD_SoilCodes

    Partial Public Class PileResistanceFactors
        ''' <summary>Resistance combination of the ECP code cases (index into NameR: R1 = 0).</summary>
        Public Enum ECP_CODE
            R1 = 0
        End Enum

        ''' <summary>Resistance combination of EC7 design set C (index into NameR: R3 = 2).</summary>
        Public Enum EC7_Set_C
            R3 = 2
        End Enum
    End Class

    Partial Public Structure General_SoilCode
        ''' <summary>GeneralCodeMode of the built-in codes: the slot of the code in the default code list.</summary>
        Public Enum AVAILABLE_GENERAL_CODES
            AASHTO_LRFD_8_18 = 7
        End Enum
    End Structure

End Module

''' <summary>State of a pile resistance set (the argument of New PileResistanceFactors): 0 service.</summary>
Public Enum SoilStateModeEnum
    Service = 0
End Enum

''' <summary>SoilCodeCase.SlopeLinkCase: 0 the static general state.</summary>
Public Enum SlopeAnalysisMode_enumeration
    Static_GeneralState = 0
End Enum

''' <summary>General_SoilCode.GeneralCodeMode of the built-in codes: the slot of the code in the default code list.</summary>
Public Enum EC7_1_GeneralCodeModeEnum
    AASHTO_FRP_17_2 = CANADIAN_CASE_3
End Enum
