' Turns a horizontal wall reaction into a reaction along each support and stores it per stage in
' the FxST, FxEND and Fx arrays of Support objects. Place_SupportReaction_BASE runs for one stage
' and one wall. It scales FX by spacing, angle and a sign, and can record the steps into an XML
' result. Place_SupportReactions_FINAL then walks every stage and support. It merges the start and
' end values into Fx, adds Pthermal for rock bolts and ground anchors, and clears supports that
' are inactive in a stage. RedistributeSharedReactions averages per-slot totals among supports
' linked through SharedSupportIndex.
Imports DevExpress.Utils.CodedUISupport
Imports DeepEx2.MODsupports
Imports Triangle.Meshing.Algorithm
Imports Triangle.Meshing.Iterators
Imports Networker
Imports Microsoft.Extensions.Logging
Imports DeepEx2.MODprofileInformationEnums


Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MyN is the stage index into the support arrays. Windex is the wall being analysed. The
    ''' result goes to FxST when Windex matches WallIndex, and to FxEND when it matches
    ''' WallIndexEnd.
    ''' </summary>
    Public Function Place_SupportReaction_BASE(ByVal MyN As Integer, ByRef MySP As MOD_Supports.Support, ByVal WallSpace As Double, ByVal FX As Double, ByVal xDir As Integer, ByVal Windex As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByVal FSeffect As Double, ByRef MyI As MODprojectInfo.ProjectInformation)

        ' MyMR is the sign multiplier. It stays 0 for type codes not listed below, and for type 6
        ' positions not listed, which makes FXX zero.
        Dim MyMR As Integer
        MyMR = 0
        Select Case MySP.Type
            Case 0
                MyMR = 1
            Case 1 'rakers
                MyMR = -1
            Case 2, 7 'cables and struts
                MyMR = -1
            Case 3 'soft supports
                MyMR = -1

                Select Case MySP.Angle
                    Case 0
                        'horizontal strut
                        MyMR = -1
                    Case 180, -180
                        'offset cant (9=166)
                        MyMR = -1
                End Select
            Case 4 'walers?
                MyMR = 1
            Case 5 'slab
                MyMR = -1
            Case 6 'rigid supports
                Select Case MySP.Position
                    Case DeepEx2.rigidPosition.floorTop
                        MyMR = 1
                    Case DeepEx2.rigidPosition.sPileMid
                        MyMR = 1
                    Case DeepEx2.rigidPosition.tangent
                        MyMR = 1
                End Select
        End Select
        ' Type 0 supports whose end wall index is higher than the start index have their sign
        ' flipped, for example from 1 to -1.
        If MySP.Type = 0 Then
            'may reverse earth anchors, as long as it connects to the correct pile, the sign is reversed
            If MySP.WallIndexEnd > MySP.WallIndex Then
                MyMR = MyMR * -1
            End If
        End If
        'push support multiplier to correct offset angle
        Dim FXX As Double
        ' Example with MyMR = 1, FX = 10, S = 2, WallSpace = 1 and Angle = 30: 10 × 2 / 1 / cos
        ' 30° ≈ 23.09. The angle is in degrees and converted to radians.
        FXX = MyMR * FX * MySP.S / WallSpace / Math.Cos(MySP.Angle * Math.PI / 180)

        ' Records the formula, each input symbol and the reaction per unit length (FXX / S),
        ' rounded with the project's rounding settings.
        If OptRecordXML Then
            MyXML.Add_FractionTwoByTwo("Support reaction F", "support.El(" & Math.Round(MySP.Z, 3) & ")", "F", "x", "", "S", "support", "", "S", "wall", "", "cos(" & GREEK_ALPHA & ")", "", "", Math.Round(FXX, MyI.RoundF), MyI.UnitF & " where:")
            MyXML.Add_SimpleEqual("S", "support", Math.Round(MySP.S, 3), MyI.UnitL & " (horizontal support spacing)")
            MyXML.Add_SimpleEqual("S", "wall", Math.Round(WallSpace, 3), MyI.UnitL & " (horizontal wall spacing, i.e. soldier pile spacing)")
            MyXML.Add_SimpleEqual("F", "x", Math.Round(FX, MyI.RoundF), MyI.UnitF & " (horizontal support reaction acting over wall spacing)")
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "", Math.Round(MySP.Angle, 3), " support angle from horizontal.")
            MyXML.Add_SimpleEqual("Linear support reaction F", "support.El(" & Math.Round(MySP.Z, 3) & ")", Math.Round(FXX / MySP.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
        End If

        ' Only a positive factor other than 1 changes the reaction. For example, 0.8 turns 23.09
        ' into 18.47. Zero or a negative value leaves FXX unscaled.
        If FSeffect <> 1 And FSeffect > 0 Then
            '09.0.4.11
            'this factor was applied to support stiffness, now it is applied directly to the support reaction
            FXX = FXX * FSeffect
            If OptRecordXML Then
                MyXML.Add_TwoParameterMultiply("Support reaction F", "support.El(" & Math.Round(MySP.Z, 3) & ")", "F", "original", Math.Round(FSeffect, 3), " ", Math.Round(FXX / MySP.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
            End If
        End If

        ' A support whose start and end both reference Windex gets the same value in both arrays.
        If MySP.WallIndex = Windex Then
            MySP.FxST(MyN) = FXX
        End If
        If MySP.WallIndexEnd = Windex Then
            MySP.FxEND(MyN) = FXX
        End If

        ' A start index of -1 means no start wall, so any value written above is cleared.
        If MySP.WallIndex = -1 Then
            MySP.FxST(MyN) = 0
        End If

        ' With no end wall, Fx is set here directly from FxST and FxEND is cleared. This must run
        ' after the FxST assignment above.
        If MySP.WallIndexEnd = -1 Then
            MySP.Fx(MyN) = MySP.FxST(MyN)
            MySP.FxEND(MyN) = 0
        End If

    End Function

    ''' <summary>
    ''' nST is the highest stage index and is included in the loop. Each active support's Fx for
    ''' each stage is rebuilt from FxST and FxEND, which Place_SupportReaction_BASE must have filled
    ''' first.
    ''' </summary>
    Public Sub Place_SupportReactions_FINAL(ByRef MySP As List(Of MOD_Supports.Support), ByVal nST As Integer)
        If MySP.Count = 0 Then Exit Sub
        Try


            Dim I As Integer, ST As Integer
            For ST = 0 To nST
                For I = 0 To MySP.Count - 1
                    If MySP(I).IsActive(ST) Then
                        ' A support with a start wall index of 0 or more starts from its
                        ' start-wall value.
                        If Not MySP(I).WallIndex < 0 Then
                            'two walls
                            MySP(I).Fx(ST) = MySP(I).FxST(ST)


                            If MySP(I).Angle > -90 And MySP(I).Angle < 90 Then
                                MySP(I).Fx(ST) = MySP(I).FxST(ST)
                            End If

                            If MySP(I).Angle < -90 Or MySP(I).Angle > 90 Then
                                MySP(I).Fx(ST) = MySP(I).FxST(ST)
                            End If

                            ' For rock bolts, the thermal load of the stage is added on top of the
                            ' reaction.
                            If MySP(I).Type = DeepEx2.supportType.ROCKbolt Then
                                MySP(I).Fx(ST) += MySP(I).Pthermal(ST)
                            End If

                            If MySP(I).Type = DeepEx2.supportType.GroundAnchor Or MySP(I).Type = DeepEx2.supportType.RandomCable Then
                                If MySP(I).WallIndexEnd < 0 And MySP(I).Angle = 0 Then

                                End If
                            End If
                            ' When the end index is at least the start index, the start and end
                            ' values are combined. For non-struts the rules are: Fx = -5 and FxEND
                            ' = 3 gives min(-5, -3) = -5. Fx = 0 and FxEND = 4 gives -4. Fx = 6
                            ' and FxEND = 2 falls to the last branch and gives max(6, -2) = 6.
                            If Not MySP(I).WallIndexEnd < MySP(I).WallIndex Then
                                'the end is "below" the start of the pile
                                If Not MySP(I).Type = DeepEx2.supportType.Strut Then
                                    If MySP(I).Fx(ST) < 0 And -MySP(I).FxEND(ST) < 0 Then
                                        MySP(I).Fx(ST) = Math.Min(MySP(I).Fx(ST), -MySP(I).FxEND(ST))
                                    ElseIf MySP(I).Fx(ST) = 0 And MySP(I).FxEND(ST) > 0 Then
                                        MySP(I).Fx(ST) = Math.Min(MySP(I).Fx(ST), -MySP(I).FxEND(ST))
                                    ElseIf MySP(I).Fx(ST) = 0 And MySP(I).FxEND(ST) < 0 Then
                                        MySP(I).Fx(ST) = Math.Min(MySP(I).Fx(ST), MySP(I).FxEND(ST))
                                    ElseIf MySP(I).Fx(ST) < 0 And MySP(I).FxEND(ST) < 0 Then
                                        MySP(I).Fx(ST) = Math.Min(MySP(I).Fx(ST), MySP(I).FxEND(ST))
                                    ElseIf MySP(I).Fx(ST) < 0 And MySP(I).FxEND(ST) = 0 Then
                                        MySP(I).Fx(ST) = Math.Min(MySP(I).Fx(ST), MySP(I).FxEND(ST))
                                    Else
                                        MySP(I).Fx(ST) = Math.Max(MySP(I).Fx(ST), -MySP(I).FxEND(ST))
                                    End If
                                    ' Ground anchors get their thermal load after the combination,
                                    ' so it is not lost to the Min or Max above.
                                    If MySP(I).Type = DeepEx2.supportType.GroundAnchor Then
                                        MySP(I).Fx(ST) += MySP(I).Pthermal(ST)
                                    End If
                                Else
                                    ' For struts the start value is negated before comparing. Fx =
                                    ' 5 and FxEND = 3 gives max(-5, 3) = 3.
                                    If MySP(I).Type = DeepEx2.supportType.Strut Then
                                        MySP(I).Fx(ST) = Math.Max(-MySP(I).Fx(ST), MySP(I).FxEND(ST))
                                    Else
                                        MySP(I).Fx(ST) = Math.Max(MySP(I).Fx(ST), MySP(I).FxEND(ST))
                                    End If

                                End If
                            End If


                        ElseIf MySP(I).WallIndex = 1 And MySP(I).WallIndexEnd < 0 Then
                            'single wall
                            MySP(I).Fx(ST) = -MySP(I).FxST(ST)

                            If MySP(I).Angle > -90 And MySP(I).Angle < 90 Then
                                MySP(I).Fx(ST) = MySP(I).FxST(ST)
                            End If

                            If MySP(I).Angle < -90 Or MySP(I).Angle > 90 Then
                                MySP(I).Fx(ST) = MySP(I).FxST(ST)
                            End If
                            If MySP(I).WallIndexEnd = 0 Then
                                MySP(I).Fx(ST) = Math.Abs(Math.Max(MySP(I).Fx(ST), -MySP(I).FxEND(ST)))
                            End If

                            If MySP(I).Type = DeepEx2.supportType.GroundAnchor Or MySP(I).Type = DeepEx2.supportType.RandomCable Then
                                If MySP(I).WallIndexEnd < 0 And MySP(I).Angle = 0 Then

                                End If
                            End If

                            If MySP(I).Type = DeepEx2.supportType.ROCKbolt Then
                                MySP(I).Fx(ST) += MySP(I).Pthermal(ST)
                            End If
                        End If

                    Else
                        'inactive in some stages
                        MySP(I).Fx(ST) = 0
                        ' All three arrays are zeroed for inactive stages, so no earlier value
                        ' stays in them.
                        MySP(I).FxST(ST) = 0
                        MySP(I).FxEND(ST) = 0
                    End If
                Next

            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' N_SP maps slot positions to support indices, and a negative entry marks an empty slot.
    ''' FXTOTAL is indexed by the same slots and is averaged in place.
    ''' </summary>
    Public Sub RedistributeSharedReactions(ByRef N_SP() As Integer, ByRef MySP As List(Of MOD_Supports.Support), ByRef FXTOTAL() As Double)
        Dim nsp As Integer = N_SP.GetUpperBound(0)
        ' nsp is the upper bound, so a single-slot array exits here without any averaging.
        If nsp = 0 Then Exit Sub
        Dim NotShared As Boolean = True

        Dim I As Integer
        For I = 0 To nsp
            If Not N_SP(I) < 0 Then
                If MySP(N_SP(I)).ShareReactionload Then
                    NotShared = False
                End If
            End If
        Next
        ' The method stops when none of the referenced supports shares its reaction load.
        If NotShared Then Exit Sub


        Dim ORDER() As Integer
        Dim FXTOTAL_NEW() As Double
        Dim SharedOrder As New List(Of Integer)

        ' FXTOTAL_NEW accumulates the sums while FXTOTAL is only read, so totals already added are
        ' not counted twice.
        Call Array_Copy(FXTOTAL, FXTOTAL_NEW, -1)

        ReDim ORDER(nsp)

        For I = 0 To nsp
            SharedOrder.Add(N_SP(I))
            ' ORDER counts contributors for each slot, starting with the slot itself.
            ORDER(I) = 1
        Next
        Dim II As Integer
        Dim J, O_TOT, JJ, NN As Integer
        For J = 0 To nsp
            II = N_SP(J)
            If Not II < 0 Then
                ' A secondary support points to another support. It finds the first other slot
                ' holding that support and adds that slot's total.
                If MySP(II).ShareReactionload And MySP(II).SharedSupportIndex >= 0 And Not MySP(II).SharedSupportIndex = II Then
                    'secondary supports has the same list
                    If SharedOrder.Contains(MySP(II).SharedSupportIndex) Then
                        For JJ = 0 To SharedOrder.Count - 1
                            If SharedOrder(JJ) = MySP(II).SharedSupportIndex And Not JJ = J Then
                                O_TOT = JJ

                                Exit For
                            End If
                        Next

                        ORDER(J) += 1
                        FXTOTAL_NEW(J) += FXTOTAL(O_TOT)

                    End If
                Else
                    ' A primary or non-sharing support adds the total of every other slot whose
                    ' support names it in SharedSupportIndex. Example: primary slot 0 has 10 and a
                    ' secondary slot 2 has 6. Both slots end up with (10 + 6) / 2 = 8.
                    For NN = 0 To nsp
                        If Not NN = J And N_SP(NN) >= 0 Then
                            If MySP(N_SP(NN)).ShareReactionload And MySP(N_SP(NN)).SharedSupportIndex = II And MySP(N_SP(NN)).SharedSupportIndex >= 0 Then
                                ORDER(J) += 1
                                FXTOTAL_NEW(J) += FXTOTAL(NN)
                            End If

                        End If
                    Next
                End If

            End If


        Next
        ' Only slots with more than one contributor are overwritten. All other totals stay
        ' unchanged.
        For I = 0 To nsp
            If ORDER(I) > 1 Then
                FXTOTAL(I) = FXTOTAL_NEW(I) / ORDER(I)
            End If
        Next

    End Sub

End Module
