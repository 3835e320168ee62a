' Chooses longitudinal reinforcement for a concrete section and also provides small helpers that
' compute shear and section quantities. OptimizeConcreteSection runs every load case through
' ConcreteSectionDirect_Calculate_As_req on a trial copy of the section and keeps the largest
' required steel area. ReturnRequiredBarsAreaList turns that area into one bar-count option per
' admissible bar size. SortReinforcementOptionsList orders and trims the options, and
' GenerateReinforcementOptionStrings labels them for FRM_OptimizeSlabsSelect. The index read back
' from the form is written into the first top or bottom layer of the caller's section. The
' remaining functions compute CRd,c, k, σcp, ρl and axial load, adding text to TempS and optional
' XML rows.
Option Strict Off
Option Explicit On


Imports System.Linq
Imports VALRANO.MOD_RCsolver_Calculations.RCsolver

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver





#Region "OPTIMIZATION OF CONCRETE SECTIONS________________________________________________"

        ''' <summary>
        ''' Returns True only when a bar option is read back with an index of zero or more and
        ''' written into MyS. Every failure path jumps to L0 with the result still False. MyL and
        ''' MyFS are read in parallel by load-case index, so MyFS needs at least as many entries as
        ''' MyL. MyS is changed only through its first top and bottom layers.
        ''' </summary>
        Public Function OptimizeConcreteSection(ByRef MyS As ConcreteSection, ByRef IsCircularB As Boolean, ByRef MyC As MOD_Concrete.ConcreteCode, ByRef CodeIndex As Integer, ByRef ExamineSeismicB As Boolean, ByRef MyI As ProjectInformation, ByRef L As Double, ByRef IncludeWeight As Boolean, ByRef MyFS() As Double, ByRef MyL() As BeamLoad, ByRef MinReb As Double, ByRef MaxReb As Double, ByRef MREB() As StructuralMaterial, ByRef MCONC() As StructuralMaterial, ByRef MyResult As String, ByRef MySizeStandard As Integer, ByRef OptCheckStirrupsNo As Boolean, ByRef OptForceMinBars As Boolean, ByRef MinNoBars As Integer) As Boolean


            Dim Nsections As Integer


            ' Every per-case array below is sized 0..Nsections, so it holds one slot for each load
            ' case.
            Nsections = MyL.GetUpperBound(0)
            Dim i As Integer
            Dim j As Integer

            Dim OK As Boolean = False

            Dim MyXML As MyXML_Result

            Dim MyLOAD As PointLoading


            'FOR EACH STUDIED SECTION
            Dim RAreq(Nsections) As Double
            Dim RAreqP(Nsections) As Double

            Dim cOK(Nsections) As Boolean
            Dim cOKP(Nsections) As Boolean

            Dim RSelectedREACT(Nsections) As String
            Dim RSelectedREACTP(Nsections) As String
            Dim RSelected(Nsections) As String

            ' Counts the bars that pass the filters, starting from -1. A value that stays at -1
            ' means no bar size is admissible.
            Dim nOK As Integer = -1

            Dim n_Req As Integer = MyS.RStop(0).N

            Dim n_Sel As Integer = -1

            ' Starts far above any real diameter, so the first admissible bar always replaces it
            ' in the search for the smallest diameter.
            Dim D_asREQ As Double = 100000.0#

            ' MinAs and MaxAs are copied from MinReb and MaxReb, so the two nested diameter checks
            ' below test the same range.
            Dim MinAs As Double = MinReb
            Dim MaxAs As Double = MaxReb

            Dim As_Max As Double


            Dim MySP As ConcreteSection


            Dim Wpermeter As Double
            Dim MyW As Double

            Dim iAreaOK As Integer
            Dim iThicknessOK As Integer

            Dim AsREQ As Double, AsREQP As Double

            Dim sR As String

            Dim k1 As Integer

            Dim ArealOptions() As Double
            Dim ArealOptionsP() As Double


            Dim RebOptions() As Integer
            Dim RebOptionsP() As Integer
            Dim NbarsOptions() As Integer
            Dim NbarsOptionsP() As Integer

            Dim sel As Boolean
            Dim selP As Boolean
            Dim AreaOK As Boolean
            Dim AreaOKp As Boolean
            Dim allSectionsOK As Boolean

            Dim MyDesList() As String
            Dim MyDesListP() As String


            Dim MyTitle As String
            Dim MySubtitle As String
            Dim MyAllowZero As Integer


            Dim MyFlr As FRM_OptimizeSlabsSelect

            ' Finds the smallest-diameter bar that passes both filters. A MySizeStandard of 0
            ' accepts every standard. A bar is also accepted when its standard equals
            ' MySizeStandard, or when the smaller of the two standards equals 2. n_Sel keeps that
            ' bar's index.
            If IsCircularB = False Then
                For i = 0 To Rebars.GetUpperBound(0)
                    If MySizeStandard = 0 Or Rebars(i).Standard = MySizeStandard Or Math.Min(Rebars(i).Standard, MySizeStandard) = 2 Then
                        If Rebars(i).D >= MinAs And Rebars(i).D <= MaxAs Then
                            If Rebars(i).D >= MinReb And Rebars(i).D <= MaxReb Then
                                nOK = nOK + 1
                                If Rebars(i).D < D_asREQ Then
                                    D_asREQ = Rebars(i).D
                                    n_Sel = i
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                For j = 0 To Rebars.GetUpperBound(0)
                    If Rebars(j).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(Rebars(j).Standard, MySizeStandard) = 2 Then
                        If Rebars(j).D >= MinReb And Rebars(j).D <= MaxReb Then
                            nOK = nOK + 1
                            If Rebars(j).D < D_asREQ Then
                                D_asREQ = Rebars(j).D
                                n_Sel = j
                            End If
                        End If
                    End If
                Next
            End If

            ' Without an admissible bar, n_Sel would still be -1, and indexing Rebars with it
            ' below would fail. So the function returns False here.
            If nOK < 0 Then GoTo L0
            Nsections = MyL.GetUpperBound(0)


            'CREATE TEMPORARY SECTION WITH PER METER DOMAIN EFFECTIVE SECTION
            '*****************************************************************************
            'IS AVAILABLE FOR BOTH LBD AND TBD

            MySP = New ConcreteSection(0)

            ' All trial calculations run on the copy MySP. MyS itself keeps its reinforcement
            ' until the user picks an option. Both the top and bottom first layers of the copy are
            ' set to the smallest admissible bar.
            MyS.Copy(MySP)
            MySP.RSbot(0).R.Ast = Rebars(n_Sel).Ast
            MySP.RSbot(0).R.D = Rebars(n_Sel).D
            MySP.RSbot(0).R.Name = Rebars(n_Sel).Name
            MySP.RStop(0).R.Ast = Rebars(n_Sel).Ast
            MySP.RStop(0).R.D = Rebars(n_Sel).D
            MySP.RStop(0).R.Name = Rebars(n_Sel).Name


            Wpermeter = MyS.W


            ' MyW is w·L²/8, the mid-span moment of a simply supported span under a uniform load.
            ' For example, w = 10 and L = 5 give 31.25. When IncludeWeight is False, MyW keeps its
            ' default of 0 and adds nothing to the case moments.
            If IncludeWeight Then
                Wpermeter = W_Slab(MyS, MyI.UnitSystem, MyI, MCONC(MyS.ConcMatIndex).g)
                'THE UDL THAT THE SLAB WILL HAVE. APPLICABLE ONLY IN ONE WAY SLAB (LBD)!
                MyW = Wpermeter * L ^ 2 / 8

            End If

            iAreaOK = -1
            iThicknessOK = -1

            If IsCircularB = False Then
            Else
                i = 0
                n_Req = Math.Max(n_Req, 6)
            End If


            '*******************************************************************************
            'STORE SECTIONS THAT NEED REINFORCEMENT
            'SEARCH IN ORDER TO SELECT THE MINIMUM QUANTITY OF REINFORCEMENT

            If MyS.Type = ConcreteSectionType.Circular Then

                allSectionsOK = True

                ' Each case is factored by its own MyFS entry. For example, Mx = -40 with MyW = 10
                ' and a factor of 1.35 gives Mxx = 67.5. The sign of Mx is dropped, because a
                ' circular section needs one bar set for both directions.
                For k1 = 0 To Nsections

                    MyXML = New MyXML_Result

                    MyLOAD = New PointLoading
                    MyLOAD.Mxx = (Math.Abs(MyL(k1).Mx) + MyW) * MyFS(k1)
                    MyLOAD.N = MyL(k1).P * MyFS(k1)


                    cOK(k1) = ConcreteSectionDirect_Calculate_As_req(MySP, RSelected(k1), MyI, ConcreteCodes(CodeIndex), MyLOAD, MyXML, OptCheckStirrupsNo, True, RSelectedREACT(k1), RAreq(k1), CodeIndex, MREB, MCONC, MyI)
                    If cOK(k1) = False Then
                        allSectionsOK = False
                    Else
                        ' As_Max starts at the Double default of 0 and ends as the largest
                        ' required area over all cases that succeeded.
                        As_Max = Math.Max(As_Max, RAreq(k1))
                    End If


                Next

                ' A single failed case rejects the whole section, because one bar set has to
                ' satisfy every case.
                If Not allSectionsOK Then
                    iThicknessOK = -1
                    GoTo L0
                Else

                    'RETURN REQUIRED NOMINAL REINFORCEMENT THAT CAN BE PLACED

                    ReturnRequiredBarsAreaList(As_Max, True, MySizeStandard, MinAs, MaxAs, MinReb, MaxReb, ArealOptions, RebOptions, NbarsOptions, 6, OptForceMinBars, MinNoBars)

                    iThicknessOK = 0
                    'STORE POSSIBLE REINFORCEMENT OPTIONS 
                    ' and check standards 
                    SortReinforcementOptionsList(RebOptions, ArealOptions, NbarsOptions, 10)

                    GenerateReinforcementOptionStrings(ArealOptions, NbarsOptions, RebOptions, MyI, MyDesList)


                    MySubtitle = "Select circular steel reinforcement for concrete pile:"
                    MyTitle = " "

                    Dim MyDLG As New FRM_OptimizeSlabsSelect(MyDesList, MySubtitle, MyTitle)
                    Dim MyV01 As Integer


                    ' MyVAL is an index into the sorted lists. This works because the strings
                    ' passed to the form were generated in the same order as RebOptions and
                    ' NbarsOptions.
                    MyV01 = MyDLG.MyVAL

                    If MyV01 >= 0 Then
                        ' A circular section stores its whole bar set in the first top layer.
                        ' RSbot is left unchanged.
                        MyS.RStop(0).R.Ast = Rebars(RebOptions(MyV01)).Ast
                        MyS.RStop(0).R.D = Rebars(RebOptions(MyV01)).D
                        MyS.RStop(0).R.Name = Rebars(RebOptions(MyV01)).Name
                        MyS.RStop(0).R.Standard = Rebars(RebOptions(MyV01)).Standard
                        MyS.RStop(0).N = NbarsOptions(MyV01)

                        OK = True
                    End If

                End If

            Else '             RECTANGULAR SECTION
                sel = True
                selP = True

                Dim AreaOKmax As Boolean = False
                Dim AreaOKmin As Boolean = False


                ' The sign of Mx routes each case. A negative moment feeds the top demand (cOK,
                ' RAreq, AsREQ). A zero or positive moment feeds the bottom demand (cOKP, RAreqP,
                ' AsREQP). Both use the moment magnitude plus MyW.
                For k1 = 0 To Nsections

                    MyXML = New MyXML_Result
                    MyLOAD = New PointLoading
                    If MyL(k1).Mx < 0 Then
                        MyLOAD.Mxx = (Math.Abs(MyL(k1).Mx) + MyW) * MyFS(k1)
                        MyLOAD.N = MyL(k1).P * MyFS(k1)

                        AreaOK = True
                        cOK(k1) = ConcreteSectionDirect_Calculate_As_req(MySP, RSelected(k1), MyI, ConcreteCodes(CodeIndex), MyLOAD, MyXML, OptCheckStirrupsNo, True, RSelectedREACT(k1), RAreq(k1), CodeIndex, MREB, MCONC, MyI)
                        AreaOKmax = True
                        If cOK(k1) = False Then
                            sel = False
                        Else
                            ' AsREQ and AsREQP start at the Double default of 0. Each one ends as
                            ' the largest required area on its side.
                            AsREQ = Math.Max(AsREQ, RAreq(k1))
                        End If
                    Else
                        MyLOAD.Mxx = (Math.Abs(MyL(k1).Mx) + MyW) * MyFS(k1)
                        MyLOAD.N = MyL(k1).P * MyFS(k1)

                        AreaOKp = True
                        cOKP(k1) = ConcreteSectionDirect_Calculate_As_req(MySP, RSelected(k1), MyI, ConcreteCodes(CodeIndex), MyLOAD, MyXML, OptCheckStirrupsNo, True, RSelectedREACTP(k1), RAreqP(k1), CodeIndex, MREB, MCONC, MyI)
                        AreaOKmin = True
                        If cOKP(k1) = False Then
                            selP = False
                        Else
                            AsREQP = Math.Max(AsREQP, RAreqP(k1))
                        End If

                    End If


                Next


                ' The search stops when either the top or the bottom calculation has failed a
                ' section.
                If selP = False Or sel = False Then
                    iThicknessOK = -1
                    GoTo L0
                End If

                iThicknessOK = 0

                ' AreaOKmax is set only when at least one case had a negative moment. Otherwise
                ' the top demand comes from a single calculation with Mxx fixed at 2 times the
                ' first case factor and the first case's axial load.
                If AreaOKmax Then

                    ReturnRequiredBarsAreaList(AsREQ, False, MySizeStandard, MinAs, MaxAs, MinReb, MaxReb, ArealOptions, RebOptions, NbarsOptions, 6, OptForceMinBars, MinNoBars)
                Else

                    k1 = 0

                    ' MyLOAD is the object left over from the last loop iteration. Its Mxx and N
                    ' are overwritten here, and its other members are kept.
                    MyLOAD.Mxx = 2 * MyFS(k1)
                    MyLOAD.N = MyL(k1).P * MyFS(k1)
                    cOK(k1) = ConcreteSectionDirect_Calculate_As_req(MySP, RSelected(k1), MyI, ConcreteCodes(CodeIndex), MyLOAD, MyXML, OptCheckStirrupsNo, True, RSelectedREACT(k1), RAreq(k1), CodeIndex, MREB, MCONC, MyI)

                    If cOK(k1) = False Then
                        sel = False
                    Else
                        AsREQ = Math.Max(AsREQ, RAreq(k1))

                    End If
                    If sel = True Then
                        ReturnRequiredBarsAreaList(AsREQ, False, MySizeStandard, MinAs, MaxAs, MinReb, MaxReb, ArealOptions, RebOptions, NbarsOptions, 6, OptForceMinBars, MinNoBars)
                    Else
                        GoTo L0
                    End If

                End If

                ' This mirrors the top branch for the bottom side. When no case had a zero or
                ' positive moment, a fixed-moment calculation gives the bottom demand instead.
                If AreaOKmin Then


                    ReturnRequiredBarsAreaList(AsREQP, False, MySizeStandard, MinAs, MaxAs, MinReb, MaxReb, ArealOptionsP, RebOptionsP, NbarsOptionsP, 6, OptForceMinBars, MinNoBars)

                Else
                    k1 = 0
                    MyLOAD.Mxx = 2 * MyFS(k1)
                    MyLOAD.N = MyL(k1).P * MyFS(k1)
                    cOKP(k1) = ConcreteSectionDirect_Calculate_As_req(MySP, RSelected(k1), MyI, ConcreteCodes(CodeIndex), MyLOAD, MyXML, OptCheckStirrupsNo, False, RSelectedREACTP(k1), RAreqP(k1), CodeIndex, MREB, MCONC, MyI)

                    If cOKP(k1) = False Then
                        selP = False
                    Else
                        AsREQP = Math.Max(AsREQP, RAreqP(k1))

                    End If

                    If selP = True Then
                        ReturnRequiredBarsAreaList(AsREQP, False, MySizeStandard, MinAs, MaxAs, MinReb, MaxReb, ArealOptionsP, RebOptionsP, NbarsOptionsP, 6, OptForceMinBars, MinNoBars)
                    Else
                        GoTo L0
                    End If


                End If



                'STORE POSSIBLE REINFORCEMENT OPTIONS 
                'and check standards 

                SortReinforcementOptionsList(RebOptions, ArealOptions, NbarsOptions, 10)

                ' The bottom list is sorted and trimmed independently of the top list, so the two
                ' lists may hold different bar sizes and lengths.
                SortReinforcementOptionsList(RebOptionsP, ArealOptionsP, NbarsOptionsP, 10)

                GenerateReinforcementOptionStrings(ArealOptions, NbarsOptions, RebOptions, MyI, MyDesList)
                GenerateReinforcementOptionStrings(ArealOptionsP, NbarsOptionsP, RebOptionsP, MyI, MyDesListP)

                ' The dialog title shows the flange width Bf, rounded to MyI.RoundDX places,
                ' followed by the length unit.
                sR = Math.Round(MySP.Bf, MyI.RoundDX) & MyI.UnitD
                MyTitle = "Selectreinforcement for concrete member over:" & sR
                MySubtitle = "Top reinforcement (or left side)"

                MyAllowZero = 0

                MyFlr = New FRM_OptimizeSlabsSelect(MyDesList, MyTitle, MySubtitle, 0, MyDesListP, "Bottom reinforcement (or right side)", MyAllowZero)
                Dim MyV As Integer
                Dim MyVP As Integer


                ' MyVAL belongs to the first list (top, built from negative moments) and MyVAL2 to
                ' the second list (bottom).
                MyV = MyFlr.MyVAL
                MyVP = MyFlr.MyVAL2


                ' Each side is written only when its index is zero or more. One side can be
                ' applied while the other keeps its old bars, and either selection alone makes the
                ' result True.
                If MyV >= 0 Then


                    MyS.RStop(0).R.Ast = Rebars(RebOptions(MyV)).Ast
                    MyS.RStop(0).R.D = Rebars(RebOptions(MyV)).D
                    MyS.RStop(0).R.Name = Rebars(RebOptions(MyV)).Name
                    MyS.RStop(0).R.Standard = Rebars(RebOptions(MyV)).Standard
                    MyS.RStop(0).N = NbarsOptions(MyV)
                    OK = True
                End If

                If MyVP >= 0 Then

                    MyS.RSbot(0).R.Ast = Rebars(RebOptionsP(MyVP)).Ast
                    MyS.RSbot(0).R.D = Rebars(RebOptionsP(MyVP)).D
                    MyS.RSbot(0).R.Name = Rebars(RebOptionsP(MyVP)).Name
                    MyS.RSbot(0).R.Standard = Rebars(RebOptionsP(MyVP)).Standard
                    MyS.RSbot(0).N = NbarsOptionsP(MyVP)
                    OK = True
                End If


            End If
