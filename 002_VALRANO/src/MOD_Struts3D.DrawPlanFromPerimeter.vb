' Draws the plan view of a 3D strut: its support reactions as labelled leaders, the strut members
' repeated at a spacing along wall perimeters or wales, and flange bracing between two lines.
' Every method maps model coordinates to pixels the same way: X is shifted by Xo after subtracting
' MyG.Xmin, and Y is measured down from MyG.Ymax, both times the graph scales.
' DrawPlan_3DStrutFromPerimeter first works out which strut ends sit on a perimeter-only wall
' perimeter. It then builds interval points along those paths with Find_PathIntervalPoints and
' passes each pair of end nodes to DrawPlan_Beam or DrawPlan_ConcreteBeam. DetectPath must exist
' before any member is drawn, because its GRP goes to every draw call.
Imports VALRANO.Mod_Math
Imports VALRANO.MODgraphs


Partial Module MOD_Struts3D
    Partial Public Class Strut3DD


#Region "Plan Drawing"
        ''' <summary>
        ''' Draws a green leader with a rounded value and force unit at each strut end that has a
        ''' non-zero reaction. The leader length is the reaction times SCLload, and its direction
        ''' comes from MyAngle. Any runtime error jumps to L0, so the pen and brush are still
        ''' disposed.
        ''' </summary>
        Public Sub DrawPlan_Reactions(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef NN() As NODE, ByRef WLS As List(Of WaleSegment), ByRef SCLload As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            On Error GoTo L0
            Dim Ni As NODE, NF As NODE, ANGLE1 As Double, Angle2 As Double
            Dim MyPenReactions As New System.Drawing.Pen(Color.DarkGreen, 2)
            Dim BB As New SolidBrush(Color.DarkGreen)
            Dim mValue As Double, XT As Double, YT As Double, MyText As String
            Dim mIndex As Integer
            ' Clamps the requested index to the last slot of IsActive. For example, MyN = 5 with
            ' an upper bound of 3 reads slot 3. The same index is then used for both FxST and
            ' FxEND.
            mIndex = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
            ' A zero start reaction skips straight to the end reaction, so no leader of zero
            ' length is drawn.
            If Me.MySupport.FxST(mIndex) = 0 Then GoTo L1
            ANGLE1 = MyAngle(NN, WLS, True, Ni, WP, P3)
            ' Converts model to screen coordinates. Y is flipped because screen Y grows downward.
            ' For example, Xo = 10, Xmin = 0, X = 5 and ScaleX = 2 give XT = 20; Yo = 10, Ymax =
            ' 10, Y = 4 and ScaleY = 2 give YT = 22.
            XT = Xo + (Ni.X - MyG.Xmin) * MyG.ScaleX
            YT = Yo + (MyG.Ymax - Ni.Y) * MyG.ScaleY
            mValue = Me.MySupport.FxST(mIndex) * SCLload

            ' The label uses the unscaled reaction rounded to 3 decimals, while mValue above only
            ' sets the drawn length.
            MyText = Math.Round(Me.MySupport.FxST(mIndex), 3) & P3.GeneralInfo.UnitF
            DrawLeaderTo(g, XT, YT, mValue, ANGLE1, 20, 0, MyText, MyPenReactions, MyFontMedium, 0)
' The end reaction is handled the same way, with MyAngle called with False for the N2 side.
L1:         If Me.MySupport.FxEND(mIndex) = 0 Then GoTo L0
            Angle2 = MyAngle(NN, WLS, False, NF, WP, P3)
            XT = Xo + (NF.X - MyG.Xmin) * MyG.ScaleX
            YT = Yo + (MyG.Ymax - NF.Y) * MyG.ScaleY
            mValue = Me.MySupport.FxEND(mIndex) * SCLload
            MyText = Math.Round(Me.MySupport.FxEND(mIndex), 3) & P3.GeneralInfo.UnitF
            DrawLeaderTo(g, XT, YT, mValue, Angle2, 20, 0, MyText, MyPenReactions, MyFontMedium, 0)
' Reached on normal completion and on any error, so the GDI objects are always released here.
L0:
            MyPenReactions.Dispose()
            BB.Dispose()

        End Sub
        '''' the function used to draw the plan for each perimeter section 
        Public Function DrawPlan_3DStrutFromPerimeter(ByRef MyN As Integer, ByRef g As Graphics, ByRef NN() As NODE, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef WLS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef PER As List(Of Perimeter3D), ByRef NV() As NODE_VAR, ByRef P3 As Project3D_Deep) As Object
            ' Draws every repeated strut member of this layout in plan and returns True once a
            ' drawing path has been taken. The route depends on whether the start (N1) and/or end
            ' (N2) wale belongs to a perimeter-only wall perimeter, and on GENERALTYPE. Errors are
            ' swallowed and the current DrawnA value is returned.
            Dim DBeam As SteelBeam, D1 As Double, D2 As Double
            Dim mX() As Double, mY() As Double, mZ() As Double, mXB2() As Double, mYB2() As Double, mZB2() As Double
            Dim mXB() As Double, mYB() As Double, mZB() As Double, mXB3() As Double, mYB3() As Double, mZB3() As Double
            Dim DrawnA As Boolean = False
            Try
                ' DetectPath.GRP is passed to every draw call below, so an empty DetectionPath is
                ' created on first use.
                If Me.DetectPath Is Nothing Then Me.DetectPath = New DetectionPath(0, 0, 0, 0)
            Catch ex As Exception
            End Try

            Dim i As Integer, J As Integer
            Dim MySPA As Integer
            Dim Ni As NODE, NF As NODE, Ni2 As NODE, Nf2 As NODE
            Dim CiPer As Integer, FxPer As Integer, CiPointer As Integer, FxPointer As Integer, CiWallA As Integer, ExWallA As Integer, ExPointer As Integer
            Dim USEWB1 As Boolean, USEWB2 As Boolean
            Try
                ' -1 means that end is not on a perimeter-only wall perimeter. The branch test
                ' after the Select relies on these sentinels.
                CiPer = -1
                FxPer = -1
                CiPointer = -1
                FxPointer = -1
                CiWallA = -1
                ExWallA = -1

                MySPA = Me.SP_Index

                '''============================ ESTABLISH EACH AXIAL STRUT FROM THE PERIMETER
                Ni = NN(Me.N1)
                NF = NN(Me.N2)

                Dim S1 As Double, S2 As Double   '''the spacing requested in the LAYOUT

                S1 = 0 : S2 = 0


                ''''========================================================================

                ''''IMPORT THE GENERAL DATA
                S1 = Me.S

                ' VB And does not short-circuit, so WLS(WL1_Index) is read even when UseWaleN1 is
                ' False. That index must be valid, otherwise the Catch ends the draw with False.
                If (Me.UseWaleN1 And WLS(Me.WL1_Index).UseWallSegment = True) Then
                    CiWallA = WLS(Me.WL1_Index).WP_Index
                    ''' we have wale with a perimeter 
                    If WP(CiWallA).UsePerimeterOnly = True Then CiPointer = CiWallA : CiPer = WP(CiPointer).PER_Index
                End If


                Select Case Me.GENERALTYPE
                    Case 0  '''both nodes are on perimeter line

                        ' FxPointer is only set for GENERALTYPE 0, so the end-on-perimeter
                        ' branches below can only be reached with that type.
                        If (Me.UseWaleN2 And WLS(Me.WL2_Index).UseWallSegment = True) Then
                            ExWallA = WLS(Me.WL2_Index).WP_Index

                            If WP(ExWallA).UsePerimeterOnly = True Then FxPointer = ExWallA : FxPer = WP(FxPointer).PER_Index
                        End If

                    ''''        '''''' STRUTS ARE FROM PERIMETER NODE TO ANOTHER PERIMETER NODE  ... CASE 0


                    Case 1
                        '''''=========================================================================================================================
                        ''''this layout will be possible ONLY for strutting and not for anchor line 

                    Case 2
                End Select

                ' Start on a perimeter and end not on one: interval points are taken along the
                ' start perimeter using OFFset1 and the layout spacing S1.
                If CiPointer >= 0 And FxPointer < 0 Then
                    '''FIND THE INTERVAL NODEs ACCORDING TO OFFSET GIVEN BY THE USER
                    Call PassPerimeter3D_ToPoints(MyN, PER(CiPer), NN, NV, mX, mY, mZ)
                    ' If no interval points can be produced, nothing is drawn and False is
                    ' returned.
                    USEWB1 = Mod_Math.Find_PathIntervalPoints(mX, mY, Me.OFFset1, S1, mXB, mYB, mZB, False)
                    If USEWB1 = False Then GoTo L0
                    Select Case Me.GENERALTYPE
                        ' Each member starts at a perimeter interval point. Its end is found by
                        ' polar rotation from that point with a length UserL, not from node N2.
                        Case 1
                            DrawnA = True
                            '' the strut will follow a pattern of two elements 
                            '' one elements of the wale 
                            '' and another as defined by the perimeter
                            Dim UserL As Double, LoadA As Double
                            ' The free length comes from the design section support linked to the
                            ' start wale. With no linked support (index below 0) Luser is used,
                            ' and a failed lookup gives 0.
                            Try

                                Dim Fpos As Integer
                                Fpos = WLS(WL1_Index).SP_Index
                                If Fpos >= 0 Then
                                    UserL = P3.DesignSections(WP(CiPointer).DS_Index).Supports(Fpos).Lfree
                                Else
                                    UserL = Me.Luser
                                End If

                            Catch ex As Exception
                                UserL = 0
                            End Try


                            ' UseCustomL always overrides the looked-up length with Luser.
                            If Me.UseCustomL = True Then UserL = Me.Luser

                            Dim RadYz As Double, RadZ As Double
                            ' Converts the two user angles from degrees to radians. For example,
                            ' AngleZ = 30 gives RadYz ≈ 0.5236.
                            RadYz = Me.AngleZ * Math.PI / 180 : RadZ = Me.AngleXY * Math.PI / 180
                            MySPA = Me.SP_Index

                            ' Steel section data is copied into DBeam once before the loop;
                            ' concrete members read P3.Slabs instead.
                            If Me.IsConcrete = False Then Pass_Strut_To_Beam(P3.Struts(MySPA), DBeam)
                            For J = 0 To mXB.GetUpperBound(0)
                                Ni.X = mXB(J)
                                Ni.Y = mYB(J)

                                Ni.Z = WLS(Me.WL1_Index).Z

                                ' The third interval array is used here as a plan direction in
                                ' radians. Subtracting π/2 turns the member square to the path,
                                ' then the user plan angle is added. For example, mZB = 0 and RadZ
                                ' = 0 give LoadA = -π/2.
                                LoadA = mZB(J) - (Math.PI / 2) + RadZ
                                NF = Return_NodeFromPolarRotation(Ni, UserL, LoadA, RadYz, True)

                                Select Case Me.IsConcrete
                                    Case True
                                        ' BETA is passed ByRef, so the caller's value is
                                        ' overwritten with 0 for concrete or with the steel beam
                                        ' rotation.
                                        BETA = 0
                                        Call DrawPlan_ConcreteBeam(g, P3.Slabs(MySPA), Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.LightGray)
                                    Case False
                                        BETA = P3.Struts(MySPA).BM.Rotation
                                        Call DrawPlan_Beam(g, DBeam, Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.Crimson, True)
                                End Select
                            Next


                            GoTo L0

                        Case 0
                            '''case of single support with one node only

                            If Me.UseWaleN2 = False Then
                                DrawnA = True : NF = NN(Me.N2)
                                MySPA = Me.SP_Index

                                If Me.IsConcrete = False Then Pass_Strut_To_Beam(P3.Struts(MySPA), DBeam)

                                For J = 0 To mXB.GetUpperBound(0)
                                    Ni.X = mXB(J)
                                    Ni.Y = mYB(J)

                                    Ni.Z = WLS(Me.WL1_Index).Z
                                    Select Case Me.IsConcrete
                                        Case False
                                            BETA = P3.Struts(MySPA).BM.Rotation
                                            Call DrawPlan_Beam(g, DBeam, Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.Crimson, True)
                                        Case True
                                            BETA = 0
                                            Call DrawPlan_ConcreteBeam(g, P3.Slabs(MySPA), Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.LightGray)

                                    End Select
                                Next

                                GoTo L0
                            End If

                            ' End on a wale that is not a perimeter: the wale is treated as a
                            ' straight two-point path and gets its own interval points, paired one
                            ' to one with the start points.
                            If Me.UseWaleN2 = True Then
                                ''change the logic. get the two points of the wale and then get the intervals from the offset of the other wale
                                DrawnA = True

                                ReDim mXB2(1), mYB2(1), mZB2(1)

                                ' Orders the wale's two nodes so that the path begins at the wale
                                ' node equal to N2. OFFset2 is then measured from the strut's own
                                ' end.
                                If N2 = WLS(Me.WL2_Index).N1 Then ExPointer = WLS(Me.WL2_Index).N1 Else ExPointer = WLS(Me.WL2_Index).N2

                                If ExPointer = WLS(Me.WL2_Index).N1 Then

                                    Ni2 = NN(WLS(Me.WL2_Index).N1)

                                    Nf2 = NN(WLS(Me.WL2_Index).N2)

                                Else

                                    Ni2 = NN(WLS(Me.WL2_Index).N2)

                                    Nf2 = NN(WLS(Me.WL2_Index).N1)

                                End If


                                mXB2(0) = Ni2.X : mYB2(0) = Ni2.Y : mZB2(0) = WLS(Me.WL2_Index).Z

                                mXB2(1) = Nf2.X : mYB2(1) = Nf2.Y : mZB2(1) = WLS(Me.WL2_Index).Z


                                ' The end path uses OFFset2 but the same spacing S1 as the start
                                ' path.
                                USEWB2 = Mod_Math.Find_PathIntervalPoints(mXB2, mYB2, Me.OFFset2, S1, mXB3, mYB3, mZB3, False)
                                If USEWB2 = True Then

                                    MySPA = Me.SP_Index
                                    If Me.IsConcrete = False Then Pass_Strut_To_Beam(P3.Struts(MySPA), DBeam)
                                    ' Pairs only as many points as the shorter list holds. For
                                    ' example, 5 start points and 3 end points draw members for i
                                    ' = 0 to 2.
                                    J = Math.Min(mXB3.GetUpperBound(0), mXB.GetUpperBound(0))
                                    For i = 0 To J
                                        Ni.X = mXB(i)
                                        Ni.Y = mYB(i)

                                        Ni.Z = WLS(Me.WL1_Index).Z
                                        NF.X = mXB3(i)
                                        NF.Y = mYB3(i)


                                        NF.Z = WLS(Me.WL2_Index).Z

                                        Select Case Me.IsConcrete
                                            Case False
                                                BETA = P3.Struts(MySPA).BM.Rotation
                                                Call DrawPlan_Beam(g, DBeam, Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.Crimson, True)
                                            Case True
                                                BETA = 0
                                                Call DrawPlan_ConcreteBeam(g, P3.Slabs(MySPA), Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.LightGray)

                                        End Select

                                    Next

                                End If

                                DrawnA = True
                                GoTo L0
                            End If

                        Case 2
                            '''not used it can be a non valid method 
                    End Select

                    ' Any GENERALTYPE that did not jump out above still reports True once the
                    ' start interval points were found.
                    DrawnA = True

                ElseIf FxPointer >= 0 And CiPointer < 0 Then

                    '''FIND THE INTERVAL NODEs ACCORDING TO OFFSET GIVEN BY THE USER
                    Call PassPerimeter3D_ToPoints(MyN, PER(FxPer), NN, NV, mXB2, mYB2, mZB2)
                    ' Mirror of the start case: interval points are taken along the end perimeter
                    ' with OFFset2.
                    USEWB2 = Mod_Math.Find_PathIntervalPoints(mXB2, mYB2, Me.OFFset2, S1, mXB3, mYB3, mZB3, False)
                    If USEWB2 = False Then GoTo L0

                    ' Start node without a wale: every end-perimeter point connects to the fixed
                    ' node N1. Here Ni carries the perimeter point and NF carries N1.
                    If Me.UseWaleN1 = False Then
                        DrawnA = True : NF = NN(Me.N1)
                        ''''(c) ADD A LOOP A read INTERVAL   points  FOR DRAWING A CONCRETE STRUT 

                        MySPA = Me.SP_Index
                        If Me.IsConcrete = False Then Pass_Strut_To_Beam(P3.Struts(MySPA), DBeam)
                        For J = 0 To mXB3.GetUpperBound(0)
                            Ni.X = mXB3(J)
                            Ni.Y = mYB3(J)

                            Ni.Z = WLS(Me.WL2_Index).Z
                            Select Case Me.IsConcrete
                                Case False
                                    BETA = P3.Struts(MySPA).BM.Rotation
                                    Call DrawPlan_Beam(g, DBeam, Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.Crimson, True)
                                Case True
                                    BETA = 0
                                    Call DrawPlan_ConcreteBeam(g, P3.Slabs(MySPA), Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.LightGray)
                            End Select
                        Next

                        GoTo L0

                    Else '''''''====BOTH ARE ON A WALE FOR 3D DRAWING 
                        Select Case Me.GENERALTYPE
                            Case 0

                                If Me.UseWaleN1 = True Then
                                    ''''<  the 33 case on the perimeter ( definitive ) . Up to BOTH nodes are on a wale under any condition (general)

                                    DrawnA = True


                                    ''GET THE CLEAR FREEEEEEEEEE DISTANCE
                                    ReDim mX(1), mY(1), mZ(1)

                                    ' Orders the start wale's nodes so that the two-point path
                                    ' begins at the wale node equal to N1 before OFFset1 is
                                    ' applied.
                                    If N1 = WLS(Me.WL1_Index).N1 Then ExPointer = WLS(Me.WL1_Index).N1 Else ExPointer = WLS(Me.WL1_Index).N2


                                    If ExPointer = WLS(Me.WL1_Index).N1 Then

                                        Ni2 = NN(WLS(Me.WL1_Index).N1)

                                        Nf2 = NN(WLS(Me.WL1_Index).N2)

                                    Else

                                        Ni2 = NN(WLS(Me.WL1_Index).N2)

                                        Nf2 = NN(WLS(Me.WL1_Index).N1)

                                    End If


                                    mX(0) = Ni2.X : mY(0) = Ni2.Y : mZ(0) = WLS(Me.WL1_Index).Z

                                    mX(1) = Nf2.X : mY(1) = Nf2.Y : mZ(1) = WLS(Me.WL1_Index).Z


                                    '' FIND THE INTERVAL NODEs ACCORDING TO OFFSET GIVEN BY THE USER
                                    USEWB1 = Mod_Math.Find_PathIntervalPoints(mX, mY, Me.OFFset1, S1, mXB, mYB, mZB, False)

                                    If USEWB1 = True Then

                                        MySPA = Me.SP_Index
                                        If Me.IsConcrete = False Then Pass_Strut_To_Beam(P3.Struts(MySPA), DBeam)
                                        ' The end-perimeter points (mXB3) become Ni and the
                                        ' start-wale points (mXB) become NF; only the shorter
                                        ' count of pairs is drawn.
                                        J = Math.Min(mXB3.GetUpperBound(0), mXB.GetUpperBound(0))
                                        For i = 0 To J
                                            Ni.X = mXB3(i)
                                            Ni.Y = mYB3(i)

                                            Ni.Z = WLS(Me.WL2_Index).Z
                                            NF.X = mXB(i)
                                            NF.Y = mYB(i)


                                            NF.Z = WLS(Me.WL1_Index).Z

                                            Select Case Me.IsConcrete
                                                Case False
                                                    BETA = P3.Struts(MySPA).BM.Rotation
                                                    Call DrawPlan_Beam(g, DBeam, Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.Crimson, True)
                                                Case True
                                                    BETA = 0
                                                    Call DrawPlan_ConcreteBeam(g, P3.Slabs(MySPA), Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.LightGray)

                                            End Select

                                        Next

                                    End If

                                    DrawnA = True
                                    GoTo L0

                                End If

                            Case 1

                            Case 2

                        End Select

                        DrawnA = True


                    End If


                ElseIf CiPointer >= 0 And FxPointer >= 0 Then
                    ' Both ends on perimeter-only wall perimeters. If both resolve to the same
                    ' wall perimeter nothing is drawn and DrawnA stays False.
                    If CiPointer <> FxPointer Then

                        Call PassPerimeter3D_ToPoints(MyN, PER(CiPer), NN, NV, mX, mY, mZ)
                        Call PassPerimeter3D_ToPoints(MyN, PER(FxPer), NN, NV, mXB2, mYB2, mZB2)
                        ' VB Or does not short-circuit, so both interval searches run; if either
                        ' fails the draw ends with False.
                        If ((Mod_Math.Find_PathIntervalPoints(mX, mY, Me.OFFset1, S1, mXB, mYB, mZB, False)) = False) Or ((Mod_Math.Find_PathIntervalPoints(mXB2, mYB2, Me.OFFset2, S1, mXB3, mYB3, mZB3, False)) = False) Then GoTo L0

                        ''''(c) ADD A LOOP A read INTERVAL   points  FOR DRAWING A CONCRETE STRUT 

                        MySPA = Me.SP_Index
                        If Me.IsConcrete = False Then Pass_Strut_To_Beam(P3.Struts(MySPA), DBeam)
                        ' Index i pairs the i-th start point with the i-th end point; extra points
                        ' on the longer path get no member.
                        J = Math.Min(mXB3.GetUpperBound(0), mXB.GetUpperBound(0))
                        For i = 0 To J

                            Ni.X = mXB(i)
                            Ni.Y = mYB(i)

                            Ni.Z = WLS(Me.WL1_Index).Z
                            NF.X = mXB3(i)
                            NF.Y = mYB3(i)

                            NF.Z = WLS(Me.WL2_Index).Z

                            Select Case Me.IsConcrete
                                Case False
                                    BETA = P3.Struts(MySPA).BM.Rotation
                                    Call DrawPlan_Beam(g, DBeam, Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.Crimson, True)
                                Case True
                                    BETA = 0
                                    Call DrawPlan_ConcreteBeam(g, P3.Slabs(MySPA), Xo, Yo, MyG, SCLP, SCL, Ni, NF, BETA, C_Off, AutoC_off, D1, D2, DetectPath.GRP, Brushes.LightGray)

                            End Select

                        Next
                        DrawnA = True : GoTo L0

                    End If
                End If
            Catch ex As Exception
            End Try
L0:
            Return DrawnA
        End Function

        ''' the function used to draw the default flange braces


        Public Sub DrawPlan_FlangeBraces(ByRef g As Graphics, ByRef NN1A As NODE, ByRef NN1B As NODE, ByRef NN2A As NODE, ByRef NN2B As NODE, ByRef MyG As GraphSetting, ByRef S3 As Strut, ByRef SCLP As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation)
            ' Lb is the target spacing between brace nodes and must be positive. With zero, D1/Dz
            ' is infinite and CInt throws OverflowException.
            Dim Dz As Double = S3.Lb
            Dim NodesD1 As Integer, NodesD2 As Integer, MaxNodes As Integer
            Dim D1 As Double = Mod_Math.Node_Distance(NN1A, NN2A), D2 As Double = Mod_Math.Node_Distance(NN1B, NN2B)
            ' Either line having zero length means there is nothing to lace, so the method exits
            ' before any division by a count.
            If D1 <= 0 Or D2 <= 0 Then Exit Sub

            ' Splits each line into whole spans of at most Lb. For example, D1 = 10 and Lb = 3
            ' give 4, D2 = 7 gives 3, and MaxNodes is 4.
            NodesD1 = CInt(Int(D1 / Dz) + 1)
            NodesD2 = CInt(Int(D2 / Dz) + 1)
            MaxNodes = Math.Max(NodesD1, NodesD2)
            Dz = Math.Min(D1 / NodesD1, D2 / NodesD2)


            Dim Xi As Integer, Yi As Integer, XA1 As Integer, YA1 As Integer, XA2 As Integer, YA2 As Integer, Xhb As Double, Yhb As Double, XFF1 As Integer, YFF1 As Integer
            Dim Xhb1 As Double, Yhb1 As Double, Hspace As Double, FREE1 As Double

            ' Pen width is at least 1 pixel and otherwise scales with SCLP: 0.4·SCLP in US units,
            ' 0.25·SCLP otherwise. For example, SCLP = 10 in metric gives 2.5.
            FREE1 = 1 * 1
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then FREE1 = Math.Max(FREE1, 0.4 * SCLP) Else FREE1 = Math.Max(FREE1, 0.25 * SCLP)
            ' Hspace is the perpendicular brace length converted to pixels with the same plan
            ' scale.
            Hspace = S3.Hspace * SCLP

            Dim BETA1 As Double
            BETA1 = Mod_Math.FindAnglefromX(NN1A, NN2A)
            Dim MyPen As New System.Drawing.Pen(Color.DarkRed, FREE1)

            ' Both lines are divided into the same MaxNodes steps, so brace points on A and B line
            ' up by index. For example, a 10-unit line along X with MaxNodes = 4 steps by 2.5.
            Xhb = (NN2A.X - NN1A.X) / MaxNodes
            Yhb = (NN2A.Y - NN1A.Y) / MaxNodes


            Xhb1 = (NN2B.X - NN1B.X) / MaxNodes
            Yhb1 = (NN2B.Y - NN1B.Y) / MaxNodes
            Dim i As Integer
            '''Get the minor distance
            BETA1 = BETA1 + Math.PI / 2
            ' Braces are drawn from the shorter line, with ticks pointing toward the other line.
            If D1 <= D2 Then
                For i = 0 To MaxNodes
                    ''get the points
                    Xi = CInt(Xo + (NN1A.X + (Xhb * i) - MyG.Xmin) * MyG.ScaleX)
                    Yi = CInt(Yo + (MyG.Ymax - (NN1A.Y + Yhb * i)) * MyG.ScaleY)


                    XA1 = CInt(Xi + (Hspace * Math.Cos(BETA1)))
                    ' Sine is subtracted because screen Y runs opposite to model Y.
                    YA1 = CInt(Yi - (Hspace * Math.Sin(BETA1)))
                    g.DrawLine(MyPen, Xi, Yi, XA1, YA1)

                    ' From the second point on, a diagonal joins this tick's tip to the previous
                    ' base point, giving a zig-zag lacing.
                    If i > 0 Then g.DrawLine(MyPen, XA1, YA1, XFF1, YFF1)
                    XFF1 = Xi
                    YFF1 = Yi


                Next
            Else
                For i = 0 To MaxNodes


                    XA2 = CInt(Xo + (NN1B.X + (Xhb1 * i) - MyG.Xmin) * MyG.ScaleX)
                    YA2 = CInt(Yo + (MyG.Ymax - (NN1B.Y + Yhb1 * i)) * MyG.ScaleY)
                    ' From line B the tick points the other way along the normal, so the cosine
                    ' and sine signs are reversed compared with line A.
                    XA1 = CInt(XA2 - (Hspace * Math.Cos(BETA1)))
                    YA1 = CInt(YA2 + (Hspace * Math.Sin(BETA1)))

                    g.DrawLine(MyPen, XA2, YA2, XA1, YA1)
                    If i > 0 Then g.DrawLine(MyPen, XA1, YA1, XFF1, YFF1)
                    XFF1 = XA2 : YFF1 = YA2

                Next
            End If
            ' Releases the pen once all brace lines are drawn.
            MyPen.Dispose()

        End Sub
#End Region
    End Class
End Module
