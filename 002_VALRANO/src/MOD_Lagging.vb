''' <summary>Lagging between soldier piles: the timber and concrete lagging sections, the analysis options and the lagging design.</summary>
Module MOD_Lagging

    ''' <summary>Timber lagging section of thickness Thick.</summary>
    Public Class TimberLagging
        Public Name As String = ""
        Public Thick As Double
        Public Fb As Double
        Public Fv As Double
        Public TimberMat_Index As Integer

        ''' <summary>Takes the allowable bending and shear stresses from the timber material.</summary>
        Public Sub SetProperties(ByRef MyI As ProjectInformation, ByRef M As MOD_Materials.StructuralMaterial)
            Fb = M.Fb
            Fv = M.Fv
        End Sub
    End Class

    ''' <summary>Concrete lagging: a concrete section MySlab spanning between piles, with arching angle ArchAngle (degrees).</summary>
    Public Class ConcreteLagging
        Public Name As String = ""
        Public MySlab As New MOD_ConcreteSections.ConcreteSection(MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)
        Public ArchAngle As Double
    End Class

    ''' <summary>
    ''' Options of the lagging analysis of a wall: pressure reduction for arching, the clear span
    ''' used, and the design factor.
    ''' </summary>
    Public Class LaggingAnalysisSettings
        Public UseArchingReduction As Boolean = True
        Public ReductionFactor As Double = 1.0
        Public UseClearSpan As Boolean = True
        Public MomentCoefficient As Double = 8.0
        Public ShearCoefficient As Double = 2.0

        Public Sub CopyTo(ByRef L2 As LaggingAnalysisSettings)
            If L2 Is Nothing Then L2 = New LaggingAnalysisSettings
            L2.UseArchingReduction = UseArchingReduction
            L2.ReductionFactor = ReductionFactor
            L2.UseClearSpan = UseClearSpan
            L2.MomentCoefficient = MomentCoefficient
            L2.ShearCoefficient = ShearCoefficient
        End Sub

        Public Overloads Function Equals(ByRef L2 As LaggingAnalysisSettings) As Boolean
            If L2 Is Nothing Then Return False
            Return UseArchingReduction = L2.UseArchingReduction AndAlso ReductionFactor = L2.ReductionFactor AndAlso UseClearSpan = L2.UseClearSpan AndAlso
                   MomentCoefficient = L2.MomentCoefficient AndAlso ShearCoefficient = L2.ShearCoefficient
        End Function

        Public Overloads Function ToString(ByRef DIVS As String) As String
            Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Return CStr(UseArchingReduction) & DIVS & ReductionFactor.ToString(Inv) & DIVS & CStr(UseClearSpan) & DIVS &
                   MomentCoefficient.ToString(Inv) & DIVS & ShearCoefficient.ToString(Inv) & vbCrLf
        End Function

        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef n As Integer, ByRef MyVER As Double)
            Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            UseArchingReduction = CBool(ModMain.GetTextToCharNew(e, n, DIVS))
            ReductionFactor = Double.Parse(ModMain.GetTextToCharNew(e, n, DIVS), Inv)
            UseClearSpan = CBool(ModMain.GetTextToCharNew(e, n, DIVS))
            MomentCoefficient = Double.Parse(ModMain.GetTextToCharNew(e, n, DIVS), Inv)
            ShearCoefficient = Double.Parse(ModMain.GetTextToCharNew(e, n, vbCrLf), Inv)
        End Sub

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            w.WriteStartElement(ElementName)
            w.WriteAttributeString("ID", ID)
            MOD_Footings.WriteFieldsXML(w, Me)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef node As System.Xml.XmlNode)
            If node Is Nothing Then Exit Sub
            For Each c As System.Xml.XmlNode In node.ChildNodes
                MOD_Footings.ReadFieldXML(c, Me)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Designs the lagging of wall section Wsec in stage MyN: the lagging between the piles carries
    ''' the apparent (total) pressure of the stage, reduced for arching, over the clear span; the
    ''' timber or concrete lagging section is checked in bending and shear (times the driving earth
    ''' factor when UseWfactor).
    ''' </summary>
    Public Sub Lagging_Design(ByRef Wres As WallResults, ByVal MyN As Integer, ByRef ST As Stage, ByRef TimberSections() As TimberLagging, ByRef ConcreteSections() As ConcreteLagging,
                              ByRef MyI As ProjectInformation, ByVal UseWfactor As Boolean, ByVal DriveEarthFactor As Double, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep)
        If Wres Is Nothing OrElse Wsec Is Nothing OrElse Wres.LagM Is Nothing OrElse MyN > Wres.LagM.GetUpperBound(0) Then Exit Sub
        Dim Opt As LaggingAnalysisSettings = If(Wsec.Lag_Settings, New LaggingAnalysisSettings)
        ' Span between the soldier piles (clear span without the pile width).
        Dim Span As Double = Wsec.S
        If Opt.UseClearSpan Then Span = Math.Max(Wsec.S - Wsec.W * MyI.ConvDX, 0)
        Wres.LagSpan = Span
        ' Design pressure: the largest total pressure on the wall above the excavation in this stage.
        Dim p As Double = 0
        Dim Exc As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        Try
            Exc = Math.Min(Exc, ST.SurfaceR(0).Y)
        Catch ex As Exception
        End Try
        If Wres.TotalApparentEnv IsNot Nothing AndAlso MyN <= Wres.TotalApparentEnv.GetUpperBound(0) AndAlso Wres.TotalApparentEnv(MyN) IsNot Nothing AndAlso Wres.TotalApparentEnv(MyN).PressI IsNot Nothing Then
            For j As Integer = 0 To Math.Min(Wres.EL.GetUpperBound(0), Wres.TotalApparentEnv(MyN).PressI.GetUpperBound(0))
                If Wres.EL(j) >= Exc Then p = Math.Max(p, Math.Max(Wres.TotalApparentEnv(MyN).PressI(j), Wres.TotalApparentEnv(MyN).PressJ(j)))
            Next
        Else
            For j As Integer = 0 To Wres.EL.GetUpperBound(0)
                If Wres.EL(j) >= Exc Then p = Math.Max(p, Math.Abs(Wres.TpresI(j, MyN) + Wres.QpresI(j, MyN)))
            Next
        End If
        If Opt.UseArchingReduction Then p *= Opt.ReductionFactor
        If UseWfactor AndAlso DriveEarthFactor > 0 Then p *= DriveEarthFactor
        Dim M As Double = p * Span * Span / Math.Max(Opt.MomentCoefficient, 0.000001)
        Dim V As Double = p * Span / Math.Max(Opt.ShearCoefficient, 0.000001)
        Wres.LagPressure(MyN) = p
        Wres.LagP(MyN) = p
        Wres.LagM(MyN) = M
        Wres.LagV(MyN) = V
        ' Capacities per unit height of the lagging section.
        Dim Mcap As Double = 0, Vcap As Double = 0
        Select Case Wsec.LagType
            Case 0
                If TimberSections IsNot Nothing AndAlso Wsec.LagIndex_Timber >= 0 AndAlso Wsec.LagIndex_Timber <= TimberSections.GetUpperBound(0) AndAlso TimberSections(Wsec.LagIndex_Timber) IsNot Nothing Then
                    Dim T As TimberLagging = TimberSections(Wsec.LagIndex_Timber)
                    Dim tt As Double = T.Thick * MyI.ConvDX
                    Mcap = T.Fb * MyI.ConvFY / (MyI.ConvDX * MyI.ConvDX) * tt * tt / 6
                    Vcap = T.Fv * MyI.ConvFY / (MyI.ConvDX * MyI.ConvDX) * tt * 2 / 3
                End If
            Case 2
                Dim tt As Double = Wsec.Lag_SteelT * MyI.ConvDX
                Dim fy As Double = Wsec.Lag_SteelFy * MyI.ConvFY / (MyI.ConvDX * MyI.ConvDX)
                Mcap = 0.6 * fy * tt * tt / 6
                Vcap = 0.4 * fy * tt
            Case 1
                If ConcreteSections IsNot Nothing AndAlso Wsec.LagIndex_Conc >= 0 AndAlso Wsec.LagIndex_Conc <= ConcreteSections.GetUpperBound(0) AndAlso ConcreteSections(Wsec.LagIndex_Conc) IsNot Nothing Then
                    Dim C As ConcreteLagging = ConcreteSections(Wsec.LagIndex_Conc)
                    Dim h As Double = C.MySlab.h * MyI.ConvDX
                    Dim fc As Double = C.MySlab.Fc * MyI.ConvFY / (MyI.ConvDX * MyI.ConvDX)
                    ' Plain concrete in flexure (modulus of rupture 0.6 sqrt-free: 0.1 fc) and shear.
                    Mcap = 0.1 * fc * h * h / 6
                    Vcap = 0.1 * fc * h * 2 / 3
                End If
        End Select
        Wres.LagMcap(MyN) = Mcap
        Wres.LagVcap(MyN) = Vcap
        Wres.LagFSm(MyN) = If(M > 0, Mcap / M, 100)
        Wres.LagFSv(MyN) = If(V > 0, Vcap / V, 100)
    End Sub

End Module