' This is the common exit. OK is True here only if at least one selection was written into MyS.
L0:

            ' Assigning to the function name sets the value returned to the caller.
            OptimizeConcreteSection = OK


        End Function
        ''' <summary>
        ''' Fills Aplaced, REBindex and NbarsPlaced in parallel, with one entry per admissible bar.
        ''' The bar filters match those of OptimizeConcreteSection. If no bar passes, the arrays are
        ''' left exactly as passed in.
        ''' </summary>
        Public Sub ReturnRequiredBarsAreaList(ByRef AsRequiredMin As Double, ByRef IsCircularB As Boolean, ByRef MySizeStandard As Integer, ByRef MinRebBot As Double, ByRef MaxRebBot As Double, ByRef MinReb As Double, ByRef MaxReb As Double, ByRef Aplaced() As Double, ByRef REBindex() As Integer, ByRef NbarsPlaced() As Integer, ByRef NbarsMinCircular As Integer, ByRef OptForceMinNoBars As Boolean, ByRef MinNoBars As Integer)
            Dim k As Integer
            Dim j As Integer
            Dim nOK As Integer = -1

            If IsCircularB = False Then
                For j = 0 To MOD_Concrete.Rebars.GetUpperBound(0)
                    If MySizeStandard = 0 Or MOD_Concrete.Rebars(j).Standard = MySizeStandard Or Math.Min(MOD_Concrete.Rebars(j).Standard, MySizeStandard) = 2 Then
                        If MOD_Concrete.Rebars(j).D >= MinRebBot And MOD_Concrete.Rebars(j).D <= MaxRebBot Then

                            If MOD_Concrete.Rebars(j).D >= MinReb And MOD_Concrete.Rebars(j).D <= MaxReb Then

                                nOK = nOK + 1
                                ' ReDim Preserve grows the arrays by one slot for each match while
                                ' keeping earlier entries. This keeps index nOK aligned across all
                                ' three arrays.
                                ReDim Preserve Aplaced(nOK)
                                ReDim Preserve REBindex(nOK)
                                ReDim Preserve NbarsPlaced(nOK)

                                REBindex(nOK) = j
                                ' Return_Nbars gives the bar count for the required area with this
                                ' bar's Ast. When OptForceMinNoBars is set, the count is raised to
                                ' MinNoBars. For example, a count of 3 with MinNoBars = 4 gives 4
                                ' bars and an area of 4·Ast.
                                NbarsPlaced(nOK) = Return_Nbars(AsRequiredMin, Rebars(j).Ast)


                                If OptForceMinNoBars = True Then
                                    NbarsPlaced(nOK) = Math.Max(NbarsPlaced(nOK), MinNoBars)

                                End If
                                Aplaced(nOK) = NbarsPlaced(nOK) * MOD_Concrete.Rebars(j).Ast

                            End If
                        End If


                    End If
                Next
            Else
                For k = 0 To MOD_Concrete.Rebars.GetUpperBound(0)
                    If MOD_Concrete.Rebars(k).Standard = MySizeStandard Or MySizeStandard = 0 Or Math.Min(MOD_Concrete.Rebars(k).Standard, MySizeStandard) = 2 Then
                        If MOD_Concrete.Rebars(k).D >= MinReb And MOD_Concrete.Rebars(k).D <= MaxReb Then
                            nOK = nOK + 1
                            ReDim Preserve Aplaced(nOK)
                            ReDim Preserve REBindex(nOK)
                            ReDim Preserve NbarsPlaced(nOK)

                            REBindex(nOK) = k
                            NbarsPlaced(nOK) = Return_Nbars(AsRequiredMin, Rebars(k).Ast)
                            ' Circular options are never below NbarsMinCircular bars, whether or
                            ' not the force option is set. OptimizeConcreteSection passes 6.
                            NbarsPlaced(nOK) = Math.Max(NbarsPlaced(nOK), NbarsMinCircular)
                            Aplaced(nOK) = NbarsPlaced(nOK) * MOD_Concrete.Rebars(k).Ast
                        End If
                    End If
                Next

            End If
        End Sub
        ''' <summary>
        ''' Sorts the three parallel arrays together in ascending order of MyArea, so each area
        ''' stays paired with its bar index and count. The arrays must already be allocated, because
        ''' GetUpperBound is called on MyArea.
        ''' </summary>
        Public Sub SortReinforcementOptionsList(ByRef MyRebIndex() As Integer, ByRef MyArea() As Double, ByRef Nrebars() As Integer, ByRef nMax As Integer)
            Dim i As Integer
            Dim j As Integer
            Dim N As Integer

            N = MyArea.GetUpperBound(0)

            ' An upper bound of 0 means there is a single option, so nothing needs sorting or
            ' trimming.
            If N = 0 Then Exit Sub

            ' This is an exchange sort. After pass i, position i holds the smallest remaining
            ' area. Equal areas are not swapped.
            For i = 0 To N - 1
                For j = i + 1 To N
                    If MyArea(j) < MyArea(i) Then
                        SwapValues(MyArea(j), MyArea(i))
                        SwapValues(MyRebIndex(j), MyRebIndex(i))
                        SwapValues(Nrebars(j), Nrebars(i))

                    End If
                Next
            Next

            ' nMax is the last index kept, not a count. For example, nMax = 10 keeps up to 11
            ' options, and 15 options are cut to the 11 smallest.
            If N > nMax Then
                ReDim Preserve MyArea(nMax)
                ReDim Preserve MyRebIndex(nMax)
                ReDim Preserve Nrebars(nMax)


            End If

        End Sub
        ''' <summary>
        ''' Builds one display line per option at the same index, so a position chosen in the list
        ''' maps straight back to RebIndex and Nbars.
        ''' </summary>
        Public Sub GenerateReinforcementOptionStrings(ByRef MyArea() As Double, ByRef Nbars() As Integer, ByRef RebIndex() As Integer, ByRef MyI As ProjectInformation, ByRef MyDesList() As String)
            Dim i As Integer
            Dim N As Integer

            N = MyArea.GetUpperBound(0)
            ReDim MyDesList(N)

            For i = 0 To N
                MyDesList(i) = GenerateSimpleReinformentOptionString(MyArea(i), Nbars(i), MOD_Concrete.Rebars(RebIndex(i)), MyI)
            Next
        End Sub
        ''' <summary>
        ''' Produces text of the form "Asteel= &lt;area&gt; &lt;unit&gt;", padded to Code_EC2_Finish
        ''' characters, then ": Reinforcement= &lt;n&gt; &lt;name&gt; bars". The padding puts the
        ''' reinforcement part in the same column for areas of different length.
        ''' </summary>
        Public Function GenerateSimpleReinformentOptionString(ByRef MyArea As Double, ByRef Nbars As Integer, ByRef R As MOD_Concrete.Rebar, ByRef MyI As ProjectInformation) As String
            Dim ss As String = ""
            ss = "Asteel= " & Math.Round(MyArea, MyI.RoundA) & " " & MyI.UnitA

            ss = ss.PadRight(Code_EC2_Finish)
            ss = ss & ": Reinforcement= " & Nbars & " " & R.Name & " bars"
            GenerateSimpleReinformentOptionString = ss
        End Function
        Public Function Return_CRDC(ByRef gc As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim cRd As Double


            ' The coefficient is 0.18 divided by the partial factor. For example, gc = 1.5 gives
            ' cRd = 0.12.
            cRd = 0.18 / gc


            TempS = TempS & "CRd,c = 0.18 γc = " & cRd & vbCrLf

            If Version_Show_Equations Then
                ' The XML fraction row is added only when Version_Show_Equations is set. The
                ' plain-text line in TempS is added every time.
                MyXML.Add_TwoParameterFraction("C", "Rd,c", "0.18", "", GREEK_GAMMA, "c", Math.Round(cRd, 3), " ")

            End If

            Return_CRDC = cRd

        End Function
        ''' <summary>
        ''' Computes the size factor k = 1 + √(200/d), capped at 2. For example, d = 400 gives 1 +
        ''' √0.5 ≈ 1.707. Any d of 200 or less reaches the cap, because √(200/d) is then at least 1.
        ''' </summary>
        Public Function Return_k_shear_beams(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation,
                                               ByRef MyXML As MyXML_Result) As Double
            Dim d As Double
            Dim F As Double

            d = Return_D(MyCE)

            ' The UnitConvert ratio and the factor 10 rescale d before it is compared with 200.
            ' The XML output labels this value d(mm).
            d = d * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(1).D
            d = d * 10


            F = 1 + Math.Sqrt(200 / d)

            F = Math.Min(F, 2)

            TempS = TempS & "k=1+√(200/d) = " & Math.Round(F, 3) & " " & MyI.UnitMM & vbCrLf


            If Version_Show_Equations Then

                MyXML.MyRow.Add("<row><c><x v='k =" & " 1 + '/></c>" &
                                "<f v='1'><n><x v='200" & "'/></n>" &
                                "<d><x v='d(mm)" & "'/></d></f>" &
                                "<c><x v=' = " & Math.Round(F, 3) & "'/></c></row>")

            End If

            Return_k_shear_beams = F

        End Function

        ''' <summary>
        ''' Computes σcp = N/Ac. N is divided by MyI.ConvE, and the area is multiplied by MyI.ConvAE
        ''' before division. For a circular section, Ac uses H/2 as the radius r. For a rectangular
        ''' one, Ac is Tw·d.
        ''' </summary>
        Public Function return_SCP(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef N As Double) As Double
            Dim sCP As Double
            Dim D As Double
            Dim bw As Double

            D = Return_D(MyCE)


            If MyCE.Type = ConcreteSectionType.Circular Then
                bw = MyCE.H / 2
            Else
                bw = MyCE.Tw

            End If


            'sCP=NEd/Ac
            If MyCE.Type = ConcreteSectionType.Circular Then
                ' With H = 0.6, the radius is 0.3 and Ac = 0.3·0.3·π ≈ 0.283, before the ConvAE
                ' scaling.
                sCP = N / MyI.ConvE / (bw * bw * Math.PI * MyI.ConvAE)
                TempS = TempS & "Scp = N/Ac = N/(r*r*π)= " & Math.Round(sCP, 3) & " " & MyI.UnitE & vbCrLf

                If Version_Show_Equations Then
                    Dim strout = "<row><c><x v='S'/><s v='cp'/><x v=' = '/></c>" &
              "<f v='0'><n><x v='N'/></n>" &
              "<d><x v='A'/><s v='c'/></d></f>"


                    strout = strout + "<c><x v=' = '/></c>" &
                                "<f v='0'><n><x v='N'/></n>" &
                                "<d><x v='r · r · π'/></d></f>" &
                                "<c><x v=' = " & Math.Round(sCP, 3) & MyI.UnitE & "'/></c></row>"

                    MyXML.MyRow.Add(strout)

                End If

            Else
                sCP = N / MyI.ConvE / (bw * D * MyI.ConvAE)

                TempS = TempS & "Scp = N/Ac = N/(bw*d)= " & Math.Round(sCP, 3) & " " & MyI.UnitE & vbCrLf

                If Version_Show_Equations Then
                    Dim strout = "<row><c><x v='S'/><s v='cp'/><x v=' = '/></c>" &
              "<f v='0'><n><x v='N'/></n>" &
              "<d><x v='A'/><s v='c'/></d></f>"


                    strout = strout + "<c><x v=' = '/></c>" &
                                "<f v='0'><n><x v='N'/></n>" &
                                "<d><x v='b'/><s v='w'/><x v=' · d'/></d></f>" &
                                "<c><x v=' = " & Math.Round(sCP, 3) & MyI.UnitE & "'/></c></row>"

                    MyXML.MyRow.Add(strout)

                End If


            End If


            return_SCP = sCP


        End Function
        ''' <summary>
        ''' Returns the bar count times the single-bar area of the first layer on the chosen side.
        ''' For example, 4 bars of Ast 3.14 give 12.56.
        ''' </summary>
        Public Function Return_As_placed(ByRef MyCE As ConcreteSection, ByRef ReturnTOP As Boolean) As Double
            Dim N As Integer
            Dim D As Double
            Select Case ReturnTOP
                Case False
                    N = MyCE.RSbot(0).N
                    D = MyCE.RSbot(0).R.Ast
                Case True
                    N = MyCE.RStop(0).N
                    D = MyCE.RStop(0).R.Ast

            End Select

            Return_As_placed = N * D

        End Function
        ''' <summary>
        ''' Computes the longitudinal ratio ρl from the steel placed on the chosen side. The
        ''' denominator is r²π for circular sections and bw·d otherwise. The result is capped at
        ''' 0.02.
        ''' </summary>
        Public Function Return_pl(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim D As Double
            Dim Aslongitudinal_main As Double
            Dim bw As Double

            D = Return_D(MyCE)
            If MyCE.Type = ConcreteSectionType.Circular Then
                bw = MyCE.H / 2
            Else
                bw = MyCE.Tw

            End If
            Aslongitudinal_main = Return_As_placed(MyCE, IsTopReinforcement)

            Dim pl As Double

            If MyCE.Type = ConcreteSectionType.Circular Then
                'pl = Asl/(r*r*π) less than 2%
                pl = Aslongitudinal_main / (bw * bw * Math.PI)
                pl = Math.Min(pl, 2 / 100)
            Else
                'pl=Asl/(bw*d) less than 2%

                pl = Aslongitudinal_main / (bw * D)
                pl = Math.Min(pl, 2 / 100)


            End If


            If MyCE.Type = ConcreteSectionType.Circular Then
                TempS = TempS & "Pl = Asl/(r*r*π)= " & Math.Round(pl, 3) & vbCrLf
                If Version_Show_Equations Then

                    Dim strout = "<row><c><x v='P'/><s v='l'/><x v=' = '/></c>" &
              "<f v='0'><n><x v='Asl'/></n>" &
              "<d><x v='r · r · π'/></d></f>" &
              "<c><x v=' = " & Math.Round(pl, 3) & "'/></c></row>"

                    MyXML.MyRow.Add(strout)

                End If
            Else
                TempS = TempS & "Pl = Asl/(bw*d)= " & Math.Round(pl, 3) & vbCrLf
                If Version_Show_Equations Then

                    Dim strout = "<row><c><x v='P'/><s v='l'/><x v=' = '/></c>" &
              "<f v='0'><n><x v='Asl'/></n>" &
              "<d><x v='b'/><s v='w'/><x v=' · d'/></d></f>" &
              "<c><x v=' = " & Math.Round(pl, 3) & "'/></c></row>"

                    MyXML.MyRow.Add(strout)

                End If

            End If


            Return_pl = pl


        End Function
        ''' <summary>
        ''' Returns the absolute axial force from Load_Max. Type 0 always reads entry 0. Type 1
        ''' reads entry 0 or 1 according to Section_Index. Any other type or index leaves the result
        ''' at the Double default of 0.
        ''' </summary>
        Public Function Return_AxialLoad_N(ByRef MyCE As ConcreteElement, ByRef Section_Index As Integer) As Double
            Select Case MyCE.Type
                Case 0
                    Return_AxialLoad_N = Math.Abs(MyCE.Load_Max(0).N)
                Case 1

                    Select Case Section_Index
                        Case 1
                            Return_AxialLoad_N = Math.Abs(MyCE.Load_Max(1).N)
                        Case 0
                            Return_AxialLoad_N = Math.Abs(MyCE.Load_Max(0).N)
                    End Select

            End Select

        End Function

#End Region
    End Class
End Module
