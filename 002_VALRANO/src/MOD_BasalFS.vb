''' <summary>Basal stability of an excavation and the combined settlements of two walls.</summary>
Module MOD_BasalFS

    ''' <summary>
    ''' Basal stability safety factor of stage ST for wall MyW (Terzaghi / Bjerrum-Eide form for a
    ''' wide cut): FS = 5.7 Su / svtBOT, with svtBOT the total vertical stress at the excavation level
    ''' on the retained side and Su the average undrained strength of the undrained clays below the
    ''' excavation down to the first rock layer or the model bottom (FS 100, the check not applying,
    ''' where there is none). dBase returns that depth below the excavation. The steps
    ''' are added to Comm and, with OptRecord, to MyXML.
    ''' </summary>
    Public Function Calculate_BasalFSIndex_Basic(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyB As Boring,
                                                 ByRef ST As Stage, ByRef STcode As Stage, ByRef GWT As Object,
                                                 ByRef MyI As ProjectInformation, ByRef SL() As Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                 ByRef DS As DesignSection, ByRef dBase As Double, ByRef UseCustomLineMode As Boolean,
                                                 ByRef Comm As String, ByVal Tab As String, ByVal OptRecord As Boolean,
                                                 ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As MOD_WallTemplate.WallInstance,
                                                 ByRef P3 As Project3D_Deep) As Double
        Dim ELexc, ELtop, H As Double
        Dim Side, iTop, iExc As Integer
        MOD_DeepCalculator.SetExcavationLevelsAndIndexes(ST, MyW, ELexc, ELtop, H, Side, iTop, iExc)
        If Side = 0 Then Side = ST.DR_Side

        Dim svtBOT As Double = If(Side <= 0, MyW.SvTL(iExc, MyN), MyW.SvTR(iExc, MyN))

        ' depth below the excavation to the first rock layer, or to the model bottom
        Dim ELbase As Double = MyI.Bottom
        Dim X As Double = If(Winst IsNot Nothing, Winst.X, 0.0#)
        Const nPts As Integer = 40
        Dim dz As Double = (ELexc - ELbase) / nPts
        Dim SuSum As Double = 0
        Dim nSu As Integer = 0
        If dz > 0 Then
            For k As Integer = 0 To nPts
                Dim EL As Double = ELexc - k * dz
                Dim S As Soil = Nothing
                Try
                    S = ModMain.SoilAt_XYZ(MyN, X, EL, ST, MyB, Winst, SL, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
                Catch ex As Exception
                    S = Nothing
                End Try
                If S Is Nothing Then Continue For
                If S.SoilType = 5 Then
                    ELbase = EL
                    Exit For
                End If
                ' only a clay flagged undrained has an undrained strength; drained soils are left out
                If S.SoilType <> 1 OrElse Not S.IsUndrained Then Continue For
                SuSum += S.Su * MyI.ConvC
                nSu += 1
            Next
        End If
        dBase = Math.Max(0.0#, ELexc - ELbase)
        Dim SuAvg As Double = If(nSu > 0, SuSum / nSu, 0.0#)

        Dim FS As Double
        If svtBOT > 0 AndAlso nSu > 0 Then
            FS = 5.7 * SuAvg / svtBOT
        Else
            FS = 100.0#
        End If

        Comm &= Tab & "Basal stability: average Su below excavation = " & Math.Round(SuAvg, 3) & MyI.UnitS &
                ", svtBOT = " & Math.Round(svtBOT, 3) & MyI.UnitS & ", FS = 5.7 x Su / svtBOT = " & Math.Round(FS, 3) & vbCrLf
        If OptRecord AndAlso MyXML IsNot Nothing Then
            MyXML.Add_SimpleEqual("S", "u.avg", Math.Round(SuAvg, 3), MyI.UnitS & " average undrained strength below the excavation")
            MyXML.Add_SimpleEqual(GREEK_Sigma, "vt.Bot", Math.Round(svtBOT, 3), MyI.UnitS & " total vertical stress at the excavation level")
        End If
        Return FS
    End Function

    ''' <summary>
    ''' With a right wall, the settlement troughs of the two walls are superposed: every trough
    ''' point of one wall gets the settlement of the other wall's trough at the same X (linear
    ''' between its points, zero outside it). With UpdateMax the largest settlement of each stage
    ''' is set again.
    ''' </summary>
    Public Sub Combine_Settlements_DS(ByRef DS As DesignSection, ByVal UpdateMax As Boolean)
        If DS Is Nothing OrElse DS.Staging.Count < 2 Then Exit Sub
        For n As Integer = 0 To DS.GetNumberOfStages()
            Dim A As Stage = DS.Staging(0).S(n)
            Dim B As Stage = DS.Staging(1).S(n)
            If Not (A.SETTL_Calculated AndAlso B.SETTL_Calculated) Then Continue For
            If A.SETTL_xy Is Nothing OrElse B.SETTL_xy Is Nothing OrElse A.SETTL_dv Is Nothing OrElse B.SETTL_dv Is Nothing Then Continue For
            Dim dvA() As Double = CType(A.SETTL_dv.Clone(), Double())
            Dim dvB() As Double = CType(B.SETTL_dv.Clone(), Double())
            For k As Integer = 0 To Math.Min(A.SETTL_xy.GetUpperBound(0), A.SETTL_dv.GetUpperBound(0))
                A.SETTL_dv(k) = dvA(k) + TroughAt(A.SETTL_xy(k).X, B.SETTL_xy, dvB)
            Next
            For k As Integer = 0 To Math.Min(B.SETTL_xy.GetUpperBound(0), B.SETTL_dv.GetUpperBound(0))
                B.SETTL_dv(k) = dvB(k) + TroughAt(B.SETTL_xy(k).X, A.SETTL_xy, dvA)
            Next
            If UpdateMax Then
                For Each S As Stage In {A, B}
                    Dim M As Double = 0
                    For Each v As Double In S.SETTL_dv
                        M = Math.Max(M, v)
                    Next
                    S.SETTL_Max = M
                    S.SETTL_Dvsmax = M
                Next
            End If
        Next
    End Sub

    ''' <summary>The settlement of the trough (P, dv) at X: linear between its points, 0 outside.</summary>
    Private Function TroughAt(ByVal X As Double, ByRef P() As Dpoint, ByRef dv() As Double) As Double
        Dim n As Integer = Math.Min(P.GetUpperBound(0), dv.GetUpperBound(0))
        For k As Integer = 1 To n
            Dim x0 As Double = P(k - 1).X, x1 As Double = P(k).X
            If (X - x0) * (X - x1) <= 0 AndAlso x1 <> x0 Then
                Return dv(k - 1) + (dv(k) - dv(k - 1)) * (X - x0) / (x1 - x0)
            End If
        Next
        Return 0.0#
    End Function

End Module
