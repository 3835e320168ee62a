Partial Module MOD_Concrete

    ''' <summary>
    ''' Moment capacity of a secant pile wall whose primary piles hold steel beams and whose
    ''' secondary piles are reinforced: the steel beam capacity (SPTC_WALL_Mcapacity, divided by
    ''' FS_STR_WALL as the steel results are) plus the design capacity of the secondary piles from
    ''' their interaction envelope in pure bending, times the number of secondary piles per beam.
    ''' The positive capacity goes to MultL, the negative one to MultR.
    ''' </summary>
    Public Sub SECANT_BEAM_REINF_WALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByVal MyU As Integer,
                                                ByVal Windex As Integer, ByRef DS As DesignSection, ByVal FS_STR_WALL As Double,
                                                ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef CC As ConcreteCode,
                                                ByRef MyWsec As Wall, ByVal PHI_GFRP As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        SPTC_WALL_Mcapacity(MyN, MyW, MyST, MySP, MyP, MyU, Windex, DS, FS_STR_WALL, MyWsec)
        If FS_STR_WALL <= 0 Then FS_STR_WALL = 1.0#
        Dim MyI As ProjectInformation = DS.ProjectInfo

        Dim Mp As Double = 0, Mn As Double = 0
        If MyWsec.SecondaryPile IsNot Nothing Then
            Dim D As New MOD_ConcreteDetailSection.ConcreteDetailedSection
            D.SetFromConcreteSection(MyWsec.SecondaryPile, 0, True, True, True, 0, True, 1, MCONC, MREB, MyI)
            D.GenerateEnvelope(MREB, MCONC, MyWsec.SecondaryPile, CC, PHI_GFRP, MyI, False)
            D.DetermineAllowableMomentsFromEnvelope(Mp, Mn, 0, True)
        End If
        Dim nPiles As Integer = 1
        If MyWsec.Secant_MultipleEmptyPiles Then nPiles = Math.Max(1, MyWsec.Secant_NemptyPiles)
        Mp = Math.Max(Mp, 0) * nPiles
        Mn = Math.Abs(Mn) * nPiles

        For a As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(a, MyN) Then Continue For
            MyW.MultL(a, MyN) = MyW.MultL(a, MyN) / FS_STR_WALL + Mp
            MyW.MultR(a, MyN) = MyW.MultR(a, MyN) / FS_STR_WALL + Mn
            If MyW.MyXML IsNot Nothing Then MyW.MyXML(a, MyN).Add_SimpleEqual("Moment capacity of the reinforced secondary piles M", "cap", Math.Round(Mp, MyI.RoundM), MyI.UnitM)
        Next
    End Sub

End Module
