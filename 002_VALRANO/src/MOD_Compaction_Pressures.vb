Imports System.Xml

Module MOD_Compaction_Pressures

    ''' <summary>
    ''' A compaction roller working on the retained side of a stage: its line load P (force per
    ''' unit width of the roller, static plus dynamic), the elevation of the compacted surface Ztop
    ''' and the bottom of the compacted fill Zbot.
    ''' </summary>
    Public Class RollerLoad
        Public Name As String = "Roller"
        Public P As Double
        Public Ztop As Double
        Public Zbot As Double
        Public IsActive As Boolean = True

        Public Function Copy() As RollerLoad
            Return New RollerLoad With {.Name = Name, .P = P, .Ztop = Ztop, .Zbot = Zbot, .IsActive = IsActive}
        End Function

        ''' <summary>Empties L2 and fills it with copies of the loads of L1.</summary>
        Public Shared Sub CopyList(ByRef L1 As List(Of RollerLoad), ByRef L2 As List(Of RollerLoad))
            If L2 Is Nothing Then L2 = New List(Of RollerLoad)
            L2.Clear()
            If L1 Is Nothing Then Exit Sub
            For Each R As RollerLoad In L1
                L2.Add(R.Copy())
            Next
        End Sub

        ''' <summary>The count on one line, then one line per load (fields separated by DIVS).</summary>
        Public Shared Function RollerListToString(ByRef L As List(Of RollerLoad), ByRef MyVER As Double, ByRef DIVS As String) As String
            Dim n As Integer = If(L Is Nothing, 0, L.Count)
            Dim e As String = n & vbCrLf
            For i As Integer = 0 To n - 1
                Dim R As RollerLoad = L(i)
                e &= R.Name & DIVS & R.P & DIVS & R.Ztop & DIVS & R.Zbot & DIVS & R.IsActive & vbCrLf
            Next
            Return e
        End Function

        ''' <summary>Reads what RollerListToString wrote, from position st on (st moves past it).</summary>
        Public Shared Function RollerListFromString(ByRef e As String, ByRef st As Integer, ByRef MyVER As Double, ByRef DIVS As String) As List(Of RollerLoad)
            Dim L As New List(Of RollerLoad)
            Dim n As Integer
            If Not Integer.TryParse(GetTextToCharNew(e, st, vbCr), n) Then Return L
            For i As Integer = 0 To n - 1
                Dim R As New RollerLoad
                R.Name = GetTextToCharNew(e, st, DIVS)
                R.P = Val(GetTextToCharNew(e, st, DIVS))
                R.Ztop = Val(GetTextToCharNew(e, st, DIVS))
                R.Zbot = Val(GetTextToCharNew(e, st, DIVS))
                R.IsActive = CBool(GetTextToCharNew(e, st, vbCr))
                L.Add(R)
            Next
            Return L
        End Function

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As Integer)
            w.WriteStartElement("RollerLoad")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("P", CStr(P))
            w.WriteElementString("Ztop", CStr(Ztop))
            w.WriteElementString("Zbot", CStr(Zbot))
            w.WriteElementString("IsActive", CStr(IsActive))
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case "Name" : Name = xn.InnerText
                    Case "P" : P = CDbl(xn.InnerText)
                    Case "Ztop" : Ztop = CDbl(xn.InnerText)
                    Case "Zbot" : Zbot = CDbl(xn.InnerText)
                    Case "IsActive" : IsActive = CBool(xn.InnerText)
                End Select
            Next
        End Sub

        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of RollerLoad), ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            If L IsNot Nothing Then
                For i As Integer = 0 To L.Count - 1
                    L(i).WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of RollerLoad))
            If L Is Nothing Then L = New List(Of RollerLoad)
            L.Clear()
            For Each xn As XmlNode In wn
                If xn.LocalName <> "RollerLoad" Then Continue For
                Dim R As New RollerLoad
                R.ReadXML(xn.ChildNodes)
                L.Add(R)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Lateral pressures from compaction rollers (Ingold's method): a roller of line load P gives
    ''' at most σh = √(2·P·γ/π) on the wall: from the compacted surface the pressure grows as γ·z/Ka
    ''' up to that value and holds it until the active pressure Ka·γ·z overtakes it (down to the
    ''' bottom of the compacted fill). What it adds above the active pressure of the soil springs goes to the
    ''' surcharge pressure of the retained side.
    ''' </summary>
    Public Class CompactionPressureCalculator

        Public Shared Sub CalculateCompactorSurchargesRollerLoad(ByRef L As List(Of RollerLoad), ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults,
                                                                 ByRef MyST As Object, ByVal MyDrSide As Integer, ByVal Factor As Double)
            If L Is Nothing OrElse L.Count = 0 OrElse MyW Is Nothing OrElse MyW.EL Is Nothing Then Exit Sub
            Dim Sp() As ModMain.SoilSpring = If(MyDrSide = 1, MyW.SpRI, MyW.SpLI)
            If Sp Is Nothing Then Exit Sub
            Dim ConvG As Double = 1.0#
            If MOD_3D_Project.Project3D IsNot Nothing AndAlso MOD_3D_Project.Project3D.GeneralInfo.ConvG > 0 Then ConvG = MOD_3D_Project.Project3D.GeneralInfo.ConvG
            For Each R As RollerLoad In L
                If Not R.IsActive OrElse R.P <= 0 Then Continue For
                For i As Integer = 0 To Math.Min(MyW.Nd(), Sp.GetUpperBound(0))
                    Dim EL As Double = MyW.EL(i)
                    If EL > R.Ztop OrElse EL < R.Zbot Then Continue For
                    Dim S As ModMain.SoilSpring = Sp(i)
                    If S.gT Is Nothing OrElse S.Fr Is Nothing OrElse MyN > S.gT.GetUpperBound(0) Then Continue For
                    Dim g As Double = S.gT(MyN) * ConvG
                    If g <= 0 Then Continue For
                    Dim Ka As Double = Math.Tan(Math.PI / 4 - S.Fr(MyN) / 2) ^ 2
                    Dim z As Double = R.Ztop - EL
                    Dim SigMax As Double = Math.Sqrt(2 * R.P * g / Math.PI)
                    If z <= 0 OrElse Ka <= 0 Then Continue For
                    ' γ·z/Ka down to the critical depth Ka·√(2P/(πγ)), then σmax
                    Dim SigComp As Double = Math.Min(g * z / Ka, SigMax)
                    Dim Active As Double = Ka * g * z
                    Dim Add As Double = Math.Max(0, SigComp - Active) * Factor
                    If Add <= 0 Then Continue For
                    If MyDrSide = 1 Then MyW.QpresJ(i, MyN) += Add Else MyW.QpresI(i, MyN) += Add
                Next
            Next
        End Sub

    End Class

End Module
