''' <summary>
''' Steel member sections (wide flange, pipe, tube, channel, angle), their section tables, text
''' form, and the strut check and section optimisation that use the steel codes.
''' Dimensions in UnitD, area UnitA, section moduli UnitSxx, inertia UnitI, strengths UnitFy.
''' </summary>
Module MOD_SteelBeams

    ''' <summary>
    ''' One steel section. Type: 0 wide flange (I), 1 pipe, 2 rectangular tube, 3 channel, 4 angle.
    ''' D depth (or outside diameter), bf flange width, tf flange, tw web, tP pipe or plate wall
    ''' thickness, T clear web depth, k distance to the web toe of the fillet, W weight per length
    ''' (UnitWDL). Rotation: 0 strong axis vertical, 90 turned.
    ''' </summary>
    Public Structure SteelBeam
        Public Name As String
        Public DES As String
        Public Section As String
        Public Type As Integer
        Public IsFlat As Boolean
        Public IsComposite As Boolean
        Public IsCustom As Boolean
        Public Rotation As Double
        Public D As Double
        Public bf As Double
        Public tf As Double
        Public tw As Double
        Public tP As Double
        Public T As Double
        Public k As Double
        Public A As Double
        Public W As Double
        Public Ixx As Double
        Public Iyy As Double
        Public Sxx As Double
        Public Syy As Double
        Public Zxx As Double
        Public Zyy As Double
        Public J As Double
        Public Cw As Double
        Public rX As Double
        Public rY As Double
        Public rT As Double
        Public E As Double
        Public Fy As Double
    End Structure

    Public Const SteelType_WideFlange As Integer = 0
    Public Const SteelType_Pipe As Integer = 1
    Public Const SteelType_Tube As Integer = 2
    Public Const SteelType_Channel As Integer = 3
    Public Const SteelType_Angle As Integer = 4

    ''' <summary>Order of the fields of a section in its text form and in the section tables.</summary>
    Private ReadOnly TextFields() As String = {"DES", "Type", "D", "bf", "tf", "tw", "tP", "T", "k", "A", "W", "Ixx", "Iyy", "Sxx", "Syy", "Zxx", "Zyy", "J", "Cw", "rX", "rY", "rT", "E", "Fy", "IsFlat", "IsComposite", "IsCustom", "Rotation"}

    ''' <summary>Converts the section with U (dimensions, area, moduli, inertias, weight, strengths).</summary>
    Public Sub ModifyUnits_SteelBeam(ByRef BM As SteelBeam, ByRef U As UnitConversion, ByVal DoRound As Boolean)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Appends the section to e: the fields split by DIVS, the line ended by vbNewLine.</summary>
    Public Sub SteelBeamToString(ByRef e As String, ByRef BM As SteelBeam, ByVal DIVS As String, ByVal MyVer As Double)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Reads a section written by SteelBeamToString from e at position n; returns the position after its line.</summary>
    Public Function StringToSteelBeam(ByRef e As String, ByVal n As Integer, ByRef BM As SteelBeam, ByVal DIVS As String, ByVal MyVer As Double) As Integer
        Throw New NotImplementedException
    End Function

    ''' <summary>True when both sections have the same designation, type, geometry and material.</summary>
    Public Function SteelBeamMatches(ByRef B1 As SteelBeam, ByRef B2 As SteelBeam) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>Warping constant of a doubly symmetric I section: Iyy·h0²/4, h0 = D - tf.</summary>
    Public Function Steel_Ibeam_Cw(ByRef BM As SteelBeam) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>Fills CBX with the designations of the steel section table of the size standard.</summary>
    Public Sub UpdateBeamListFromDataBase(ByRef CBX As Object, ByVal SizeStandard As Integer, ByVal ReadMetric As Boolean, ByVal OnlyPipes As Boolean, ByVal OnlyChannels As Boolean, ByVal ReadCanadian As Boolean)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Finds section MyDes in the steel section table and passes it to BM (E and Fy stay); False when absent.</summary>
    Public Function GetSteelBeamFromDataBaseNew(ByVal MyDes As String, ByRef BM As SteelBeam, ByVal ReadMetric As Boolean, ByVal MyU As Integer, ByVal KeepMaterial As Boolean) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>Finds tube section MyDes in the HSS table of the unit system and passes it to BM; False when absent.</summary>
    Public Function HSS_Beam_FromDataBase(ByVal MyDes As String, ByRef BM As SteelBeam, ByVal SizeStandard As Integer, ByVal MyU As Integer) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Sorts the candidates by Values (ascending) and carries Indices and Descriptions along;
    ''' Sorted gets the descriptions with their value in front.
    ''' </summary>
    Public Sub SortListRedesignList(ByRef Values() As Double, ByRef Indices() As Integer, ByRef Descriptions() As String, ByVal ModCase As Integer, ByRef MyI As ProjectInformation, ByRef Sorted() As String, ByVal OptAddValue As Boolean)
        Throw New NotImplementedException
    End Sub

    ''' <summary>The steel section of a strut section (its beam, with the strut material).</summary>
    Public Sub Pass_Beam_To_Strut(ByRef BM As SteelBeam, ByRef ST As MOD_Struts.Strut)
        Throw New NotImplementedException
    End Sub

    ''' <summary>
    ''' Checks a steel strut (or pile) section under the axial load B.P and moments B.Mx, B.Myy
    ''' with the steel code C; the capacities and the interaction ratio are left in SS.
    ''' </summary>
    Public Sub Check_Steel_Strut(ByVal MyN As Integer, ByRef SS As Beam_Check, ByRef B As BeamLoad, ByRef SP As Support, ByRef ST As MOD_Struts.Strut, ByRef C As Steel_Code,
                                 ByVal OptSkipWeight As Boolean, ByVal OptDesign As Boolean, ByRef LL As String, ByVal MyU As Integer, ByVal iSP As Integer, ByRef MyI As ProjectInformation,
                                 ByVal IsService As Boolean, ByRef DS As DesignSection, ByRef XML As MyXML_Result, ByVal OptQuiet As Boolean, ByVal Fs As Double)
        Throw New NotImplementedException
    End Sub

    Public Function Optimize_Steel_Beam(ByRef BM As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef Outcome As String, ByRef C As Steel_Code,
                                        ByVal KeepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dplus As Double, ByVal Dminus As Double, ByVal MyU As Integer,
                                        ByRef MyI As ProjectInformation, ByVal SizeStandard As Integer, ByVal SteelMatIndex As Integer, ByVal ConstantFs As Double, ByVal MyIndex As Integer,
                                        ByVal MyMsg As String, ByRef Steel() As StructuralMaterial) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function Optimize_Steel_Pipe(ByRef BM As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef Outcome As String, ByRef C As Steel_Code,
                                        ByVal KeepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dmax As Double, ByVal Dmin As Double, ByVal DR As Double,
                                        ByVal Tmin As Double, ByVal Tmax As Double, ByVal DT As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByVal SteelMatIndex As Integer,
                                        ByVal ConstantFs As Double, ByVal MyIndex As Integer, ByVal MyMsg As String, ByRef Steel() As StructuralMaterial) As Boolean
        Throw New NotImplementedException
    End Function

End Module
