' Stores and restores the settings of an ActivePassivePressureCalculator as delimited text and as
' XML, copies them and rescales their lengths, draws and hit-tests its computed result paths, and
' derives 2D-versus-3D arching ratios. The text reader must consume fields in exactly the order
' the writer emits them. Successive reads advance one shared cursor `n` through the source string,
' and the file version gates which fields are present. DetermineArchingRatios runs active-thrust
' analyses on settings copies in 2D and 3D modes and reuses the stage's already-computed result
' where it can. It then hands the pair to CalculateArchingRatios2D3D, which builds pressures on
' fresh wall results and fills the ratio arrays.
Option Strict Off
Option Explicit On

Partial Module MOD_SlopeActivePassive


    Partial Public Class ActivePassivePressureCalculator




        ''' <summary>
        ''' Reads one record's settings in fixed order; each GetTextToCharNew call takes the next
        ''' token ending at DIVS and moves `n` forward, so the field order here must match the
        ''' writer's output.
        ''' </summary>
        Public Function FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Me.nDIV = GetTextToCharNew(e, n, DIVS)
            Me.DZ = GetTextToCharNew(e, n, DIVS)
            Me.nP = GetTextToCharNew(e, n, DIVS)
            Me.DXtol = GetTextToCharNew(e, n, DIVS)
            Me.DXstart = GetTextToCharNew(e, n, DIVS)
            Me.mMin = GetTextToCharNew(e, n, DIVS)
            ' Files older than 12.26 carry no 3D fields, so their defaults come from Reset3D
            ' instead of the stream.
            If MyVER >= 12.26 Then
                Me.Is3D = GetTextToCharNew(e, n, DIVS)
                Me.Width3D = GetTextToCharNew(e, n, DIVS)
                Me.RC_Side = GetTextToCharNew(e, n, DIVS)
                Me.UseLimitSVE3D = GetTextToCharNew(e, n, DIVS)
                Me.UseHwall3D = GetTextToCharNew(e, n, DIVS)
                Me.Limit3DHP = GetTextToCharNew(e, n, DIVS)
            Else
                Me.Reset3D(MyI)
            End If

            ' mMax is ended by a carriage return rather than DIVS, so it closes the record line
            ' for older versions.
            Me.mMax = GetTextToCharNew(e, n, Chr(13))

            ' From 12.5 one more line holds IncludeNailsInRes; for a version of 12.3, the 3D
            ' fields are read but this flag is forced to False.
            If MyVER >= 12.5 Then
                Me.IncludeNailsInRes = GetTextToCharNew(e, n, Chr(13))
            Else
                Me.IncludeNailsInRes = False
            End If


        End Function
        ''' <summary>
        ''' Writes an array as a start marker, the element count as an upper bound, each element's
        ''' record, then an end marker; DESCRIB labels both markers.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double, ByRef AP() As ActivePassivePressureCalculator, ByRef DESCRIB As String) As String
            Dim i As Integer, n As Integer = -1
            ToString = "*START " & DESCRIB & " THRUST" & vbCrLf
            ' A Nothing array is written as count -1 with no records; three elements are written
            ' as 2.
            If AP Is Nothing = False Then n = AP.GetUpperBound(0)
            ToString = ToString & CStr(n) & vbCrLf
            If n >= 0 Then
                For i = 0 To n
                    ToString = ToString & AP(i).ToString(DIVS, MyVER)
                Next i
            End If
            ToString = ToString & "*END " & DESCRIB & " THRUST" & vbCrLf

        End Function

        ''' <summary>
        ''' Mirror of the array writer: the start-marker text is read and ignored, then N0 + 1
        ''' records are parsed into new calculators built with MyI.
        ''' </summary>
        Public Function FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef AP() As ActivePassivePressureCalculator, ByRef DESCRIB As String, ByRef MyI As MODprojectInfo.ProjectInformation) As String
            Dim J As Integer, N0 As Integer
            Dim TXT As String
            ' Clearing AP first means a stored count of -1 leaves the array Nothing, matching what
            ' the writer emits for an empty array.
            AP = Nothing
            TXT = GetTextToCharNew(e, n, vbCrLf)
            N0 = GetTextToCharNew(e, n, vbCrLf)
            If N0 >= 0 Then
                For J = 0 To N0
                    ' The array grows by one slot per record, keeping the earlier ones.
                    ReDim Preserve AP(J)
                    AP(J) = New ActivePassivePressureCalculator(MyI)
                    AP(J).FromString(e, n, DIVS, MyVER, MyI)
                Next J
            End If
            ' Consumes the end-marker line so `n` is left just past the block for the next reader.
            TXT = GetTextToCharNew(e, n, vbCrLf)
        End Function

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child per setting; unlike
        ''' the text format it also includes SVEmaxLIM3D, InitialIncrementType and StepIncrement,
        ''' and CStr formats numbers in the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("nDIV", CStr(Me.nDIV))
            w.WriteElementString("DZ", CStr(Me.DZ))
            w.WriteElementString("DXtol", CStr(Me.DXtol))
            w.WriteElementString("DXstart", CStr(Me.DXstart))
            w.WriteElementString("mMin", CStr(Me.mMin))
            w.WriteElementString("mMax", CStr(Me.mMax))
            w.WriteElementString("Is3D", CStr(Me.Is3D))
            w.WriteElementString("Width3D", CStr(Me.Width3D))
            w.WriteElementString("RC_Side", CStr(Me.RC_Side))
            w.WriteElementString("UseLimitSVE3D", CStr(Me.UseLimitSVE3D))
            w.WriteElementString("UseHwall3D", CStr(Me.UseHwall3D))
            w.WriteElementString("Limit3DHP", CStr(Me.Limit3DHP))
            w.WriteElementString("SVEmaxLIM3D", CStr(Me.SVEmaxLIM3D))
            w.WriteElementString("IncludeNailsInRes", CStr(Me.IncludeNailsInRes))
            w.WriteElementString("InitialIncrementType", CStr(Me.InitialIncrementType))
            w.WriteElementString("StepIncrement", CStr(Me.StepIncrement))
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Child order does not matter: each node is matched by name, unknown names are skipped,
        ''' and settings with no node keep their current values; a value CInt, CDbl or CBool cannot
        ''' convert throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each xnod As Xml.XmlNode In wn
                Select Case xnod.LocalName
                    Case "nDIV" : Me.nDIV = CInt(xnod.InnerText)
                    Case "DZ" : Me.DZ = CDbl(xnod.InnerText)
                    Case "DXtol" : Me.DXtol = CDbl(xnod.InnerText)
                    Case "DXstart" : Me.DXstart = CDbl(xnod.InnerText)
                    Case "mMin" : Me.mMin = CDbl(xnod.InnerText)
                    Case "mMax" : Me.mMax = CDbl(xnod.InnerText)
                    Case "Is3D" : Me.Is3D = CBool(xnod.InnerText)
                    Case "Width3D" : Me.Width3D = CDbl(xnod.InnerText)
                    Case "RC_Side" : Me.RC_Side = CDbl(xnod.InnerText)
                    Case "UseLimitSVE3D" : Me.UseLimitSVE3D = CBool(xnod.InnerText)
                    Case "UseHwall3D" : Me.UseHwall3D = CBool(xnod.InnerText)
                    Case "Limit3DHP" : Me.Limit3DHP = CDbl(xnod.InnerText)
                    Case "SVEmaxLIM3D" : Me.SVEmaxLIM3D = CDbl(xnod.InnerText)
                    Case "IncludeNailsInRes" : Me.IncludeNailsInRes = CBool(xnod.InnerText)
                    Case "InitialIncrementType" : Me.InitialIncrementType = CInt(xnod.InnerText)
                    Case "StepIncrement" : Me.StepIncrement = CDbl(xnod.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Copies settings only; MyCFS and IsCalculated are not copied, and because AP2 is ByRef a
        ''' Nothing target is replaced by a new instance the caller receives.
        ''' </summary>
        Public Sub CopyTo(ByRef AP2 As ActivePassivePressureCalculator)
            If AP2 Is Nothing Then AP2 = New ActivePassivePressureCalculator
            AP2.nDIV = Me.nDIV
            AP2.DZ = Me.DZ
            AP2.DXtol = Me.DXtol
            AP2.DXstart = Me.DXstart
            AP2.mMin = Me.mMin
            AP2.mMax = Me.mMax

            AP2.Is3D = Me.Is3D
            AP2.Width3D = Me.Width3D
            AP2.RC_Side = Me.RC_Side
            AP2.UseLimitSVE3D = Me.UseLimitSVE3D
            AP2.UseHwall3D = Me.UseHwall3D
            AP2.Limit3DHP = Me.Limit3DHP
            AP2.SVEmaxLIM3D = Me.SVEmaxLIM3D

            AP2.IncludeNailsInRes = Me.IncludeNailsInRes

            AP2.InitialIncrementType = Me.InitialIncrementType
            AP2.StepIncrement = Me.StepIncrement

        End Sub

        ''' <summary>
        ''' Only the four length settings are scaled by U.L; mMin, mMax, RC_Side and Limit3DHP are
        ''' left as they are.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Me.DZ *= U.L
            Me.DXtol *= U.L
            Me.DXstart *= U.L
            Me.Width3D *= U.L
            ' DXtol keeps four decimals and the others three; for example, DZ 0.5 times 3.28084
            ' gives 1.64042, which rounds to 1.64.
            If DoRound = True Then
                Me.DZ = Math.Round(Me.DZ, 3)
                Me.DXtol = Math.Round(Me.DXtol, 4)
                Me.DXstart = Math.Round(Me.DXstart, 3)
                Me.Width3D = Math.Round(Me.Width3D, 3)
            End If
        End Sub


        ''' <summary>
        ''' Does nothing until result paths exist, then draws each at the given origin.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim J As Integer
            If Me.MyCFS Is Nothing = True Then Exit Sub
            Dim N As Integer = Me.MyCFS.GetUpperBound(0)
            For J = 0 To N
                Me.MyCFS(J).Draw(g, MyG, Xo, Yo)
            Next J
        End Sub


        ''' <summary>
        ''' Works only once results are calculated, and stops at the first path hit at (MyX, MyY),
        ''' setting MyDetIndx and a label of the form "index: ADD_des description".
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyS As String, ByRef MyDetIndx As Integer, ByRef ADD_des As String, ByRef ChangeHasOccured As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation) As Boolean
            If Me.IsCalculated = False Then Exit Function
            Try
                ' Stores each path's selection flag and then clears it, so the flags after the hit
                ' test can be compared with the earlier state.
                Dim j As Integer, b(-1) As Boolean
                Dim NB As Integer = Me.MyCFS.GetUpperBound(0)
                ReDim b(NB)
                For j = 0 To NB
                    b(j) = Me.MyCFS(j).MyDetect.IsSelected
                    Me.MyCFS(j).MyDetect.IsSelected = False
                Next j
                Dim N As Integer = Me.MyCFS.GetUpperBound(0)
                For J = 0 To N
                    If Me.MyCFS(J).MyDetect.IsDetected(MyX, MyY) = True Then
                        MyDetIndx = J
                        MyS = CStr(J) & ": " & ADD_des & " " & Me.MyCFS(J).ReturnQuickDescription(MyI)
                        Exit For
                    End If
                Next J
                'Check for Change
                For j = 0 To NB
                    If b(j) <> Me.MyCFS(j).MyDetect.IsSelected Then
                        ChangeHasOccured = True
                        Exit For
                    End If

                Next j

            Catch ex As Exception

            End Try

        End Function


        ''' <summary>
        ''' Highlights only the first selected path; any runtime error, for example with no paths
        ''' present, jumps to the end and draws nothing.
        ''' </summary>
        Public Sub DrawDetectedPaths(ByRef g As Graphics, ByRef MyColor As System.Drawing.Color)
            Dim J As Integer
            On Error GoTo 90
            If Me.IsCalculated = False Then Exit Sub
            For J = 0 To Me.MyCFS.GetUpperBound(0)
                If Me.MyCFS(J).MyDetect.IsSelected = True Then
                    Me.MyCFS(J).MyDetect.Draw(g, MyColor)
                    Exit Sub
                End If
            Next J
