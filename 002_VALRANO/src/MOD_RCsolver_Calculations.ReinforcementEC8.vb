' Sizes reinforcement for the seismic design of a concrete frame: the largest bar diameter for
' beam bars at the joints they pass through, beam bar ranges, column omega values and longitudinal
' steel, column design moments from beam resistances, beam clear spans, and a shear entry point.
' All members belong to the shared RCsolver class. They share the MyXML report, which collects
' formatted rows (most only when Version_Show_Equations is set), and the TempS text buffer. The
' beam-joint routines store results on Joint objects. The column routine stores its area on the
' element and then places bars and computes the provided area.
Imports System.Math
Imports VALRANO.Reports

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver


#Region " 15 Reinforcement Calculations (EC8) "


        ' XXXXXXXXXXXXXXXXXXXXXXXXX     EC2014   XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX
        ' XXXXXXXXXXXXXXXXXXXXXXXXX         START
        Public Sub Calc_maximun_bar_diameter_for_Beam(ByRef MyBeam As ConcreteElement,
                                                      ByRef MyCols() As ConcreteElement,
                                                      ByRef joints() As Joint,
                                                      ByRef MyCode As ConcreteCode,
                                                      ByRef TempS As String,
                                                      ByRef MyXML As MyXML_Result,
                                                      ByRef MyI As ProjectInformation)

            ' For each column whose Node_index1 matches one end of the beam, this computes a
            ' limiting bar diameter and writes it to that column's joint. It then reports the
            ' smaller of the left and right values. The joints array is indexed directly by node
            ' index, so it must cover every node index of the matched columns.
            Dim k As Integer
            Dim cnt As Integer
            Dim NDMD1 As Double
            Dim NDMD2 As Double
            Dim cnt_min As Integer = 0
            Dim Lmax As Double

            k = joints.GetUpperBound(0)
            cnt_min = MyCols.GetUpperBound(0)


            Dim dimen1 As Double
            Dim dimen2 As Double


            Dim Kt As Double = Return_kt(MyI, MyCode)
            Dim vd As Double
            Dim KD As Double, K2 As Double

            ' cnt is still 0 here, so fcd and the dimensions below come from the first column's
            ' section and are reused for every column matched in the loop.
            Dim Fcd = Return_Fcd(MyCols(cnt).Sections(0), MyCode.GConc, MyCode.acc, Kt)
            Dim Fcm = Return_Fcm(MyBeam.Sections(0), MyI)
            Dim Fyd = Return_Fyd(MyCode, MyBeam.Sections(0), MyCode.gSteel, MyI)

            ' A circular section uses half of H for both dimensions. Other section types use width
            ' Tw and depth H.
            If MyCols(cnt).Sections(0).Type = ConcreteSectionType.Circular Then
                dimen1 = MyCols(cnt).Sections(0).H / 2
                dimen2 = MyCols(cnt).Sections(0).H / 2
            Else
                dimen1 = MyCols(cnt).Sections(0).Tw
                dimen2 = MyCols(cnt).Sections(0).H
            End If


            ' check number of columns
            ' the beam can be connected to Ncol columns!
            For cnt = 0 To cnt_min

                ' carefull E elements Connected to a Knot
                ' If element is Column
                ' check the element's location, is it at its top or at its bottom?

                If MyCols(cnt).Node_index1 = MyBeam.Node_index1 Then


                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(403) & MyCols(cnt).Node_index1 & " (" & lstr(409) & ")'/></c></row>")

                    ' The axial load is passed as 0, so vd depends only on the section, dimensions
                    ' and fcd given here.
                    vd = Return_v_col(MyCols(cnt).Sections(0), 0, dimen1, dimen2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(cnt).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)


                    ' The limit is 7.5/γ · h · (1 + 0.8·vd) · Fcm / (Fyd·K2), with h the beam
                    ' depth. For example, GConc 1.5, H 0.5, vd 0.2, Fcm 2.9, Fyd 435 and K2 0.8
                    ' give 5 · 0.5 · 1.16 · 2.9 / 348 ≈ 0.0242.
                    NDMD1 = 7.5 / MyCode.GConc * MyBeam.Sections(0).H * (1 + 0.8 * vd) * Fcm / (Fyd * K2)

                    ' Each matching column overwrites the value stored on its joint, so the last
                    ' column to match a node decides what that joint keeps.
                    joints(MyCols(cnt).Node_index1).Max_bar_diameter = NDMD1


                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,left'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & NDMD1 & "'/></c></row>")

                End If

                ' This is a separate If and not an ElseIf, so both end tests run for every column.
                If MyCols(cnt).Node_index1 = MyBeam.Node_index2 Then

                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(403) & MyCols(cnt).Node_index1 & " (" & lstr(410) & ")'/></c></row>")

                    vd = Return_v_col(MyCols(cnt).Sections(0), 0, dimen1, dimen2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(cnt).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)

                    NDMD2 = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * vd) * Fcm / (Fyd * K2)

                    joints(MyCols(cnt).Node_index1).Max_bar_diameter = NDMD2


                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,right'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & NDMD2 & "'/></c></row>")
                End If
            Next

            ' choose the smallest!!!
            Lmax = If(NDMD1 = 0, NDMD2, If(NDMD2 = 0, NDMD1, Min(NDMD1, NDMD2)))

            ' An end with no matching column keeps its initial 0 and is ignored in Lmax. For
            ' example, NDMD1 0.024 with NDMD2 0 gives 0.024, while 0.024 and 0.019 give 0.019. The
            ' sub returns nothing, so the joint values written above are its lasting output.
            If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,max'/><x v=' = " & Lmax & "'/></c></row>")


        End Sub
        ''' <summary>
        ''' Does the same work as the sub above but returns the limiting diameter. It also writes
        ''' each matched joint's Max_bar_diameter and adds the same report rows.
        ''' </summary>
        Public Function Return_maximun_bar_diameter_for_Beam(ByRef MyBeam As ConcreteElement,
                                                      ByRef MyCols() As ConcreteElement,
                                                      ByRef joints() As Joint,
                                                      ByRef MyCode As ConcreteCode,
                                                      ByRef TempS As String,
                                                      ByRef MyXML As MyXML_Result,
                                                      ByRef MyI As ProjectInformation) As Double

            Dim k As Integer
            Dim cnt As Integer
            Dim NDMD1 As Double
            Dim NDMD2 As Double
            Dim cnt_min As Integer = 0
            Dim Lmax As Double

            k = joints.GetUpperBound(0)
            cnt_min = MyCols.GetUpperBound(0)

            Dim dimen1 As Double
            Dim dimen2 As Double


            Dim Kt As Double = Return_kt(MyI, MyCode)
            Dim vd As Double
            Dim KD As Double, K2 As Double

            Dim Fcd = Return_Fcd(MyCols(cnt).Sections(0), MyCode.GConc, MyCode.acc, Kt)
            Dim Fcm = Return_Fcm(MyBeam.Sections(0), MyI)
            Dim Fyd = Return_Fyd(MyCode, MyBeam.Sections(0), MyCode.gSteel, MyI)

            If MyCols(cnt).Sections(0).Type = ConcreteSectionType.Circular Then
                dimen1 = MyCols(cnt).Sections(0).H / 2
                dimen2 = MyCols(cnt).Sections(0).H / 2
            Else
                dimen1 = MyCols(cnt).Sections(0).Tw
                dimen2 = MyCols(cnt).Sections(0).H
            End If


            ' check number of columns
            ' the beam can be connected to Ncol columns!
            For cnt = 0 To cnt_min

                ' carefull E elements Connected to a Knot
                ' If element is Column
                ' check the element's location, is it at its top or at its bottom?

                If MyCols(cnt).Node_index1 = MyBeam.Node_index1 Then


                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(403) & MyCols(cnt).Node_index1 & " (" & lstr(409) & ")'/></c></row>")

                    vd = Return_v_col(MyCols(cnt).Sections(0), 0, dimen1, dimen2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(cnt).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)


                    NDMD1 = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * vd) * Fcm / (Fyd * K2)

                    joints(MyCols(cnt).Node_index1).Max_bar_diameter = NDMD1


                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,left'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & NDMD1 & "'/></c></row>")

                End If

                If MyCols(cnt).Node_index1 = MyBeam.Node_index2 Then

                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(403) & MyCols(cnt).Node_index1 & " (" & lstr(410) & ")'/></c></row>")

                    vd = Return_v_col(MyCols(cnt).Sections(0), 0, dimen1, dimen2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(cnt).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)

                    NDMD2 = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * vd) * Fcm / (Fyd * K2)

                    joints(MyCols(cnt).Node_index1).Max_bar_diameter = NDMD2


                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,right'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & NDMD2 & "'/></c></row>")
                End If
                ' choose the smallest!!!
                Lmax = If(NDMD1 = 0, NDMD2, If(NDMD2 = 0, NDMD1, Min(NDMD1, NDMD2)))

                ' Lmax is recomputed and reported on every pass. NDMD1 and NDMD2 keep their values
                ' between passes, so after the last pass Lmax is the minimum over both ends found
                ' so far. If no column matches either end, the function returns 0.
                If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,max'/><x v=' = " & Lmax & "'/></c></row>")
            Next

            Return Lmax

        End Function

        ' EC2014 revision 2015/03/26
        Public Sub Find_maximum_minimum_Rebar_diameter_EC8(ByRef MyCE As ConcreteElement, _
                                                           ByRef Dmax_Joints As Double)

            ' Finds the largest top and bottom bars over the element's first three sections. It
            ' raises that to at least Dmax_Joints and sets Rmax to that diameter and Rmin to 0.2
            ' below it.
            Dim k As Integer
            Dim NDmin As Double
            Dim NDmax As Double

            ' The diameters are zeroed so the first comparison below always replaces them with a
            ' real section bar when that bar's diameter is positive.
            MyCE.RmaxTOP.D = 0
            MyCE.RmaxBOT.D = 0

            'find the top steel at elements
            'find the bot steel at elements
            For k = 0 To 2
                ' Only the first entry of RsTop and RsBot is inspected, and Sections must have
                ' indices 0 to 2. The whole rebar object is copied into RmaxTOP or RmaxBOT, not
                ' just its diameter.
                If MyCE.Sections(k).RsTop(0).R.D > MyCE.RmaxTOP.D Then MyCE.RmaxTOP = MyCE.Sections(k).RsTop(0).R
                If MyCE.Sections(k).RsBot(0).R.D > MyCE.RmaxBOT.D Then MyCE.RmaxBOT = MyCE.Sections(k).RsBot(0).R
            Next

            NDmax = Max(MyCE.RmaxBOT.D, MyCE.RmaxTOP.D)
            ' The joint limit takes part in the Max, so Dmax_Joints acts as a lower bound on NDmax
            ' here.
            NDmax = Max(NDmax, Dmax_Joints)

            ' For example, top 2.0, bottom 1.6 and Dmax_Joints 1.4 give NDmax 2.0 and NDmin 1.8.
            NDmin = NDmax - 0.2

            'Return the Beam.....
            MyCE.Rmax = RebarFromDiameter(Rebars, NDmax)
            ' Both bars are looked up in the shared Rebars table by diameter, so the result
            ' depends on how RebarFromDiameter matches a diameter to a table entry.
            MyCE.Rmin = RebarFromDiameter(Rebars, NDmin)


        End Sub
        ' 2015/03/26 EC2014
        Public Function Return_BeamSection_MRD(ByRef MyCE As ConcreteElement) As Double

            Dim MRD As Double

            Return MRD

        End Function
        ' EC2014
        ' EC2014 in revision as at 2015/08/03
        ' new code
        Public Function Return_K_Capacity_design_EC8(ByRef MyCE As ConcreteElement) As Double

            Dim K As Double

            Return K
        End Function
        ' EC2014
        ' EC2014 in revision as at 2015/08/03
        ' new code
        Public Function Return_a_for_long_cols_EC8(ByRef MyCE As ConcreteElement) As Double

            Dim a As Double


            Return a

        End Function
        ' INPUT the element.....
        ' Return the calculation results...
        ' 2018/02/02

        Public Sub Calculate_omega_for_top_and_bot_all_combinations(ByRef MyCE As ConcreteSection, ByRef Omega() As Double, ByRef MSD_X() As Double, ByRef MSD_Y() As Double, ByRef N_load As Double, ByRef Resulted As Boolean, ByRef Fyd As Double, ByRef Fck As Double, ByRef Fyk As Double, ByRef Fcd As Double, ByRef MyXML As MyXML_Result, ByRef Column_Reinf_Type As Integer, ByRef MyI As ProjectInformation)

            ' input:
            ' Section
            ' N-M
            ' output:
            ' Omega for each combination

            Dim Ok As Boolean
            ' For one section and one axial load, this turns each pair of design moments into
            ' dimensionless moments. It then reads an omega for each pair from Return_Graph_Omega
            ' into Omega(i). MSD_X sets the count, so MSD_Y and Omega must have at least as many
            ' elements.
            Dim huge_i As Integer
            Dim huge_j As Integer
            Dim d_divh As Double
            Dim v As Double
            Dim HH As Double
            Dim bb As Double
            Dim bwo As Double
            Dim b_st As Double

            Dim S_begin_T As String
            Dim maxOmega As Integer = Omega.GetUpperBound(0)
            Dim maxis As Integer = MSD_X.GetUpperBound(0)
            Dim mmY(0 To maxis) As Double
            Dim mmZ(0 To maxis) As Double

            Dim mmY_temp_top(0 To maxis) As Double
            Dim mmZ_temp_top(0 To maxis) As Double


            'make the current beam item active (not necessary really)
            'check for rebar type...
            ' check if its automatic...
            bwo = MyCE.Tw
            HH = MyCE.H

            bb = Return_D(MyCE)
            b_st = Return_B_st(MyCE) '
            ' d/h and v are worked out once, since N_load and the section are the same for every
            ' moment pair.
            d_divh = Return_d_div_h(MyCE, HH, S_begin_T, False, MyXML)
            v = Return_v_col(MyCE, N_load, bwo, HH, Fcd, S_begin_T, False, MyXML, MyI)

            '- this should be a continuous integration! If the step for example is 1degree the curve has 180 values!
            For huge_i = 0 To maxis
                ' mmZ is derived from the X-direction moments, using the same width, depth and fcd
                ' as v.
                mmZ(huge_i) = Return_mmz_col(MyCE, MSD_X(huge_i), bwo, HH, Fcd, S_begin_T, False, MyXML, MyI)
            Next
            For huge_j = 0 To maxis
                ' mmY is derived from the Y-direction moments in the same way.
                mmY(huge_j) = Return_mmy_col(MyCE, MSD_Y(huge_j), bwo, HH, Fcd, S_begin_T, False, MyXML, MyI)
            Next

            For huge_i = 0 To maxis
                ' v is passed with its sign reversed, as in the column routine below, so both
                ' callers feed the chart lookup the same convention.
                Ok = Return_Graph_Omega(MyCE, Column_Reinf_Type, mmY(huge_i), mmZ(huge_i), -v, d_divh, Omega(huge_i), S_begin_T, MyI)
                If Not Ok Then
                    ' Only a failure sets Resulted. Omega entries after the failing pair keep
                    ' whatever they held, so the caller must set Resulted to True beforehand.
                    Resulted = False
                    Exit For
                End If
            Next

        End Sub
        ' EC2014 2015/08/13
        ' (N-M Envelope)
        Public Sub Calc_MSDy_for_each_column(ByRef Ntop_C As Double, _
                                             ByRef Nbot_C As Double, _
                                             ByRef MSDtop As Double, _
                                             ByRef MSDbot As Double, _
                                             ByRef MR_beams() As Double, _
                                             ByRef Beam_angles() As Double, _
                                             ByRef Check_X_dir As Boolean)

            ' Sums the beam resistances projected on one axis and shares 1.3 times that sum
            ' between the column ends in proportion to their axial loads. MSDbot + MSDtop always
            ' equals 1.3 · SumMrd.
            Dim i As Integer
            Dim Lamda As Double
            Dim SumMrd As Double = 0

            i = MR_beams.GetUpperBound(0)
            ' Changed 2021-08-18
            If Check_X_dir Then
                ' For Each Beam (2)
                For j As Integer = 0 To i
                    ' Beam_angles are used by System.Math Cos and Sin, so they must be in radians.
                    ' An angle of 0 counts fully in X, while π/2 adds almost nothing in X and
                    ' fully in Y.
                    SumMrd += MR_beams(j) * Cos(Beam_angles(j))
                Next

            Else
                ' For Each Beam (2)
                For j As Integer = 0 To i
                    SumMrd += MR_beams(j) * Sin(Beam_angles(j))
                Next


            End If

            ' When Nbot_C is zero, Lamda falls back to 1, which avoids division by zero and splits
            ' the sum equally.
            If Nbot_C <> 0 Then
                Lamda = Ntop_C / Nbot_C
            Else
                Lamda = 1
            End If

            ' For example, beam resistances 200 and 100 at angle 0 give SumMrd 300. With Ntop_C
            ' 300 and Nbot_C 600, Lamda is 0.5, MSDbot is 1.3·300/1.5 = 260, and MSDtop is 130.
            MSDbot = 1.3 * SumMrd / (Lamda + 1)
            MSDtop = Lamda * MSDbot

        End Sub
        ' EC2014 2015/08/13
        ' (N-M Envelope)
        Public Sub Calc_MRDtop_MRDbot_for_each_beam(ByRef MyCE As ConcreteElement, _
                                                    ByRef NodeIndex As Integer, _
                                                    ByRef MRDtop As Double, _
                                                    ByRef MRDbot As Double, _
                                                    ByRef OptGetFromFrameRes As Boolean)


            ' Gives a beam's top and bottom moment resistances at the end matching NodeIndex. The
            ' values come either from the first or last detail section's envelope or from the
            ' first or last frame result. If NodeIndex matches neither node, the outputs are left
            ' unchanged.
            Dim k As Integer

            k = MyCE.DetailSec.GetUpperBound(0)

            ' Case arms are tested in order, so if both node indices are equal, the start end is
            ' used.
            If Not OptGetFromFrameRes Then
                Select Case NodeIndex
                    Case MyCE.Node_index1

                        ' MRDbot is passed before MRDtop, and both are ByRef, so the envelope
                        ' routine can write both outputs directly.
                        MyCE.DetailSec(0).DetermineAllowableMomentsFromEnvelope(MRDbot, MRDtop, 0, True)

                    Case MyCE.Node_index2

                        MyCE.DetailSec(k).DetermineAllowableMomentsFromEnvelope(MRDbot, MRDtop, 0, True)

                End Select
            Else

                ' k is reset to the frame-result bound, so the end result is the last Frame_Res
                ' entry, not the last DetailSec.
                k = MyCE.Frame_Res.GetUpperBound(0)


                Select Case NodeIndex
                    Case MyCE.Node_index1

                        ' Abs makes both outputs magnitudes whatever sign the frame results carry.
                        MRDbot = Abs(MyCE.Frame_Res(0).Mrd_Bot)
                        MRDtop = Abs(MyCE.Frame_Res(0).Mrd_Top)

                    Case MyCE.Node_index2

                        MRDbot = Abs(MyCE.Frame_Res(k).Mrd_Bot)
                        MRDtop = Abs(MyCE.Frame_Res(k).Mrd_Top)

                End Select

            End If


        End Sub
        '- TsolutCode = 1 for Column A's Sec_B  Not Connected to a Beam
        '-                3 for Column A's Sec_A (not used)
        '-                2 all other cases
        Public Sub Calculate_column_longitudinal_Reinf_EC8(ByRef MyCE As ConcreteElement, _
                                                           ByRef Omega As Double, _
                                                           ByRef MyCode As ConcreteCode, _
                                                           ByRef calcs_resulted As Boolean, _
                                                           ByRef MyI As ProjectInformation, _
                                                           ByRef Resulted As Boolean, _
                                                           ByRef TempS As String, _
                                                           ByRef Section_from_cap_design As Integer, _
                                                           ByRef MyXML As MyXML_Result)

            ' Computes the column's required longitudinal steel at one end. It reads an omega from
            ' the interaction chart, keeps the larger of that and the incoming Omega, converts it
            ' to an area, and clamps the area between the minimum and maximum. It then places bars
            ' on sections 0 and 1 and computes the provided area.
            Dim As_min_N_Bar As Double
            Dim As_max As Double
            Dim As_reinf As Double
            Dim Omega_New As Double
            Dim Omega_Final As Double
            Dim v As Double
            Dim Ok As Boolean

            Dim MRD_norm_loc As Integer
            Dim S_translation As String
            Dim S_translation2 As String

            Dim Kt As Double
            Dim fcd As Double
            Dim dimen1 As Double
            Dim dimen2 As Double
            Dim hcol As Double
            Dim Diam As Double

            Dim d_divh As Double
            Dim bcol As Double
            Dim Fyd As Double
            Dim Fck As Double
            Dim Fyk As Double
            Dim N_load As Double
            Dim M_load_Ydir As Double
            Dim M_load_Zdir As Double
            Dim mmY As Double
            Dim mmZ As Double
            Dim ReductionMultiplier As Double

            Ok = False

            Kt = Return_kt(MyI, MyCode)

            ' A Section_from_cap_design of 0 takes loads and section data from Sections(1). Any
            ' other value takes them from Sections(0). The two labels swap to match.
            If Section_from_cap_design = 0 Then
                S_translation = lstr(429)
                MRD_norm_loc = 1
                S_translation2 = lstr(428)
            Else
                S_translation2 = lstr(429)
                MRD_norm_loc = 0
                S_translation = lstr(428)
            End If

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(415) & MyCE.Name_Elem & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(427) & S_translation & ")'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(430) & S_translation2 & "'/></c></row>")
            End If

            ' calculate Fcd
            fcd = Return_Fcd(MyCE.Sections(0), MyCode.gConc, MyCode.acc, Kt)

            ' Set the Dimensions of the section..
            If MyCE.Sections(0).Type = ConcreteSectionType.Circular Then
                ' This uses the same dimension rule as the beam-joint routines, taken from
                ' Sections(0) whatever end is chosen.
                dimen1 = MyCE.Sections(0).H / 2
                dimen2 = MyCE.Sections(0).H / 2
            Else
                dimen1 = MyCE.Sections(0).Tw
                dimen2 = MyCE.Sections(0).H
            End If

            ' Gather the section properties
            hcol = Return_D(MyCE, 0)
            bcol = Return_B_st(MyCE.Sections(0))
            ' fcd and Fyd are always based on Sections(0), while d/h, v and the moments below use
            ' the chosen end.
            Fyd = Return_Fyd(MyCode, MyCE.Sections(0), MyCode.gSteel, MyI)

            Fck = MyCE.Sections(0).Fc
            Fyk = MyCE.Sections(0).Fy

            ' Gather Section Schedule

            N_load = Return_Ned(MyCE, MRD_norm_loc)
            ' The axial load and both moments come from the same location, so all three describe
            ' one end of the column.
            M_load_Ydir = Return_MedY(MyCE, MRD_norm_loc)
            M_load_Zdir = Return_MedZ(MyCE, MRD_norm_loc)

            ' d/h is worked out from dimen2, the depth, or half the diameter for circular
            ' sections.
            d_divh = Return_d_div_h(MyCE.Sections(MRD_norm_loc), dimen2, TempS, False, MyXML)
            v = Return_v_col(MyCE.Sections(MRD_norm_loc), N_load, dimen1, dimen2, fcd, TempS, Version_Show_Equations, MyXML, MyI)

            If MyCE.Sections(MRD_norm_loc).Type = ConcreteSectionType.Circular Then
                mmY = Return_Comp_Moment(M_load_Ydir, M_load_Zdir, MyI, MyXML)
                mmZ = Return_mm_circ_col(M_load_Ydir, dimen1, dimen2, fcd, TempS, MyXML, MyI)
            End If

            ' These dimensionless moments use the same dimensions and fcd as v, so they are
            ' consistent with the chart lookup inputs.
            mmY = Return_mmy_col(MyCE.Sections(MRD_norm_loc), M_load_Ydir, dimen1, dimen2, fcd, TempS, Version_Show_Equations, MyXML, MyI)
            mmZ = Return_mmz_col(MyCE.Sections(MRD_norm_loc), M_load_Zdir, dimen1, dimen2, fcd, TempS, Version_Show_Equations, MyXML, MyI)

            '
            Ok = Return_Graph_Omega(MyCE.Sections(MRD_norm_loc), MyCE.Column_Reinf_Type, mmY, mmZ, -v, d_divh, Omega_New, TempS, MyI)

            ' On failure, Resulted is set to False and the element's areas and bars are left
            ' untouched.
            If Not Ok Then
                Resulted = False
            Else
                ' Calculate the REQUIRED REINFORCEMENT and select the amount that will be provided
                If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(206) & Round(Omega_New, 4) & "'/></c></row>")

                ' The incoming Omega acts as a floor. For example, an incoming 0.25 with a new
                ' 0.18 keeps 0.25.
                Omega_Final = System.Math.Max(Omega, Omega_New)

                ' This comparison row is added even when Version_Show_Equations is off.
                MyXML.MyRow.Add("<row><c><x v='Omega = max{" & Round(Omega, 4) & " , " & Round(Omega_New, 4) & "}=" & Round(Omega_Final, 4) & "'/></c></row>")

                ' The reduction multiplier depends on both the final omega and v, so it must be
                ' computed after Omega_Final.
                ReductionMultiplier = Return_reduction_multiplier(Omega_Final, v, MyCode)

                As_reinf = Return_As_Rot_Req(MyCE.Sections(MRD_norm_loc), Omega_Final, _
                                             dimen1, dimen2, fcd, Fyd, _
                                             TempS, MyI, ReductionMultiplier, MyXML)

                As_min_N_Bar = Return_As_col_min_EC8(MyCE, 0, dimen1, dimen2, fcd, _
                                                     N_load, TempS, MyI, MyXML)
                As_max = Return_As_col_max(MyCE.Sections(0), dimen1, dimen2, TempS, _
                                           MyI, MyXML, MyCode)


                Dim AS_FINAL As Double

                AS_FINAL = As_reinf

                ' The minimum is applied before the maximum, so the maximum wins if the two limits
                ' cross. For example, a required area of 12 with a minimum of 16 and a maximum of
                ' 40 gives 16.
                If AS_FINAL < As_min_N_Bar Then AS_FINAL = As_min_N_Bar

                If AS_FINAL > As_max Then AS_FINAL = As_max

                ' Start and end receive the same area, so the later Max simply returns AS_FINAL.
                MyCE.As_required_start = AS_FINAL
                MyCE.As_required_End = AS_FINAL

                ' The text report appends to TempS rather than replacing it, so earlier text is
                ' kept.
                TempS = TempS + "The required Reinforcement is As_req = " & Round(AS_FINAL, 2) & " " & MyI.UnitA & vbCrLf

                Dim xmlTemp As Object = "<row><c><x v='" & lstr(217) & "A'/><s v='s,req'/><x v=' = " & Round(AS_FINAL, 2) & " " & MyI.UnitD & "'/><e v='2'/></c></row>"
                MyXML.MyRow.Add(xmlTemp)
                ' Code from here below was copied from Calc_sub_Beams_Column () at Reinf stage

                ' Place The rebars on the column from its type
                ' without optimize for the proper rebar type
                ' add the rebars (place them from the polygon type!)
                Resulted = True

                ' Diam holds an area here, and it is passed as such to the bar placement.
                Diam = Max(MyCE.As_required_start, MyCE.As_required_End)

                ' Bars are placed on both end sections with the same area, though only one end's
                ' loads were checked.
                MyCE.SetBarsFromAutoDesign(True, Diam, MyCE.Sections(0), Me, MyI)
                MyCE.SetBarsFromAutoDesign(True, Diam, MyCE.Sections(1), Me, MyI)


                'upon the rebar type (circle, polygon or lines type) calculate the provided reinf!
                Calculate_Column_Provided_As(MyCE, MyCE.As_required_start, MyCE.As_required_End,
                                             Calc_progress_S_Column_bot, MyI, ConcreteCodes(CurrentConcreteCode), MyXML)

                ' End copied code
            End If

        End Sub
        ' EC2014 revision 2015/03/26
        Public Function Return_L_clean_for_beam_EC8(ByRef MyBeam As ConcreteElement, _
                                                    ByRef MyCols() As ConcreteElement, _
                                                    ByRef Beam_angle As Double, _
                                                    ByRef Start_position As Double, _
                                                    ByRef MyI As ProjectInformation) As Double

            ' Returns the beam length minus half the supporting column width at each end, scaled
            ' by MyI.ConvDX. Through Start_position, it also returns the offset of the clear span
            ' from the beam's start node.
            Dim Lclean As Double
            Dim Lcol_left As Double
            Dim Lcol_right As Double
            Dim Lcol As Double
            Dim j As Integer

            ' calculate the L clean
            For j = 0 To MyCols.GetUpperBound(0)
                ' Only columns whose Node_index2 sits on a beam node count. If several match, the
                ' last one in MyCols sets the width.
                If MyBeam.Node_index1 = MyCols(j).Node_index2 _
                    Then

                    ' Angles are rounded to 4 decimals before comparison. When the beam runs along
                    ' the column's rotation, the column's H is the width it crosses; otherwise Tw
                    ' is used.
                    If Round(Beam_angle, 4) = Round(MyCols(j).Rotation, 4) Then
                        Lcol_left = MyCols(j).Sections(1).H
                    Else
                        Lcol_left = MyCols(j).Sections(1).Tw
                    End If
                End If

                If MyBeam.Node_index2 = MyCols(j).Node_index2 _
                    Then
                    If Round(Beam_angle, 4) = Round(MyCols(j).Rotation, 4) Then
                        Lcol_right = MyCols(j).Sections(1).H
                    Else
                        Lcol_right = MyCols(j).Sections(1).Tw
                    End If
                End If

            Next

            ' An end with no matching column keeps a width of 0. For example, L 6.0, left 0.4,
            ' right 0.5 and ConvDX 1 give 6.0 − 0.2 − 0.25 = 5.55, with Start_position 0.2.
            Lcol = MyBeam.L
            ' 
            Lclean = Lcol - Lcol_left / 2 * MyI.ConvDX - Lcol_right / 2 * MyI.ConvDX
            ' must add to all calculated results this Lcol_left / 2 * MyI.ConvDX
            Start_position = Lcol_left / 2 * MyI.ConvDX

            Return Lclean

        End Function

        ' EC2014
        Public Sub Calculate_beams_shear_reinf_EC8(ByRef MyBeams() As ConcreteElement, _
                                                   ByRef MyCols() As ConcreteElement, _
                                                   ByRef CalcsResulted As Boolean, _
                                                   ByRef MyCode As ConcreteCode, _
                                                   ByRef OptUseFrameRes As Boolean, _
                                                   ByRef MyXML As MyXML_Result, _
                                                   ByRef IsTopReinforcement As Boolean, _
                                                   ByRef MCONC() As StructuralMaterial, _
                                                   ByRef MREB() As StructuralMaterial, _
                                                   ByRef MyGeneralInfo As ProjectInformation)


            ' Ok we don't want to get the results from Shear Envelope
            ' but Search in Total results to get the maximum output values

            ' For seismic combinations the Domega Must be Calculated

            'As we want to use Domega from Seismic Combination (the one we have kept before)
            'we can not use a shear_Envelope Matrix with all load cases on it. so we Will load constantly
            'into the varibles we want. When we Want the seismic we will Get the values from our
            ' Kept results.!

            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            ' Writes a heading block to the report before the shear calculation.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(146) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='*********************************************'/></c></row>")

            ' Only MyBeams(0) is passed on, so any further elements in the array are not processed
            ' by this call.
            Calculate_one_beam_shear_reinf_EC8(MyBeams(0), MyCols, CalcsResulted, MyCode, OptUseFrameRes, MyXML, IsTopReinforcement, MCONC, MREB, MyGeneralInfo)

        End Sub

        ' EC 2014
        ' 2015/12/08 EC2014 End

#End Region


    End Class
End Module
