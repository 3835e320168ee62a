Imports System.Xml

Module MOD_ArchingLEM

    ''' <summary>
    ''' Soil arching settings of a stage for the non-linear (LEM/NL) analysis, and the arching
    ''' pressures they give. With two walls the soil between them hangs on the walls by friction
    ''' (silo arching after Janssen): at depth z below the top of that soil the vertical stress is
    ''' γ·B/(2·K·tanδ)·(1 − exp(−2·K·tanδ·z/B)) instead of γ·z, and the lateral pressure on the
    ''' wall face towards the other wall changes by K times the difference (a reduction).
    ''' </summary>
    Public Class ArchingEquationsLEM
        Public ConsiderArching As Boolean = False
        ''' <summary>Wall friction δ as a fraction of the soil friction angle.</summary>
        Public WallFrictionRatio As Double = 2.0# / 3.0#

        Public Sub CopyTo(ByRef A As ArchingEquationsLEM)
            If A Is Nothing Then A = New ArchingEquationsLEM
            A.ConsiderArching = ConsiderArching
            A.WallFrictionRatio = WallFrictionRatio
        End Sub

        Public Overloads Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String
            Return ConsiderArching & DIV & WallFrictionRatio & vbCrLf
        End Function

        ''' <summary>Reads the fields in the order ToString writes them; st moves past them.</summary>
        Public Sub FromString(ByRef st As Integer, ByRef e As String, ByRef DIV As String, ByRef MyVER As Double)
            ConsiderArching = GetTextToCharNew(e, st, DIV)
            WallFrictionRatio = GetTextToCharNew(e, st, vbCrLf)
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("ConsiderArching", CStr(ConsiderArching))
            w.WriteElementString("WallFrictionRatio", CStr(WallFrictionRatio))
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each subN As XmlNode In wn
                Select Case subN.LocalName
                    Case "ConsiderArching" : ConsiderArching = CBool(subN.InnerText)
                    Case "WallFrictionRatio" : WallFrictionRatio = CDbl(subN.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Fills El1 (left face) and Er1 (right face) of wall Windex at stage MyN with the arching
        ''' pressures at the elevations MyW.EL. They stay 0 with one wall, or where no soil spring
        ''' is active on the face towards the other wall.
        ''' </summary>
        Public Sub GenerateArchingPressures(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                            ByRef Windex As Integer, ByRef El1() As Double, ByRef Er1() As Double, ByRef DR_SIDE As Integer)
            Dim nE As Integer = MyW.EL.GetUpperBound(0)
            If El1 Is Nothing OrElse El1.GetUpperBound(0) < nE Then ReDim El1(nE)
            If Er1 Is Nothing OrElse Er1.GetUpperBound(0) < nE Then ReDim Er1(nE)
            If DS Is Nothing OrElse DS.GetNumberOfWalls < 1 Then Exit Sub

            ' the nearest other wall gives the width of the soil between
            Dim x0 As Double = DS.Staging(Windex).MyWall.X
            Dim B As Double = Double.MaxValue, OtherOnRight As Boolean
            For iw As Integer = 0 To DS.GetNumberOfWalls
                If iw = Windex Then Continue For
                Dim d As Double = DS.Staging(iw).MyWall.X - x0
                If Math.Abs(d) > 0 AndAlso Math.Abs(d) < B Then
                    B = Math.Abs(d) : OtherOnRight = d > 0
                End If
            Next
            If B = Double.MaxValue OrElse B <= 0 Then Exit Sub

            Dim Sp() As ModMain.SoilSpring = If(OtherOnRight, MyW.SpRI, MyW.SpLI)
            If Sp Is Nothing Then Exit Sub
            Dim ConvG As Double = If(DS.ProjectInfo.ConvG > 0, DS.ProjectInfo.ConvG, 1.0#)

            Dim zTop As Double = Double.NaN, SvArch As Double = 0, SvFull As Double = 0, ZPrev As Double
            For i As Integer = 0 To Math.Min(nE, Sp.GetUpperBound(0))
                Dim S As ModMain.SoilSpring = Sp(i)
                If S.IsActive Is Nothing OrElse MyN > S.IsActive.GetUpperBound(0) OrElse Not S.IsActive(MyN) Then Continue For
                Dim g As Double = If(S.IsSubmerged(MyN), S.gT(MyN) - DS.Staging(0).Water.g, S.gT(MyN)) * ConvG
                If Double.IsNaN(zTop) Then
                    zTop = MyW.EL(i) : ZPrev = zTop
                End If
                Dim dz As Double = ZPrev - MyW.EL(i)
                ZPrev = MyW.EL(i)
                Dim K As Double = Math.Tan(Math.PI / 4 - S.Fr(MyN) / 2) ^ 2
                Dim tanD As Double = Math.Tan(WallFrictionRatio * S.Fr(MyN))
                SvFull += g * dz
                If K * tanD > 0 Then
                    ' Janssen: dσv/dz = γ − 2·K·tanδ·σv/B, integrated over the step dz
                    Dim a As Double = 2 * K * tanD / B
                    Dim SvLim As Double = g / a
                    SvArch = SvLim + (SvArch - SvLim) * Math.Exp(-a * dz)
                Else
                    SvArch += g * dz
                End If
                Dim dP As Double = -K * Math.Max(0, SvFull - SvArch)
                If OtherOnRight Then Er1(i) = dP Else El1(i) = dP
            Next
        End Sub

    End Class

End Module
