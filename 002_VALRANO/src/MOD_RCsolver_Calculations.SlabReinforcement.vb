' Computes slab reinforcement: minimum area, required area, bar spacing limits and the chosen
' spacings in the main and secondary directions. It follows either EC2 or ACI rules, as selected
' by the ConcreteCode flags. Calculate_Provided_Reinf_slabs is the entry and dispatches by slab
' type. The one-way path calls Slab_Return_As_min, then Return_Smax_slab_Place, which works out
' the required area and takes the smaller of the computed and code spacing limits. Every step
' appends plain-text lines to the ByRef TempS log and XML rows to MyXML, which the helpers add
' only when Version_Show_Equations is set. Results go back into the section (S_x/S_y,
' S_MaxPermitted, Direction) and into ByRef parameters, so the main spacing must be stored before
' the secondary spacing is derived from it.
Option Strict Off
Imports System.Math
Imports VALRANO.MOD_Point3D
Imports VALRANO.MOD_Forces
Imports VALRANO.MOD_RC_Section
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_Materials
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_Functions
Imports VALRANO.DEEPEX
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODFEMmodel
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_Compress_Bars
Imports VALRANO.MOD_RC_Slab
Imports VALRANO.UserDefinedEventArgs
Imports VALRANO.MOD_RebarsDxf

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        ''' <summary>
        ''' Computes the minimum reinforcement ratio 0.26·fctm/fy, rounded to four decimals; for
        ''' example fctm = 2.6 and fy = 500 give 0.001352, stored as 0.0014. Fy is read from the
        ''' first section whatever Section_index is, and d and Section_index are not read here.
        ''' </summary>
        Function Return_pmin_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim pmin As Double
            Dim ffy As Double
            Dim fctm As Double
            ffy = MyCE.Sections(0).Fy
            fctm = Return_Fctm(MyCE, MyI)

            pmin = 0.26 * fctm / ffy
            pmin = Math.Round(pmin, 4)
            TempS = TempS & "pmin = 0.26 * Fctm / Fyk= " & pmin & vbNewLine

            If Version_Show_Equations = True Then
                Dim temp As Object
                ' The equation row is added only when Version_Show_Equations is set, while the
                ' plain-text log line above is always appended.
                temp = "<row><c><x v='p'/><s v='min'/><x v=' = 0.26 '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & pmin & "'/></c></row>"
                MyXML.MyRow.Add(temp)
            End If
            Return pmin
        End Function
        ''' <summary>
        ''' Nominal minimum area for a strip of width ConvLD is 0.0013·b·d, rounded to three
        ''' decimals; with b = 100 and d = 17 this gives 2.21, reported in the UnitA unit.
        ''' </summary>
        Function Slab_Return_As_min_nom(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim As_min_nom As Double
            Dim b As Double
            b = MyI.ConvLD
            As_min_nom = 0.0013 * b * d
            As_min_nom = Math.Round(As_min_nom, 3)

            TempS = TempS & "Maximum longitudinal reinforcement:" & vbNewLine
            TempS = TempS & "As_min_nom = 0.0013 * b * d= " & As_min_nom & " " & MyI.UnitA & vbNewLine

            If Version_Show_Equations = True Then
                Dim temp As Object
                MyXML.MyRow.Add("<row><c><x v='" & (lstr(302)) & "'/></c></row>")
                temp = "<row><c><x v='A'/><s v='s,min,nom'/><x v=' = 0.0013 · b · d = " & As_min_nom & " cm'/><e v='2'/><x v='/" & MyI.UnitL & "'/></c></row>"
                MyXML.MyRow.Add(temp)
            End If
            Return As_min_nom
        End Function
        ''' <summary>
        ''' Chooses the minimum area by code. For EC2 it takes the larger of the calculated and
        ''' nominal minimums and also hands both back through ByRef As_min_nom and As_min_calc. For
        ''' ACI it uses the shrinkage requirement from Fy, strip width and slab thickness h. If
        ''' neither flag is set, As_min stays 0. tempUserCode_g is not read.
        ''' </summary>
        Function Slab_Return_As_min(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef As_min_nom As Double, ByRef As_min_calc As Double, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyC As ConcreteCode, ByRef tempUserCode_g As Double) As Double
            Dim As_min As Double
            Dim pmin As Double

            If MyC.IsEC2 Then
                pmin = Return_pmin_slab(MyCE, Section_index, d, TempS, MyI, MyXML)
                As_min_nom = Slab_Return_As_min_nom(MyCE, Section_index, d, TempS, MyI, MyXML)
                As_min_calc = Return_As_min_calc(MyCE, Section_index, d, TempS, MyI, MyXML)
                ' Example: a calculated minimum of 2.00 and a nominal one of 2.21 give As_min =
                ' 2.21.
                As_min = Max(As_min_calc, As_min_nom)
            Else
                If MyC.IsACI = True Then
                    As_min = ACI_Slab_ShrinkageReinforcement(MyCE.Sections(Section_index).Fy, MyI.ConvLD, MyCE.Sections(Section_index).h, MyXML, MyI)
                End If
            End If
            ' Rounded one decimal finer than the display precision RoundA.
            As_min = Math.Round(As_min, MyI.RoundA + 1)
            TempS = TempS & "Minimum longitudinal reinforcement:" & vbNewLine
            TempS = TempS & "So, As_min= " & As_min & " " & MyI.UnitA & vbNewLine

            If Version_Show_Equations = True Then
                Dim temp As Object
                If MyC.IsEC2 Then
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(104)) & "'/></c></row>")
                End If
                temp = "<row><c><x v='So, A'/><s v='s,min'/><x v='= " & As_min & " cm'/><e v='2'/><x v='/" & MyI.UnitL & "'/></c></row>"
                MyXML.MyRow.Add(temp)
            End If
            Return As_min
        End Function
        ''' <summary>
        ''' Returns the governing spacing for bar R under moment M. Ast_Comp is reset first. The
        ''' required area from As_req_slab is computed with |M|, so the moment's sign does not
        ''' matter. It is then raised to at least As_min and written back to the caller through
        ''' ByRef Asreq.
        ''' </summary>
        Function Return_Smax_slab_Place(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef R As Rebar, ByRef M As Double, ByRef As_min As Double, ByRef Asreq As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef Ast_Comp As Double, ByRef RebarSteel() As StructuralMaterial) As Double
            Dim Smax As Double
            Dim EC2_Smax As Double, ACI_Smax As Double

            Ast_Comp = 0
            Asreq = As_req_slab(MyCE, Section_index, Math.Abs(M), As_min, TempS, True, MyI, MyCode, MyXML, Ast_Comp, RebarSteel)

            Asreq = Max(Asreq, As_min)

            ' Under EC2, ACI_Smax is set equal to EC2_Smax, so the final Min returns the EC2
            ' result unchanged.
            If MyCode.IsEC2 Then

                EC2_Smax = EC2_Return_Smax_slab(MyCE, Section_index, R, M, Asreq, TempS, MyI, MyCode, MyXML)
                ACI_Smax = EC2_Smax
            End If

            ' Under ACI, the code spacing limit is stored on the section as S_MaxPermitted and
            ' compared with the spacing implied by bar area. If neither code flag is set, both
            ' values stay 0 and 0 is returned.
            If MyCode.IsACI Then

                ACI_Smax = ACI_Slab_MaxReinforcementSpacing(MyCE.Sections(Section_index), MyI, MyXML)
                MyCE.Sections(Section_index).S_MaxPermitted = ACI_Smax
                EC2_Smax = Return_Smax_calc_slab(R, Asreq, TempS, MyI, MyXML)
            End If
            Smax = Min(EC2_Smax, ACI_Smax)
            Return Smax
        End Function
        ''' <summary>
        ''' Returns the spacing at which bars of area R.Ast supply Asreq over width ConvLD,
        ''' truncated by Int to a whole unit. For example, ConvLD = 100, Ast = 0.785 and Asreq = 3.5
        ''' give 22.43, returned as 22. Asreq must be positive for a finite result.
        ''' </summary>
        Function Return_Smax_calc_slab(ByRef R As Rebar, ByRef Asreq As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Smax1 As Double
            Dim AsR As Double
            AsR = R.Ast
            Smax1 = AsR / Asreq
            Smax1 = Int(MyI.ConvLD * AsR / Asreq)
            TempS = TempS & "Maximum calculated distance between bars:" & vbNewLine
            TempS = TempS & " Smax,calc = AsF / Asreq = " & Smax1 & " " & MyI.UnitD & vbNewLine

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & (lstr(303)) & "'/></c></row>")
                MyXML.Add_TwoParameterFraction("S", "max,calc", "A", "sf", "A", "sReq", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
            End If
            Return Smax1
        End Function
        ''' <summary>
        ''' EC2 spacing is the smaller of the bar-area spacing and the code limit from
        ''' EC2_Slab_MaxReinforcementSpacing; that limit is also stored on the section as
        ''' S_MaxPermitted. Continuing the example, 22 against a limit of 25 gives 22.
        ''' </summary>
        Function EC2_Return_Smax_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef R As Rebar, ByRef M As Double, ByRef Asreq As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result) As Double
            Dim Smax As Double
            Dim Smax1 As Double
            Dim h As Double
            Dim Smax2 As Double

            h = MyCE.Sections(Section_index).h
            Smax1 = Return_Smax_calc_slab(R, Asreq, TempS, MyI, MyXML)
            Smax2 = EC2_Slab_MaxReinforcementSpacing(MyCE, Section_index, MyI)
            MyCE.Sections(Section_index).S_MaxPermitted = Smax2
            Smax = Min(Smax1, Smax2)
            TempS = TempS & "Maximum distance between bars:" & vbNewLine
            TempS = TempS & "Smax = " & Smax & " " & MyI.UnitD & vbNewLine

            If Version_Show_Equations = True Then
                MyXML.Add_SimpleText(lstr(304))
                MyXML.Add_SimpleEqual("S", "max", Math.Round(Smax, MyI.RoundDX), MyI.UnitD)
            End If
            Return Smax
        End Function
        ''' <summary>
        ''' The code limit is min(2h, 25 cm). The 25 is held in centimetres; for any UnitSystem
        ''' other than 2 it is converted by the ratio of UnitConvert Dx factors, then rounded to
        ''' RoundDX. With h = 10 the limit is 20, and with h = 20 it is 25.
        ''' </summary>
        Function EC2_Slab_MaxReinforcementSpacing(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef MyI As ProjectInformation) As Double
            Dim Smax As Double
            Dim Smax1 As Double
            Dim h As Double
            Smax1 = 25 'cm always at cm!!
            h = MyCE.Sections(Section_index).h
            If MyI.UnitSystem <> 2 Then
                Smax1 = Smax1 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                Smax1 = Math.Round(Smax1, MyI.RoundDX)
            End If
            Smax = Min(2 * h, Smax1)
            Return Smax
        End Function
        ''' <summary>
        ''' Provided area per strip width is the number of bars in ConvLD at spacing Smax times the
        ''' bar area, e.g. 100 / 20 · 0.785 = 3.925. Smax must be non-zero, and the other parameters
        ''' are not read.
        ''' </summary>
        Sub Calc_Final_Slab_Reinf(ByRef Myce As Slab_RC, ByRef Section_Index As Integer, ByRef Smax As Double, ByRef Asreq As Double, ByRef Asprov As Double, ByRef Reb As Rebar, ByRef MyI As ProjectInformation)
            Asprov = MyI.ConvLD / Smax * Reb.Ast

        End Sub
        ''' <summary>
        ''' Entry point for a slab. Under ACI, minimum thickness is checked before the reinforcement
        ''' design and shear after it. Both design paths work on section 0, and a type other than
        ''' One_Way or Two_Way designs nothing.
        ''' </summary>
        Sub Calculate_Provided_Reinf_slabs(ByRef MyCE As Slab_RC, ByRef TempS As String, ByRef TempUserCode_g As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial)
            If MyCode.IsACI Then
                ACI_Slab_MinSlabThickness(MyCE, MyI, MyXML)
            End If
            Select Case MyCE.Type
                Case Slab_Type.One_Way
                    Calculate_Provided_Reinf_slabs_One_Way(MyCE, 0, TempS, TempUserCode_g, MyI, MyXML, MyCode, RebarSteel)
                Case Slab_Type.Two_Way
                    Calculate_Provided_Reinf_slabs_Two_Way(MyCE, 0, TempS, TempUserCode_g, MyI, MyXML, MyCode, RebarSteel)
            End Select
            If MyCode.IsACI Then
                Slab_Examine_Shear(MyCE, MyI, MyXML, MyCode)
            End If
        End Sub
        ''' <summary>
        ''' Designs a one-way slab. The main direction gets a spacing from strength and code limits,
        ''' then the secondary direction gets a spacing derived from the main one. Both results are
        ''' stored in S_x(0) and S_y(0) of the section.
        ''' </summary>
        Sub Calculate_Provided_Reinf_slabs_One_Way(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef TempS As String, ByRef TempUserCode_g As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial)
            Dim Smax2 As Double
            Dim Asreq As Double
            Dim Asreq1_Top As Double
            Dim Asreq2_bot As Double
            Dim Smax1 As Double
            Dim DX1 As Double
            Dim DY1 As Double

            Dim As_min_nom_slab As Double, As_min_calc_slab As Double
            Dim Ast_Slab As Double
            Dim VarFinal As Double
            ' Spacings are rounded down to multiples of UnitFactor: 1 for UnitSystem 1, 10 for
            ' UnitSystem 2, and otherwise 10 converted by the UnitConvert Dx ratio.
            Dim UnitFactor As Double = 10


            If MyI.UnitSystem = 1 Then
                UnitFactor = 1
            ElseIf MyI.UnitSystem <> 2 Then
                UnitFactor = UnitFactor * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            ' Calc_D_Slab fills the effective depths Dx and Dy on the section, and they are copied
            ' to locals before use.
            Calc_D_Slab(MyCE, Section_index, MyCE.Sections(Section_index).Dx, MyCE.Sections(Section_index).Dy, MyI)
            DX1 = MyCE.Sections(Section_index).Dx
            DY1 = MyCE.Sections(Section_index).Dy

            ' MainDirection 0 and 1 mirror each other with the axes swapped; any other value
            ' leaves the spacings untouched.
            Select Case MyCE.MainDirection
                Case 0

                    TempS = TempS & "Main direction (x-x direction) calculations" & vbNewLine
                    TempS = TempS & "Slab span" & vbNewLine
                    ' These heading rows are added regardless of Version_Show_Equations, unlike
                    ' the equation rows inside the helper functions.
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(312)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(331)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='------------------------------'/></c></row>")
                    ' Direction is set before the edge-reinforcement call, which receives it as
                    ' its direction argument.
                    MyCE.Sections(Section_index).Direction = 0
                    ' The x-direction main span uses effective depth Dy, and the minimum area
                    ' returned is kept in Asreq.
                    Asreq = Slab_Return_As_min(MyCE, Section_index, As_min_nom_slab, As_min_calc_slab, DY1, TempS, MyI, MyXML, MyCode, TempUserCode_g)
                    ' Asreq is passed as As_min, and Asreq1_Top receives the required area; bar
                    ' Ry(0) and moment Myy(1) drive the spacing.
                    Smax1 = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Ry(0), MyCE.Myy(1), Asreq, Asreq1_Top, TempS, MyI, MyCode, MyXML, Ast_Slab, RebarSteel)

                    ' The spacing is rounded down to a multiple of UnitFactor, so a limit of 22
                    ' with factor 10 becomes 20.
                    MyCE.Sections(Section_index).S_y(0) = Int(Smax1 / UnitFactor) * UnitFactor
                    VarFinal = MyCE.Sections(Section_index).S_y(0)
                    TempS = TempS & "Provided Reinforcement: " & MyCE.Sections(0).Ry(0).Name & " / " & VarFinal
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(307)) & "'/></c><f v='0'><n><x v='" & MyCE.Sections(Section_index).Ry(0).Name & "'/></n><d><x v='" & VarFinal & "'/></d></f></row>")
                    TempS = TempS & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                    ' Both code branches call the same edge routine, passing the minimum area held
                    ' in Asreq.
                    If MyCode.IsEC2 = True Then
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Asreq, TempS, MyI, MyCode, MyXML, RebarSteel)
                    ElseIf MyCode.IsACI = True Then
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Asreq, TempS, MyI, MyCode, MyXML, RebarSteel)
                    End If
                    MyXML.Add_SimpleText("Examine secondary reinforcement spacing in X direction:")
                    ' The secondary limit is computed from the main spacing just stored in S_y(0),
                    ' so that assignment must come first. The result is then rounded down the same
                    ' way into S_x(0).
                    Smax2 = Slab_MaxSecondaryReinforcementSpacing(MyCE.Sections(Section_index), MyCE.Sections(Section_index).S_y(0), MyI, MyXML, MyCode)
                    MyCE.Sections(Section_index).S_x(0) = Int(Smax2 / UnitFactor) * UnitFactor


                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(311)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(309)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
                    VarFinal = MyCE.Sections(Section_index).S_x(0)
                    MyXML.MyRow.Add("<row><c><x v='Provided Reinforcement: '/></c><f v='0'><n><x v='" & MyCE.Sections(Section_index).Rx(0).Name & "'/></n><d><x v='" & VarFinal & "'/></d></f></row>")

                Case 1

                    TempS = TempS & "Main direction (y-y direction) calculations" & vbNewLine
                    TempS = TempS & "Slab span" & vbNewLine
                    ' Same sequence as the x case with axes swapped: depth Dx, bar Rx(0), moment
                    ' Mx(1), and the main spacing goes in S_x(0).
                    MyCE.Sections(Section_index).Direction = 1
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(311)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(331)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
                    Asreq = Slab_Return_As_min(MyCE, Section_index, As_min_nom_slab, As_min_calc_slab, DX1, TempS, MyI, MyXML, MyCode, TempUserCode_g)
                    ' Asreq2_bot receives the required area, while Asreq keeps the minimum area
                    ' that is passed on to the edge routine.
                    Smax2 = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Rx(0), MyCE.Mx(1), Asreq, Asreq2_bot, TempS, MyI, MyCode, MyXML, Ast_Slab, RebarSteel)
                    MyCE.Sections(Section_index).S_x(0) = Int(Smax2 / UnitFactor) * UnitFactor
                    VarFinal = MyCE.Sections(Section_index).S_x(0)

                    TempS = TempS & "Provided Reinforcement: " & MyCE.Sections(Section_index).Rx(0).Name & " / " & VarFinal & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(307)) & "'/></c><f v='0'><n><x v='" & MyCE.Sections(Section_index).Rx(0).Name & "'/></n><d><x v='" & VarFinal & "'/></d></f></row>")
                    TempS = TempS & vbNewLine
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                    If MyCode.IsEC2 = True Then
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Asreq, TempS, MyI, MyCode, MyXML, RebarSteel)
                    Else
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Asreq, TempS, MyI, MyCode, MyXML, RebarSteel)
                    End If
                    MyXML.Add_SimpleText("Examine secondary reinforcement spacing in Y direction:")
                    ' The secondary y spacing depends on S_x(0) set above and is stored rounded
                    ' down into S_y(0).
                    Smax1 = Slab_MaxSecondaryReinforcementSpacing(MyCE.Sections(Section_index), MyCE.Sections(Section_index).S_x(0), MyI, MyXML, MyCode)
                    MyCE.Sections(Section_index).S_y(0) = Int(Smax1 / UnitFactor) * UnitFactor

                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(312)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(309)) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")

                    VarFinal = MyCE.Sections(Section_index).S_y(0)
                    ' Reports the secondary bar Ry(0) with the spacing just stored in S_y(0).
                    MyXML.MyRow.Add("<row><c><x v='" & (lstr(307)) & "'/></c><f v='0'><n><x v='" & MyCE.Sections(Section_index).Ry(0).Name & "'/></n><d><x v='" & VarFinal & "'/></d></f></row>")

            End Select
        End Sub
    End Class
End Module
