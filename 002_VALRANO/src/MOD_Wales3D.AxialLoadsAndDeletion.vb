' Builds the axial force along a wale segment for one stage and removes or re-indexes the items
' attached to it. Struts, anchors and the walers joined at each end put force into the per-entry
' end forces MyWaler.RES(stage).PI and PJ, mostly through AddForceToAxialFromJnode, which carries
' a force from its entry to the wale end. Friction along the wale is then taken off with
' ReduceShearAlongWaler and AdjustAxial, and AdjustAxial clamps the adjusted entries at zero.
' Stiffness getters pick the section source by WalerSectionType. The deletion routines delete
' matching struts and anchors, restarting each scan after a removal, and then shift the stored
' indexes of what remains.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports CBIOS4NET
Imports DeepEx2

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment
#Region "Axial"
        ''' <summary>
        ''' For each item found along the wale, its support force for the stage is projected onto
        ''' the wale axis and added from the item's position to the wale end. Only type 0 items
        ''' (struts) add force; types 1 and 2 keep Fsup at zero.
        ''' </summary>
        Public Sub PassAxialLoadFromStruts(ByRef MyN As Integer, ByRef S3 As List(Of Strut3DD), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim x() As Double = Nothing
            Dim MyType() As Integer = Nothing
            Dim iWorZ() As Integer = Nothing
            Dim II() As Integer = Nothing
            ' PositionStrutArrays fills the item positions, types, the flag choosing the strut
            ' angle call, and the strut list indexes; when nothing lies on this wale, x stays
            ' Nothing.
            PositionStrutArrays(P3.Struts3D, MyN, x, MyType, iWorZ, MyIndex, II, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            If x Is Nothing Then Exit Sub
            Dim BeamWebAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            BeamWebAngle += -RAD90
            Dim NN As Integer = II.GetUpperBound(0)
            Dim iBasis(NN) As Integer
            Dim MySupportAngle As Double = WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters) - 90
            Dim angle2R() As Double = New Double(NN) {}
            Dim Fsup As Double
            Dim iiMN As Integer
            For i As Integer = 0 To NN
                ' Starting each item at the normal means any item whose angle is not set below
                ' projects to sin(0) = 0.
                angle2R(i) = BeamWebAngle
                Fsup = 0
                ' Find_iAtX turns the position along the wale into the entry index where the force
                ' enters.
                iBasis(i) = Find_iAtX(x(i))

                Select Case MyType(i)
                    Case 0 'STRUT
                        Dim TheAngleZ As Double
                        ' iWorZ picks the Boolean passed to both angle calls; any value other than
                        ' 0 or 1 leaves TheAngleZ at 0 and angle2R at the normal, so the item adds
                        ' nothing.
                        Select Case iWorZ(i)
                            Case 0
                                TheAngleZ = S3(II(i)).MyAngleZ(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                angle2R(i) = S3(II(i)).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                            Case 1
                                TheAngleZ = S3(II(i)).MyAngleZ(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                angle2R(i) = S3(II(i)).MyAngle(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                        End Select
                        ' The stage index is capped at the strut's last IsActive entry so a stage
                        ' beyond the strut's stored results reads its last one.
                        iiMN = Min(MyN, S3(II(i)).IsActive.GetUpperBound(0))
                        Fsup = S3(II(i)).MySupport.Fx(iiMN) 'here we need to consider Az angle
                        ' Example: equal support and strut Z angles keep the full force, and a 90
                        ' degree difference removes it.
                        Fsup *= Abs(Cos(Mod_Math.RAD(MySupportAngle) - TheAngleZ))

                        ' In friction mode 1 only the friction share passes on, for example
                        ' tan(30°) ≈ 0.577 of the force.
                        If FrictionReductionMode = 1 Then
                            Fsup *= Tan(deltaInterface * PI / 180)
                        End If
                    Case 1
                        'Nothing to do, as the effect will be considered via the anchor
                    Case 2
                        'Pinned Connections do not pass axial loading.
                End Select
                ' Example: a strut 30° off the normal passes sin(±30°), half its force, with the
                ' sign set by the side it leans to.
                Fsup *= Sin(BeamWebAngle - angle2R(i))
                AddForceToAxialFromJnode(MyN, iBasis(i), Fsup)
            Next i
        End Sub
        ''' <summary>
        ''' Mirrors PassAxialLoadFromStruts for anchors. Type 0 entries are skipped entirely, and
        ''' type 1 anchors supply the force. The anchor's angleZ is in degrees, so both angles pass
        ''' through RAD.
        ''' </summary>
        Public Sub PassAxialLoadFromAnchors(ByRef MyN As Integer, ByRef S3 As List(Of Anchor3D), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim x() As Double = Nothing
            Dim MyType() As Integer = Nothing
            Dim iWorZ() As Integer = Nothing
            Dim II() As Integer = Nothing
            ' The last entry of MyWaler.l fills the same argument that RemoveItemsAttachedToWaler
            ' fills with ReturnLength.
            PositionAnchorArrays(S3, MyN, x, MyType, iWorZ, MyIndex, II, MyWaler.l(MyWaler.l.GetUpperBound(0)), P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            If x Is Nothing Then Exit Sub
            Dim BeamWebAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            BeamWebAngle += -RAD90 'TO POINT ACROSS THE STRUT.

            Dim MySupportAngle As Double = WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters) - 90

            Dim NN As Integer = II.GetUpperBound(0)
            Dim iBasis(NN) As Integer
            Dim angle2R() As Double = New Double(NN) {}
            Dim Fsup As Double
            Dim iiMN As Integer
            For i As Integer = 0 To NN
                angle2R(i) = BeamWebAngle
                Fsup = 0
                iBasis(i) = Find_iAtX(x(i))

                Select Case MyType(i)
                    Case 0 'STRUT
                        ' Continue For also skips AddForceToAxialFromJnode, so a strut listed here
                        ' adds no force.
                        Continue For
                    Case 1
                        Select Case iWorZ(i)
                            Case 0
                                angle2R(i) = S3(II(i)).MyAngle(P3.NODES, P3.WaleSegments, True)
                            Case 1
                                angle2R(i) = S3(II(i)).MyAngle(P3.NODES, P3.WaleSegments, False)
                        End Select
                        iiMN = Min(MyN, S3(II(i)).IsActive.GetUpperBound(0))
                        Fsup = S3(II(i)).MySupport.Fx(iiMN)

                        ' angleZ is stored in degrees and converted with RAD here. MySupportAngle
                        ' is converted with RAD as well.
                        Fsup *= Abs(Cos(Mod_Math.RAD(MySupportAngle) - Mod_Math.RAD(S3(II(i)).angleZ)))

                        ' The same friction scaling as for struts, applied before the projection
                        ' onto the wale axis.
                        If FrictionReductionMode = 1 Then
                            Fsup *= Tan(deltaInterface * PI / 180)
                        End If
                        'Just get horizontal component of force.
                    Case 2
                        'Pinned Connections do not pass axial loading.
                End Select
                ' When iWorZ is neither 0 nor 1, angle2R stays at the normal and the sine is zero.
                Fsup *= Sin(BeamWebAngle - angle2R(i))
                AddForceToAxialFromJnode(MyN, iBasis(i), Fsup)
            Next i


        End Sub
        ''' <summary>
        ''' Shear from the walers joined at the start and end is taken as axial force here. The
        ''' start force is carried along the whole wale, and the end force overwrites the last PJ
        ''' entry.
        ''' </summary>
        Public Sub PassAxialLoadFromConnectedWalers(ByRef MyN As Integer, ByRef W3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim BeamWebAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            Dim iWall As Integer
            Dim OtherBeam As Integer
            Dim Fstart As Double
            Dim Fend As Double
            Dim Fsup As Double
            Dim iiMN As Integer
            Dim OtherSupportAngle As Double, OtherWebAngle As Double, xPin As Double, iPin As Integer, iLeftP As Integer
            ' A waler listed as joined to itself is ignored.
            If StartWalerIndex >= 0 And StartWalerIndex <> MyIndex Then
                OtherBeam = StartWalerIndex
                iiMN = Min(MyN, W3(OtherBeam).IsActive.GetUpperBound(0))
                OtherWebAngle = W3(OtherBeam).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                OtherWebAngle += RAD90
                ' When both walers share node N1, the joined waler's shear is read at its first
                ' entry; otherwise it is read at its last entry.
                If N1 = W3(OtherBeam).N1 Then
                    Fstart = W3(OtherBeam).MyWaler.RES(iiMN).VJ(0)
                Else
                    iWall = W3(OtherBeam).MyWaler.x.GetUpperBound(0)
                    Fstart = W3(OtherBeam).MyWaler.RES(iiMN).VI(iWall)
                End If

                ' If the joined waler is itself pinned at a corner to another waler, the shear
                ' jump across the pin entry replaces the end shear. This needs iPin + 1 to be a
                ' valid entry.
                If (W3(OtherBeam).StartFixPointType > 0 And W3(OtherBeam).StartWalerIndex >= 0) Then
                    xPin = W3(OtherBeam).ReturnCornerPointPinDistanceFromStart(W3(OtherBeam).StartFixPointType, P3)
                    iPin = W3(OtherBeam).Find_iAtX(xPin)
                    iLeftP = iPin + 1
                    Fstart = W3(OtherBeam).MyWaler.RES(iiMN).VI(iLeftP) - W3(OtherBeam).MyWaler.RES(iiMN).VJ(iPin)
                End If


                ' The joined waler's normal is compared with this waler's normal turned back a
                ' right angle. Example: walers at right angles give |cos(180°)| = 1, the full
                ' shear; collinear walers give cos(90°) = 0.
                Fsup = Abs(Fstart * Cos(BeamWebAngle - OtherWebAngle))
                ' An entry index of 0 puts the force on PJ(0) and on both ends of every later
                ' entry.
                AddForceToAxialFromJnode(MyN, 0, Fsup)
            End If
            If EndWalerIndex >= 0 And EndWalerIndex <> MyIndex Then

                OtherBeam = EndWalerIndex
                iiMN = Min(MyN, W3(OtherBeam).IsActive.GetUpperBound(0))
                OtherWebAngle = W3(OtherBeam).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                OtherWebAngle += RAD90
                If N1 = W3(OtherBeam).N1 Then
                    Fend = W3(OtherBeam).MyWaler.RES(iiMN).VJ(0)
                Else
                    iWall = W3(OtherBeam).MyWaler.x.GetUpperBound(0)
                    Fend = W3(OtherBeam).MyWaler.RES(iiMN).VI(iWall)
                End If

                If (W3(OtherBeam).EndFixPointType > 0 And W3(OtherBeam).EndWalerIndex >= 0) Then
                    xPin = W3(OtherBeam).ReturnCornerPointPinDistanceEndFromStart(W3(OtherBeam).EndFixPointType, W3(OtherBeam), P3)
                    iPin = W3(OtherBeam).Find_iAtX(xPin)
                    iLeftP = iPin + 1
                    Fend = W3(OtherBeam).MyWaler.RES(iiMN).VI(iLeftP) - W3(OtherBeam).MyWaler.RES(iiMN).VJ(iPin)
                End If

                Fsup = Abs(Fend * Cos(BeamWebAngle - OtherWebAngle))
                iWall = MyWaler.x.GetUpperBound(0)
                ' The last PJ is set from the last PI less the end force, not added to, so any
                ' earlier value there is replaced.
                MyWaler.RES(MyN).PJ(iWall) = MyWaler.RES(MyN).PI(iWall) - Fsup
            End If
        End Sub
        ''' <summary>
        ''' Same as PassAxialLoadFromConnectedWalers but without the pin adjustment, and the start
        ''' contribution uses a sine projection: collinear walers pass the full start shear and
        ''' walers at right angles pass none. The end contribution uses the same cosine projection
        ''' and overwrite of the last PJ.
        ''' </summary>
        Public Sub PassUnbalancedAxialLoadFromConnectedWalers(ByRef MyN As Integer, ByRef W3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim BeamWebAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            Dim iWall As Integer
            Dim OtherBeam As Integer
            Dim Fstart As Double
            Dim Fend As Double
            Dim Fsup As Double
            Dim iiMN As Integer
            Dim OtherSupportAngle As Double, OtherWebAngle As Double
            If StartWalerIndex >= 0 And StartWalerIndex <> MyIndex Then
                OtherBeam = StartWalerIndex
                iiMN = Min(MyN, W3(OtherBeam).IsActive.GetUpperBound(0))
                OtherWebAngle = W3(OtherBeam).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                OtherWebAngle += RAD90
                If N1 = W3(OtherBeam).N1 Then
                    Fstart = W3(OtherBeam).MyWaler.RES(iiMN).VJ(0)
                Else
                    iWall = W3(OtherBeam).MyWaler.x.GetUpperBound(0)
                    Fstart = W3(OtherBeam).MyWaler.RES(iiMN).VI(iWall)
                End If

                Fsup = Abs(Fstart * Sin(BeamWebAngle - OtherWebAngle))
                AddForceToAxialFromJnode(MyN, 0, Fsup)
            End If

            If EndWalerIndex >= 0 And EndWalerIndex <> MyIndex Then
                OtherBeam = EndWalerIndex
                iiMN = Min(MyN, W3(OtherBeam).IsActive.GetUpperBound(0))
                OtherWebAngle = W3(OtherBeam).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                OtherWebAngle += RAD90
                If N1 = W3(OtherBeam).N1 Then
                    Fend = W3(OtherBeam).MyWaler.RES(iiMN).VJ(0)
                Else
                    iWall = W3(OtherBeam).MyWaler.x.GetUpperBound(0)
                    Fend = W3(OtherBeam).MyWaler.RES(iiMN).VI(iWall)
                End If
                Fsup = Abs(Fend * Cos(BeamWebAngle - OtherWebAngle))
                iWall = MyWaler.x.GetUpperBound(0)
                MyWaler.RES(MyN).PJ(iWall) = MyWaler.RES(MyN).PI(iWall) - Fsup
            End If
        End Sub

        ''' <summary>
        ''' The force enters at the J end of entry iSP and is carried on both ends of every later
        ''' entry to the wale end, while PI(iSP) is unchanged. Example: iSP = 2 and NN = 4 raise
        ''' PJ(2), PI(3), PJ(3), PI(4) and PJ(4). A zero force returns at once.
        ''' </summary>
        Private Sub AddForceToAxialFromJnode(ByRef MyN As Integer, ByRef iSP As Integer, ByRef Faxial As Double)
            If Faxial = 0 Then Exit Sub
            Dim NN As Integer = MyWaler.x.GetUpperBound(0)
            For i As Integer = iSP + 1 To NN
                MyWaler.RES(MyN).PJ(i) += Faxial
                MyWaler.RES(MyN).PI(i) += Faxial
            Next i
            MyWaler.RES(MyN).PJ(iSP) += Faxial
        End Sub
        ''' <summary>
        ''' If the last PJ is negative, every PI and PJ is raised by its size so that the last PJ
        ''' ends at zero. Example: PJ(NN) = -15 adds 15 to every entry.
        ''' </summary>
        Public Sub BalanceOutAxial(ByRef MyN As Integer)
            Dim NN As Integer = MyWaler.x.GetUpperBound(0)
            If MyWaler.RES(MyN).PJ(NN) < 0 Then
                Dim Ftotal As Double = Abs(MyWaler.RES(MyN).PJ(NN))
                For i As Integer = 0 To NN
                    MyWaler.RES(MyN).PJ(i) += Ftotal
                    MyWaler.RES(MyN).PI(i) += Ftotal
                Next i
            End If

        End Sub

        ''' <summary>
        ''' The stage is capped at this wale's last IsActive entry. The force at the end of the last
        ''' entry is compared with the force at the start of the first to choose the friction
        ''' direction.
        ''' </summary>
        Public Sub ReduceAxialForShearAlongWaler(ByRef MyN1 As Integer)
            Dim iW As Integer
            Dim m As Integer
            iW = Min(MyN1, IsActive.GetUpperBound(0))
            m = MyWaler.x.GetUpperBound(0)
            If MyWaler.RES(iW).PI(m) > MyWaler.RES(iW).PJ(0) Then
                ReduceShearAlongWaler(iW, False)
            Else
                ReduceShearAlongWaler(iW, True)
            End If
        End Sub
        Public Function AxialLoadingIsTowardsEnd(ByRef MyN1 As Integer) As Boolean 'This method will return True if there is a compressive load along the waler AND it is oriented towards the end of the waler. Otherwise, it will return false. The waler reduction gradient will have to replicate this axial loading.
            Dim iW As Integer
            Dim m As Integer
            iW = Min(MyN1, IsActive.GetUpperBound(0))
            m = MyWaler.x.GetUpperBound(0)
            ' Only the two wale ends are compared. A tie returns False, so
            ' AxialLoadingIsTowardsStart returns True on a tie.
            If MyWaler.RES(iW).PI(m) > MyWaler.RES(iW).PJ(0) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function AxialLoadingIsTowardsStart(ByRef MyN As Integer) As Boolean
            Return Not AxialLoadingIsTowardsEnd(MyN)
        End Function
        ''' <summary>
        ''' Each span's friction is the trapezoid of the distributed load at its two ends times the
        ''' span length, negated and scaled by tan(deltaInterface). With StartToEndB False, span i
        ''' is taken off entries i through m. With True, the loop walks back and takes it off
        ''' entries 0 through i. Example: loads 10 and 14 over 2 give -24, and about -13.9 at 30°.
        ''' </summary>
        Public Sub ReduceShearAlongWaler(ByRef MyN As Integer, ByRef StartToEndB As Boolean, Optional ByVal AddMultiplier As Double = 1.0)
            Dim m As Integer
            Dim tempF As Double
            m = MyWaler.x.GetUpperBound(0)
            ' Both branches do the same calculation. The second branch only scales the span force
            ' by AddMultiplier.
            If AddMultiplier = 1.0 Then
                If StartToEndB = False Then
                    For i As Integer = 1 To m
                        tempF = -0.5 * (MyWaler.RES(MyN).wj(i - 1) + MyWaler.RES(MyN).wi(i)) * (MyWaler.l(i) - MyWaler.l(i - 1))
                        tempF = tempF * Tan(deltaInterface * PI / 180)
                        AdjustAxial(MyN, i, m, tempF)
                    Next i
                Else
                    For i As Integer = m - 1 To 0 Step -1
                        tempF = -0.5 * (MyWaler.RES(MyN).wj(i) + MyWaler.RES(MyN).wi(i + 1)) * (MyWaler.l(i + 1) - MyWaler.l(i))
                        tempF = tempF * Tan(deltaInterface * PI / 180)
                        AdjustAxial(MyN, 0, i, tempF)
                    Next i
                End If
            Else
                If StartToEndB = False Then
                    For i As Integer = 1 To m
                        tempF = -AddMultiplier * 0.5 * (MyWaler.RES(MyN).wj(i - 1) + MyWaler.RES(MyN).wi(i)) * (MyWaler.l(i) - MyWaler.l(i - 1))
                        tempF = tempF * Tan(deltaInterface * PI / 180)
                        AdjustAxial(MyN, i, m, tempF)
                    Next i
                Else
                    For i As Integer = m - 1 To 0 Step -1
                        tempF = -AddMultiplier * 0.5 * (MyWaler.RES(MyN).wj(i) + MyWaler.RES(MyN).wi(i + 1)) * (MyWaler.l(i + 1) - MyWaler.l(i))
                        tempF = tempF * Tan(deltaInterface * PI / 180)
                        AdjustAxial(MyN, 0, i, tempF)
                    Next i
                End If
            End If
        End Sub
        Public Sub ReverseShearAlongWaler(ByRef MyN As Integer, ByRef FinalUnbalanceStartToEndB As Boolean)
            ' A multiplier of 2 takes twice the friction off the same range as
            ' ReduceShearAlongWaler.
            ReduceShearAlongWaler(MyN, FinalUnbalanceStartToEndB, 2.0)
        End Sub
        ''' <summary>
        ''' The range i1 to i2 is inclusive. Values are first shifted, then floored at zero, so no
        ''' adjusted PI or PJ stays negative.
        ''' </summary>
        Public Sub AdjustAxial(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef tempF As Double)
            For i As Integer = i1 To i2
                MyWaler.RES(MyN).PJ(i) += tempF
                MyWaler.RES(MyN).PI(i) += tempF
            Next i
            For i As Integer = i1 To i2
                MyWaler.RES(MyN).PJ(i) = Max(MyWaler.RES(MyN).PJ(i), 0.0)
                MyWaler.RES(MyN).PI(i) = Max(MyWaler.RES(MyN).PI(i), 0.0)
            Next i
        End Sub
#End Region
        ''' <summary>
        ''' Clears the stored rows of every result except the two kept at iSTRmaxM and iSTRmaxV. Any
        ''' error, such as a missing MyXML array, jumps to L0 and the routine ends silently.
        ''' </summary>
        Private Sub ClearXMLresults(ByRef MyRES As WalerBeamStageResults)
            Dim NN As Integer
            On Error GoTo L0
            NN = MyRES.MyXML.GetUpperBound(0)
            For i As Integer = 0 To NN
                If i <> MyRES.iSTRmaxM And i <> MyRES.iSTRmaxV Then
                    MyRES.MyXML(i).MyRow.Clear()
                End If
            Next i
L0:
        End Sub
        ''' <summary>
        ''' These overloads take the project's GeneralInfo as the unit information.
        ''' </summary>
        Public Function Return_EI(ByRef P3 As Project3D_Deep) As Double
            Return Return_EI(P3.GeneralInfo, P3)
        End Function
        Public Function Return_E(ByRef P3 As Project3D_Deep) As Double
            Return Return_E(P3.GeneralInfo, P3)
        End Function
        Public Function Return_I(ByRef P3 As Project3D_Deep) As Double
            Return Return_I(P3.GeneralInfo, P3)
        End Function
        ''' <summary>
        ''' Section type 1 reads the hydraulic waler list, type 2 the timber list and type 0 the
        ''' wale sections. Any other type falls through and returns the Function default of 0.
        ''' </summary>
        Public Function Return_EI(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case Me.WalerSectionType
                Case 1 'hydraulic walers
                    Return P3.HydraulicWalers(WL_Index).ReturnEI(MyI)
                Case 2
                    Return P3.TimberWalerSections(WL_Index).ReturnEI(MyI, P3.Timber)
                Case 0 'wales material
                    Return WaleSection_EI(P3.WaleSections(WL_Index), MyI, P3)
            End Select
        End Function
        Public Function Return_E(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case Me.WalerSectionType
                Case 1 'hydraulic walers
                    Return P3.HydraulicWalers(WL_Index).ReturnE(MyI)
                Case 0 'wales material
                    Return WaleSection_E(P3.WaleSections(WL_Index), MyI, P3)
                Case 2
                    Return P3.TimberWalerSections(WL_Index).ReturnE(MyI, P3.Timber)
            End Select
        End Function
        Public Function Return_EA(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case Me.WalerSectionType
                Case 1 'hydraulic walers
                    ' Area (all beams) and modulus of the main beam, as ReturnI takes its inertia.
                    Return P3.HydraulicWalers(WL_Index).MainSection.A * If(P3.HydraulicWalers(WL_Index).UseMultipleBeams, Math.Max(1, P3.HydraulicWalers(WL_Index).nBeams), 1) * P3.HydraulicWalers(WL_Index).MainSection.E * MyI.ConvFY
                Case 0
                    Return WaleSection_EA(P3.WaleSections(WL_Index), MyI, P3)
                Case 2
                    ' Timber axial stiffness is the section area times the E of its timber
                    ' material, converted with ConvFY.
                    Return P3.TimberWalerSections(WL_Index).A * P3.Timber(P3.TimberWalerSections(WL_Index).TimbMatIndex).E * MyI.ConvFY
            End Select
        End Function
        Public Function Return_I(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case Me.WalerSectionType
                Case 1 'hydraulic walers
                    Return P3.HydraulicWalers(WL_Index).ReturnI(MyI)
                Case 0 'wales material
                    Return WaleSection_I(P3.WaleSections(WL_Index), MyI)
                Case 2
                    ' Timber inertia is stored without conversion and scaled by ConvDX to the
                    ' fourth power, since inertia has units of length^4.
                    Return P3.TimberWalerSections(WL_Index).ReturnIxx * MyI.ConvDX ^ 4
            End Select
        End Function

#Region "Attachments To Walers"

#Region "Delete Method"
        ''' <summary>
        ''' Anchors and struts that use wale iW at either end are deleted, except anchors whose
        ''' matching end is tied to a bracing line. Each deletion restarts the scan, because
        ''' removing an entry shifts the later indexes. Afterwards every wale index at or above iW
        ''' is lowered by one.
        ''' </summary>
        Public Sub DeleteItemsConnectedToWaleIndex(ByRef iW As Integer, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), OptRegenSteelConnections As Boolean, ByRef P3 As Project3D_Deep)
Loop0:
            If Not (A3 Is Nothing) Then
                For i As Integer = A3.Count - 1 To 0 Step -1
                    If A3(i).ConnectToBracingLineStart = False Then
                        If A3(i).UseWale1 = True Then
                            If A3(i).WS_Index1 = iW Then
                                Delete_Anchor3D(A3, i)
                                GoTo Loop0
                            End If
                        End If
                    End If
                    ' The second end is checked on its own, so an anchor is removed if either end
                    ' refers to iW without a bracing-line connection.
                    If A3(i).ConnectToBracingLineEND = False Then
                        If A3(i).UseWale2 = True Then
                            If A3(i).WS_Index2 = iW Then
                                Delete_Anchor3D(A3, i)
                                GoTo Loop0
                            End If
                        End If
                    End If
                Next i
                If Not (A3 Is Nothing) Then
                    For i As Integer = 0 To A3.Count - 1
                        ' Single-line If...Then If: the index is lowered only when that wale end
                        ' is in use and the index is at or above iW.
                        If A3(i).UseWale1 = True Then If A3(i).WS_Index1 >= iW Then A3(i).WS_Index1 = A3(i).WS_Index1 - 1
                        If A3(i).UseWale2 = True Then If A3(i).WS_Index2 >= iW Then A3(i).WS_Index2 = A3(i).WS_Index2 - 1
                    Next i
                End If
            End If
Loop1:
            If Not (S3 Is Nothing) Then
                For i As Integer = S3.Count - 1 To 0 Step -1
                    If S3(i).UseWaleN1 = True Then
                        If S3(i).WL1_Index = iW Then
                            ' Struts have no bracing-line exemption; either end on wale iW removes
                            ' the strut.
                            Delete_Strut3D(S3, i, False, P3, OptRegenSteelConnections)
                            GoTo Loop1
                        End If
                    End If
                    If S3(i).UseWaleN2 = True Then
                        If S3(i).WL2_Index = iW Then
                            Delete_Strut3D(S3, i, False, P3, OptRegenSteelConnections)
                            GoTo Loop1
                        End If
                    End If
                Next i
                If Not (S3 Is Nothing) Then
                    For i As Integer = 0 To S3.Count - 1
                        If S3(i).UseWaleN1 = True Then If S3(i).WL1_Index >= iW Then S3(i).WL1_Index = S3(i).WL1_Index - 1
                        If S3(i).UseWaleN2 = True Then If S3(i).WL2_Index >= iW Then S3(i).WL2_Index = S3(i).WL2_Index - 1
                    Next i
                End If
            End If
            ' Regeneration runs once, after both lists have been processed, and only when
            ' requested.
            If OptRegenSteelConnections = True Then SteelConnectionGenerator.RegenAll(False, P3) 'False: NO fast DB search! ALWAYS redo all connections after deleting a strut/wall/node?
        End Sub

#End Region

#Region "Defaut Deletion System"
        ''' <summary>
        ''' When the list is Nothing, Count throws and NN becomes -1, so nothing is removed. A
        ''' negative n is skipped. After a removal, the other walers' start and end links are reset
        ''' or shifted before the model is optionally refreshed.
        ''' </summary>
        Public Sub Delete_WaleSegment3D(ByRef WL3D As List(Of WaleSegment), ByRef n As Integer, ByVal OptionUpdateWaleSegsInModel As Boolean, ByRef P3 As Project3D_Deep)
            Dim NN As Integer
            Try
                NN = WL3D.Count - 1
            Catch ex As Exception
                NN = -1
            End Try
            If NN >= 0 Then
                If n >= 0 Then
                    WL3D.RemoveAt(n)
                    SetWalersConnectedToWalerIndexFree(WL3D, n)
                End If
            End If
            If OptionUpdateWaleSegsInModel Then P3.UpdateWaleSegmentsInModel()
        End Sub
        ''' <summary>
        ''' A link to the deleted waler becomes -1, meaning not joined. A link above it drops by one
        ''' to follow the removal. Lower links are unchanged.
        ''' </summary>
        Public Sub SetWalersConnectedToWalerIndexFree(ByRef WL3 As List(Of WaleSegment), ByRef iDeleted As Integer)
            If WL3 Is Nothing Then
                Exit Sub
            Else
                If WL3.Count = 0 Then Exit Sub
            End If
            For i As Integer = 0 To WL3.Count - 1
                If WL3(i).StartWalerIndex = iDeleted Then
                    WL3(i).StartWalerIndex = -1
                Else
                    If WL3(i).StartWalerIndex > iDeleted Then WL3(i).StartWalerIndex -= 1
                End If
                If WL3(i).EndWalerIndex = iDeleted Then
                    WL3(i).EndWalerIndex = -1
                Else
                    If WL3(i).EndWalerIndex > iDeleted Then WL3(i).EndWalerIndex -= 1
                End If
            Next i
        End Sub

#End Region


        ''' <summary>
        ''' Struts, then anchors, found on this wale for stage 0 are deleted one at a time. After
        ''' each deletion the search is rerun, because list indexes change. The routine ends when no
        ''' anchor remains.
        ''' </summary>
        Public Sub RemoveItemsAttachedToWaler(ByRef NodeIndex1 As Integer, ByRef WL3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim x() As Double
            Dim MyType() As Integer
            Dim iWorZ() As Integer
            Dim II() As Integer
            Dim ii1 As Integer = 0
            Dim iNow As Integer
            Dim LW As Double = ReturnLength(NN, NV, WP)
Loop0:
            x = Nothing
            MyType = Nothing
            iWorZ = Nothing
            II = Nothing
            PositionStrutArrays(P3.Struts3D, ii1, x, MyType, iWorZ, MyIndex, II, True, NN, NV, WP)
            ' An empty Then branch: with no struts left, control passes on to the anchor search.
            If x Is Nothing Then
            Else
                For i As Integer = 0 To x.GetUpperBound(0)
                    iNow = II(i)
                    Delete_Strut3D(P3.Struts3D, iNow, False, P3, True)
                    ' Only the first item is deleted before the jump, so the For loop never
                    ' reaches a second entry.
                    GoTo Loop0
                Next i
            End If
Loop1:
            x = Nothing
            MyType = Nothing
            iWorZ = Nothing
            II = Nothing
            PositionAnchorArrays(P3.Anchors3D, ii1, x, MyType, iWorZ, MyIndex, II, LW, True, NN, NV, WP)
            If x Is Nothing Then
                Exit Sub
            Else
                For i As Integer = 0 To x.GetUpperBound(0)
                    iNow = II(i)
                    Delete_Anchor3D(P3.Anchors3D, iNow)
                    GoTo Loop1
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Every waler with an end on the given node and matching var flag is cleaned. The model is
        ''' refreshed once after all of them.
        ''' </summary>
        Public Sub RemoveInadequateItemsWalersConnectedToNode(ByRef NodeIndex1 As Integer, ByRef WL3 As List(Of WaleSegment), ByRef IsVAR As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            If WL3 Is Nothing Then Exit Sub
            For i As Integer = 0 To WL3.Count - 1
                If WL3(i).IsConnectedToNode(NodeIndex1, IsVAR) Then
                    WL3(i).RemoveInadequateItems(i, NN, NV, WP, P3)
                End If
            Next i
            P3.UpdateWaleSegmentsInModel()
        End Sub
        ''' <summary>
        ''' Struts and anchors are positioned into the same arrays. Any strut or anchor placed
        ''' before 0 or beyond the wale length is deleted, and the whole search restarts. Item types
        ''' other than 0 and 1 are left in place.
        ''' </summary>
        Public Sub RemoveInadequateItems(ByRef MyIndex As Integer, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim s() As Double = Nothing
            Dim itp() As Integer = Nothing
            Dim iwz() As Integer = Nothing
            Dim II() As Integer = Nothing
            Dim x As Double
            Dim ii1 As Integer = 0
            Dim iNow As Integer
            x = ReturnLength(NN, NV, WP)
Loop0:
            s = Nothing
            itp = Nothing
            iwz = Nothing
            II = Nothing
            PositionStrutArrays(P3.Struts3D, ii1, s, itp, iwz, MyIndex, II, True, NN, NV, WP)
            PositionAnchorArrays(P3.Anchors3D, ii1, s, itp, iwz, MyIndex, II, x, True, NN, NV, WP)
            If s Is Nothing Then
                Exit Sub
            Else
                For i As Integer = 0 To s.GetUpperBound(0)
                    If s(i) < 0 Or s(i) > x Then
                        iNow = II(i)
                        Select Case itp(i) '0=STRUT,1=ANCHOR,2=PILLARS,3=TOP STEEL CONNECTION
                            Case 0
                                Delete_Strut3D(P3.Struts3D, iNow, False, P3, True)
                                GoTo Loop0
                            Case 1
                                Delete_Anchor3D(P3.Anchors3D, iNow)
                                GoTo Loop0
                        End Select
                    End If
                Next i
            End If
        End Sub
        Public Function IsConnectedToNode(ByRef NodeIndex1 As Integer, ByRef IsVAR As Boolean) As Boolean
            Dim Found As Boolean
            ' Either end matches only when both the node index and the var flag agree.
            If N1 = NodeIndex1 And IsVar1 = IsVAR Then Found = True
            If N2 = NodeIndex1 And IsVar2 = IsVAR Then Found = True
            Return Found
        End Function
        Public Function IsConnectedToWallSegment(ByRef iSEG As Integer, ByRef iPER As Integer) As Boolean
            Dim Found As Boolean
            ' Both the perimeter and the segment index must match.
            If WP_Index = iPER And WS_Index = iSEG Then Found = True
            Return Found
        End Function
        Public Function IsConnectedToWallPerimeter(ByRef iPER As Integer) As Boolean
            Dim Found As Boolean
            If WP_Index = iPER Then Found = True
            Return Found
        End Function


#End Region


    End Class

End Module
