Imports VALRANO.MOD_SoilCodes

''' <summary>
''' Defines Types and functions or methods to execute soil codes for analysisof walls, anchors, braces and fissures in soils
''' </summary>
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Array of General Soil Codes available to be selected
    ''' to determine corrections to theoriginal formulas
    ''' </summary>
    ''' <remarks></remarks>
    Public SoilCodes() As General_SoilCode

    Public UserSoilCodes() As General_SoilCode
    ''' <summary>
    ''' Base all soil codes change with Versions
    ''' </summary>
    ''' <remarks></remarks>
    Public GeneralCodeModes(4) As GeneralCodeMode

    Public Function ReportAashtoLFstring(ByRef F As AASHTO_LoadFactor) As String
        Dim S As String
        ' Rounds each value to three decimals using banker's rounding. Trailing zeros are dropped
        ' and the current culture's decimal separator is used, e.g. max 1.25 and min 0.9 give
        ' "1.25/0.9".
        S = Math.Round(F.ValMax, 3) & "/" & Math.Round(F.ValMin, 3)
        Return S
    End Function

    ''' <summary>
    ''' Load-combination ids run from 0 to 24 without gaps. Canadian cases continue at 14, right
    ''' after the last AASHTO id.
    ''' </summary>
    Public Const AASHTO_GENERAL_SERVICE = 0

    Public Const AASHTO_2010_StrengthI = 1

    Public Const AASHTO_2010_StrengthII = 2

    Public Const AASHTO_2010_StrengthIII = 3

    Public Const AASHTO_2010_StrengthIV = 4

    Public Const AASHTO_2010_StrengthV = 5

    Public Const AASHTO_2010_ExtremeEventI = 6

    Public Const AASHTO_2010_ExtremeEventII = 7

    Public Const AASHTO_2010_ServiceI = 8

    Public Const AASHTO_2010_ServiceII = 9

    Public Const AASHTO_2010_ServiceIII = 10

    Public Const AASHTO_2010_ServiceIV = 11

    Public Const AASHTO_2010_FatigueI = 12

    Public Const AASHTO_2010_FatigueII = 13


    Public Const CANADIAN_CASE_1 = 14

    Public Const CANADIAN_CASE_2 = 15

    Public Const CANADIAN_CASE_5 = 18

    Public Const CANADIAN_CASE_1_CRANE = 19

    Public Const CANADIAN_CASE_2_CRANE = 20

    Public Const CANADIAN_CASE_3_CRANE = 21

    Public Const CANADIAN_CASE_4_CRANE = 22

    Public Const CANADIAN_CASE_5_CRANE = 23

    Public Const CANADIAN_CASE_6_CRANE = 24




End Module
