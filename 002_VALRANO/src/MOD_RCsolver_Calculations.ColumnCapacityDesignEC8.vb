' Computes EC8 capacity-design values for reinforced concrete columns: the length of the critical
' region at a column end, the design shear built from column end moment capacities, and per-joint
' omega values driven by beam capacities. Column_Shear_Capacity_Design collects column and beam
' bending capacities at the current column's two nodes and sorts them into X and Y by comparing
' rotations. It then passes them to Return_Shear_Capacity_Design_V_for_Column_EC8, which writes Vx
' and Vy back through ByRef. Capacity_design_EC8_for_each_joint reads the shared Joints,
' Elements_Beams and Elements_Columns arrays, builds five moment cases for each column side and
' keeps the largest omega per side, optionally adding XML rows. Ductility, GeneralMode,
' CurrentConcreteCode and Version_Show_Equations are class-level values that are read here but not
' assigned.
Imports VALRANO.MOD_ConcreteElements
Imports VALRANO.MOD_Materials
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODprojectInfo

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        '--Current Concrete Code
        '--General Mode of Spliting Check


#Region "EC8-DCM-Column-Design"

        ''' <summary>
        ''' Returns the larger of the section depth and width (H, Tw of Sections(0), scaled by
        ''' ConvDX), a fixed floor and Hclear/5, rounded to 3 decimals. For Ductility 2 the section
        ''' term is multiplied by 1.5 and the larger floor is used. Example for Ductility 1, H=0.5,
        ''' Tw=0.3, ConvDX=1, Hclear=3: max(0.5,0.3)=0.5, max(0.5,0.45)=0.5, max(0.5,0.6)=0.6. For
        ''' Ductility 2 with H=0.4 and the same Hclear: 1.5*0.4=0.6, the floor 0.6 and 3/5=0.6 all
        ''' give 0.6.
        ''' </summary>
        Public Function Return_Column_Lctit_EC8(ByRef MyCol As ConcreteElement, ByRef Hclear As Double,
                                                ByRef MyGeneralInfo As ProjectInformation) As Double
            Dim h04td As Double
            Dim h05td As Double

            '## Length to be checked as a critical region from the top of the column according to EC8 --With Buffer
            If MyGeneralInfo.UnitSystem = 1 Then
                ' When UnitSystem is 1, both floors come from these constants rounded to three
                ' decimals; any other unit system uses 0.45 and 0.6 as written.
                h04td = Math.Round(1.4763779527559056, 3)
                h05td = Math.Round(1.9685039370078738, 3)
            Else
                h04td = 0.45
                h05td = 0.6
            End If
            ' Cases 0 and 1 share the lower rule. Any other Ductility value matches no case, so
            ' the function keeps its default of 0 and returns 0.
            Select Case Ductility

                Case 0, 1
                    ' Section sizes are converted by ConvDX before they are compared with the
                    ' floors and with Hclear/5, so Hclear must be supplied in those same converted
                    ' units.
                    Return_Column_Lctit_EC8 = Math.Max(MyCol.Sections(0).H * MyGeneralInfo.ConvDX, MyCol.Sections(0).Tw * MyGeneralInfo.ConvDX)
                    Return_Column_Lctit_EC8 = Math.Max(Return_Column_Lctit_EC8, h04td)
                    Return_Column_Lctit_EC8 = Math.Max(Return_Column_Lctit_EC8, Hclear / 5)
                Case 2
                    Return_Column_Lctit_EC8 = Math.Max(1.5 * MyCol.Sections(0).H * MyGeneralInfo.ConvDX, 1.5 * MyCol.Sections(0).Tw * MyGeneralInfo.ConvDX)
                    Return_Column_Lctit_EC8 = Math.Max(Return_Column_Lctit_EC8, h05td)
                    Return_Column_Lctit_EC8 = Math.Max(Return_Column_Lctit_EC8, Hclear / 5)
            End Select
            Return Math.Round(Return_Column_Lctit_EC8, 3)
        End Function


#End Region

#Region "Column Shear Capacity"

        Public Sub Column_Shear_Capacity_Design(ByRef MyCols() As ConcreteElement, ByRef MyBeams() As ConcreteElement, ByRef Current_Column As Integer, ByRef Vx As Double, ByRef Vy As Double, ByRef Hclear As Double, ByRef GRD As Double, ByRef MyCode As ConcreteCode, ByRef OptUseFrameRes As Boolean, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation)
            Dim I As Integer
            Dim k As Integer
            Dim j As Integer
            Dim l As Integer
            Dim MRDb_X1 As Double = 0
            Dim MRDc_X As Double = 0
            Dim MRDc_Y As Double = 0
            Dim MRDa_X As Double = 0
            Dim MRDa_Y As Double = 0
            Dim MRDd_X As Double = 0
            Dim MRDd_Y As Double = 0
            Dim MRD_X As Double = 0
            Dim MRD_Y As Double = 0
            Dim Mdb_X1 As Double = 0
            Dim Angle_X_Top_Beam As Double = 0
            Dim Angle_X_Bot_Beam As Double = 0
            Dim _Temp_Capacity_X As Double = 0
            Dim _Temp_Capacity_Y As Double = 0
            Dim _Temp_Capacity_X11 As Double = 0
            Dim _Temp_Capacity_Y11 As Double = 0
            Dim MRDa_X_1 As Double = 0
            Dim MRDa_Y_1 As Double = 0
            Dim MRDb_X_1 As Double = 0
            Dim MRDb_Y_1 As Double = 0
            Dim MRDc_X_1 As Double = 0
            Dim MRDc_Y_1 As Double = 0
            Dim MRDd_X_1 As Double = 0
            Dim MRDd_Y_1 As Double = 0
            Dim Sum_MRD_beam_X As Double
            Dim Sum_MRD_beam_Y As Double
            Dim Beams_direction As Double
            Dim Has_up As Boolean = False
            Dim Has_beams_up As Boolean = False
            ' These are upper bounds. A zero-length array gives -1, so the matching loops below do
            ' not run.
            l = MyCols.GetUpperBound(0)
            k = MyBeams.GetUpperBound(0)

            '===============Return Smaller Capacity For Top Column X1, goes for Top and Bot Beams X Also===============
            If MyCols(Current_Column).Node_index2 = 0 Or MyCols(Current_Column).Node_index2 = 1 Then
                ' When the current column's Node_index2 is 0 or 1, its own end-2 section
                ' (Sections(1) with Load_Max(1).N) supplies the top capacities MRDb_X1 and
                ' MRDb_Y_1. Columns that start at that node supply MRDa_X and MRDa_Y from their
                ' Sections(0). If no column starts there, MRDa_X and MRDa_Y stay 0.
                MyCols(Current_Column).ReturnBendingCapacity_XX_YY(MyCols(Current_Column).Sections(1), MyCols(Current_Column).Load_Max(1).N, False, MRDb_X1, MRDa_X_1, MRDb_Y_1, MRDa_Y_1, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                For I = 0 To l
                    If MyCols(I).Node_index1 = MyCols(Current_Column).Node_index2 Then
                        ' Rotations are compared at 4 decimals. When they differ, the neighbour's
                        ' second and fourth outputs are swapped, so its Y capacity lands in MRDa_X
                        ' and its X capacity in MRDa_Y.
                        If Math.Round(MyCols(I).Rotation, 4) = Math.Round(MyCols(Current_Column).Rotation, 4) Then
                            MyCols(I).ReturnBendingCapacity_XX_YY(MyCols(I).Sections(0), MyCols(I).Load_Max(0).N, False, MRDa_X_1, MRDa_X, MRDa_Y_1, MRDa_Y, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        Else
                            MyCols(I).ReturnBendingCapacity_XX_YY(MyCols(I).Sections(0), MyCols(I).Load_Max(0).N, False, MRDa_X_1, MRDa_Y, MRDa_Y_1, MRDa_X, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        End If

                    End If
                Next
                MRD_X = Math.Abs(MRDb_X1) + Math.Abs(MRDa_X)
                MRD_Y = Math.Abs(MRDb_Y_1) + Math.Abs(MRDa_Y)
            Else
                ' Otherwise the current column's end-1 section supplies MRDa_X and MRDa_Y. The
                ' column ending at the current column's Node_index1 supplies MRDb_X1 and MRDb_Y_1
                ' from its Sections(1) and Load_Max(1).N.
                MyCols(Current_Column).ReturnBendingCapacity_XX_YY(MyCols(Current_Column).Sections(0), MyCols(Current_Column).Load_Max(0).N, False, MRDa_X_1, MRDa_X, MRDa_Y_1, MRDa_Y, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                For I = 0 To l
                    If MyCols(I).Node_index2 = MyCols(Current_Column).Node_index1 Then
                        If Math.Round(MyCols(I).Rotation, 4) = Math.Round(MyCols(Current_Column).Rotation, 4) Then
                            MyCols(I).ReturnBendingCapacity_XX_YY(MyCols(I).Sections(1), MyCols(I).Load_Max(1).N, False, MRDb_X1, MRDa_X_1, MRDb_Y_1, MRDa_Y_1, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        Else
                            ' For a rotated neighbour, the first and third outputs are swapped so
                            ' that its capacities are stored on the current column's axes.
                            MyCols(I).ReturnBendingCapacity_XX_YY(MyCols(I).Sections(1), MyCols(I).Load_Max(1).N, False, MRDb_Y_1, MRDa_X_1, MRDb_X1, MRDa_Y_1, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        End If
                    End If
                Next
                MRD_X = Math.Abs(MRDb_X1) + Math.Abs(MRDa_X)
                MRD_Y = Math.Abs(MRDb_Y_1) + Math.Abs(MRDa_Y)
            End If
            'Left Column, X,X1, Y,Y1  
            For j = 0 To k
                ' Beam direction runs from P0 to P1. It is compared with the column rotation at 4
                ' decimals so that tiny floating differences do not send a beam to the wrong axis.
                Beams_direction = FindAnglefromX(MyBeams(j).P1.X, MyBeams(j).P1.Y, MyBeams(j).P0.X, MyBeams(j).P0.Y)
                ' A beam touches the column when either of its end nodes equals either column
                ' node. Its end-1 capacities go into the MRDc/MRDd _X_1 or _Y pair, and end-2
                ' capacities go into the _X or _Y_1 pair handled below.
                If MyBeams(j).Node_index1 = MyCols(Current_Column).Node_index1 Or MyBeams(j).Node_index1 = MyCols(Current_Column).Node_index2 Then
                    ' Has_up marks a beam at the column's Node_index1 and Has_beams_up a beam at
                    ' Node_index2. Only Has_beams_up reaches the shear routine, where it decides
                    ' which column end gets the reduced factor.
                    If MyBeams(j).Node_index1 = MyCols(Current_Column).Node_index1 Then Has_up = True Else Has_beams_up = True
                    ' A beam parallel to a column with rotation 0, or crossing a rotated column,
                    ' counts as X. A beam crossing an unrotated column, or parallel to a rotated
                    ' one, counts as Y.
                    If Math.Round(MyCols(Current_Column).Rotation, 4) = Math.Round(Beams_direction, 4) Then
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index1, MRDc_X_1, MRDd_X_1, OptUseFrameRes)
                        Else
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index1, MRDc_Y, MRDd_Y, OptUseFrameRes)
                        End If
                    Else
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index1, MRDc_Y, MRDd_Y, OptUseFrameRes)
                        Else
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index1, MRDc_X_1, MRDd_X_1, OptUseFrameRes)
                        End If
                    End If
                End If
                ' Mirrors the end-1 block for the beam's second node, using the same axis rule but
                ' the _X and _Y_1 pairs.
                If MyBeams(j).Node_index2 = MyCols(Current_Column).Node_index1 Or MyBeams(j).Node_index2 = MyCols(Current_Column).Node_index2 Then
                    If MyBeams(j).Node_index2 = MyCols(Current_Column).Node_index1 Then Has_up = True Else Has_beams_up = True
                    If Math.Round(MyCols(Current_Column).Rotation, 4) = Math.Round(Beams_direction, 4) Then
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index2, MRDc_X, MRDd_X, OptUseFrameRes)
                        Else
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index2, MRDc_Y_1, MRDd_Y_1, OptUseFrameRes)
                        End If
                    Else
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index2, MRDc_Y_1, MRDd_Y_1, OptUseFrameRes)
                        Else
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(j), MyBeams(j).Node_index2, MRDc_X, MRDd_X, OptUseFrameRes)
                        End If

                    End If
                End If
            Next
            ' Absolute values are summed so beam moments of opposite sign add rather than cancel.
            ' For example, 120 and -90 give 210.
            _Temp_Capacity_X = Math.Abs(MRDc_X) + Math.Abs(MRDd_X) + Math.Abs(MRDc_X_1) + Math.Abs(MRDd_X_1)
            _Temp_Capacity_Y = Math.Abs(MRDc_Y) + Math.Abs(MRDd_Y) + Math.Abs(MRDc_Y_1) + Math.Abs(MRDd_Y_1)
            ' The argument order makes MRDb_X1 and MRDb_Y_1 the top column moments and MRDa_X and
            ' MRDa_Y the bottom ones.
            Return_Shear_Capacity_Design_V_for_Column_EC8(
                Hclear, MRDb_X1, MRDa_X, MRDb_Y_1, MRDa_Y, _Temp_Capacity_X,
                _Temp_Capacity_Y, MyCode, GRD, Has_beams_up, Vx, Vy)
        End Sub


        ''' <summary>
        ''' Computes V = GRD*(f_top*M_top + f_bot*M_bot)/L_clear for each axis. Only one end is
        ''' reduced, by f = min(1, |M_col/Sum_beam|), chosen by Has_beams_up. Example: GRD=1.1, top
        ''' X=200, bottom X=180, beam sum 250, Has_beams_up True gives f_top = min(1, 0.8) = 0.8, so
        ''' V_X = 1.1*(160+180)/3 = 124.667 for L_clear = 3.
        ''' </summary>
        Public Sub Return_Shear_Capacity_Design_V_for_Column_EC8(ByRef L_clear As Double, ByRef MRD_col_Top_X As Double, ByRef MRD_col_Bot_X As Double, ByRef MRD_col_Top_Y As Double, ByRef MRD_col_Bot_Y As Double, ByRef Sum_MRD_beam_X As Double, ByRef Sum_MRD_beam_Y As Double, ByRef MyCode As ConcreteCode, ByRef GRD As Double, ByRef Has_beams_up As Boolean, ByRef V_X As Double, ByRef V_Y As Double)
            Dim beam_Coupon_Factor As Double
            Dim beam_Coupon_Factor_Y As Double
            Dim beam_Coupon_Factor_d As Double
            Dim beam_Coupon_Factor_Y_d As Double
            If Has_beams_up Then
                ' A zero beam sum skips the division and leaves the factor at 1, so the full
                ' column moment is used.
                If Sum_MRD_beam_X <> 0 Then beam_Coupon_Factor = Math.Min(1, Math.Abs(MRD_col_Top_X / Sum_MRD_beam_X)) Else beam_Coupon_Factor = 1
                If Sum_MRD_beam_Y <> 0 Then beam_Coupon_Factor_Y = Math.Min(1, Math.Abs(MRD_col_Top_Y / Sum_MRD_beam_Y)) Else beam_Coupon_Factor_Y = 1
                beam_Coupon_Factor_d = 1
                beam_Coupon_Factor_Y_d = 1
            Else
                beam_Coupon_Factor = 1
                beam_Coupon_Factor_Y = 1

                ' Without beams at the upper node, the reduction moves to the bottom moment and
                ' the top factors stay 1.
                If Sum_MRD_beam_X <> 0 Then beam_Coupon_Factor_d = Math.Min(1, Math.Abs(MRD_col_Bot_X / Sum_MRD_beam_X)) Else beam_Coupon_Factor_d = 1
                If Sum_MRD_beam_Y <> 0 Then beam_Coupon_Factor_Y_d = Math.Min(1, Math.Abs(MRD_col_Bot_Y / Sum_MRD_beam_Y)) Else beam_Coupon_Factor_Y_d = 1
            End If
            ' The moments enter here with their sign, while the factor uses absolute values.
            ' L_clear is not checked, so 0 yields an infinite or NaN Double.
            V_X = GRD * (beam_Coupon_Factor * MRD_col_Top_X + beam_Coupon_Factor_d * MRD_col_Bot_X) / L_clear
            V_Y = GRD * (beam_Coupon_Factor_Y * MRD_col_Top_Y + beam_Coupon_Factor_Y_d * MRD_col_Bot_Y) / L_clear
        End Sub

