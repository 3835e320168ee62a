Module MOD_ToeBaseResistance

    ''' <summary>
    ''' End-bearing resistance of the wall toe, used in the toe checks when the stage sets
    ''' UseBaseResistanceInToeFS: the strip bearing capacity q = c·Nc + σv·Nq of the soil at the
    ''' wall tip (Nq = e^(π·tanφ)·tan²(45° + φ/2), Nc = (Nq − 1)·cotφ, 5.14 for φ = 0), with the
    ''' vertical stress of the lower of the two sides, times the wall width. Per unit length of wall.
    ''' </summary>
    Public Class ToeBaseResistanceCalculator

        Public Function BaseResistance(ByVal MyN As Integer, ByRef MyST As Object, ByRef MyW As MOD_WallTemplate.WallResults, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                       ByRef MyB As Object, ByVal Windex As Integer, ByRef MySoils() As MODsoils.Soil, ByRef TempUserCode As Object,
                                       ByRef MyXML As MyXML_Result, ByVal RecordXML As Boolean, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef P3 As Object) As Double
            If MyW Is Nothing OrElse MyW.EL Is Nothing OrElse Winst Is Nothing Then Return 0
            Dim iT As Integer = MyW.Nd()
            Dim Sv As Double = Double.MaxValue, Fr As Double, c As Double, Found As Boolean
            For Each Sp() As ModMain.SoilSpring In {MyW.SpLJ, MyW.SpRJ}
                If Sp Is Nothing OrElse iT > Sp.GetUpperBound(0) Then Continue For
                Dim S As ModMain.SoilSpring = Sp(iT)
                If S.Sv Is Nothing OrElse MyN > S.Sv.GetUpperBound(0) Then Continue For
                If S.IsActive IsNot Nothing AndAlso Not S.IsActive(MyN) Then Continue For
                If S.Sv(MyN) < Sv Then
                    Sv = S.Sv(MyN) : Fr = S.Fr(MyN) : c = S.c(MyN) : Found = True
                End If
            Next
            If Not Found Then Return 0
            Sv = Math.Max(0, Sv)

            Dim Nq As Double = Math.Exp(Math.PI * Math.Tan(Fr)) * Math.Tan(Math.PI / 4 + Fr / 2) ^ 2
            Dim Nc As Double = If(Fr > 0.000001, (Nq - 1) / Math.Tan(Fr), 5.14)
            Dim q As Double = c * Nc + Sv * Nq
            Dim Wb As Double = Winst.W()
            Dim R As Double = q * Wb

            If RecordXML AndAlso MyXML IsNot Nothing Then
                Dim MyI As ProjectInformation = DS.ProjectInfo
                MyXML.Add_SimpleText("Wall toe base resistance (end bearing at the wall tip)")
                MyXML.Add_SimpleEqual("Vertical stress at the wall tip", "σv", Math.Round(Sv, 3), MyI.UnitS)
                MyXML.Add_SimpleEqual("Bearing factors", "Nq, Nc", Math.Round(Nq, 3) & ", " & Math.Round(Nc, 3), "")
                MyXML.Add_SimpleEqual("Base resistance, q·W", "Rbase", Math.Round(R, MyI.RoundF), MyI.UnitF)
            End If
            Return R
        End Function

    End Class

End Module
