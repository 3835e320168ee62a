''' <summary>
''' The calculation report of a design section, as the report options (PrintReport, edited in
''' ReportForm) select it. Each chosen report section, in print order, is built from the analysed
''' section by the program's own report builders into one MyXML_Result: text rows, the
''' Generate*Table tables, the calculation rows that the analysis wrote for the stages, the wall
''' nodes and the supports, and the stages and the Monte Carlo statistics drawn as PNG files beside
''' the page. ReportForm's Print Report saves it as an HTML page in the calculation folder
''' (XMLcalcDirectory, ReportFileName) and shows it.
''' </summary>
Module MOD_Reports

    ''' <summary>The report sections in the order of ReportForm's list (PrintReport.Sections holds these indices).</summary>
    Public ReadOnly ReportSectionNames() As String = {"Project Information", "Design codes", "Borings", "Soil layers", "Wall properties", "Struts", "Slabs", "Tiebacks", "Rakers",
        "Stage Sketch", "Stage Assumptions", "Stage detail results", "Stage graphs", "Support reactions", "Support stress checks", "Support Capacities",
        "Toe stability FS & Slope FS", "Water pressure shading", "Water head shading", "Slope stability assumptions", "Slope stability contours",
        "Slope stability slice results", "Footing Data (3D Loads)", "Basic Cost Data", "Cost Estimate Summary", "Cost Est. Vs Time Graph", "Cost Est. Vs. Stage",
        "Actual Expense Tables", "Construction Team Data ", "Construction Team Crews", "Quick Summary", "Statistical Soil Data", "Statistical Results All Stages"}

    ''' <summary>The result details of the wall nodes (PrintReport.Detail), as ReportForm lists them.</summary>
    Public ReadOnly ReportDetailNames() As String = {"Total Pressures", "Soil pressures", "Surcharge pressures", "Water pressures", "Bending moments", "Shear reactions", "Wall deflections", "Wall bending capacity", "Wall shear capacity"}

    ''' <summary>The file name of the report of DS in the calculation folder: "name report.html".</summary>
    Public Function ReportFileName(ByRef DS As MOD_DesignSectionClass.DesignSection) As String
        ReportFileName = DS.Name & " report.html"
        For Each c As Char In IO.Path.GetInvalidFileNameChars
            ReportFileName = ReportFileName.Replace(c, "_"c)
        Next
    End Function

    ''' <summary>The report sections REP selects, in its order, built from design section DSindex.</summary>
    Public Function BuildReport(ByRef REP As PrintReport, ByVal DSindex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_XmlResults.MyXML_Result
        Dim R As New MOD_XmlResults.MyXML_Result
        Dim DS As MOD_DesignSectionClass.DesignSection = P3.DesignSections(DSindex)
        Dim MyI As MODprojectInfo.ProjectInformation = P3.GeneralInfo
        R.Add_SimpleText("Calculation report: " & DS.Name)
        If REP.Sections Is Nothing Then Return R
        For Each iSec As Integer In REP.Sections
            If iSec < 0 Or iSec > ReportSectionNames.GetUpperBound(0) Then Continue For
            Dim nRows As Integer = R.MyRow.Count
            R.Add_SimpleText(ReportSectionNames(iSec))
            Try
                AddReportSection(R, iSec, REP, DS, DSindex, MyI, P3)
            Catch ex As Exception
                R.Add_SimpleText("This section could not be written: " & ex.Message)
            End Try
            ' A section with nothing to show for this design section leaves no heading.
            If R.MyRow.Count = nRows + 1 Then R.MyRow.RemoveAt(nRows)
        Next
        Return R
    End Function

    Private Sub AddReportSection(ByRef R As MOD_XmlResults.MyXML_Result, ByVal iSec As Integer, ByRef REP As PrintReport, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                 ByVal DSindex As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim nST As Integer = DS.GetNumberOfStages()
        Select Case iSec
            Case 0 ' project information
                R.Add_SimpleText("Design section " & DSindex & ": " & DS.Name & ", " & (nST + 1) & " stages, " & (DS.GetNumberOfWalls + 1) & " wall(s)")
                R.Add_SimpleText("Units: length " & MyI.UnitL & ", force " & MyI.UnitF & ", moment " & MyI.UnitM & ", stress " & MyI.UnitS)
            Case 1 ' the soil code case of each stage
                Dim Code As New MOD_SoilCodes.General_SoilCode
                For n As Integer = 0 To nST
                    DS.Return_TempUserCode(n, Code)
                    R.Add_SimpleText(DS.Staging(0).S(n).Name & ": " & Code.Name)
                    If n = 0 Then MOD_SoilCodes.GenerateSoilCode_toXML(Code, 0, R)
                Next
            Case 2 ' the boring of the section
                Dim B As MOD_BoringClass.Boring = P3.Borings(DS.BoringIndex)
                Dim T(2, B.MyLayers.Count) As String
                T(0, 0) = "Top elevation (" & MyI.UnitL & ")" : T(1, 0) = "Soil" : T(2, 0) = "OCR"
                For i As Integer = 0 To B.MyLayers.Count - 1
                    T(0, i + 1) = Math.Round(B.MyLayers(i).EL, 3)
                    T(1, i + 1) = P3.Soils(B.MyLayers(i).LayerIndx).Name
                    T(2, i + 1) = B.MyLayers(i).OCR
                Next
                R.Add_Table(T, "Table: Boring " & B.Name)
            Case 3 ' the soils of the boring
                Dim Used As New List(Of Integer)
                For Each L As MOD_BoringClass.SoilLayer In P3.Borings(DS.BoringIndex).MyLayers
                    If Not Used.Contains(L.LayerIndx) Then Used.Add(L.LayerIndx)
                Next
                Dim T(5, Used.Count) As String
                T(0, 0) = "Soil" : T(1, 0) = "Total unit weight (" & MyI.UnitDS & ")" : T(2, 0) = "Dry unit weight (" & MyI.UnitDS & ")"
                T(3, 0) = "Friction angle (deg)" : T(4, 0) = "Cohesion (" & MyI.UnitC & ")" : T(5, 0) = "Undrained strength (" & MyI.UnitC & ")"
                For i As Integer = 0 To Used.Count - 1
                    Dim SL As MODsoils.Soil = P3.Soils(Used(i))
                    T(0, i + 1) = SL.Name : T(1, i + 1) = SL.Gt : T(2, i + 1) = SL.Gd : T(3, i + 1) = SL.FR : T(4, i + 1) = SL.C : T(5, i + 1) = SL.Su
                Next
                R.Add_Table(T, "Table: Soil properties")
            Case 4 ' wall section and its position
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    Dim WS As MOD_Walls.Wall = DS.GetWallSection(iw, P3)
                    Dim WI As MOD_WallTemplate.WallInstance = DS.Staging(iw).MyWall
                    R.Add_SimpleText(If(iw = 0, "Left", "Right") & " wall: " & WS.Name & If(WS.Sheet.Designation <> "", " (" & WS.Sheet.Designation & ")", ""))
                    R.Add_SimpleText("Top El. " & Math.Round(WI.Top, 3) & " " & MyI.UnitL & ", length " & Math.Round(WI.L, 3) & " " & MyI.UnitL & ", X = " & Math.Round(WI.X, 3) & " " & MyI.UnitL)
                    If WI.UseRT_Wall Then
                        Dim RT As MOD_RT_WALL.RT_Wall = DS.Staging(iw).RT_Wal, T(,) As String = Nothing
                        MOD_RT_WALL.GenerateSummaryTable_RT_Wall(RT, T, DS.Staging(iw).S, MyI)
                        R.Add_Table(T, "Table: Retaining wall summary")
                        If RT.Blocks.Count > 0 Then
                            R.Add_Table(RT.GenerateBlockInputTable(MyI), "Table: Blocks")
                            R.Add_Table(RT.GenerateBlockSummaryTableAllStages(DS.Staging(iw), MyI), "Table: Block results of all stages")
                        End If
                    End If
                    If DS.ReqWall_IsDetermined(iw) Then R.Add_SimpleText("Required wall section: " & DS.ReqWall(iw).Name & If(DS.ReqWall(iw).Sheet.Designation <> "", " (" & DS.ReqWall(iw).Sheet.Designation & ")", ""))
                Next
            Case 5, 6, 7, 8 ' supports of one kind: 5 struts, 6 slabs, 7 tiebacks, 8 rakers
                Dim Kind As Integer = If(iSec = 5, 1, If(iSec = 6, 3, If(iSec = 7, 0, 2)))
                Dim L As List(Of MOD_Supports.Support) = DS.Supports.Where(Function(s) s.Type = Kind).ToList
                If L.Count > 0 Then
                    Dim T(5, L.Count) As String
                    T(0, 0) = "Support" : T(1, 0) = "Section" : T(2, 0) = "X (" & MyI.UnitL & ")" : T(3, 0) = "El. (" & MyI.UnitL & ")"
                    T(4, 0) = "Angle (deg)" : T(5, 0) = "Spacing (" & MyI.UnitL & ")"
                    For i As Integer = 0 To L.Count - 1
                        T(0, i + 1) = DS.Supports.IndexOf(L(i)) : T(1, i + 1) = SupportSectionName(L(i), P3)
                        T(2, i + 1) = Math.Round(L(i).X, 3) : T(3, i + 1) = Math.Round(L(i).Z, 3) : T(4, i + 1) = L(i).Angle : T(5, i + 1) = L(i).S
                    Next
                    R.Add_Table(T, "Table: " & ReportSectionNames(iSec))
                End If
                ' the project's 3D supports of this kind, as their summary tables give them
                Dim T3(,) As String = Nothing
                If iSec = 5 AndAlso P3.Struts3D.Count > 0 Then
                    MOD_Struts3D.Strut3DD.GenerateSummaryTable(T3, True, P3.Struts3D, True, 0, P3)
                    R.Add_Table(T3, "Table: 3D struts")
                End If
                If iSec = 5 AndAlso P3.WaleSegments.Count > 0 Then
                    P3.WaleSegments(0).GenerateInputTable(T3, P3.WaleSegments, P3)
                    R.Add_Table(T3, "Table: 3D wale segments")
                    P3.WaleSegments(0).GenerateSummaryTable(T3, True, P3.WaleSegments, True, 0, P3)
                    R.Add_Table(T3, "Table: 3D wale segment results")
                End If
                If iSec = 7 AndAlso P3.Anchors3D.Count > 0 Then
                    MOD_Anchors3D.Anchor3D.GenerateSummaryTable(T3, True, P3.Anchors3D, True, 0, P3)
                    R.Add_Table(T3, "Table: 3D ground anchors")
                End If
            Case 9 ' the sketch of each stage, as the main window draws the section
                AddStageImages(R, DS, DSindex, P3, CalnotoCad.classProject.VIEW_TYPE_SIDE, Nothing, "sketch")
            Case 12 ' each graph to print: every stage drawn with the result diagrams that the graph includes
                If Not DS.IsCalculated OrElse REP.graph Is Nothing OrElse REP.printGraph Is Nothing Then Exit Select
                For j As Integer = 0 To Math.Min(REP.graph.GetUpperBound(0), REP.printGraph.GetUpperBound(0))
                    If Not REP.printGraph(j) Then Continue For
                    R.Add_SimpleText(REP.graph(j).Line1 & " " & REP.graph(j).Line2)
                    AddStageImages(R, DS, DSindex, P3, CalnotoCad.classProject.VIEW_TYPE_PRESSURE, REP.graph(j).IncludedGR, "graph " & (j + 1))
                Next
            Case 10 ' the calculation rows of each stage
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    For n As Integer = 0 To nST
                        Dim ST As MOD_StageClass.Stage = DS.Staging(iw).S(n)
                        If ST.MyXML Is Nothing OrElse ST.MyXML.MyRow.Count = 0 Then Continue For
                        R.Add_SimpleText(ST.Name)
                        R.MyRow.AddRange(ST.MyXML.MyRow)
                    Next
                Next
            Case 11 ' wall node results of each stage, the chosen details, every nSTEP nodes
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    For n As Integer = 0 To nST
                        AddStageResults(R, DS, iw, n, REP, MyI)
                    Next
                Next
            Case 13 ' support reactions
                If DS.Supports.Count = 0 Then Exit Select
                Dim T(nST + 1, DS.Supports.Count) As String
                T(0, 0) = "Support (" & MyI.UnitF & ")"
                For n As Integer = 0 To nST
                    T(n + 1, 0) = DS.Staging(0).S(n).Name
                Next
                For i As Integer = 0 To DS.Supports.Count - 1
                    Dim SP As MOD_Supports.Support = DS.Supports(i)
                    T(0, i + 1) = i & ": " & SupportSectionName(SP, P3) & " El. " & Math.Round(SP.Z, 3)
                    For n As Integer = 0 To nST
                        T(n + 1, i + 1) = If(SP.IsActive(n) AndAlso SP.Fx IsNot Nothing, CStr(Math.Round(SP.Fx(n), MyI.RoundF)), "-")
                    Next
                Next
                R.Add_Table(T, "Table: Support reactions per stage")
            Case 14, 15 ' support checks (14: stress ratios and their calculation rows, 15: capacities)
                For i As Integer = 0 To DS.Supports.Count - 1
                    Dim SP As MOD_Supports.Support = DS.Supports(i)
                    Dim T(4, nST + 1) As String
                    T(0, 0) = "Stage"
                    If iSec = 14 Then
                        T(1, 0) = "Force (" & MyI.UnitF & ")" : T(2, 0) = "Stress ratio" : T(3, 0) = "STR ratio" : T(4, 0) = "GEO ratio"
                    Else
                        T(1, 0) = "Allowable (" & MyI.UnitF & ")" : T(2, 0) = "Ultimate (" & MyI.UnitF & ")" : T(3, 0) = "Allowable STR" : T(4, 0) = "Allowable GEO"
                    End If
                    For n As Integer = 0 To nST
                        T(0, n + 1) = DS.Staging(0).S(n).Name
                        If iSec = 14 Then
                            T(1, n + 1) = At(SP.Fx, n, MyI.RoundF) : T(2, n + 1) = At(SP.StressCheck, n, 3) : T(3, n + 1) = At(SP.StressCheckSTR, n, 3) : T(4, n + 1) = At(SP.StressCheckGEO, n, 3)
                        Else
                            T(1, n + 1) = At(SP.Pall, n, MyI.RoundF) : T(2, n + 1) = At(SP.Pult, n, MyI.RoundF) : T(3, n + 1) = At(SP.PallSTR, n, MyI.RoundF) : T(4, n + 1) = At(SP.PallGEO, n, MyI.RoundF)
                        End If
                    Next
                    R.Add_Table(T, "Table: Support " & i & ", " & SupportSectionName(SP, P3) & " at El. " & Math.Round(SP.Z, 3))
                    If iSec = 14 AndAlso SP.MyXML IsNot Nothing Then
                        For n As Integer = 0 To Math.Min(nST, SP.MyXML.GetUpperBound(0))
                            If SP.MyXML(n) Is Nothing OrElse SP.MyXML(n).MyRow.Count = 0 Then Continue For
                            R.Add_SimpleText(DS.Staging(0).S(n).Name & ": support check")
                            R.MyRow.AddRange(SP.MyXML(n).MyRow)
                        Next
                    End If
                Next
                If iSec = 14 AndAlso P3.SteelConnections.Count > 0 Then
                    For Each CI As MOD_SteelConnectionInstance.SteelConnectionInstance In P3.SteelConnections
                        If CI.StrutWelds.Count > 0 Then R.Add_Table(CI.PrepareWeldTable(MyI), "Table: Strut welds of connection " & CI.NAME)
                    Next
                    R.Add_Table(MOD_SteelConnectionInstance.SteelConnectionInstance.PrepareSummaryTable(MyI, P3.SteelConnections, True, 0, P3), "Table: Steel connections")
                End If
            Case 16 ' toe and basal stability
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    Dim T(5, nST + 1) As String
                    T(0, 0) = "Stage" : T(1, 0) = "Toe FS" : T(2, 0) = "FS rotation" : T(3, 0) = "FS passive" : T(4, 0) = "FS embedment" : T(5, 0) = "FS basal"
                    For n As Integer = 0 To nST
                        Dim ST As MOD_StageClass.Stage = DS.Staging(iw).S(n)
                        T(0, n + 1) = ST.Name : T(1, n + 1) = Math.Round(ST.ToeFS, 3) : T(2, n + 1) = Math.Round(ST.ToeFSrot, 3)
                        T(3, n + 1) = Math.Round(ST.ToeFSpas, 3) : T(4, n + 1) = Math.Round(ST.ToeFSembed, 3) : T(5, n + 1) = Math.Round(ST.FS_BasalStability, 3)
                    Next
                    R.Add_Table(T, "Table: Stability safety factors, " & If(iw = 0, "left", "right") & " wall")
                Next
            Case 30 ' quick summary: extremes of each stage and the warnings of the analysis
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    Dim WR As MOD_WallTemplate.WallResults = DS.Staging(iw).Wres
                    If WR.M Is Nothing Then Continue For
                    Dim T(4, nST + 1) As String
                    T(0, 0) = "Stage" : T(1, 0) = "Max moment (" & MyI.UnitM & ")" : T(2, 0) = "Max shear (" & MyI.UnitF & ")"
                    T(3, 0) = "Max deflection (" & MyI.UnitD & ")" : T(4, 0) = "Max stress ratio"
                    For n As Integer = 0 To nST
                        T(0, n + 1) = DS.Staging(iw).S(n).Name
                        T(1, n + 1) = Math.Round(0 - MaxAbs(WR.M, n), MyI.RoundM) : T(2, n + 1) = Math.Round(If(Math.Abs(MaxAbs(WR.VJ, n)) > Math.Abs(MaxAbs(WR.VI, n)), MaxAbs(WR.VJ, n), MaxAbs(WR.VI, n)), MyI.RoundF)
                        T(3, n + 1) = Math.Round(MaxAbs(WR.dx, n), 3) : T(4, n + 1) = Math.Round(Math.Max(MaxAbs(WR.StressCheck, n), MaxAbs(WR.StressCheckM, n)), 3)
                    Next
                    R.Add_Table(T, "Table: Summary of results, " & If(iw = 0, "left", "right") & " wall")
                Next
                For i As Integer = 0 To DS.MyWarnings.Count - 1
                    For Each Line As String In DS.MyWarnings(i).GenerateReportString(i).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                        R.Add_SimpleText(Line)
                    Next
                Next
            Case 32 ' the statistical summary of a Monte Carlo analysis: all stages, then each stage, drawn to PNG files beside the report
                If Not DS.STAT_Use OrElse Not DS.IsCalculated Then Exit Select
                Dim Folder As String = XMLcalcDirectory().Replace("\"c, IO.Path.DirectorySeparatorChar)
                IO.Directory.CreateDirectory(Folder)
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    Dim ST As List(Of MOD_StageClass.Stage) = DS.Staging(iw).S, Wall As String = If(iw = 0, "left", "right") & " wall"
                    If ST(0).STAT Is Nothing Then Continue For
                    For n As Integer = -1 To nST
                        Dim F As String = IO.Path.GetFileNameWithoutExtension(ReportFileName(DS)) & " statistics " & Wall & If(n < 0, "", " stage " & n) & ".png"
                        Using B As New Bitmap(700, 360), g As Graphics = Graphics.FromImage(B), FT As New Font("Arial", 11, FontStyle.Bold), FC As New Font("Arial", 9)
                            g.Clear(Color.White)
                            If n < 0 Then DRAW_StatisticalSummaryTable(g, ST, True, MyI.UnitSystem, 10, 10, "(" & Wall & ")", DS, FT, FC) Else DRAW_StatisticalSummaryTableStage(n, g, ST, True, MyI.UnitSystem, 10, 10, "(" & Wall & ")", DS, FT, FC)
                            B.Save(IO.Path.Combine(Folder, F), Imaging.ImageFormat.Png)
                        End Using
                        R.MyRow.Add("<row><img v=""" & Security.SecurityElement.Escape(F) & """/></row>")
                    Next
                Next
        End Select
    End Sub

    ''' <summary>The curves of the report graphs (IncludedGR, ReportForm's list 0..7) as diagrams of the section drawing: total (net), soil, surcharge and water pressures, moments, shears, deflections, seismic pressures.</summary>
    Private ReadOnly GraphDiagrams() As Integer = {6, 0, 23, 1, 8, 9, 10, 7}

    ''' <summary>
    ''' Each stage of design section DSindex drawn by the section drawing (classProject, as the main
    ''' window draws it) in ViewType with the diagrams of Curves, saved as a PNG beside the report
    ''' ("name report stage n Name.png" in the calculation folder), and a row that shows it.
    ''' </summary>
    Private Sub AddStageImages(ByRef R As MOD_XmlResults.MyXML_Result, ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal DSindex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep,
                               ByVal ViewType As Integer, ByVal Curves() As Integer, ByVal Name As String)
        Dim Prj As New CalnotoCad.classProject("dxfViewSide")
        Dim UI As New CalnotoCad.classDrawingUI(Prj, ParentDirectory)
        UI.initNoMenu(New PictureBox With {.Width = 1200, .Height = 900})
        For Each k As Integer In If(Curves, {})
            If k >= 0 And k <= GraphDiagrams.GetUpperBound(0) Then Prj.settings.settingDiagramEnabled(GraphDiagrams(k)) = True
        Next
        Prj.importDeepXproject(New CalnotoCad.globalArrayReferenceClass(UI, P3.DesignSections, P3.Tiebacks, P3.Struts, P3.Slabs, Nothing, P3.WaleSections,
            P3.WallSections, P3.TimberLaggingSections, P3.ConcreteLaggingSections, P3.Borings, P3.Soils, P3.HydraulicStruts, DrawResultsSettings, ParentDirectory, P3.TimberStrutSections))
        Prj.setCurrentSection(DSindex)
        ' The image is saved by the native graphics library, which under Mono reads no backslash paths.
        Dim Folder As String = XMLcalcDirectory().Replace("\"c, IO.Path.DirectorySeparatorChar)
        IO.Directory.CreateDirectory(Folder)
        For n As Integer = 0 To DS.GetNumberOfStages
            Prj.setCurrentSectionStage(n)
            Prj.render(ViewType, False, P3)
            UI.zoomToExtend(Prj.getDrawingBoundBox, 10.0)
            Dim F As String = IO.Path.GetFileNameWithoutExtension(ReportFileName(DS)) & " stage " & n & " " & Name & ".png"
            Prj.exportViewportAsBitmap(IO.Path.Combine(Folder, F), Prj.getCurrentViewport(UI), 1200, 900)
            R.Add_SimpleText(DS.Staging(0).S(n).Name)
            R.MyRow.Add("<row><img v=""" & Security.SecurityElement.Escape(F) & """/></row>")
        Next
    End Sub

    ''' <summary>
    ''' The node results of wall iw in stage n: elevation and the details REP selects, every REP.nSTEP
    ''' nodes and at the node of the largest moment, then the calculation rows of the wall check at
    ''' the node of the largest stress ratio (the largest moment's on a tie).
    ''' </summary>
    Private Sub AddStageResults(ByRef R As MOD_XmlResults.MyXML_Result, ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal iw As Integer, ByVal n As Integer, ByRef REP As PrintReport, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim WR As MOD_WallTemplate.WallResults = DS.Staging(iw).Wres
        If WR.EL Is Nothing OrElse WR.M Is Nothing OrElse n > WR.M.GetUpperBound(1) Then Exit Sub
        If Not DS.Staging(iw).S(n).AnyWallIsActive Then Exit Sub
        Dim Details As New List(Of Integer)(If(REP.Detail, {}))
        Dim Cols As New List(Of String) From {"Elevation (" & MyI.UnitL & ")"}
        Dim Units() As String = {MyI.UnitS, MyI.UnitS, MyI.UnitS, MyI.UnitS, MyI.UnitM, MyI.UnitF, MyI.UnitD, MyI.UnitM, MyI.UnitF}
        For Each d As Integer In Details
            Cols.Add(ReportDetailNames(d) & If(d = 0 Or d = 1 Or d = 3, " left / right", "") & " (" & Units(d) & ")")
        Next
        Dim iMax As Integer = 0
        For i As Integer = 0 To WR.Nd
            If Math.Abs(WR.M(i, n)) > Math.Abs(WR.M(iMax, n)) Then iMax = i
        Next
        Dim Stp As Integer = Math.Max(1, REP.nSTEP)
        Dim Nodes As New List(Of Integer)
        For i As Integer = 0 To WR.Nd
            If i Mod Stp = 0 Or i = iMax Or i = WR.Nd Then Nodes.Add(i)
        Next
        Dim T(Cols.Count - 1, Nodes.Count) As String
        For c As Integer = 0 To Cols.Count - 1
            T(c, 0) = Cols(c)
        Next
        For ir As Integer = 0 To Nodes.Count - 1
            Dim i As Integer = Nodes(ir)
            T(0, ir + 1) = Math.Round(WR.EL(i), 3)
            For c As Integer = 0 To Details.Count - 1
                T(c + 1, ir + 1) = NodeValue(WR, Details(c), i, n, MyI)
            Next
        Next
        R.Add_Table(T, "Table: " & DS.Staging(iw).S(n).Name & ", " & If(iw = 0, "left", "right") & " wall results")
        R.Add_SimpleText("Maximum moment " & Math.Round(0 - WR.M(iMax, n), MyI.RoundM) & " " & MyI.UnitM & " at El. " & Math.Round(WR.EL(iMax), 3) & " " & MyI.UnitL)
        ' the wall check at the node of the largest stress ratio
        If WR.MyXML Is Nothing Then Exit Sub
        Dim iChk As Integer = iMax
        For i As Integer = 0 To Math.Min(WR.Nd, WR.MyXML.GetUpperBound(0))
            If Ratio(WR, i, n) > Ratio(WR, iChk, n) Then iChk = i
        Next
        If n > WR.MyXML.GetUpperBound(1) OrElse WR.MyXML(iChk, n) Is Nothing OrElse WR.MyXML(iChk, n).MyRow.Count = 0 Then Exit Sub
        R.Add_SimpleText("Wall check at El. " & Math.Round(WR.EL(iChk), 3) & " " & MyI.UnitL & ", stress ratio " & Math.Round(Ratio(WR, iChk, n), 3))
        R.MyRow.AddRange(WR.MyXML(iChk, n).MyRow)
    End Sub

    ''' <summary>
    ''' Detail d of ReportDetailNames at node i in stage n. Moments are written with the sign the
    ''' program's other reports give them (the envelope table, the calculation log): the stored M negated.
    ''' </summary>
    Private Function NodeValue(ByRef WR As MOD_WallTemplate.WallResults, ByVal d As Integer, ByVal i As Integer, ByVal n As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As String
        Select Case d
            Case 0 ' left / right: soil, surcharge and water
                Return Math.Round(Spring(WR.SpLI, i, n) + Val(Cell(WR.QpresI, i, n, 9)) + Val(Cell(WR.WpresL, i, n, 9)), 3) & " / " & Math.Round(Spring(WR.SpRI, i, n) + Val(Cell(WR.WpresR, i, n, 9)), 3)
            Case 1 : Return Math.Round(Spring(WR.SpLI, i, n), 3) & " / " & Math.Round(Spring(WR.SpRI, i, n), 3)
            Case 2 : Return Cell(WR.QpresI, i, n, 3)
            Case 3 : Return Cell(WR.WpresL, i, n, 3) & " / " & Cell(WR.WpresR, i, n, 3)
            Case 4 : Return Math.Round(0 - Val(Cell(WR.M, i, n, 9)), MyI.RoundM)
            Case 5 : Return Cell(WR.VI, i, n, MyI.RoundF)
            Case 6 : Return Cell(WR.dx, i, n, 3)
            Case 7 : Return Cell(WR.MultL, i, n, MyI.RoundM)
            Case 8 : Return Cell(WR.VultL, i, n, MyI.RoundF)
        End Select
        Return ""
    End Function

    Private Function Cell(ByRef A(,) As Double, ByVal i As Integer, ByVal n As Integer, ByVal Digits As Integer) As String
        If A Is Nothing OrElse i > A.GetUpperBound(0) OrElse n > A.GetUpperBound(1) Then Return ""
        Return CStr(Math.Round(A(i, n), Digits))
    End Function

    ''' <summary>The soil pressure of spring i in stage n (0 where the wall has no such spring).</summary>
    Private Function Spring(ByRef SP() As ModMain.SoilSpring, ByVal i As Integer, ByVal n As Integer) As Double
        If SP Is Nothing OrElse i > SP.GetUpperBound(0) OrElse SP(i).R Is Nothing OrElse n > SP(i).R.GetUpperBound(0) Then Return 0
        Return SP(i).R(n)
    End Function

    ''' <summary>The stress ratio of the wall at node i in stage n: the combined check, or the moment check where larger.</summary>
    Private Function Ratio(ByRef WR As MOD_WallTemplate.WallResults, ByVal i As Integer, ByVal n As Integer) As Double
        Return Math.Max(Val(Cell(WR.StressCheck, i, n, 9)), Val(Cell(WR.StressCheckM, i, n, 9)))
    End Function

    Private Function At(ByRef A() As Double, ByVal n As Integer, ByVal Digits As Integer) As String
        If A Is Nothing OrElse n > A.GetUpperBound(0) Then Return ""
        Return CStr(Math.Round(A(n), Digits))
    End Function

    Private Function MaxAbs(ByRef A(,) As Double, ByVal n As Integer) As Double
        If A Is Nothing OrElse n > A.GetUpperBound(1) Then Return 0
        Dim m As Double = 0
        For i As Integer = 0 To A.GetUpperBound(0)
            If Math.Abs(A(i, n)) > Math.Abs(m) Then m = A(i, n)
        Next
        Return m
    End Function

    ''' <summary>The section name of a support: tiebacks, struts and slabs name their section; others their kind.</summary>
    Private Function SupportSectionName(ByRef SP As MOD_Supports.Support, ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
        Try
            Select Case SP.Type
                Case 0 : Return P3.Tiebacks(SP.Index).Name
                Case 1, 2 : Return P3.Struts(SP.Index).Name
                Case 3 : Return P3.Slabs(SP.Index).Name
            End Select
        Catch ex As Exception
        End Try
        Return CType(SP.Type, MOD_Supports.SupportType).ToString
    End Function

End Module
