Module MOD_HeelBlocks

    ''' <summary>
    ''' A concrete heel block that takes the end of rakers: a trapezoid in section, its top centred
    ''' at (X, Z), Btop wide at the top, Bbot at the bottom, Height deep, Width long (IsContinuous:
    ''' a strip, S the spacing of the blocks otherwise). Cadh is the base adhesion as a fraction of
    ''' the soil cohesion, DFRP the base friction as a fraction of the soil friction angle and
    ''' PassiveHeffect the multiplier on the passive pressure in front of the block.
    ''' </summary>
    Public Class HeelBlock
        Public Tag As String = ""
        Public Name As String = "Heelblock"
        Public X As Double
        Public Z As Double
        Public Btop As Double = 3
        Public Bbot As Double = 2.5
        Public Height As Double = 2.5
        Public Width As Double = 1
        Public S As Double = 1
        Public IsContinuous As Boolean = True
        Public Cadh As Double = 0.5
        Public DFRP As Double = 0.667
        Public PassiveHeffect As Double = 1.5
        Public ConcIndex As Integer = 0
        Public IsActive() As Boolean = New Boolean(0) {}
        ''' <summary>Corners of the section: top left, top right, bottom right, bottom left.</summary>
        Public Points() As ModMain.Dpoint = New ModMain.Dpoint(-1) {}
        Public MyDetect As New MOD_NewDrawingFunctions.DetectionPath

        ' results per stage (HeelBlocks_Analyze): raker forces on the block and sliding check
        Public Hforce() As Double = New Double(0) {}
        Public Vforce() As Double = New Double(0) {}
        Public Hresist() As Double = New Double(0) {}
        Public FS_Sliding() As Double = New Double(0) {}

        Public Sub New()
        End Sub

        ''' <summary>A block with a stage array for stages 0..1 when HasStages, and the given tag.</summary>
        Public Sub New(ByVal HasStages As Boolean, ByVal MyTag As String)
            Tag = MyTag
            ResetStages(If(HasStages, 1, 0))
            ResetResults(If(HasStages, 1, 0))
            ResetPoints()
        End Sub

        ''' <summary>Sizes the stage array to stages 0..nStages, keeping the flags it had.</summary>
        Public Sub ResetStages(ByVal nStages As Integer)
            If nStages < 0 Then nStages = 0
            ReDim Preserve IsActive(nStages)
        End Sub

        Public Sub ResetResults(ByVal nStages As Integer)
            If nStages < 0 Then nStages = 0
            ReDim Hforce(nStages) : ReDim Vforce(nStages) : ReDim Hresist(nStages) : ReDim FS_Sliding(nStages)
        End Sub

        ''' <summary>The four corners from X, Z, Btop, Bbot and Height.</summary>
        Public Sub ResetPoints()
            ReDim Points(3)
            Points(0).X = X - Btop / 2 : Points(0).Y = Z
            Points(1).X = X + Btop / 2 : Points(1).Y = Z
            Points(2).X = X + Bbot / 2 : Points(2).Y = Z - Height
            Points(3).X = X - Bbot / 2 : Points(3).Y = Z - Height
        End Sub

        ''' <summary>Section area times the length the block stands for (Width, or S for a strip).</summary>
        Public Function Volume() As Double
            Return 0.5 * (Btop + Bbot) * Height * If(IsContinuous, S, Width)
        End Function
    End Class

    ''' <summary>
    ''' Sliding check of every heel block in every stage where it is active: the raker forces of
    ''' the connected supports (axial Fx at their angle) against base friction
    ''' (W + V)·tan(DFRP·φ) + Cadh·c·Bbot·L and the passive resistance PassiveHeffect·½·Kp·γ·Height²·L
    ''' of the soil at the block base. FS_Sliding = resistance / horizontal force (1000 unloaded).
    ''' </summary>
    Public Sub HeelBlocks_Analyze(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MySoils() As MODsoils.Soil, ByRef CodeCounter As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS Is Nothing OrElse DS.HeelBlocks.Count = 0 Then Exit Sub
        Dim nSt As Integer = DS.GetNumberOfStages
        Dim MyI As ProjectInformation = DS.ProjectInfo
        Dim ConvG As Double = If(MyI.ConvG > 0, MyI.ConvG, 1.0#)
        Dim MyB As Boring = Nothing
        If P3 IsNot Nothing AndAlso DS.BoringIndex >= 0 AndAlso DS.BoringIndex < P3.Borings.Count Then MyB = P3.Borings(DS.BoringIndex)

        For ib As Integer = 0 To DS.HeelBlocks.Count - 1
            Dim HB As HeelBlock = DS.HeelBlocks(ib)
            HB.ResetPoints()
            HB.ResetResults(nSt)
            Dim L As Double = If(HB.IsContinuous, HB.S, HB.Width)
            Dim gC As Double = 0
            If P3 IsNot Nothing AndAlso P3.Concrete IsNot Nothing AndAlso HB.ConcIndex >= 0 AndAlso HB.ConcIndex <= P3.Concrete.GetUpperBound(0) Then gC = P3.Concrete(HB.ConcIndex).g
            Dim W As Double = 0.5 * (HB.Btop + HB.Bbot) * HB.Height * L * gC * ConvG

            For MyN As Integer = 0 To nSt
                If HB.IsActive Is Nothing OrElse MyN > HB.IsActive.GetUpperBound(0) OrElse Not HB.IsActive(MyN) Then Continue For
                Dim H As Double = 0, V As Double = 0
                For Each Sup As MOD_Supports.Support In DS.Supports
                    If Not Sup.IsConnectedToHeelBlock OrElse Sup.HeelBlockConnectionIndex <> ib Then Continue For
                    If Sup.Fx Is Nothing OrElse MyN > Sup.Fx.GetUpperBound(0) Then Continue For
                    Dim a As Double = Sup.Angle * Math.PI / 180
                    H += Math.Abs(Sup.Fx(MyN) * Math.Cos(a))
                    V += Math.Abs(Sup.Fx(MyN) * Math.Sin(a))
                Next

                Dim S As MODsoils.Soil = Nothing
                If MySoils IsNot Nothing Then
                    Try
                        S = SoilAt_XYZ(MyN, HB.X, HB.Z - HB.Height, DS, MyB, MySoils, Nothing, False, DS.UseCustomLineMode, False, False, Nothing, P3)
                    Catch ex As Exception
                        S = Nothing
                    End Try
                End If
                Dim R As Double = 0
                If S IsNot Nothing Then
                    Dim Fr As Double = S.FR * Math.PI / 180
                    Dim c As Double = If(S.IsUndrained, S.Su, S.C) * If(MyI.ConvC > 0, MyI.ConvC, 1.0#)
                    Dim Kp As Double = Math.Tan(Math.PI / 4 + Fr / 2) ^ 2
                    R = (W + V) * Math.Tan(HB.DFRP * Fr) + HB.Cadh * c * HB.Bbot * L
                    R += HB.PassiveHeffect * 0.5 * Kp * S.Gt * ConvG * HB.Height ^ 2 * L
                Else
                    R = 0
                End If
                HB.Hforce(MyN) = H
                HB.Vforce(MyN) = V
                HB.Hresist(MyN) = R
                HB.FS_Sliding(MyN) = If(H > 0, R / H, 1000)
            Next
        Next
    End Sub

End Module