#End Region

#Region "Capacity Design at Joints"


        ''' <summary>
        ''' For one joint, reads beam top and bottom capacities and column design loads, forms five
        ''' moment cases per column side, and returns the largest omega of the column starting at
        ''' the joint in omega_up and of the column ending there in omega_down.
        ''' </summary>
        Public Sub Capacity_design_EC8_for_each_joint(ByRef NodeIndex As Integer, ByRef omega_up As Double, ByRef omega_down As Double, ByRef MyI As ProjectInformation, ByRef No_Columns As Boolean, ByRef No_beams As Boolean, ByRef MyCode As ConcreteCode, ByRef Resulted As Boolean, ByRef OptUseFrameRes As Boolean, ByRef MyXML As MyXML_Result)
            Dim I As Integer
            Dim J As Integer
            Dim k As Integer

            Dim b As Integer
            Dim c As Integer
            Dim l As Integer
            Dim TempCapacity_down() As Double
            Dim TempCapacity_up() As Double

            Dim Fy_up As Double
            Dim Fck_up As Double
            Dim Fyd_up As Double
            Dim Fcd_up As Double
            Dim Fy_Down As Double
            Dim Fck_down As Double
            Dim Fyd_down As Double
            Dim Fcd_down As Double
            Dim NEdu As Double
            Dim NEdd As Double
            Dim MRD_Dt() As Double = Nothing
            Dim MRD_Db() As Double = Nothing
            Dim Beam_Angle_Rot() As Double = Nothing
            Dim MSdy_up() As Double
            Dim MSdy_down() As Double
            Dim MSdx_up() As Double
            Dim MSdx_down() As Double

            Dim No_Of_columns As Integer = -1


            '--Define no of beams - columns
            No_Columns = False
            ' Both flags are cleared first, so each returns False unless one of the branches below
            ' sets it.
            No_beams = False


            ' Header rows are added only when equations are shown; lstr supplies the label text.
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(418) & NodeIndex & "'/></c></row>") '--Calculation of Capacity Design of Columns
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If

            l = Elements_Beams.GetUpperBound(0)
            '##================ Return Number of Beams in Node 
            If Joints(NodeIndex).Beam_indexes Is Nothing Then
                If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(421) & "'/></c></row>") '--No beams
                No_beams = True
            Else
                b = Joints(NodeIndex).Beam_indexes.GetUpperBound(0)
                k = Elements_Columns.GetUpperBound(0)
                ' If there are beams but no columns, the routine stops before omega_up and
                ' omega_down are assigned, so both keep whatever the caller passed in.
                If Joints(NodeIndex).Column_indexes Is Nothing Then
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(422) & "'/></c></row>") '--No Columns
                    No_Columns = True
                    Exit Sub
                End If
                c = Joints(NodeIndex).Column_indexes.GetUpperBound(0)
                ' The outer loop runs over every beam and the inner loop over the joint's list.
                ' Each match grows the three arrays by one slot, so a beam listed twice in
                ' Beam_indexes is added twice. Despite its name, No_Of_columns counts matched
                ' beams here.
                For J = 0 To l
                    For I = 0 To b
                        If Joints(NodeIndex).Beam_indexes(I).index = Elements_Beams(J).Member_Index Then
                            No_Of_columns = No_Of_columns + 1
                            ReDim Preserve MRD_Db(No_Of_columns)
                            ReDim Preserve MRD_Dt(No_Of_columns)
                            ReDim Preserve Beam_Angle_Rot(No_Of_columns)
                            ' Capacities are taken at this joint's end of the beam and rounded to
                            ' 3 decimals before they are used and shown. Beam_Angle_Rot keeps the
                            ' matching index, which Calc_MSDy_for_each_column relies on.
                            Calc_MRDtop_MRDbot_for_each_beam(Elements_Beams(J), NodeIndex, MRD_Dt(No_Of_columns), MRD_Db(No_Of_columns), OptUseFrameRes)
                            MRD_Dt(No_Of_columns) = Math.Round(MRD_Dt(No_Of_columns), 3)
                            MRD_Db(No_Of_columns) = Math.Round(MRD_Db(No_Of_columns), 3)
                            Beam_Angle_Rot(No_Of_columns) = FindAnglefromX(Elements_Beams(J).P1.X, Elements_Beams(J).P1.Y, Elements_Beams(J).P0.X, Elements_Beams(J).P0.Y)
                            If Version_Show_Equations Then
                                MyXML.MyRow.Add("<row><c><x v='" & Elements_Beams(J).Name_Elem & " :'/></c></row>")
                                MyXML.MyRow.Add("<row><c><x v='M'/><s v='RD,top'/><x v=' = " & MRD_Dt(No_Of_columns) & " " & MyI.UnitM & "'/></c></row>")
                                MyXML.MyRow.Add("<row><c><x v='M'/><s v='RD,bot'/><x v=' = " & MRD_Db(No_Of_columns) & " " & MyI.UnitM & "'/></c></row>")
                            End If
                        End If
                    Next
                Next
                '## Define MSdx,MSdy for Column 1  & Beam Left
                ReDim MSdx_down(4)
                ' Each array has five slots. Slot 0 holds the column's own design moment, and
                ' slots 1 to 4 are derived from the beam capacities.
                ReDim MSdy_down(4)
                ReDim MSdy_up(4)
                ReDim MSdx_up(4)

                For J = 0 To k
                    For I = 0 To c
                        If Joints(NodeIndex).Column_indexes(I).index = Elements_Columns(J).Member_Index Then
                            ' The column starting at the joint feeds NEdu, MSdx_down(0),
                            ' MSdy_up(0) and the _up material values. The column ending there
                            ' feeds NEdd, MSdx_up(0), MSdy_down(0) and the _down values. Both
                            ' sides read materials from Sections(0). A later column matching the
                            ' same side overwrites an earlier one.
                            If Elements_Columns(J).Node_index1 = NodeIndex Then
                                NEdu = Elements_Columns(J).Load_Max(0).N
                                MSdx_down(0) = Elements_Columns(J).Load_Max(0).Mxx
                                MSdy_up(0) = Elements_Columns(J).Load_Max(0).Myy
                                Fyd_up = Return_Fyd(MyCode, Elements_Columns(J).Sections(0), MyCode.gSteel, MyI)
                                Fck_up = Elements_Columns(J).Sections(0).Fc
                                Fy_up = Elements_Columns(J).Sections(0).Fy
                                Fcd_up = Return_Fcd(Elements_Columns(J).Sections(0), MyCode.gConc, MyCode.acc, MyCode.kt)
                            ElseIf Elements_Columns(J).Node_index2 = NodeIndex Then
                                NEdd = Elements_Columns(J).Load_Max(1).N
                                MSdx_up(0) = Elements_Columns(J).Load_Max(1).Mxx
                                MSdy_down(0) = Elements_Columns(J).Load_Max(1).Myy
                                Fyd_down = Return_Fyd(MyCode, Elements_Columns(J).Sections(0), MyCode.gSteel, MyI)
                                Fck_down = Elements_Columns(J).Sections(0).Fc
                                Fy_Down = Elements_Columns(J).Sections(0).Fy
                                Fcd_down = Return_Fcd(Elements_Columns(J).Sections(0), MyCode.gConc, MyCode.acc, MyCode.kt)
                            End If
                        End If
                    Next
                Next
                ' Slots 1 and 3 use top capacities and slots 2 and 4 use bottom ones. Slots 1 and
                ' 2 pass True for the X pair and False for the Y pair, and slots 3 and 4 reverse
                ' this.
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdx_down(1), MSdx_up(1), MRD_Dt, Beam_Angle_Rot, True)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdy_up(1), MSdy_down(1), MRD_Dt, Beam_Angle_Rot, False)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdx_down(2), MSdx_up(2), MRD_Db, Beam_Angle_Rot, True)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdy_up(2), MSdy_down(2), MRD_Db, Beam_Angle_Rot, False)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdy_up(3), MSdy_down(3), MRD_Dt, Beam_Angle_Rot, True)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdx_down(3), MSdx_up(3), MRD_Dt, Beam_Angle_Rot, False)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdy_up(4), MSdy_down(4), MRD_Db, Beam_Angle_Rot, True)
                Calc_MSDy_for_each_column(NEdd, NEdu, MSdx_down(4), MSdx_up(4), MRD_Db, Beam_Angle_Rot, False)
                '## Proceed to omega_up Dimension as max
                ReDim TempCapacity_up(4)
                ReDim TempCapacity_down(4)

                ' Both results start at -1 and stay -1 when no column on that side is found.
                omega_up = -1
                omega_down = -1
                For J = 0 To k
                    For I = 0 To c
                        If Joints(NodeIndex).Column_indexes(I).index = Elements_Columns(J).Member_Index Then
                            If Elements_Columns(J).Node_index1 = NodeIndex Then 'Column 1 or C with the same Joint with the Beam Left
                                'Calculate omega_up
                                No_Of_columns = TempCapacity_down.GetUpperBound(0)
                                If Version_Show_Equations Then
                                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                                    MyXML.MyRow.Add("<row><c><x v='" & lstr(423) & Elements_Columns(J).Name_Elem & "'/></c></row>")
                                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                                End If
                                ' The column starting at the joint is checked at Sections(0) with
                                ' TempCapacity_down, MSdx_down, MSdy_up, NEdd and the _up
                                ' materials. The largest of its five omegas becomes omega_up.
                                Calculate_omega_for_top_and_bot_all_combinations(Elements_Columns(J).Sections(0), TempCapacity_down, MSdx_down, MSdy_up, NEdd, Resulted, Fyd_up, Fck_up, Fy_up, Fcd_up, MyXML, Elements_Columns(J).Column_Reinf_Type, MyI)
                                For iz = 0 To No_Of_columns
                                    If Version_Show_Equations Then
                                        Select Case iz
                                            Case 0
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(425) & "'/></c></row>")
                                            Case 1
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(419) & " (+)" & "'/></c></row>")
                                            Case 2
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(419) & " (-)" & "'/></c></row>")
                                            Case 3
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(420) & " (+)" & "'/></c></row>")
                                            Case 4
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(420) & " (-)" & "'/></c></row>")
                                        End Select
                                        MyXML.MyRow.Add("<row><c><x v='M'/><s v='sd,y'/><x v=' = " & MSdy_up(iz) & " ,M'/><s v='sd,x'/><x v=' = " & MSdx_down(iz) & " ,N =" & NEdd & " ,omega =" & Math.Round(TempCapacity_down(iz), 4) & "'/></c></row>")
                                    End If
                                    omega_up = Math.Max(omega_up, TempCapacity_down(iz))
                                Next
                                ' This result row is written even when Version_Show_Equations is
                                ' False, and omega_up is written unrounded.
                                MyXML.MyRow.Add("<row><c><x v='" & lstr(426) & omega_up & "'/></c></row>") 'Omega-up = 
                                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                            ElseIf Elements_Columns(J).Node_index2 = NodeIndex Then
                                No_Of_columns = TempCapacity_up.GetUpperBound(0)
                                If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(423) & Elements_Columns(J).Name_Elem & "'/></c></row>")
                                ' The column ending at the joint is checked at Sections(1) with
                                ' TempCapacity_up, MSdx_up, MSdy_down, NEdu and the _down
                                ' materials, and its maximum omega becomes omega_down.
                                Calculate_omega_for_top_and_bot_all_combinations(Elements_Columns(J).Sections(1), TempCapacity_up, MSdx_up, MSdy_down, NEdu, Resulted, Fyd_down, Fck_down, Fy_Down, Fcd_down, MyXML, Elements_Columns(J).Column_Reinf_Type, MyI)
                                For iz = 0 To No_Of_columns
                                    If Version_Show_Equations Then
                                        Select Case iz
                                            Case 0
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(425) & "'/></c></row>")
                                            Case 1
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(419) & " (+)" & "'/></c></row>")
                                            Case 2
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(419) & " (-)" & "'/></c></row>")
                                            Case 3
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(420) & " (+)" & "'/></c></row>")
                                            Case 4
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(420) & " (-)" & "'/></c></row>")
                                        End Select
                                        MyXML.MyRow.Add("<row><c><x v='M'/><s v='sd,y'/><x v=' = " & MSdy_down(iz) & " ,M'/><s v='sd,x'/><x v=' = " & MSdx_up(iz) & " ,N =" & NEdu & " ,omega =" & Math.Round(TempCapacity_up(iz), 4) & "'/></c></row>")
                                    End If
                                    omega_down = Math.Max(omega_down, TempCapacity_up(iz))
                                Next
                                ' Unlike omega_up, omega_down is rounded to 4 decimals in this
                                ' row.
                                MyXML.MyRow.Add("<row><c><x v='" & lstr(426) & Math.Round(omega_down, 4) & "'/></c></row>") 'Omega-down = 
                                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                            End If
                        End If
                    Next
                Next
            End If

            If No_beams = True Then Exit Sub

        End Sub
#End Region

    End Class
End Module
