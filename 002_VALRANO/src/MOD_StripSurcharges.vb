' Stores the strip surcharges of a staged model and moves them between memory, a delimited text
' format and XML. Each Surcharge holds two X positions and, for each stage, an active flag plus Z,
' qZ and qX values at both positions, with the stage as the last array index. SurchargeToString
' and StringToSurcharge must write and read fields in the same order and under the same version
' thresholds, because the reader walks the text by character offset. WriteXMLlist and ReadXMLlist
' wrap the per-item WriteToXML and ReadFromXML, while Copy and the two Redim methods keep the
' stage arrays sized together.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports system.Text

#Const PrintDebugDetails = 0

Module MOD_StripSurcharges 'surcharges

    ''' <summary>
    ''' One surcharge: position flags and name, two X positions, and per-stage arrays in which the
    ''' first index (0 or 1) picks the position and the second picks the stage.
    ''' </summary>
    Public Class Surcharge
        Public IsSurface, IsOnWall, IsElastic As Boolean, IsActive() As Boolean, IsAtLeft As Boolean, Name As String, KeepBehindWall As Boolean, XkeepBack As Double
        ''' <summary>
        ''' X always has two entries. Z, qZ and qX are (position, stage), and IsActive is indexed by
        ''' stage alone, so all four share the same stage upper bound.
        ''' </summary>
        Public X() As Double, Z(,) As Double, qZ(,) As Double, qX(,) As Double, WallIndex As Integer  'WallIndex is only used for surcharges on walls, if surcharge is on surface then Wallindex=0.  we use the wall index to determine which stage the surcharge was applied in, the last active stage until the surcharge is deleted
        Public Type As Integer = 1 ' Type=1 is area load, 0 is line load.  Used to be boolean, IsAreaLoad, but because of compatibility issues with 23 I renamed it "Type"
        Public IsFieldSurcharge As Boolean ' introduced in 8.120
        Public DetectPath As New DetectionPath ' introduced in 8.171
        Public CutOffAboveElevation As Boolean '8.172
        Public WallIndexList As List(Of Integer) ' 8.361 index list for surcharges on wall sections
        ''' <summary>
        ''' Copies this surcharge into S2 and creates S2 when it is Nothing. With CheckMinN, S2
        ''' keeps the larger stage count. For example, if S2 has upper bound 4 and this has 2, the
        ''' arrays stay at 4, stages 0 to 2 are overwritten, and S2's stages 3 and 4 keep their old
        ''' values.
        ''' </summary>
        Sub Copy(ByRef S2 As Surcharge, CheckMinN As Boolean)
            If S2 Is Nothing Then S2 = New Surcharge
            Dim N As Integer, n1 As Integer = IsActive.GetUpperBound(0), n2 As Integer = n1
            If CheckMinN Then
                Try
                    ' If S2 has no IsActive array yet, GetUpperBound throws, and the catch falls
                    ' back to this surcharge's own stage count.
                    n2 = Math.Max(S2.IsActive.GetUpperBound(0), n1)
                Catch ex As Exception

                    n2 = n1
                End Try
            End If
            Try
                S2.IsAtLeft = IsAtLeft
                S2.IsElastic = IsElastic
                S2.IsOnWall = IsOnWall
                S2.IsSurface = IsSurface
                S2.IsFieldSurcharge = IsFieldSurcharge
                S2.KeepBehindWall = KeepBehindWall
                S2.Name = Name
                S2.WallIndex = WallIndex
                S2.XkeepBack = XkeepBack
                S2.Type = Type
                S2.CutOffAboveElevation = CutOffAboveElevation
                ReDim S2.X(1)
                S2.X(0) = X(0)
                S2.X(1) = X(1)
                ' Preserve can resize only the last dimension, which is why the stage is the
                ' second index of the 2-D arrays.
                ReDim Preserve S2.IsActive(n2), S2.qX(1, n2), S2.qZ(1, n2), S2.Z(1, n2)

                For N = 0 To n1
                    S2.IsActive(N) = IsActive(N)
                    S2.qX(0, N) = qX(0, N)
                    S2.qZ(0, N) = qZ(0, N)
                    S2.qX(1, N) = qX(1, N)
                    S2.qZ(1, N) = qZ(1, N)
                    S2.Z(0, N) = Z(0, N)
                    S2.Z(1, N) = Z(1, N)
                Next
                S2.Name = Name

            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Sizes every stage array to upper bound n and clears their contents, including X.
        ''' </summary>
        Sub RedimStages(n As Integer)
            ReDim IsActive(n), X(1), Z(1, n), qZ(1, n), qX(1, n)
        End Sub
        ''' <summary>
        ''' Same sizing as RedimStages, but it keeps existing values because only the last (stage)
        ''' dimension changes.
        ''' </summary>
        Sub RedimPreserveStages(n As Integer)
            ReDim Preserve IsActive(n)
            ReDim Preserve X(1)
            ReDim Preserve Z(1, n)
            ReDim Preserve qZ(1, n)
            ReDim Preserve qX(1, n)
        End Sub
        ''' <summary>
        ''' Appends one surcharge record to e. The flags and name come first, separated by DIVS.
        ''' Then come counts and per-stage lines, each ending in vbCrLf. Fields from later versions
        ''' are added only when MyVER is at least their threshold, matching the checks in
        ''' StringToSurcharge.
        ''' </summary>
        Sub SurchargeToString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef nST As Integer)
            Dim N As Integer, NS As Integer
            e = e & IsSurface & DIVS
            e = e & IsOnWall & DIVS
            e = e & IsElastic & DIVS
            e = e & IsAtLeft & DIVS
            ' A blank name is replaced with a space so the name field between the separators is
            ' never empty.
            If Name = "" Then Name = " "
            e = e & Name & DIVS
            e = e & KeepBehindWall & DIVS
            e = e & XkeepBack & vbCrLf
            ' Every threshold written here must match the one in StringToSurcharge, or the
            ' reader's offsets drift.
            If MyVER >= 6.01 Then e = e & WallIndex & vbCrLf
            Dim n1 As Integer, n2 As Integer
            Try
                n1 = IsActive.GetUpperBound(0)
                n2 = qZ.GetUpperBound(0)
            Catch ex As Exception
                ' If the stage arrays are missing, they are sized to nST and any count not yet
                ' read stays 0, so the loops below still run at least once.
                ReDim Preserve IsActive(nST), qX(1, nST), qZ(1, nST)
            End Try
            ' n1 is the last stage index and n2 is the last position index (1 for the usual two
            ' positions).
            e = e & n1 & vbCrLf
            e = e & n2 & vbCrLf
            ' For example, with n1 = 2 and n2 = 1, three stage blocks are written, each an
            ' IsActive line followed by two lines of X, Z, qZ and qX.
            For N = 0 To n1
                e = e & IsActive(N) & vbCrLf
                For NS = 0 To n2
                    e = e & X(NS) & DIVS
                    e = e & Z(NS, N) & DIVS
                    e = e & qZ(NS, N) & DIVS
                    e = e & qX(NS, N) & vbCrLf
                Next
            Next

            'these functions were recently added
            If MyVER >= 8.08 Then e = e & Type & vbCrLf ' prior to 8.08 Area load was default
            If MyVER >= 8.118 Then e = e & IsFieldSurcharge & vbCrLf
            If MyVER >= 8.172 Then e = e & CutOffAboveElevation & vbCrLf ' Added in V8.172 Sept 18, 2023
        End Sub
        ''' <summary>
        ''' Parses one record from e starting at offset nST and returns the offset just past it.
        ''' Each field is read, then N advances by the field's text length plus the separator. The
        ''' +1 steps assume DIVS is one character, and the +2 steps cover vbCrLf.
        ''' </summary>
        Function StringToSurcharge(ByRef e As String, nST As Integer, ByRef DIVS As String, ByRef MyVER As Double) As Integer
            Dim NS As Integer, o_num, X0 As String
            Dim Nmax As Integer = e.Length - 1, ST As Integer, N As Integer = nST
            ' The offset advance uses the converted value's ToString length, so it relies on that
            ' text having the same length as what was written.
            IsSurface = CBool(GetTextToChar(e, N, Nmax, DIVS, True)) : o_num = IsSurface.ToString : N += o_num.Length + 1
            IsOnWall = CBool(GetTextToChar(e, N, Nmax, DIVS, True)) : o_num = IsOnWall.ToString : N += o_num.Length + 1
            IsElastic = CBool(GetTextToChar(e, N, Nmax, DIVS, True)) : o_num = IsElastic.ToString : N += o_num.Length + 1
            IsAtLeft = CBool(GetTextToChar(e, N, Nmax, DIVS, True)) : o_num = IsAtLeft.ToString : N += o_num.Length + 1
            If Name = "" Then Name = " "
            Name = GetTextToChar(e, N, Nmax, DIVS, True) : o_num = Name.ToString : N += o_num.Length + 1
            KeepBehindWall = CBool(GetTextToChar(e, N, Nmax, DIVS, True)) : o_num = KeepBehindWall.ToString : N += o_num.Length + 1 : KeepBehindWall = False
            XkeepBack = GetTextToChar(e, N, Nmax, vbCrLf, True) : o_num = XkeepBack.ToString : N += o_num.Length + 2
            If MyVER >= 6.01 Then WallIndex = GetTextToChar(e, N, Nmax, vbCrLf, True) : o_num = WallIndex.ToString : N += o_num.Length + 2
            ' These two counts decide how many stage blocks and position rows follow, and all
            ' arrays are resized from them before the loop.
            Dim n1 As Integer = GetTextToChar(e, N, Nmax, vbCrLf, True) : o_num = n1.ToString : N += o_num.Length + 2
            Dim n2 As Integer = GetTextToChar(e, N, Nmax, vbCrLf, True) : o_num = n2.ToString : N += o_num.Length + 2
            ' The position index comes first and the stage index second, the same layout the
            ' writer uses.
            ReDim Preserve Z(n2, n1), qZ(n2, n1), qX(n2, n1), IsActive(n1), X(n2)
            For ST = 0 To n1
                X0 = GetTextToChar(e, N, Nmax, vbCrLf, True)
                Try
                    ' If the flag text does not convert, its first character is dropped and the
                    ' conversion is tried again.
                    IsActive(ST) = CBool(X0)
                Catch ex As Exception
                    Dim S As String = X0.Remove(0, 1)
                    IsActive(ST) = CBool(S)
                End Try
                ' The offset advances by the raw text length, including any character that was
                ' dropped above.
                N += X0.Length + 2
                For NS = 0 To n2
                    X0 = GetTextToChar(e, N, Nmax, DIVS, True)
                    ' X is reread in every stage block, so the values from the last stage block
                    ' are the ones kept.
                    X(NS) = CDbl(X0) : o_num = X0.ToString : N += o_num.Length + 1
                    X0 = GetTextToChar(e, N, Nmax, DIVS, True)
                    Z(NS, ST) = CDbl(X0) : o_num = X0.ToString : N += o_num.Length + 1
                    X0 = GetTextToChar(e, N, Nmax, DIVS, True)
                    qZ(NS, ST) = CDbl(X0) : o_num = X0.ToString : N += o_num.Length + 1
                    X0 = GetTextToChar(e, N, Nmax, vbCrLf, True)
                    qX(NS, ST) = CDbl(X0) : o_num = X0.ToString : N += o_num.Length + 2
                Next
            Next

            'these functions were recently added
            Type = 1
            If MyVER >= 8.08 Then
                X0 = GetTextToChar(e, N, Nmax, vbCrLf, True)
                ' From 8.08 through 20.12 this field holds a Boolean. True keeps the default 1 and
                ' False sets Type to 0. Later files store Type itself, and files before 8.08
                ' keep 1.
                If MyVER <= 20.12 Then
                    Dim IsAreaLoad As Boolean = CBool(X0) : If IsAreaLoad = False Then Type = 0
                Else
                    Type = CInt(X0)
                End If
                N += X0.Length + 2
            End If
            If MyVER >= 8.118 Then
                X0 = GetTextToChar(e, N, Nmax, vbCrLf, True)
                IsFieldSurcharge = CBool(X0)
                N += X0.Length + 2
            Else
                IsFieldSurcharge = False
            End If
            ' This field is read only from 8.172 onward. Earlier files load with the cutoff off.
            If MyVER >= 8.172 Then
                X0 = GetTextToChar(e, N, Nmax, vbCrLf, True)
                CutOffAboveElevation = CBool(X0)
                N += X0.Length + 2
            Else
                CutOffAboveElevation = False
            End If
            ' The caller continues parsing the next record from this offset.
            Return N
        End Function
        ''' <summary>
        ''' Writes a wrapper element named GENNAME with ID "list" and gives each surcharge an ID
        ''' from 0 to Count - 1 in list order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Surcharge))
            'write the list head
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim NS As Integer = -1 'these list are zero based.  The ID must be from zerro to Count - 1
            For Each S As Surcharge In L
                NS += 1
                S.WriteToXML(w, NS)
            Next
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Clears L first, then adds one surcharge for each StripSurcharge node in document order.
        ''' Nodes with other names are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of Surcharge))
            L.Clear()
            For Each X As Xml.XmlNode In wn
                Select Case X.LocalName
                    Case "StripSurcharge"
                        Dim NS As New Surcharge
                        NS.ReadFromXML(X)
                        L.Add(NS)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes one StripSurcharge element. Stages holds the last stage index, not a count, and
        ''' it is written before any StageData so that a reader can size the arrays first.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("StripSurcharge")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Type", Type)
            w.WriteElementString("IsSurface", CStr(IsSurface))
            w.WriteElementString("IsOnWall", CStr(IsOnWall))
            w.WriteElementString("IsElastic", CStr(IsElastic))
            w.WriteElementString("IsAtLeft", CStr(IsAtLeft))
            w.WriteElementString("WallIndex", CStr(WallIndex))
            w.WriteElementString("Type", CStr(Type)) 'made Type 8.080
            w.WriteElementString("IsFieldSurcharge", CStr(IsFieldSurcharge))
            w.WriteElementString("CutOffAboveElevation", CStr(CutOffAboveElevation))
            w.WriteElementString("KeepBehindWall", CStr(KeepBehindWall))
            ' Numbers are written in invariant culture, so a file reads back under any culture.
            w.WriteElementString("XkeepBack", MOD_XML.DblToText(XkeepBack))
            w.WriteElementString("X0", MOD_XML.DblToText(X(0)))
            w.WriteElementString("X1", MOD_XML.DblToText(X(1)))

            ' The stage count comes from IsActive, so Z, qZ and qX must have at least that many
            ' stages or the loop below throws.
            Dim nStages As Integer = IsActive.GetUpperBound(0)
            w.WriteElementString("Stages", CStr(nStages))
            For I = 0 To nStages
                w.WriteStartElement("StageData")
                w.WriteAttributeString("Number", CStr(I))
                w.WriteElementString("IsActive", CStr(IsActive(I)))
                w.WriteElementString("Z0", MOD_XML.DblToText(Z(0, I)))
                w.WriteElementString("Z1", MOD_XML.DblToText(Z(1, I)))
                w.WriteElementString("qZ0", MOD_XML.DblToText(qZ(0, I)))
                w.WriteElementString("qZ1", MOD_XML.DblToText(qZ(1, I)))
                w.WriteElementString("qX0", MOD_XML.DblToText(qX(0, I)))
                w.WriteElementString("qX1", MOD_XML.DblToText(qX(1, I)))
                w.WriteEndElement() 'stageDAta
            Next
            w.WriteEndElement() 'StripSurcharge
        End Sub

        ''' <summary>
        ''' Fills this surcharge from the child elements of one StripSurcharge node. Elements may
        ''' come in any order, except that Stages must come before StageData, because StageData
        ''' indexes arrays that Stages sizes.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNode)
            ' X is created here because the X0 and X1 elements write into it before any Stages
            ' element is seen.
            ReDim X(1)
            For Each X2 As Xml.XmlNode In wn.ChildNodes
                Select Case X2.LocalName
                    Case "Name"
                        Name = X2.InnerText.ToString
                    Case "Type"
                        ' A Type element that appears more than once leaves the last value read.
                        Me.Type = CInt(X2.InnerText.ToString)
                    Case "IsSurface"
                        Me.IsSurface = CBool(X2.InnerText.ToString)
                    Case "IsOnWall"
                        Me.IsOnWall = CBool(X2.InnerText.ToString)
                    Case "IsElastic"
                        Me.IsElastic = CBool(X2.InnerText.ToString)
                    Case "IsAtLeft"
                        Me.IsAtLeft = CBool(X2.InnerText.ToString)
                    Case "WallIndex"
                        Me.WallIndex = CInt(X2.InnerText.ToString)
                    Case "IsFieldSurcharge"
                        Me.IsFieldSurcharge = CBool(X2.InnerText.ToString)
                    Case "CutOffAboveElevation"
                        Me.CutOffAboveElevation = CBool(X2.InnerText.ToString)
                    Case "KeepBehindWall"
                        Me.KeepBehindWall = CBool(X2.InnerText.ToString)
                    Case "XkeepBack"
                        Me.XkeepBack = MOD_XML.TextToDbl(X2.InnerText)
                    Case "X0"
                        Me.X(0) = MOD_XML.TextToDbl(X2.InnerText)
                    Case "X1"
                        Me.X(1) = MOD_XML.TextToDbl(X2.InnerText)
                    Case "Stages"
                        Dim Nstages As Integer = CInt(X2.InnerText.ToString)
                        ' Stages carries the last stage index, matching what WriteToXML writes, so
                        ' it can be passed straight to RedimPreserveStages.
                        RedimPreserveStages(Nstages)
                    Case "StageData"
                        ' The Number attribute selects the stage slot, so StageData elements may
                        ' appear in any order but must stay within the size set by Stages.
                        Dim Num As Integer = CInt(X2.Attributes("Number").Value)
                        For Each NS As Xml.XmlNode In X2.ChildNodes
                            Select Case NS.LocalName
                                Case "IsActive"
                                    IsActive(Num) = CBool(NS.InnerText.ToString)
                                Case "Z0"
                                    Z(0, Num) = MOD_XML.TextToDbl(NS.InnerText)
                                Case "Z1"
                                    Z(1, Num) = MOD_XML.TextToDbl(NS.InnerText)
                                Case "qZ0"
                                    qZ(0, Num) = MOD_XML.TextToDbl(NS.InnerText)
                                Case "qZ1"
                                    qZ(1, Num) = MOD_XML.TextToDbl(NS.InnerText)
                                Case "qX0"
                                    qX(0, Num) = MOD_XML.TextToDbl(NS.InnerText)
                                Case "qX1"
                                    qX(1, Num) = MOD_XML.TextToDbl(NS.InnerText)
                            End Select
                        Next
                End Select
            Next
        End Sub
    End Class

   
End Module