90:
        End Sub

        ''' <summary>
        ''' Looks up the wall index at the stage's active wall top and runs the analyses on two
        ''' copies, so that Me's own settings are not altered.
        ''' </summary>
        Public Sub DetermineArchingRatios(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As MODsoils.Soil, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, CurrentSTPerformedB As Boolean, ByRef R2D As Ratios2D3Darching, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)
            Dim iTOP As Integer = MOD_Walls.Find_iAtEL(MyW, ST.WallTopActive)

            Dim ActCFS2D_Copy As New ActivePassivePressureCalculator(DS.ProjectInfo)
            Dim ActCFS3D_Copy As New ActivePassivePressureCalculator(DS.ProjectInfo)

            Me.CopyTo(ActCFS2D_Copy)
            Me.CopyTo(ActCFS3D_Copy)

            Dim DoCalc2D As Boolean = True
            Dim DoCalc3D As Boolean = True
            ' When the stage's active calculator is already calculated, the mode it used is not
            ' recomputed; for example, a stored 3D result leaves only the 2D copy to analyse.
            If CurrentSTPerformedB = True Then
                If ST.ActiveCFS.IsCalculated = True Then
                    If ST.ActiveCFS.Is3D = False Then
                        DoCalc2D = False
                    End If
                    If ST.ActiveCFS.Is3D = True Then
                        DoCalc3D = False
                    End If
                End If
            End If
            If DoCalc2D = True Then
                ActCFS2D_Copy.Is3D = False
                ActCFS2D_Copy.AnalyzeWallThrustsActive(MyN, MyW, DR_SIDE, ST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptRefreshForm, ST.EQ_Use, False, MyScratch, OptRecordScratch, P3, Windex)
            End If
            If DoCalc3D = True Then
                ActCFS3D_Copy.Is3D = True
                ' For design sections with ShapeType 1, the 3D width is taken from the excavation
                ' length.
                If DS.ShapeType = 1 Then ActCFS3D_Copy.Width3D = DS.ExcavationLength
                ActCFS3D_Copy.AnalyzeWallThrustsActive(MyN, MyW, DR_SIDE, ST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptRefreshForm, ST.EQ_Use, False, MyScratch, OptRecordScratch, P3, Windex)
            End If

            ' Because Is3D is either True or False, at least one mode is always computed, and
            ' exactly one of these three branches runs.
            If DoCalc2D = True And DoCalc3D = False Then
                CalculateArchingRatios2D3D(ActCFS2D_Copy, ST.ActiveCFS, DR_SIDE, ST, MyW, MyN, iTOP, DS, R2D.RATI, R2D.RATJ, R2D.EL)
            End If
            If DoCalc2D = False And DoCalc3D = True Then
                CalculateArchingRatios2D3D(ST.ActiveCFS, ActCFS3D_Copy, DR_SIDE, ST, MyW, MyN, iTOP, DS, R2D.RATI, R2D.RATJ, R2D.EL)
            End If
            If DoCalc2D = True And DoCalc3D = True Then
                CalculateArchingRatios2D3D(ActCFS2D_Copy, ActCFS3D_Copy, DR_SIDE, ST, MyW, MyN, iTOP, DS, R2D.RATI, R2D.RATJ, R2D.EL)
            End If
            ' The flag is set even when the ratio step swallowed an error.
            Me.IsCalculated = True
        End Sub

        ''' <summary>
        ''' Resets the ratio arrays, then builds 2D and 3D active pressures on separate fresh wall
        ''' results copied from MyW's elevations and springs. SetRat2D3D_Ka then compares the two to
        ''' fill RATI and RATJ. Any exception leaves the arrays in their reset state.
        ''' </summary>
        Private Sub CalculateArchingRatios2D3D(ByRef actCFS2D As ActivePassivePressureCalculator, ByRef actCFS3D As ActivePassivePressureCalculator, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef iTOP As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef RATI() As Double, ByRef RATJ() As Double, ByRef RATEL() As Double)
            Dim wr2D As New MOD_WallTemplate.WallResults
            Dim wr3D As New MOD_WallTemplate.WallResults
            Try
                ResetRAT2D3D(MyW, RATI, RATJ, RATEL)

                CopyWallELandSpringsToStage(MyW, wr2D, MyN, 0, DS)
                actCFS2D.SetUpLateralSoilPressuresActive(0, wr2D, DR_SIDE, ST)
                actCFS2D.AdjustPressuresOnWallActiveSearch(0, wr2D, iTOP, DR_SIDE, True, ST, DS)

                CopyWallELandSpringsToStage(MyW, wr3D, MyN, 0, DS)
                actCFS3D.SetUpLateralSoilPressuresActive(0, wr3D, DR_SIDE, ST)
                actCFS3D.AdjustPressuresOnWallActiveSearch(0, wr3D, iTOP, DR_SIDE, True, ST, DS)

                SetRat2D3D_Ka(wr2D, wr3D, 0, 0, DR_SIDE, RATI, RATJ)
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Module
