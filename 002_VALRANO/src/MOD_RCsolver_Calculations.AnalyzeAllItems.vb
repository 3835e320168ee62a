' Drives the reinforced-concrete design run over every beam, column or slab element chosen by
' Problem_Type, and supplies shear-capacity helpers for plain, GFRP and steel-composite sections.
' Before any element is touched, material strengths are copied onto the shared section arrays, so
' later design and detailing calls read matching Fc and Fy values. Elements then go through
' section assignment, optional longitudinal and shear design, and detailed-section generation, in
' that order. Frame problems instead design the whole frame in one call and detail twice, before
' and after that calculation. The composite helpers derive the plastic moments Mpl and Mpls from
' envelopes of a temporary detailed section and feed them to the composite shear routine.
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

        Public Sub AnalyzeConcreteElementsForAllItems(ByRef OptResclice As Boolean, ByRef OptCalculate As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                      ByRef MyCode As MOD_Concrete.ConcreteCode, ByRef MCONC() As MOD_Materials.StructuralMaterial,
                                                      ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef MyGeneralInfo As MODprojectInfo.ProjectInformation)
            ' Runtime errors inside this routine reach the caller, so a failed step stops the run.
            On Error GoTo 0
            Dim I As Integer, K As Integer, J As Integer, jj As Integer, isOK As Boolean
            Dim nB As Integer, nC As Integer
            ' isOK starts False, so a design routine that never sets it counts as a failure for
            ' the first element.
            isOK = False

            PassAllConcreteMaterialParameters(MCONC, MyGeneralInfo) 'Puts the correct Fck to all sections with concrete grade

            ' Clamps each section's material indices into range and copies Fc and Fy onto beam,
            ' column and slab sections before any element design reads them.
            PassMaterialPropertiesToItems(Sections_Beams, Sections_Columns, Sections_Slabs, MCONC, MREB)

            ' Report rows are cleared only when a new calculation will write them; a
            ' detailing-only pass keeps the previous rows.
            If OptCalculate = True Then
                MyXML.MyRow.Clear()
            End If

            ' Problem_Type selects the element family: 0 beams, 2 columns, 1 slabs, 7 a frame of
            ' beams and columns; any other value does nothing after the material pass.
            Select Case Problem_Type
                Case 0
                    ' GetUpperBound(0) is -1 for a zero-length array, so the loop below is then
                    ' skipped.
                    nB = Elements_Beams.GetUpperBound(0)
                    For I = 0 To nB

                        'AUTOTOUCH SPAN-PIER HEIGHT-CAP THICKNESS FOR EC7 AND FOR EC8 UNIFRONTALLY
                        Pass_Sections_used_to_Elements(Elements_Beams(I), MyGeneralInfo)

                        ' Design runs only when OptCalculate is set; otherwise the element keeps
                        ' its previous IsCalculated value and is only re-detailed.
                        If OptCalculate = True Then
                            Calculate_Beam_longitudinal_As_req(Elements_Beams(I), isOK, MyXML, MyCode, MyGeneralInfo)
                            ' A failed longitudinal design ends the whole run: this element is
                            ' marked uncalculated, its shear design is skipped, and later elements
                            ' are neither designed nor detailed.
                            If isOK = False Then
                                Elements_Beams(I).IsCalculated = False
                                Exit Sub
                            End If

                            ' Shear design runs only after a successful longitudinal design, and
                            ' its outcome does not change IsCalculated.
                            Calculate_Shear_Reinforcement_for_Beam(Elements_Beams(I), MyXML, MyCode, MyGeneralInfo)
                            Elements_Beams(I).IsCalculated = True
                        End If

                        ' Detailing runs for every element reached, calculated or not; beams pass
                        ' False as the third argument where columns pass True.
                        Elements_Beams(I).Generate_DetailedSections(Sections_Beams, Problem_Type,
                                                                    False, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                    Next I

                Case 2
                    nC = Elements_Columns.GetUpperBound(0)
                    For I = 0 To nC

                        'AUTOTOUCH SPAN-PIER HEIGHT-CAP THICKNESS FOR EC7 AND FOR EC8 UNIFRONTALLY
                        Pass_Sections_used_to_Elements(Elements_Columns(I), MyGeneralInfo)

                        If OptCalculate = True Then
                            ' Columns follow the beam flow, including the early exit on a failed
                            ' longitudinal design.
                            Calculate_Column_longitudinal_As_req(Elements_Columns(I), isOK, MyXML, MyCode, MyGeneralInfo)
                            If isOK = False Then
                                Elements_Columns(I).IsCalculated = False
                                Exit Sub
                            End If

                            Calculate_Shear_Reinforcement_for_Column(Elements_Columns(I), MyXML, MyCode, MyGeneralInfo)
                            Elements_Columns(I).IsCalculated = True
                        End If

                        Elements_Columns(I).Generate_DetailedSections(Sections_Columns, Problem_Type, True, OptResclice,
                                                                      True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                    Next I

                Case 1
                    nB = Elements_Slabs.GetUpperBound(0)
                    For I = 0 To nB
                        ' Slab section assignment takes MyXML rather than project info.
                        Pass_Sections_used_to_Slabs(Elements_Slabs(I), MyXML)

                        If OptCalculate = True Then
                            ' Slab design has no failure flag, so every slab is marked calculated
                            ' when OptCalculate is set and this loop never exits early.
                            Calculate_Slab_longitudinal_As_req(Elements_Slabs(I), MyXML, MyCode, MREB, MyGeneralInfo)
                            Elements_Slabs(I).IsCalculated = True
                        End If

                        Elements_Slabs(I).Generate_DetailedSections_Slabs(Sections_Slabs, Problem_Type, False, Me, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                    Next I

                Case 7 'frame calibration

                    nB = Elements_Beams.GetUpperBound(0)
                    nC = Elements_Columns.GetUpperBound(0)

                    'GENERATE THE SIMPLE SECTIONS FIRST!

                    For I = 0 To nC
                        ' Column sections are assigned before any beam work and are needed for the
                        ' column detailing further down.
                        Pass_Sections_used_to_Elements(Elements_Columns(I), MyGeneralInfo)
                    Next

                    ' When Frame_Analysis_Type is 1 only beam 0 goes through full section
                    ' assignment and detailing; the other beams copy its sizes.
                    If Frame_Analysis_Type <> 1 Then
                        For I = 0 To nB

                            Pass_Sections_used_to_Elements(Elements_Beams(I), MyGeneralInfo)
                        Next
                        For I = 0 To nB

                            ' Problem type 0 is passed explicitly because Problem_Type itself is 7
                            ' here; the fifth argument is False in this pre-calculation pass and
                            ' True in the pass after Calculate_Frame_EC8.
                            Elements_Beams(I).Generate_DetailedSections(Sections_Beams, 0,
                                                                        False, OptResclice, False, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        Next
                    Else
                        ' Beam 0 is the template, which needs at least one beam in the array.
                        I = 0
                        Pass_Sections_used_to_Elements(Elements_Beams(I), MyGeneralInfo)
                        Elements_Beams(I).Generate_DetailedSections(Sections_Beams, 0,
                                                                    False, OptResclice, False, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        'assign the same sizes to all other elements.
                        If nB > 0 Then
                            For I = 1 To nB
                                ' Every section of the copied beam is flagged as a beam and not a
                                ' column before its dimensions are replaced.
                                For jj = 0 To Elements_Beams(I).Sections.GetUpperBound(0)
                                    Elements_Beams(I).Sections(jj).IsBeam = True
                                    Elements_Beams(I).Sections(jj).IsColumn = False
                                Next
                                ' Dimensions come from the section template at this beam's own
                                ' Sec_Index, and the simple generator uses the type of its first
                                ' section.
                                Elements_Beams(I).PassConcreteSectionDimensions(Sections_Beams(Elements_Beams(I).Sec_Index))
                                Elements_Beams(I).Generate_DetailedSectionsSimple(Elements_Beams(I).Sections(0).Type,
                                                                            False, OptResclice, False, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                            Next
                        End If

                    End If

                    For I = 0 To nC
                        ' Columns are detailed as problem type 2 with True as the third argument,
                        ' as in the column-only case.
                        Elements_Columns(I).Generate_DetailedSections(Sections_Columns, 2,
                                                                      True, OptResclice, False, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                    Next

                    If OptCalculate = True Then

                        ' The isOK value returned here sets the calculated state of every beam
                        ' and column below.
                        Calculate_Frame_EC8(isOK, OptResclice, MyXML, MCONC, MREB, MyGeneralInfo)

                        For I = 0 To nB
                            Elements_Beams(I).IsCalculated = isOK
                        Next

                        For I = 0 To nC
                            Elements_Columns(I).IsCalculated = isOK
                        Next


                        ' The second detailing pass runs only after a calculation and mirrors the
                        ' first with True as the fifth argument; it neither reassigns sections nor
                        ' copies template dimensions, relying on the first pass for both.
                        If Frame_Analysis_Type <> 1 Then
                            For I = 0 To nB


                                Elements_Beams(I).Generate_DetailedSections(Sections_Beams, 0,
                                                                            False, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                            Next
                        Else
                            I = 0
                            ' Beam 0 is detailed again as the template for the other beams.
                            Elements_Beams(I).Generate_DetailedSections(Sections_Beams, 0,
                                                                       False, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                            'assign the same sizes to all other elements.
                            If nB > 0 Then
                                For I = 1 To nB
                                    For jj = 0 To Elements_Beams(I).Sections.GetUpperBound(0)
                                        Elements_Beams(I).Sections(jj).IsBeam = True
                                        Elements_Beams(I).Sections(jj).IsColumn = False
                                    Next
                                    ' The copied beams reuse their first section's type, as in the
                                    ' first pass.
                                    Elements_Beams(I).Generate_DetailedSectionsSimple(Elements_Beams(I).Sections(0).Type,
                                                                             False, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                                Next
                            End If

                        End If

                        For I = 0 To nC
                            Elements_Columns(I).Generate_DetailedSections(Sections_Columns, 2,
                                                                          True, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        Next
                    End If

                    'ASSIGN ELEVATIONS TO BEAMS
                    Elements_Beams(0).PassNodeElevationsToBeams(Elements_Beams, Joints)

            End Select

        End Sub


        ''' <summary>
        ''' Looks up the current concrete code and reports success through Calcs_Resulted; any
        ''' exception is swallowed and leaves it False. An early return after a failed longitudinal
        ''' design is not an exception, so Calcs_Resulted still becomes True and that failure shows
        ''' only in the elements' IsCalculated flags.
        ''' </summary>
        Public Sub AnalyzeConcreteElementsForAllItems(ByRef OptResclice As Boolean, ByRef OptCalculate As Boolean, ByRef Calcs_Resulted As Boolean,
                                                      ByRef MyXMLresults As MOD_XmlResults.MyXML_Result, ByRef Concrete() As MOD_Materials.StructuralMaterial, ByRef RebarSteel() As MOD_Materials.StructuralMaterial, ByRef MyGeneralInfo As MODprojectInfo.ProjectInformation)
            Calcs_Resulted = False
            Try

                AnalyzeConcreteElementsForAllItems(OptResclice, OptCalculate, MyXMLresults, ConcreteCodes(CurrentConcreteCode), Concrete, RebarSteel, MyGeneralInfo)
                Calcs_Resulted = True
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Beam and column sections share one routine; slab sections use a separate one because
        ''' their element type differs.
        ''' </summary>
        Private Sub PassMaterialPropertiesToItems(ByRef ELB() As MOD_ConcreteSections.ConcreteSection, ByRef ELC() As MOD_ConcreteSections.ConcreteSection,
                                                  ByRef ELS() As MOD_RC_Slab.Slab_Section, ByRef CMAT() As MOD_Materials.StructuralMaterial, ByRef RMAT() As MOD_Materials.StructuralMaterial)
            PassMaterialPropertiesToSections(ELB, CMAT, RMAT)
            PassMaterialPropertiesToSections(ELC, CMAT, RMAT)
            PassMaterialPropertiesToSlabSections(ELS, CMAT, RMAT)
        End Sub

        ''' <summary>
        ''' Clamps each section's material indices and copies concrete strength and rebar strength
        ''' from the material arrays onto the section.
        ''' </summary>
        Private Sub PassMaterialPropertiesToSections(ByRef CS() As MOD_ConcreteSections.ConcreteSection, ByRef CMAT() As MOD_Materials.StructuralMaterial, ByRef RMAT() As MOD_Materials.StructuralMaterial)
            Dim nR As Integer
            Dim nC As Integer
            nR = RMAT.GetUpperBound(0)

            nC = CMAT.GetUpperBound(0)
            For Each C As MOD_ConcreteSections.ConcreteSection In CS
                ' Clamping keeps the index within 0 to the upper bound: with three materials
                ' (upper bound 2) an index of 5 becomes 2 and -1 becomes 0. At least one material
                ' must exist, since an empty array gives upper bound -1 and the index still ends
                ' at 0 for the lookup below.
                C.RebarMatIndex = Math.Max(Math.Min(C.RebarMatIndex, nR), 0)
                C.ConcMatIndex = Math.Max(Math.Min(C.ConcMatIndex, nC), 0)
                C.Fc = CMAT(C.ConcMatIndex).Fc
                ' The section's Fy is read from the material's Fb field.
                C.Fy = RMAT(C.RebarMatIndex).Fb
            Next C
        End Sub

        ''' <summary>
        ''' Applies the same clamping and copying to slab sections.
        ''' </summary>
        Private Sub PassMaterialPropertiesToSlabSections(ByRef CS() As MOD_RC_Slab.Slab_Section, ByRef CMAT() As MOD_Materials.StructuralMaterial, ByRef RMAT() As MOD_Materials.StructuralMaterial)
            Dim nR As Integer
            Dim nC As Integer
            nR = RMAT.GetUpperBound(0)

            nC = CMAT.GetUpperBound(0)
            For Each C As MOD_RC_Slab.Slab_Section In CS
                C.RebarMatIndex = Math.Max(Math.Min(C.RebarMatIndex, nR), 0)
                C.ConcMatIndex = Math.Max(Math.Min(C.ConcMatIndex, nC), 0)
                C.Fc = CMAT(C.ConcMatIndex).Fc
                C.Fy = RMAT(C.RebarMatIndex).Fb
            Next C
        End Sub

        ''' <summary>
        ''' Picks the shear routine by reinforcement and code: sections with steel beams go to the
        ''' composite routine with the given Mpls and Mpl; otherwise GFRP sections use the GFRP LRFD
        ''' routine with PHI_MAT_GFRP, and other sections use ACI, EC2 or AS3600, checked in that
        ''' order.
        ''' </summary>
        Public Function ConcreteSection_ShearCapacity(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef CC As MOD_Concrete.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyL As MOD_Loads.BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef PHI_MAT_GFRP As Double, Optional ByRef Mpls As Double = 0.0, Optional ByRef Mpl As Double = 0.0) As Double

            If C.HasSteelBeams = False Then
                If C.UseGFRP = True Then
                    Dim MyGFRP As GFRP_Material = GFRP_Materials(C.GFRPmatIndex)


                    Return GFRP_LRFD_ShearCapacity(C, MyGFRP, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, False, False, PHI_MAT_GFRP)
                Else
                    ' If none of the three code flags is set, nothing is assigned and the function
                    ' returns 0.
                    If CC.IsACI = True Then
                        ConcreteSection_ShearCapacity = ACI_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax,
                                                                          MeetsSmax, MyI, OptTreatAsSlab)
                    ElseIf CC.IsEC2 = True Then

                        ' EC2 uses the column shear routine for every member, with the load's
                        ' axial force MyL.P.
                        ConcreteSection_ShearCapacity = EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
                    ElseIf CC.IsAS3600 = True Then
                        ConcreteSection_ShearCapacity = AS_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax,
                                                                          MeetsSmax, MyI, OptTreatAsSlab)
                    End If
                End If

            Else
                ' Mpls and Mpl default to 0 when the caller omits them.
                Return CompositeShearCapacityEC4BASE(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, Mpls, Mpl)
            End If

        End Function

        ''' <summary>
        ''' Adds the concrete shear capacity from the selected code to the shear capacity of the
        ''' embedded steel section, logging the steel factor, the steel part and the total.
        ''' </summary>
        Public Function CompositeShearCapacityByAddition(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef CC As MOD_Concrete.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyL As MOD_Loads.BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptTreatAsSlab As Boolean)
            Dim Vrc As Double
            Dim Vsteel As Double
            Dim V As Double
            Dim P As Double
            Dim Mpl As Double
            Dim Mpls As Double

            'First get Vconc using the user-selected code
            If CC.IsACI = True Then
                ' If no code flag matches, Vrc stays 0 and the result is the steel part alone.
                Vrc = ACI_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax,
                                                                        MeetsSmax, MyI, OptTreatAsSlab)
            ElseIf CC.IsEC2 = True Then

                Vrc = EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
            ElseIf CC.IsAS3600 = True Then
                Vrc = AS_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax,
                                                                        MeetsSmax, MyI, OptTreatAsSlab)
            End If

            'now get Vstel
            Dim SteelSectionPHI As Double = 0.6
            With MyXML
                ' The steel factor is logged before use so the report shows it ahead of the steel
                ' capacity.
                .Add_SimpleEqual("Shear capacity for steel sections with " & GREEK_ALPHA, "v.st", Math.Round(SteelSectionPHI, 3), " ")
            End With
            ' The steel capacity uses the section's Theta angle along with the factor.
            P = SteelBeam_ShearCaps(C, MyI, SteelSectionPHI, C.Theta)
            With MyXML
                .Add_SimpleEqual("Shear capacity due to steel V", "cap.steel", Math.Round(P, MyI.RoundF), MyI.UnitF)
            End With
            ' Example: a concrete part of 200 and a steel part of 150 give a composite capacity of
            ' 350, in the units of MyI.UnitF.
            V = Vrc + P
            With MyXML
                .Add_SimpleEqual("Composite V", "cap.comp", Math.Round(V, MyI.RoundF), MyI.UnitF)
            End With

            Return V
        End Function
        ''' <summary>
        ''' Returns the composite shear capacity, first deriving Mpl and Mpls from moment envelopes
        ''' of the section when the caller supplies neither.
        ''' </summary>
        Public Function CompositeShearCapacityEC4(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef CC As MOD_Concrete.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyL As MOD_Loads.BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef Mpls As Double, ByRef Mpl As Double, ByRef RebarSteel() As MOD_Materials.StructuralMaterial, ByRef Concrete() As MOD_Materials.StructuralMaterial) As Double
            Dim V As Double
            Dim J As Single
            Dim K As Single

            ' Both moments are computed only when both are 0; since they are ByRef, the computed
            ' values go back to the caller, so passing the same variables again skips this work.
            If Mpls = 0 And Mpl = 0 Then
                'sets the values of Mpls and Mpl
                Dim PHI_GFRP As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(True, True)
                Dim MyDetailSection As New MOD_ConcreteDetailSection.ConcreteDetailedSection

                ' The detailed section is set from C before each envelope, so each envelope is
                ' built from the section's own data.
                MyDetailSection.SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI)
                MyDetailSection.GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI)
                MyDetailSection.DetermineAllowableMomentsFromEnvelope(J, K, 0, True)
                ' The allowable moment is the smaller magnitude of the two envelope moments: J of
                ' 120 and K of -95 give 95.
                Mpl = Math.Min(Math.Abs(J), Math.Abs(K))

                MyDetailSection.SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI)
                ' The second envelope differs from the first only by the trailing True argument,
                ' and its result becomes Mpls.
                MyDetailSection.GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, True)
                MyDetailSection.DetermineAllowableMomentsFromEnvelope(J, K, 0, True)
                Mpls = Math.Min(Math.Abs(J), Math.Abs(K))
            End If


            V = CompositeShearCapacityEC4BASE(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, Mpl, Mpls)

            Return V
        End Function

        ''' <summary>
        ''' Computes two plastic moments from envelopes of a new detailed section: one built with
        ''' PHI_GFRP is stored as MplWithConcrete, one built with -1 in that argument is stored as
        ''' MplWithoutConcrete.
        ''' </summary>
        Public Sub CompositeSectionSetMplMpls(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef CC As MOD_Concrete.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyL As MOD_Loads.BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef MplWithConcrete As Double, ByRef MplWithoutConcrete As Double, ByRef PHI_GFRP As Double, ByRef RebarSteel() As MOD_Materials.StructuralMaterial, ByRef Concrete() As MOD_Materials.StructuralMaterial)
            Dim J As Single, K As Single
            Dim JJ As Single, Kk As Single
            Dim MyDetailSection As New MOD_ConcreteDetailSection.ConcreteDetailedSection

            MyDetailSection.SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI)
            MyDetailSection.GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI)
            MyDetailSection.DetermineAllowableMomentsFromEnvelope(J, K, 0, True)
            ' As elsewhere, each moment is the smaller magnitude of the envelope pair J and K.
            JJ = Math.Min(Math.Abs(J), Math.Abs(K))

            MyDetailSection.SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI)
            MyDetailSection.GenerateEnvelope(RebarSteel, Concrete, C, CC, -1, MyI)
            MyDetailSection.DetermineAllowableMomentsFromEnvelope(J, K, 0, True)
            Kk = Math.Min(Math.Abs(J), Math.Abs(K))

            MplWithConcrete = JJ
            MplWithoutConcrete = Kk
        End Sub

        ''' <summary>
        ''' Shared form of the Mpl and Mpls computation in CompositeShearCapacityEC4, using Double
        ''' intermediates and recomputing both values on every call, whatever the caller passes in.
        ''' </summary>
        Public Shared Sub GetMplsMpl(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef CC As MOD_Concrete.ConcreteCode, ByRef Mpl As Double, ByRef Mpls As Double, ByRef RebarSteel() As MOD_Materials.StructuralMaterial, ByRef Concrete() As MOD_Materials.StructuralMaterial, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim J As Double, K As Double
            Dim MyDetailSection As New MOD_ConcreteDetailSection.ConcreteDetailedSection
            Dim PHI_GFRP As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(True, True)

            MyDetailSection.SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI)
            MyDetailSection.GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI)
            MyDetailSection.DetermineAllowableMomentsFromEnvelope(J, K, 0, True)
            Mpl = Math.Min(Math.Abs(J), Math.Abs(K))

            MyDetailSection.SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI)
            ' The trailing True argument separates this envelope from the first one; its result
            ' becomes Mpls.
            MyDetailSection.GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, True)
            MyDetailSection.DetermineAllowableMomentsFromEnvelope(J, K, 0, True)
            Mpls = Math.Min(Math.Abs(J), Math.Abs(K))


        End Sub

    End Class

End Module
