Imports System.Xml
Imports DeepExLink.Utilities
Imports GMap.NET.WindowsForms
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO
Imports GMap.NET
Imports GMap.NET.MapProviders

Module MOD_ExtrudedStructure
    ''' <summary>
    ''' One building. VertLatLong and VertProj are parallel lists indexed alike, each MeshTriangle
    ''' names three of those indices, and each ExtrudedWall lists triangle indices in TLIST.
    ''' Reordering or rebuilding Triangles therefore invalidates the walls' TLIST and the
    ''' ListOfBaseTriangles cache.
    ''' </summary>
    Public Class ExtrudedStructure
        Public Name As String
        Public GoogleID As String
        ''' <summary>
        ''' Filled only by ImportFromUnityFiles from the serialized mesh file; SaveToXML writes the
        ''' vertex and triangle lists instead, and ReadFromXML does not fill this field.
        ''' </summary>
        Public Mesh As GeometryLib.SerializableMeshInfo
        Public FootPrint As New MOD_ProjectAreas.ProjectArea
        ''' <summary>
        ''' Largest slab surcharge qZ seen over every structure, shared by all instances.
        ''' SetUniformSurchargesForNonWallTriangles only raises it, SetQmax recomputes it from
        ''' scratch, and MeshTriangle.SetUniformAreaSurchargeColorFromMaxLimit divides by it to pick
        ''' colours.
        ''' </summary>
        Public Shared qMax As Double = 0.0
        ''' <summary>
        ''' Lowest vertex elevation, set by ReadVerticesLatLong and reassigned by
        ''' MoveBuildingForTopoAtGround; clear heights, surcharge levels and footing levels are all
        ''' measured from it.
        ''' </summary>
        Public BaseEL As Double  'building base
        ''' <summary>
        ''' X holds longitude, Y latitude and Z elevation; after ConsolidateMesh each entry has the
        ''' same index as its VertProj counterpart.
        ''' </summary>
        Public VertLatLong As New List(Of NODE)
        ''' <summary>
        ''' Plan coordinates from GenerateProjectVertices, relative to the project map reference;
        ''' normals, walls and surcharge polygons are built from these, not from VertLatLong.
        ''' </summary>
        Public VertProj As New List(Of NODE)
        ''' <summary>
        ''' TYPE_ELEMENT triangles carry slab surcharges; TYPE_WALL triangles are grouped into
        ''' Walls.
        ''' </summary>
        Public Triangles As New List(Of MeshTriangle)
        Public Walls As New List(Of ExtrudedWall)
        Public Tslab As Double = 3  '(m)
        Public qLL As Double = 0.04  '(Mg / m2)
        Public qDL As Double = 0.125 '(Mg / m2)
        ''' <summary>
        ''' Storey height; VerticalPressureDeadLoadPlusLive divides the clear height by it to count
        ''' floors, so it must be nonzero for finite pressures.
        ''' </summary>
        Public Hfloor As Double = 12.0 'Mels
        Public gWall As Double = 0.15 '(Mg / m3)
        Public tWall As Double = 1.0 '(m)
        ''' <summary>
        ''' Hit-test path rebuilt on each plan or map draw and queried by IsDetected.
        ''' </summary>
        Public MyDetect As New DetectionPath
        ''' <summary>
        ''' Highest vertex elevation; ReturnTotalEstimatedBuildingFloorArea recomputes it from
        ''' VertProj.
        ''' </summary>
        Public TopEL As Double
        ''' <summary>
        ''' Stage index from which the structure counts as deactivated; −1 keeps it active in every
        ''' stage. IsActive shows how KeepExternalWalls changes this.
        ''' </summary>
        Public Deactivate As Integer = -1
        ''' <summary>
        ''' Once Deactivate is reached, True keeps the wall footings acting and drawn while the slab
        ''' surcharges are dropped.
        ''' </summary>
        Public KeepExternalWalls As Boolean
        ''' <summary>
        ''' Footing-area-weighted centroid of the wall footings in plan, from
        ''' SetAverageLocationAndRadius.
        ''' </summary>
        Public AveLocation As NODE
        ''' <summary>
        ''' Plan distance from AveLocation to the farthest footing centre or footing plan node; the
        ''' cross-section tests treat the building as a circle of this radius.
        ''' </summary>
        Public Radius As Double 'Radius (m)
        Public BasementH As Double = 0  'basement height (m)
        ''' <summary>
        ''' When True, RecalculateWallLoadsAndElevations replaces each footing load with qFOOT times
        ''' the footing area.
        ''' </summary>
        Public UseUserSpecifiedFootingPressure As Boolean
        Public qFOOT As Double
        ''' <summary>
        ''' When True, RecalculateWallLoadsAndElevations overwrites each slab surcharge with qSLAB.
        ''' </summary>
        Public UseUserSpecifiedSlabPressure As Boolean
        Public qSLAB As Double
        'new properties 2/5/2022
        Public BuildingType As Integer
        Public Const BuildingType_Concrete As Integer = 0
        Public Const BuildingType_Steel As Integer = 1
        Public Const BuildingType_Timber As Integer = 2
        Public Const BuildingType_WallBearing As Integer = 3
        Public DamageAnalysisMode As Integer
        Public DSindex As Integer  'index of DeepSeas instance
        Public eCrit As Double = 0.003 'value of eCrit(m / m)
        Public ExtWallCritMatIndex As Integer = -1  'index to soil code grouping for safe strain
        Public WallDamageResults As New List(Of MOD_BuildingDamage.BuildingWallSettlementResults)
        Public WallDamageSummary As New MOD_BuildingDamage.Building_SettlementDamage
        Public DamageStageCosts As New List(Of MOD_BuildingDamageCostProfile.BuildingDamageCost)
        Public CategoryScore As New MOD_BuildingClassification.BuildingScoreClassification
        Public BasicDisplacementLimits As New MOD_BuildingClassification.BuildingDamageActionLevelLimitSet
        Public StrainActionLimits As New MOD_BuildingClassification.StrainRecommendationMonitoringCategoryList
        Public AlertStatus As New MOD_SensorExtrudedStructureStatus.ExtrudedStructureAlertStatus
        Public Shared ShowAlertStatusColor As Boolean
        ''' <summary>
        ''' Indices of TYPE_ELEMENT triangles, filled by DrawMeshTriangleLoads only while empty and
        ''' reused after that.
        ''' </summary>
        Public ListOfBaseTriangles As New List(Of Integer)
        Public Sub New()
            FootPrint.Type = 0
        End Sub
        ''' <summary>
        ''' Linear search by GoogleID; returns the position of the first match, or −1 when none
        ''' matches or the list is empty.
        ''' </summary>
        Public Shared Function ReturnIndexFromList(ByRef L As List(Of ExtrudedStructure), ByRef IDtoMatch As String) As Integer
            Dim index As Integer = -1
            For Each EXT As ExtrudedStructure In L
                index = index + 1
                If EXT.GoogleID = IDtoMatch Then Return index
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Same search as ReturnIndexFromList but returns the structure itself, or Nothing when no
        ''' GoogleID matches.
        ''' </summary>
        Public Shared Function ReturnFromList(ByRef L As List(Of ExtrudedStructure), ByRef IDtoMatch As String) As ExtrudedStructure
            Dim index As Integer = -1
            For Each EXT As ExtrudedStructure In L
                index = index + 1
                If EXT.GoogleID = IDtoMatch Then Return EXT
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds the structure from files sharing the baseFILE prefix: the serialized mesh, an
        ''' optional footprint, a vertex file and a triangle file. If the vertex or triangle file is
        ''' missing, it returns once the mesh, name, ID, default loads and footprint are set,
        ''' leaving the vertex, triangle and wall lists empty. baseFILE must end with the ID in
        ''' parentheses, or the Substring calls throw.
        ''' </summary>
        Public Sub ImportFromUnityFiles(ByRef baseFILE As String, OptSmartGenBasementAndSlab As Boolean,
                                   ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim meshFILE As String = baseFILE & "_Serialized.v"
            'deserialize mesh object 
            Mesh = GeometryLib._3DOBj.MeshUndump(meshFILE)
            ' Loads are reset to the unit-system defaults first, so the suggestion and pressure
            ' steps below start from known values.
            SetDefaultLoads(MyI)
            Dim FnameFootprint As String = baseFILE & "_FootprintUnity.v"
            Dim FNAMEvertLL As String = ""
            Dim FNAMEtriangles As String = ""
            'get name and GoogleID from filename - "baseFILE" is not changed
            Dim Mx As Integer = baseFILE.LastIndexOf("\")
            Dim Mydx As Integer = baseFILE.LastIndexOf("(")
            ' Name runs from after the last backslash to two characters before the last '(',
            ' dropping the character just before it. Example: baseFILE "data\Tower (A17)" gives
            ' Name "Tower" and, from the next lines, GoogleID "A17".
            Me.Name = baseFILE.Substring(Mx + 1, Mydx - Mx - 2)
            Mx = Mydx
            Mydx = baseFILE.LastIndexOf(")")
            Me.GoogleID = baseFILE.Substring(Mx + 1, Mydx - Mx - 1)

            ' A missing footprint file is not an error; FootPrint then keeps the state the
            ' constructor gave it.
            If My.Computer.FileSystem.FileExists(FnameFootprint) Then Me.FootPrint.ReadFromTextFile(FnameFootprint)

            Dim VerLL As List(Of NODE) 'the full absolute coordinates
            Dim VerProj As List(Of NODE)  'the projected coordinates from Lat and Long
            Dim TRI As List(Of MeshTriangle)  'triangles
            FNAMEvertLL = baseFILE & "_GeomeshUnity.v"
            If My.Computer.FileSystem.FileExists(FNAMEvertLL) Then
                ' Also sets BaseEL and TopEL as a side effect, which SuggestedBasementHeight and
                ' SuggestedSlabThickness rely on.
                VerLL = ReadVerticesLatLong(MyI, FNAMEvertLL)
            End If
            FNAMEtriangles = baseFILE & "_TriUnity.v"
            If My.Computer.FileSystem.FileExists(FNAMEtriangles) Then
                TRI = ReadTriangleNodes(FNAMEtriangles)
            End If
            ' Both lists are needed. Without them no projection, walls or surcharges are built,
            ' yet the caller still receives the partly filled structure.
            If VerLL IsNot Nothing And TRI IsNot Nothing Then
                ' Projection is relative to the shared project map reference, so every building
                ' imported against the same reference lands in one plan frame.
                VerProj = GenerateProjectVertices(VerLL, MOD_3D_Project.Project3D.MapRef.RefLatitude, MOD_3D_Project.Project3D.MapRef.RefLongitude, MyI)
                ' Replaces VertLatLong, VertProj and Triangles with merged, reindexed copies; from
                ' here on only the instance fields are used, not the local lists.
                Call ConsolidateMesh(VerProj, VerLL, TRI) 'consolidates the mesh to add or remove nodes and triangles to meet displacement profile features

                'mark duplicate triangles
                Dim IsDuplicate() As Integer = MarkDuplicateTriangles(Triangles)
                Dim lstTr As New List(Of MeshTriangle)
                For k = 0 To Triangles.Count - 1
                    ' MarkDuplicateTriangles returns −1 for the first of each duplicate set and
                    ' the first one's index for later copies, but 0 both for unique triangles and
                    ' for copies of triangle 0. The extra test tells those zeros apart by
                    ' comparing with triangle 0's nodes. Example: triangles A, B, A', C, with A' a
                    ' reordered copy of A, give [−1, 0, 0, 0]; A is kept as a head, B and C pass
                    ' as unique, and A' is dropped because it matches triangle 0.
                    If IsDuplicate(k) < 0 OrElse (IsDuplicate(k) = 0 AndAlso Not (k > 0 AndAlso IsDuplicate(0) = -1 AndAlso SameTriangleNodes(Triangles(0), Triangles(k)))) Then lstTr.Add(Triangles(k))
                Next
                Triangles = lstTr

                ' Suggestions must come before the pressure step: BasementH is added to every
                ' clear height and Tslab sets the slab weight.
                If OptSmartGenBasementAndSlab Then
                    BasementH = SuggestedBasementHeight(MyI)
                    Tslab = SuggestedSlabThickness(MyI)
                End If

                ' Order matters from here. GenerateTriangleClearHeights types a triangle as wall
                ' from its normal, SetVerticalPressuresOnTriangles needs those clear heights,
                ' GenerateExtudedWalls needs the wall types, and
                ' SetUniformSurchargesForNonWallTriangles turns the pressures of the remaining
                ' triangles into surcharges.
                Call CalculateNormals() 'calculates the normals of the triangles

                'fill height of triangle clear vertical soace from base of slab
                Call GenerateTriangleClearHeights()

                'generate vertical surcharges for the triangles
                Call SetVerticalPressuresOnTriangles(Tslab * P3.Concrete(0).g)

                'groups wall triangles into extruded walls
                Call GenerateExtudedWalls(MyI)

                ' Surcharges sit at BaseEL minus BasementH and also raise the shared qMax.
                Call SetUniformSurchargesForNonWallTriangles(MyI)

                ' Needs the footings created by GenerateExtudedWalls; with no walls, AveLocation
                ' and Radius are left unchanged.
                Call SetAverageLocationAndRadius()
            Else
                'structure creation failure
                Exit Sub
            End If

        End Sub
        ''' <summary>
        ''' Resets the load and geometry defaults; the base values apply when UnitSystem is 1 or
        ''' below. Above that, the pressures are scaled by the stress factor S of the convertor
        ''' between UnitConvert(1) and UnitConvert(UnitSystem − 1), and the lengths and wall unit
        ''' weight are replaced outright. qDL becomes 0.1 here, not the 0.125 the field starts with.
        ''' </summary>
        Public Sub SetDefaultLoads(ByRef MyI As MODprojectInfo.ProjectInformation)
            qLL = 0.04  '(Mg/m2)
            qDL = 0.1   '(Mg/m2)
            Hfloor = 12 'Mels
            gWall = 0.15 '(Mg/m3)
            tWall = 1.0  '(m)
            Tslab = 3.0 '(m)
            If MyI.UnitSystem > 1 Then
                Dim uC As ModMain.UnitConversion
                uC = MOD_UnitConversions.DetermineUnitConvertor(MOD_UnitConversions.UnitConvert(1), MOD_UnitConversions.UnitConvert(MyI.UnitSystem - 1))
                qLL = 5.0 * uC.S
                qDL = 10.0 * uC.S
                Hfloor = 3.2  ' (m)
                tWall = 0.35  '(m)
                ' Wall unit weight is taken from the first shared concrete entry, the same source
                ' the slab weight uses.
                gWall = MOD_3D_Project.Project3D.Concrete(0).g
                Tslab = 1.0 '(m)
            End If
        End Sub
        ''' <summary>
        ''' Imports every building in MyFolder. Each file ending in the footprint suffix names one
        ''' building, and its other files are found from the same prefix. An exception from one
        ''' building is caught and collected in ERRlist, so the loop goes on; B only gains buildings
        ''' whose GoogleID is not already in it, so the first import of an ID wins.
        ''' </summary>
        Public Shared Sub ImportFromFolder(ByRef MyFolder As String, ByRef B As List(Of ExtrudedStructure),
                                    OptGenBasements As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim MyFiles() As String
            MyFiles = Directory.GetFiles(MyFolder, "*.v")
            Dim ERRlist As New List(Of String)
            For Each f As String In MyFiles
                If f.EndsWith("_FootprintUnity.v") Then
                    Dim SHORTNAME As String
                    ' 17 is the length of the footprint suffix tested above, so SHORTNAME is the
                    ' prefix passed to ImportFromUnityFiles.
                    SHORTNAME = f.Substring(0, f.Length - 17)
                    Try
                        Dim EXS As New ExtrudedStructure
                        EXS.ImportFromUnityFiles(SHORTNAME, OptGenBasements, MyI, P3)
                        ' A building whose vertex or triangle file was missing is still added
                        ' here, with no triangles.
                        If Not ExistsInList(EXS.GoogleID, B) Then B.Add(EXS)
                    Catch ex As Exception
                        ERRlist.Add(ex.ToString)
                    End Try
                End If
            Next
        End Sub
        ''' <summary>
        ''' Reads one vertex per line: column 0 goes to Y (latitude), column 1 to X (longitude) and
        ''' column 2 to Z, each converted implicitly from text. The first line that fails to split
        ''' or convert ends the read silently, keeping the vertices read so far. BaseEL and TopEL
        ''' are then set to the lowest and highest Z; an empty file leaves them unchanged.
        ''' </summary>
        Public Function ReadVerticesLatLong(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef FNAME As String) As List(Of NODE)
            Dim R As New List(Of NODE)
            Dim file As Integer = FreeFile()
            FileOpen(file, FNAME, OpenMode.Input)
            Dim words() As String
            Dim ik As Integer
            Try
                Do Until EOF(file)
                    words = LineInput(file).Split(","c)  'vertex ik, Latitude, Longitude, Elevation
                    Dim nd As New NODE
                    nd.X = words(1)
                    nd.Y = words(0)
                    nd.Z = words(2)
                    R.Add(nd)
                Loop
            Catch ex As Exception

            End Try
            ' With UnitSystem 1, elevations are divided by 0.3048, which turns metres into
            ' feet. Example: 30.48 becomes 100. The conversion also applies to the vertices read
            ' before a failed line.
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                For ik = 0 To R.Count - 1
                    SetNodeZ(R(ik), R(ik).Z / 0.3048)
                Next
            End If
            If R.Count > 0 Then
                BaseEL = R(0).Z
                TopEL = R(0).Z
                For Each nd As NODE In R
                    BaseEL = Math.Min(BaseEL, nd.Z)
                    TopEL = Math.Max(TopEL, nd.Z)
                Next
            End If
            ' Closed after the Try, so the file is released even when a line fails to parse.
            FileClose(file)
            Return R
        End Function
        ''' <summary>
        ''' Reads node index triples, one per line, into N1, N2 and N3 in file order; the indices
        ''' refer to the list from the vertex file. As with the vertex reader, the first bad line
        ''' ends the read without an error.
        ''' </summary>
        Public Function ReadTriangleNodes(ByRef FNAME As String) As List(Of MeshTriangle)
            Dim R As New List(Of MeshTriangle)
            Dim file As Integer = FreeFile()
            FileOpen(file, FNAME, OpenMode.Input)
            Try
                Do Until EOF(file)
                    Dim words() As String = LineInput(file).Split(","c)
                    Dim tri As New MeshTriangle
                    tri.N1 = words(0)
                    tri.N2 = words(1)
                    tri.N3 = words(2)
                    R.Add(tri)
                Loop
            Catch ex As Exception
            End Try
            FileClose(file)
            Return R
        End Function
        ''' <summary>
        ''' Picks the basement depth for the first height band containing TopEL − BaseEL. Example:
        ''' height 60 gives 10, and height 15 gives 0. Heights above the last band use the last
        ''' value. With UnitSystem &gt; 1 both columns are divided by 3.2808, the feet-per-metre
        ''' factor.
        ''' </summary>
        Public Function SuggestedBasementHeight(ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim HBuilding(3) As Double
            Dim HBasement(3) As Double
            HBuilding(0) = 20.0
            HBuilding(1) = 90.0
            HBuilding(2) = 150.0
            HBuilding(3) = 250
            HBasement(0) = 0.0
            HBasement(1) = 10.0
            HBasement(2) = 24.0
            HBasement(3) = 35.0
            If MyI.UnitSystem > 1 Then
                For k = 0 To HBuilding.GetUpperBound(0)
                    HBuilding(k) /= 3.280839895013123
                    HBasement(k) /= 3.280839895013123
                Next
            End If
            Dim H As Double = Me.TopEL - Me.BaseEL
            For k = 0 To 3
                If H <= HBuilding(k) Then Return HBasement(k)
            Next
            Return HBasement(HBasement.GetUpperBound(0))
        End Function
        ''' <summary>
        ''' Same banding as SuggestedBasementHeight: the first height band holding TopEL − BaseEL
        ''' picks the slab thickness, and heights above the last band use the last value. Example:
        ''' height 70 gives 2.0 and height 300 gives 5.0.
        ''' </summary>
        Public Function SuggestedSlabThickness(ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Hbuilding(3) As Double
            Dim TS(3) As Double
            Hbuilding(0) = 50.0
            Hbuilding(1) = 90.0
            Hbuilding(2) = 150.0
            Hbuilding(3) = 250
            TS(0) = 1.5
            TS(1) = 2.0
            TS(2) = 3.0
            TS(3) = 5.0
            If MyI.UnitSystem > 1 Then
                For k = 0 To Hbuilding.GetUpperBound(0)
                    Hbuilding(k) /= 3.280839895013123
                    TS(k) /= 3.280839895013123
                    ' Only the thicknesses are rounded, to one decimal; the band limits stay
                    ' unrounded. Example: 1.5 / 3.2808 = 0.457 becomes 0.5.
                    TS(k) = Math.Round(TS(k), 1)
                Next
            End If
            Dim H As Double = Me.TopEL - Me.BaseEL
            For k = 0 To 3
                If H <= Hbuilding(k) Then Return TS(k)
            Next
            Return TS(TS.GetUpperBound(0))
        End Function
        ''' <summary>
        ''' identifies if a building is already present in the list
        ''' </summary>
        ''' <param name="IdToMatch">Google ID to marth in existing list</param>
        ''' <param name="B">list of Extruded Buildings</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ExistsInList(ByRef IdToMatch As String, ByRef B As List(Of ExtrudedStructure)) As Boolean
            ' A Nothing or empty list reports absent; otherwise the first GoogleID match returns
            ' True.
            If B Is Nothing Then Return False
            If B.Count = 0 Then Return False
            For Each ext As MOD_ExtrudedStructure.ExtrudedStructure In B
                If ext.GoogleID = IdToMatch Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Wraps all structures in one element named GENNAME; each child gets its list position as
        ''' ID, so IDs restart at 0 in each save.
        ''' </summary>
        Public Shared Sub SaveXMLlist(ByRef w As XmlWriter, ByRef L As List(Of ExtrudedStructure), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", GENNAME)
            Dim N As Integer = -1
            For Each MyBuilding As MOD_ExtrudedStructure.ExtrudedStructure In L
                N = N + 1
                MyBuilding.SaveToXML(w, N)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads a list of extruded structures
        ''' </summary>
        ''' <param name="w1"></param>
        ''' <param name="L"></param>
        ''' <param name="MyI"></param>
        ''' <remarks></remarks>
        Public Shared Sub ReadXMLlist(ByRef w1 As XmlNodeList, ByRef L As List(Of ExtrudedStructure),
                               ByRef MyI As MODprojectInfo.ProjectInformation)
            ' The target list is emptied first, so the read replaces rather than appends.
            L.Clear()
            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "ExtrudedStructure"
                        Dim EX As New MOD_ExtrudedStructure.ExtrudedStructure
                        EX.ReadFromXML(w.ChildNodes, MyI)
                        L.Add(EX)
                    Case Else
                End Select
            Next
            If L IsNot Nothing Then
                ' ReadFromXML has already set or raised the shared qMax while reading, so the full
                ' recomputation only runs if it is still 0 afterwards.
                If qMax = 0 Then Call SetQmax(L)
            End If
        End Sub
        ''' <summary>
        ''' Writes one ExtrudedStructure element. The vertex and triangle lists go into
        ''' SerializedMesh as one XML string, escaped by the writer. Triangle surcharge objects are
        ''' not written, because ReadFromXML rebuilds them from q1..q3.
        ''' </summary>
        Public Sub SaveToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("ExtrudedStructure")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("GoogleID", Me.GoogleID)
            w.WriteElementString("BaseEL", Me.BaseEL)
            w.WriteElementString("Tslab", Me.Tslab)
            w.WriteElementString("qLL", Me.qLL)
            w.WriteElementString("qDL", Me.qDL)
            w.WriteElementString("Hfloor", Me.Hfloor)
            w.WriteElementString("gWall", Me.gWall)
            w.WriteElementString("tWall", Me.tWall)
            ' qMax is shared, so every structure written in one pass carries the same value.
            w.WriteElementString("qMax", qMax)
            w.WriteElementString("TopEL", Me.TopEL)
            WriteNode3ToXML(w, Me.AveLocation, "AveLocation", "NodeCoord")
            w.WriteElementString("Radius", Me.Radius)
            w.WriteElementString("Deactivate", Me.Deactivate)
            w.WriteElementString("KeepExternalWalls", Me.KeepExternalWalls)
            w.WriteElementString("SerializedMesh", ReturnMeshSerializedForSave)
            w.WriteElementString("UseUserSpecifiedFootingPressure", Me.UseUserSpecifiedFootingPressure)
            w.WriteElementString("UseUserSpecifiedSlabPressure", Me.UseUserSpecifiedSlabPressure)
            w.WriteElementString("BasementH", Me.BasementH)
            w.WriteElementString("qFOOT", Me.qFOOT)
            w.WriteElementString("qSLAB", Me.qSLAB)
            w.WriteElementString("BuildingType", Me.BuildingType)
            w.WriteElementString("DamageAnalysisMode", Me.DamageAnalysisMode)
            w.WriteElementString("DSindex", Me.DSindex)
            w.WriteElementString("eCrit", Me.eCrit)
            w.WriteElementString("ExtWallCritMatIndex", Me.ExtWallCritMatIndex)
            ExtrudedWall.WriteListToXML(w, Me.Walls, "ExtrudedWalls")
            If Me.CategoryScore IsNot Nothing Then Me.CategoryScore.WriteToXML(w, "CategoryScore", "BuildingScoreClassification")
            If Me.BasicDisplacementLimits IsNot Nothing Then Me.BasicDisplacementLimits.WriteToXML(w, "Set", "BasicDisplacementLimits")
            If Me.StrainActionLimits IsNot Nothing Then Me.StrainActionLimits.WriteToXML(w, "Set", "StrainActionLimits")
            If Me.WallDamageSummary IsNot Nothing Then Me.WallDamageSummary.WriteToXML(w, "Results", "WallDamageSummary")
            If Me.DamageStageCosts IsNot Nothing Then MOD_BuildingDamageCostProfile.BuildingDamageCost.WriteXMLlist(w, Me.DamageStageCosts, "DamageStageCosts")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads child elements by local name in any order; unknown names are ignored, and numeric
        ''' and Boolean values convert implicitly from InnerText. The slab surcharges are rebuilt
        ''' after the loop from the restored triangles, so element order does not matter for them.
        ''' </summary>
        Public Sub ReadFromXML(ByRef ww As XmlNodeList, ByRef MyI As MODprojectInfo.ProjectInformation)
            For Each k As XmlNode In ww
                Select Case k.LocalName
                    Case "Name"
                        Me.Name = k.InnerText
                    Case "GoogleID"
                        Me.GoogleID = k.InnerText
                    Case "BaseEL"
                        Me.BaseEL = k.InnerText
                    Case "Tslab"
                        Me.Tslab = k.InnerText
                    Case "qLL"
                        Me.qLL = k.InnerText
                    Case "qDL"
                        Me.qDL = k.InnerText
                    Case "Hfloor"
                        Me.Hfloor = k.InnerText
                    ' Elements named tW are read into gWall too.
                    Case "gWall", "tW"
                        Me.gWall = k.InnerText
                    Case "tWall"
                        Me.tWall = k.InnerText
                    Case "qMax"
                        ' Goes into the shared field, so the last structure read sets it before
                        ' the surcharge step below raises it further.
                        ExtrudedStructure.qMax = k.InnerText
                    Case "TopEL"
                        Me.TopEL = k.InnerText
                    Case "AveLocation"
                        ReadNodeFromXML(k, Me.AveLocation)
                    Case "Radius"
                        Me.Radius = k.InnerText
                    Case "Deactivate"
                        Me.Deactivate = k.InnerText
                    Case "KeepExternalWalls"
                        Me.KeepExternalWalls = k.InnerText
                    Case "SerializedMesh"
                        ' Replaces VertProj, VertLatLong and Triangles in one go.
                        ImportSerializedMeshFromString(k.InnerText)
                    Case "ExtrudedWalls"
                        ' ExtrudedWall.ReadListXML clears Walls before reading.
                        ExtrudedWall.ReadListXML(k.ChildNodes, Me.Walls)
                    Case "UseUserSpecifiedFootingPressure"
                        Me.UseUserSpecifiedFootingPressure = k.InnerText
                    Case "UseUserSpecifiedSlabPressure"
                        Me.UseUserSpecifiedSlabPressure = k.InnerText
                    Case "BasementH"
                        Me.BasementH = k.InnerText
                    Case "qFOOT"
                        Me.qFOOT = k.InnerText
                    Case "qSLAB"
                        Me.qSLAB = k.InnerText
                    Case "BuildingType"
                        Me.BuildingType = k.InnerText
                    Case "DamageAnalysisMode"
                        Me.DamageAnalysisMode = k.InnerText
                    Case "DSindex"
                        Me.DSindex = k.InnerText
                    Case "eCrit"
                        Me.eCrit = k.InnerText
                    Case "ExtWallCritMatIndex"
                        Me.ExtWallCritMatIndex = k.InnerText
                    ' Both element names fill CategoryScore.
                    Case "BuildingScoreClassification", "CategoryScore"
                        Me.CategoryScore.ReadXML(k.ChildNodes)
                    Case "BasicDisplacementLimits"
                        Me.BasicDisplacementLimits.ReadXML(k.ChildNodes)
                    Case "StrainActionLimits"
                        Me.StrainActionLimits.ReadXML(k.ChildNodes)
                    Case "WallDamageSummary"
                        Me.WallDamageSummary.ReadXML(k.ChildNodes)
                    Case "DamageStageCosts"
                        MOD_BuildingDamageCostProfile.BuildingDamageCost.ReadXMLlist(k.ChildNodes, Me.DamageStageCosts)
                End Select
            Next
            ' Needs Triangles, VertProj, BaseEL and BasementH, all read above; it also recolours
            ' against the running qMax.
            Call SetUniformSurchargesForNonWallTriangles(MyI)
            Try
                ' Status sets get defaults only when none exist; any exception here is ignored, so
                ' a load does not fail on alert data.
                If Me.AlertStatus.Status.Count = 0 Then Me.AlertStatus.SetDefaultStatusSets()
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Round-trips with ImportSerializedMeshFromString through CreateBuildingMesh and the
        ''' shared XML helper; the declaration is omitted because the string is embedded in another
        ''' document.
        ''' </summary>
        Public Function ReturnMeshSerializedForSave()
            'serialize element mesh list
            Dim mInf As CalnotoCadMark2.Dtm.sMeshBuilding = CreateBuildingMesh(VertLatLong, VertProj, Triangles)
            Dim xmlString As String = ExportToXmlString(mInf, True)
            Return xmlString
        End Function
        ''' <summary>
        ''' Overwrites the three mesh lists without touching Walls, so the walls' TLIST indices must
        ''' match the saved triangle order.
        ''' </summary>
        Public Sub ImportSerializedMeshFromString(xmlString As String)
            Dim mInf As CalnotoCadMark2.Dtm.sMeshBuilding = ImportFromXml(xmlString)
            VertProj = GetProjectNodeListFromBuildingMesh(mInf)
            VertLatLong = GetLatLongNodeListFromBuildingMesh(mInf)
            Triangles = GetTriangleListFromBuildingMesh(mInf)
        End Sub
        Function ExportToXmlString(ByRef mesh As CalnotoCadMark2.Dtm.sMeshBuilding, omitDeclaration As Boolean) As String
            Return DeepExLink.Utilities.XML.ExportToXMLstring(mesh, omitDeclaration)
        End Function
        Function ImportFromXml(ByVal xmlString As String) As CalnotoCadMark2.Dtm.sMeshBuilding
            Return DeepExLink.Utilities.XML.ImportFromXMLString(Of CalnotoCadMark2.Dtm.sMeshBuilding)(xmlString)
        End Function
        ''' <summary>
        ''' Copies both vertex lists and all triangles into the exchange type. Vertex ids come from
        ''' NODE.Index, while triangle ids are renumbered from 0 in list order. Each triangle keeps
        ''' its nodes, clear heights, pressures, colours, TYPE and normal, but not its surcharge U.
        ''' </summary>
        Function CreateBuildingMesh(ByRef vertexLatLongList As List(Of NODE), ByRef vertexList As List(Of NODE), ByRef triangleList As List(Of MeshTriangle)) As CalnotoCadMark2.Dtm.sMeshBuilding
            Dim mesh As New CalnotoCadMark2.Dtm.sMeshBuilding
            Dim triangleId As Integer

            ' Add vertices to the vertexLatLongL list
            For Each vertex In vertexLatLongList
                Dim v As New CalnotoCadMark2.Dtm.sDtmVertexL
                v.x = vertex.X
                v.y = vertex.Y
                v.z = vertex.Z
                v.Name = vertex.Name
                v.id = vertex.Index
                mesh.vertexGeoCoordList.Add(v)
            Next

            ' Add vertices to the vertexList
            For Each vertex In vertexList
                Dim v As New CalnotoCadMark2.Dtm.sDtmVertexL
                v.x = vertex.X
                v.y = vertex.Y
                v.z = vertex.Z
                v.Name = vertex.Name
                v.id = vertex.Index
                mesh.vertexList.Add(v)
            Next

            ' Add triangles to the triangleList
            For Each MT In triangleList
                Dim N As New CalnotoCadMark2.sVector3(MT.Normal.X, MT.Normal.Y, MT.Normal.Z)
                Dim t As New CalnotoCadMark2.Dtm.sBuildingMeshTriangleL
                t.v0 = MT.N1
                t.v1 = MT.N2
                t.v2 = MT.N3
                t.H1 = MT.h1
                t.H2 = MT.h2
                t.H3 = MT.h3
                t.Q1 = MT.q1
                t.Q2 = MT.q2
                t.Q3 = MT.q3
                t.Color1 = MT.Color1
                t.Color2 = MT.Color2
                t.Color3 = MT.Color3
                ' Add additional properties to sDtmTriangleL
                t.id = triangleId
                triangleId += 1
                t.Type = MT.TYPE
                t.Normal = N
                mesh.triangleList.Add(t)
            Next

            Return mesh
        End Function
        ''' <summary>
        ''' Function to extract the latitude-longitude nodes from the mesh
        ''' </summary>
        ''' <param name="mesh"></param>
        ''' <returns></returns>
        Function GetLatLongNodeListFromBuildingMesh(ByRef mesh As CalnotoCadMark2.Dtm.sMeshBuilding) As List(Of NODE)
            Dim nodeList As New List(Of NODE)
            For Each vertex In mesh.vertexGeoCoordList
                Dim nd As New NODE
                nd.X = vertex.x
                nd.Y = vertex.y
                nd.Z = vertex.z
                nd.Name = vertex.Name
                nd.Index = vertex.id
                nodeList.Add(nd)
            Next
            Return nodeList
        End Function
        Function GetProjectNodeListFromBuildingMesh(ByRef mesh As CalnotoCadMark2.Dtm.sMeshBuilding) As List(Of NODE)
            Dim nodeList As New List(Of NODE)
            For Each vertex In mesh.vertexList
                Dim nd As New NODE
                nd.X = vertex.x
                nd.Y = vertex.y
                nd.Z = vertex.z
                nd.Name = vertex.Name
                nd.Index = vertex.id
                nodeList.Add(nd)
            Next
            Return nodeList
        End Function
        Function GetTriangleListFromBuildingMesh(ByRef mesh As CalnotoCadMark2.Dtm.sMeshBuilding) As List(Of MeshTriangle)
            Dim triangleList As New List(Of MeshTriangle)
            For Each triangle In mesh.triangleList
                ' The normal is restored as a NODE, so loaded triangles keep the normals computed
                ' at import.
                Dim N As New NODE
                N.X = triangle.Normal.x
                N.Y = triangle.Normal.y
                N.Z = triangle.Normal.z
                Dim tri As New MeshTriangle With {
                    .N1 = triangle.v0,
                    .N2 = triangle.v1,
                    .N3 = triangle.v2,
                    .h1 = triangle.H1,
                    .h2 = triangle.H2,
                    .h3 = triangle.H3,
                    .q1 = triangle.Q1,
                    .q2 = triangle.Q2,
                    .q3 = triangle.Q3,
                    .Color1 = triangle.Color1,
                    .Color2 = triangle.Color2,
                    .Color3 = triangle.Color3,
                    .TYPE = triangle.Type,
                    .Normal = N
                }
                triangleList.Add(tri)
            Next
            Return triangleList
        End Function
        ''' <summary>
        ''' Starts a fresh hit-test path on each call, then draws the triangles on the map with a
        ''' yellow fill brush from GetTransparentColor. MyMeshType −1 draws every triangle without
        ''' labels; any other value draws only that TYPE, with labels.
        ''' </summary>
        Public Sub DrawOnGMAP(ByRef gmp As GMapControl, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, Optional MyMeshType As Integer = -1)
            Dim NB As New SolidBrush(Color.Orange)
            Dim FB As New SolidBrush(MOD_DrawUtilityLines.GetTransparentColor(100, Color.Yellow))

            'start path for detection for selection
            MyDetect.GRP = New Drawing2D.GraphicsPath
            Call DrawTriangleLatitude(gmp, MyPen, g, FB, MyMeshType)
        End Sub

        ''' <summary>
        ''' Draws the wall centre lines in plan, with footings underneath when zoomed in. wW is the
        ''' screen width in pixels of a reference length tMin (4, or 12 for US units) and sets the
        ''' detail level. Example: ScaleX 3 with tMin 4 gives wW 12, so footings are skipped and the
        ''' pen width is 3.
        ''' </summary>
        Public Sub DrawExtrudedWallPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i As Integer = -1
            Dim X1 As Integer, X2 As Integer, Y1 As Integer, Y2 As Integer
            Dim tMin As Double = 4.0
            Dim wP As Integer = 4
            If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then tMin = 12
            Dim wW As Double = MyG.ScaleX * tMin
            ' Footing outlines are drawn only when the reference length spans more than 25 pixels.
            If wW > 25 Then
                For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                    If w.Foot IsNot Nothing Then
                        w.Foot.DrawPlan(g, Color.FromArgb(100, Color.LightGray), 0, MyG, Xo, Yo, MyG.ScaleX, False, False, P3.GeneralInfo, P3)
                    End If
                Next
            End If
            If wW < 15 Then wP = 3
            If wW <= 10 Then wP = 2
            If wW <= 5 Then wP = 1
            ' Below 2 pixels no wall lines are drawn at all.
            If wW < 2 Then Exit Sub
            Dim MyW As Color = Color.Violet
            Dim MyP As New Pen(MyW)
            MyP.Width = wP
            For Each wx As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                X1 = Xo + ((wx.NN1.X - MyG.Xmin) * MyG.ScaleX)
                X2 = Xo + ((wx.NN2.X - MyG.Xmin) * MyG.ScaleX)
                ' Screen Y grows downward, hence Ymax minus Y.
                Y1 = Yo + ((MyG.Ymax - wx.NN1.Y) * MyG.ScaleY)
                Y2 = Yo + ((MyG.Ymax - wx.NN2.Y) * MyG.ScaleY)
                g.DrawLine(MyP, X1, Y1, X2, Y2)
            Next
        End Sub
        ''' <summary>
        ''' Draws the slab surcharge polygon of each TYPE_ELEMENT triangle in plan and adds it to
        ''' the hit-test path. Each of those triangles must already have U, which
        ''' SetUniformSurchargesForNonWallTriangles or ReadFromXML provides.
        ''' </summary>
        Public Sub DrawMeshTriangleLoads(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)
            MyDetect.GRP = New Drawing2D.GraphicsPath
            ' The index list is built only while empty, so it keeps the triangles found on the
            ' first call.
            If ListOfBaseTriangles.Count = 0 Then
                For k = 0 To Me.Triangles.Count - 1
                    If Me.Triangles(k).TYPE = MeshTriangle.TYPE_ELEMENT Then
                        ListOfBaseTriangles.Add(k)
                    End If
                Next
            End If
            For Each tInt As Integer In ListOfBaseTriangles
                Triangles(tInt).U.DrawPlan(g, 0, MyG, Xo, Yo, MyI, MyDetect.GRP)
            Next
        End Sub
        ''' <summary>
        ''' Same as the other overload, but passes MyColor on to the surcharge drawing.
        ''' </summary>
        Public Sub DrawMeshTriangleLoads(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyColor As Color)
            MyDetect.GRP = New Drawing2D.GraphicsPath
            If ListOfBaseTriangles.Count = 0 Then
                For k = 0 To Me.Triangles.Count - 1
                    If Me.Triangles(k).TYPE = MeshTriangle.TYPE_ELEMENT Then
                        ListOfBaseTriangles.Add(k)
                    End If
                Next
            End If
            For Each tInt As Integer In ListOfBaseTriangles
                Triangles(tInt).U.DrawPlan(g, 0, MyG, Xo, Yo, MyI, MyDetect.GRP, MyColor)
            Next
        End Sub

        ''' <summary>
        ''' draws mesh boundary of extruded structure in gMAP
        ''' </summary>
        ''' <param name="gmp"></param>
        ''' <param name="MyPen"></param>
        ''' <param name="g"></param>
        ''' <param name="FillBrush"></param>
        ''' <param name="MeshType"></param>
        ''' <remarks></remarks>
        Public Sub DrawTriangleLatitude(ByRef gmp As GMapControl, ByRef MyPen As Pen, ByRef g As Graphics, Optional ByRef FillBrush As Brush = Nothing, Optional MeshType As Integer = -1)
            Dim I As Integer
            Dim MyText As String
            ' With MeshType −1 no label is drawn; otherwise the label is T plus the triangle's
            ' index in the full list, not its position among the drawn ones.
            If MeshType = -1 Then
                For Each T As MeshTriangle In Triangles
                    DrawTriangleLatitude(gmp, T, MyPen, g, MyDetect.GRP, FillBrush, "")
                Next
            Else
                I = -1
                For Each T As MeshTriangle In Triangles
                    I = I + 1
                    MyText = "T" & I
                    If T.TYPE = MeshType Then DrawTriangleLatitude(gmp, T, MyPen, g, MyDetect.GRP, FillBrush, MyText)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Converts each vertex's latitude (Y) and longitude (X) to control pixels through the map,
        ''' closes the triangle, fills and outlines it, and appends it to GRPB for hit testing. Any
        ''' exception, such as an index past the vertex list, is swallowed so the remaining
        ''' triangles still draw.
        ''' </summary>
        Public Sub DrawTriangleLatitude(ByRef gmp As GMapControl, ByRef T As MeshTriangle, ByRef MyPen As Pen, ByRef g As Graphics, ByRef GRPB As Drawing2D.GraphicsPath, Optional ByRef FillBrush As Brush = Nothing,
            Optional MyText As String = "")
            Try
                Dim Mypath As New Drawing2D.GraphicsPath
                Dim Mypts(2) As PointF
                Dim ptLL1 As GMap.NET.GPoint
                Dim ptLL2 As GMap.NET.GPoint
                Dim ptLL3 As GMap.NET.GPoint
                Dim pt1 As PointF
                ptLL1 = gmp.FromLatLngToLocal(New PointLatLng(VertLatLong(T.N1).Y, VertLatLong(T.N1).X))
                Mypts(0).X = ptLL1.X
                Mypts(0).Y = ptLL1.Y
                ptLL2 = gmp.FromLatLngToLocal(New PointLatLng(VertLatLong(T.N2).Y, VertLatLong(T.N2).X))
                Mypts(1).X = ptLL2.X
                Mypts(1).Y = ptLL2.Y
                ptLL3 = gmp.FromLatLngToLocal(New PointLatLng(VertLatLong(T.N3).Y, VertLatLong(T.N3).X))
                Mypts(2).X = ptLL3.X
                Mypts(2).Y = ptLL3.Y

                Mypath.AddLines(Mypts)
                Mypath.CloseFigure()
                If FillBrush IsNot Nothing Then g.FillPath(FillBrush, Mypath)
                g.DrawPath(MyPen, Mypath)
                GRPB.AddPath(Mypath, False)

                If MyText = "" Then Exit Sub
                ' The label sits at the screen centroid, the mean of the three pixel points.
                pt1.X = (Mypts(0).X + Mypts(1).X + Mypts(2).X) / 3
                pt1.Y = (Mypts(0).Y + Mypts(1).Y + Mypts(2).Y) / 3
                g.DrawString(MyText, MyFontMedium, Brushes.Red, pt1)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Normals come from projected plan coordinates, the same frame as the wall and surcharge
        ''' geometry. This must run before GenerateTriangleClearHeights, which classifies walls by
        ''' Normal.Z.
        ''' </summary>
        Public Sub CalculateNormals()
            'calculate normals for all triangles
            For Each T As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                T.Normal = Mod_Math.CalculateNormalFromTriangle(Me.VertProj(T.N1), Me.VertProj(T.N2), Me.VertProj(T.N3))
            Next
        End Sub

        ''' <summary>
        ''' Converts each vertex to plan lengths relative to LatRef and LongRef. X is
        ''' LongitudeToLength of the longitude offset at the vertex's own latitude; Y is the length
        ''' of the vertex latitude minus that of the reference latitude; Z is copied unchanged. The
        ''' output has one node per input node in the same order, which ConsolidateMesh relies on.
        ''' </summary>
        Public Function GenerateProjectVertices(ByRef verLL As List(Of NODE), ByRef LatRef As Double, ByRef LongRef As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of NODE)
            Dim R As New List(Of NODE)
            Dim Ry0 As Double = MapReference.LongitudeToLength(LongRef, MyI, LatRef)
            Dim Rx0 As Double = MapReference.LatitudeToLength(LatRef, MyI)
            For Each nL As NODE In verLL
                Dim nN As New NODE
                Dim DL As Double = nL.X - LongRef
                nN.X = MapReference.LongitudeToLength(DL, MyI, nL.Y)
                nN.Y = MapReference.LatitudeToLength(nL.Y, MyI) - Rx0
                nN.Z = nL.Z
                R.Add(nN)
            Next
            Return R
        End Function
        ''' <summary>
        ''' Clear height is each vertex's elevation above BaseEL, read from VertLatLong, whose Z
        ''' equals VertProj's after projection.
        ''' </summary>
        Public Sub GenerateTriangleClearHeights()
            For Each T As MeshTriangle In Me.Triangles
                T.h1 = Me.VertLatLong(T.N1).Z - Me.BaseEL
                T.h2 = Me.VertLatLong(T.N2).Z - Me.BaseEL
                T.h3 = Me.VertLatLong(T.N3).Z - Me.BaseEL
                ' A triangle whose normal has a vertical part of at most 0.05 is near vertical and
                ' becomes a wall; others keep their TYPE, which is TYPE_ELEMENT by default.
                If Math.Abs(T.Normal.Z) <= 0.05 Then T.TYPE = MeshTriangle.TYPE_WALL
            Next
        End Sub
        ''' <summary>
        ''' Each vertex pressure is the floor load for its clear height plus the basement depth,
        ''' plus the slab pressure wSlab. Example: qLL 0.04, qDL 0.1, Hfloor 12, h 24, BasementH 0
        ''' and wSlab 0.6 give 0.14 × 24 / 12 + 0.6 = 0.88.
        ''' </summary>
        Public Sub SetVerticalPressuresOnTriangles(ByRef wSlab As Double)
            Dim DH As Double = Me.BasementH
            For Each T As MeshTriangle In Me.Triangles
                Dim H1 = T.h1 + DH
                T.q1 = VerticalPressureDeadLoadPlusLive(H1) + wSlab
                Dim H2 = T.h2 + DH
                T.q2 = VerticalPressureDeadLoadPlusLive(H2) + wSlab
                Dim H3 = T.h3 + DH
                T.q3 = VerticalPressureDeadLoadPlusLive(H3) + wSlab
            Next
        End Sub
        ''' <summary>
        ''' Live plus dead load per floor times the number of floors h / Hfloor; the floor count is
        ''' fractional, not rounded.
        ''' </summary>
        Public Function VerticalPressureDeadLoadPlusLive(ByRef h As Double) As Double
            Return (qLL + qDL) * h / Hfloor
        End Function
        Private Sub SetNodeZ(ByRef n As NODE, ByRef z As Double)
            n.Z = z
        End Sub
        ''' <summary>
        ''' Groups the wall triangles into ExtrudedWall objects. For each wall triangle,
        ''' ReturnListOfMatchingWallTriangles finds edge-sharing neighbours running in the same
        ''' vertical plane. If neither the triangle nor any neighbour belongs to a wall yet, a new
        ''' wall is started; otherwise the neighbours are merged into the wall found. Each wall then
        ''' gets elevations, end nodes, line loads and a footing.
        ''' </summary>
        Public Sub GenerateExtudedWalls(ByRef MyI As MODprojectInfo.ProjectInformation)
            Walls.Clear()
            Dim WL As New List(Of Integer)
            ' WL holds triangle indices. The loop below passes positions in WL, not triangle
            ' indices, to ReturnListOfMatchingWallTriangles, which returns triangle indices.
            For k = 0 To Triangles.Count - 1
                If Triangles(k).TYPE = MeshTriangle.TYPE_WALL Then WL.Add(k)
            Next
            Walls.Clear()
            'generate a separate extruded wall for each triangle gropup that suits plan congruent with the triangles as would be defined by the vertices without allignig this structure for smoothness
            For i = 0 To WL.Count - 1
                Dim exist As MOD_ExtrudedStructure.ExtrudedWall = Nothing
                exist = Me.MatchExistingExtrudedWall(WL(i), Walls)
                Dim ExistingTlist As New List(Of Integer)
                ExistingTlist = ReturnListOfMatchingWallTriangles(i, WL)
                Dim bGEN As Boolean = False
                If exist Is Nothing Then
                    If ExistingTlist.Count > 0 Then
                        For Each n3 As Integer In ExistingTlist
                            Dim exist2 As MOD_ExtrudedStructure.ExtrudedWall
                            exist2 = Me.MatchExistingExtrudedWall(n3, Me.Walls)
                            If exist2 IsNot Nothing Then
                                exist = exist2
                                ' Jumps past the bGEN assignment, so the found wall is reused
                                ' instead of a new one being started.
                                GoTo JPOINT
                            End If
                        Next
                        'none of the matching triangles belongs to an existing wall
                        bGEN = True
JPOINT:
                    Else 'no matching triangles exist 
                        bGEN = True
                    End If
                    If bGEN Then
                        exist = New MOD_ExtrudedStructure.ExtrudedWall
                        ' Walls are named by creation count (1, 2, 3 and so on), converted to
                        ' text.
                        exist.Name = Walls.Count + 1
                        exist.TLIST.Add(WL(i))
                    End If
                End If
                If ExistingTlist IsNot Nothing Then
                    For Each ix As Integer In ExistingTlist
                        If Not exist.TLIST.Contains(ix) Then exist.TLIST.Add(ix)
                    Next
                End If
                ' Only newly created walls are added; reused walls are already in the list and
                ' were changed in place.
                If bGEN Then Walls.Add(exist)
            Next
            Dim ptr As Integer = -1
            For Each wx As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                ptr = ptr + 1
                ' SetLineLoads needs TopEL − BaseEL, and SetFooting needs the end nodes for length
                ' and position and DL for its load, so these four calls must keep this order.
                wx.SetBaseAndTopEL(Me.VertProj, Me.Triangles)
                wx.SetNodes(Me.VertProj, Me.Triangles)
                wx.SetLineLoads(Me)
                wx.SetFooting(MyI, Me.BaseEL - Me.BasementH)
            Next
        End Sub
        ''' <summary>
        ''' Refreshes loads after the load inputs or BasementH change, without regrouping walls.
        ''' Walls are refitted first (SetFooting replaces each footing), then the optional user
        ''' footing pressure overrides the computed loads. Triangle pressures and surcharges follow,
        ''' and the optional user slab pressure overrides those.
        ''' </summary>
        Public Sub RecalculateWallLoadsAndElevations(ByRef MyI As MODprojectInfo.ProjectInformation)
            For Each w As ExtrudedWall In Walls
                ' A wall BaseEL of 0 is taken as unset and copied from the building when the
                ' building's own BaseEL is nonzero.
                If w.BaseEL = 0 And Me.BaseEL <> 0 Then w.BaseEL = Me.BaseEL
                w.SetLineLoads(Me)
                w.SetFooting(MyI, Me.BaseEL - Me.BasementH)
            Next
            If UseUserSpecifiedFootingPressure Then
                For Each w As ExtrudedWall In Walls
                    If w.Foot IsNot Nothing Then
                        ' Total footing load is pressure times footing area. Example: qFOOT 20 on
                        ' a 3 × 10 footing gives 600.
                        w.Foot.P(0) = Me.qFOOT * w.Foot.Bx * w.Foot.By
                    End If
                Next
            End If
            ' Slab pressure is the first shared concrete's unit weight times the slab thickness.
            Dim WS As Double = MOD_3D_Project.Project3D.Concrete(0).g * Me.Tslab
            Call SetVerticalPressuresOnTriangles(WS)
            For Each T As MeshTriangle In Me.Triangles
                If T.TYPE = MOD_ExtrudedStructure.MeshTriangle.TYPE_ELEMENT Then
                    If T.U IsNot Nothing Then
                        ' Only triangles that already have a surcharge get a new one; it keeps the
                        ' orange colour SetUniformAreaSurcharge gives it unless the user slab
                        ' branch below recolours it.
                        Call T.SetUniformAreaSurcharge(Me.VertProj, Me.BaseEL)
                        T.U.Z(0) = Me.BaseEL - Me.BasementH
                    End If
                End If
            Next
            ' The uniform qSLAB replaces the averaged pressure on every slab triangle, and the
            ' colour is recomputed from the shared qMax.
            If UseUserSpecifiedSlabPressure Then
                For Each T As MeshTriangle In Me.Triangles
                    If T.TYPE = MOD_ExtrudedStructure.MeshTriangle.TYPE_ELEMENT Then
                        If T.U IsNot Nothing Then
                            T.U.qZ(0) = Me.qSLAB
                            Call T.SetUniformAreaSurchargeColorFromMaxLimit(MyI)
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns the first wall whose TLIST holds the triangle index, or Nothing.
        ''' </summary>
        Public Function MatchExistingExtrudedWall(ByRef iTriangle As Integer, ByRef exw As List(Of ExtrudedWall)) As ExtrudedWall
            For Each ww As MOD_ExtrudedStructure.ExtrudedWall In exw
                If ww.TLIST.Contains(iTriangle) Then Return ww
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Collects other wall triangles that share an edge with WL(iWL), have nearly the same
        ''' horizontal normal parts and run in the same plan direction. The direction is the
        ''' FindAnglefromX angle from a triangle's lower vertical-edge node to its third node, with
        ''' negative angles shifted up by 2π. A triangle with no vertical edge yields an empty list.
        ''' </summary>
        Public Function ReturnListOfMatchingWallTriangles(ByRef iWL As Integer, ByRef WL As List(Of Integer)) As List(Of Integer)
            Dim R As New List(Of Integer)
            ' 0.1 serves both for the normal comparison and as the angle tolerance in radians.
            Dim P As Double = 0.1 'tolerance factor for orientation match
            Dim nVertical As Integer = -1
            Dim n As Integer = TriangeVerticalNodeIndexBase(Me.Triangles(WL(iWL)), nVertical)
            If n >= 0 And nVertical >= 0 Then
                Dim TH As Double = Mod_Math.FindAnglefromX(Me.VertProj(n), Me.VertProj(nVertical))
                If TH < 0 Then TH += 2 * Math.PI
                For k = 0 To WL.Count - 1
                    If k <> iWL Then
                        If Me.Triangles(WL(iWL)).IsConnectedTo(Me.Triangles(WL(k))) Then
                            If Me.Triangles(WL(iWL)).OrientationMatchesXY(Me.Triangles(WL(k)), P) Then
                                Dim n2 As Integer = -1
                                Dim nV As Integer = TriangeVerticalNodeIndexBase(Me.Triangles(WL(k)), n2)
                                If n2 >= 0 Then
                                    Dim TH2 As Double = Mod_Math.FindAnglefromX(Me.VertProj(nV), Me.VertProj(n2))
                                    If TH2 < 0 Then TH2 += 2 * Math.PI
                                    Dim THmax As Double = Math.Max(TH2, TH)
                                    Dim THmin As Double = Math.Min(TH2, TH)
                                    ' Same direction within 0.1 rad.
                                    If THmax - THmin <= P Then
                                        R.Add(WL(k))
                                    ElseIf Math.Abs(THmax - Math.PI - THmin) <= P Then
                                        R.Add(WL(k))
                                    ElseIf THmax - THmin >= 2 * Math.PI - P Then
                                        R.Add(WL(k))
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            Return R
        End Function
        ''' <summary>
        ''' Looks for an edge whose two nodes share a plan position, checking N1–N2, then N1–N3,
        ''' then N2–N3. For the first such edge, it returns the lower node (the first of the pair on
        ''' equal Z) and puts the third node in NonVertIndx. With no vertical edge, both results are
        ''' −1.
        ''' </summary>
        Public Function TriangeVerticalNodeIndexBase(ByRef T2 As MeshTriangle, ByRef NonVertIndx As Integer) As Integer
            NonVertIndx = -1
            If NodesMatchPlan(Me.VertProj(T2.N1), Me.VertProj(T2.N2), False) Then
                NonVertIndx = T2.N3
                If Me.VertProj(T2.N1).Z > Me.VertProj(T2.N2).Z Then Return T2.N2
                Return T2.N1
            ElseIf NodesMatchPlan(Me.VertProj(T2.N1), Me.VertProj(T2.N3), False) Then
                NonVertIndx = T2.N2
                If Me.VertProj(T2.N1).Z > Me.VertProj(T2.N3).Z Then Return T2.N3
                Return T2.N1
            ElseIf NodesMatchPlan(Me.VertProj(T2.N2), Me.VertProj(T2.N3), False) Then
                NonVertIndx = T2.N1
                If Me.VertProj(T2.N2).Z > Me.VertProj(T2.N3).Z Then Return T2.N3
                Return T2.N2
            Else
                Return -1
            End If
        End Function
        ''' <summary>
        ''' Merges vertices whose projected x, y and z all lie within 0.000001 of each other,
        ''' rebuilds VertLatLong and VertProj from one representative per group, and renumbers the
        ''' triangles. vertProj and vertLatLong must be index-aligned, as GenerateProjectVertices
        ''' produces them. Triangles that collapse onto a repeated node are dropped.
        ''' </summary>
        Public Sub ConsolidateMesh(ByRef vertProj As List(Of NODE), ByRef vertLatLong As List(Of NODE), ByRef trigs As List(Of MeshTriangle))
            Dim VL As List(Of CalnotoCadMark2.sVector3) = GenerateVertexList(vertProj)
            ' mrk(k) is 0 before k is visited, −1 once k is kept as a representative, and
            ' otherwise the index of the representative k was merged into.
            Dim mrk(VL.Count - 1) As Integer
            Dim nm As Integer = 0
            For k = 0 To VL.Count - 1
                If mrk(k) = 0 Then
                    mrk(k) = -1
                    Dim nd As CalnotoCadMark2.sVector3 = VL(k)
                    'Next check the vertexes matching point k
                    Dim nm2 As New List(Of Integer)
                    For m = 0 To VL.Count - 1
                        ' The scan includes k itself, so nm2 always has at least one entry; k is
                        ' skipped when marking below.
                        If Math.Abs(VL(m).x - nd.x) <= 0.000001 Then
                            If Math.Abs(VL(m).y - nd.y) <= 0.000001 Then
                                If Math.Abs(VL(m).z - nd.z) <= 0.000001 Then
                                    nm2.Add(m)
                                End If
                            End If
                        End If
                    Next
                    'check if 1 item or multiple ndex
                    If nm2.Count > 0 Then
                        'add matching vertexes
                        For Each w As Integer In nm2
                            If w <> k Then
                                Dim nd2 As CalnotoCadMark2.sVector3 = VL(w)
                                ' Each matching vertex now points to k, and the outer loop skips
                                ' any it has not reached yet.
                                mrk(w) = k
                                nm = nm + 1
                            End If
                        Next
                    End If
                End If
            Next
            'cleanup the mrk() to decrease index number
            Dim nCount As Integer = 0
            Dim NewList As New List(Of Integer)
            Dim VL2(VL.Count - 1) As Integer
            Dim VL2Old(VL.Count - 1) As Integer
            For k = 0 To VL.Count - 1
                VL2(k) = -2
                VL2Old(k) = -2
            Next
            ' Representatives get new indices 0, 1, 2 and so on, in their original order.
            For k = 0 To VL.Count - 1
                If mrk(k) = -1 Then  'vertex to keep
                    NewList.Add(k)
                    VL2(k) = nCount
                    nCount = nCount + 1
                End If
            Next
            'second pass to map Old to New
            For k = 0 To VL.Count - 1
                If mrk(k) = -1 Then
                    VL2Old(k) = VL2(k)
                Else
                    ' A merged vertex takes its representative's new index. Example: four vertices
                    ' with vertex 3 on top of vertex 1 give mrk [−1, −1, −1, 1], new indices [0,
                    ' 1, 2] and the old-to-new map [0, 1, 2, 1]. Triangle (1, 2, 3) becomes (1, 2,
                    ' 1) and is dropped as degenerate.
                    VL2Old(k) = VL2(mrk(k))
                End If
            Next

            'assign consolidated vertexList
            Me.VertLatLong.Clear()
            Me.VertProj.Clear()
            For k = 0 To NewList.Count - 1
                ' The lat/long node at the same index goes with each kept projected node, so both
                ' lists stay aligned.
                Me.VertLatLong.Add(vertLatLong(NewList(k)))
                Me.VertProj.Add(vertProj(NewList(k)))
            Next
            Dim nDeg As Integer = 0
            Me.Triangles.Clear()
            For k = 0 To trigs.Count - 1
                ' CloneTriangle copies neither Normal nor U; CalculateNormals and the surcharge
                ' step set them later.
                Dim MT As MeshTriangle = CloneTriangle(trigs(k))
                'redefine Triangle
                MT.N1 = VL2Old(trigs(k).N1)
                MT.N2 = VL2Old(trigs(k).N2)
                MT.N3 = VL2Old(trigs(k).N3)
                If MT.IsDegenerate Then
                    nDeg = nDeg + 1
                Else
                    Me.Triangles.Add(MT)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Function marks the first of duplicate triangles as -1 in the returned array. Each duplicate receives the index of the first found triangle
        ''' </summary>
        ''' <param name="trigs">Triangle list</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function MarkDuplicateTriangles(ByRef trigs As List(Of MeshTriangle)) As Integer()
            Dim ByVertexIndex As New List(Of Integer())
            Dim Mr() As Boolean
            Dim ii() As Integer
            Dim nDup As Integer
            ' Node triples are sorted, so triangles listing the same nodes in another order or
            ' winding count as duplicates.
            For Each T As MeshTriangle In trigs
                Dim oT(2) As Integer
                oT(0) = T.N1
                oT(1) = T.N2
                oT(2) = T.N3
                Array.Sort(oT)
                ByVertexIndex.Add(oT)
            Next
            'mark duplicates
            ReDim Mr(trigs.Count - 1)
            ReDim ii(trigs.Count - 1)
            For k = 0 To ByVertexIndex.Count - 1
                Dim MT() As Integer = ByVertexIndex(k)
                ' Mr marks triangles already placed in a group, so each copy is claimed only by
                ' the first earlier triangle that matches it.
                If Not Mr(k) Then
                    For k2 = k + 1 To trigs.Count - 1
                        Dim mt2() As Integer = ByVertexIndex(k2)
                        If Not Mr(k2) Then

                            Dim matched As Boolean
                            matched = (MT(0) = mt2(0)) And (MT(1) = mt2(1)) And (MT(2) = mt2(2))
                            If matched Then
                                ' The first triangle of a group is marked −1 and each later copy
                                ' gets its index; unique triangles stay 0.
                                ii(k) = -1
                                ii(k2) = k
                                Mr(k2) = True
                            End If
                        End If
                    Next
                    Mr(k) = True
                End If
            Next
            nDup = 0
            For Each w As Integer In ii
                If w = -1 Then nDup = nDup + 1
            Next
            Return ii
        End Function
        ''' <summary>
        ''' Order-independent node comparison, used by the duplicate filter in ImportFromUnityFiles.
        ''' </summary>
        Private Shared Function SameTriangleNodes(ByRef a As MeshTriangle, ByRef b As MeshTriangle) As Boolean
            Dim x() As Integer = {a.N1, a.N2, a.N3}
            Dim y() As Integer = {b.N1, b.N2, b.N3}
            Array.Sort(x)
            Array.Sort(y)
            Return x(0) = y(0) And x(1) = y(1) And x(2) = y(2)
        End Function
        ''' <summary>
        ''' Copies nodes, clear heights, pressures, colours and TYPE into a new triangle; Normal and
        ''' U are left unset.
        ''' </summary>
        Public Function CloneTriangle(ByRef t As MeshTriangle) As MeshTriangle
            Dim R As New MeshTriangle
            R.Color1 = t.Color1
            R.Color2 = t.Color2
            R.Color3 = t.Color3
            R.h1 = t.h1
            R.h2 = t.h2
            R.h3 = t.h3
            R.N1 = t.N1
            R.N2 = t.N2
            R.N3 = t.N3
            R.q1 = t.q1
            R.q2 = t.q2
            R.q3 = t.q3
            R.TYPE = t.TYPE
            Return R
        End Function
        Public Function NodeToVertex(ByRef n As NODE) As CalnotoCadMark2.sVector3
            Dim R As New CalnotoCadMark2.sVector3
            R.x = n.X
            R.y = n.Y
            R.z = n.Z
            Return R
        End Function
        Public Function GenerateVertexList(ByRef nodes As List(Of NODE)) As List(Of CalnotoCadMark2.sVector3)
            Dim R As New List(Of CalnotoCadMark2.sVector3)
            For Each n As NODE In nodes
                R.Add(NodeToVertex(n))
            Next
            Return R
        End Function
        ''' <summary>
        ''' Sets the selection to the hit-test result and sets ChangeHasOccured to True only when
        ''' that flips the previous state. It never resets the flag, so a caller that clears it
        ''' beforehand learns whether anything changed.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Boolean
            Dim W As Boolean = MyDetect.IsSelected
            Dim D As Boolean = MyDetect.IsDetected(MyX, MyY)
            If D <> W Then ChangeHasOccured = True
            MyDetect.IsSelected = D
            Return D
        End Function
        ''' <summary>
        ''' Returns the positions of every structure under the point; each structure's selection is
        ''' updated too, and ChangeHasOccured ends True if any of them changed.
        ''' </summary>
        Public Shared Function DetectListAtPoint(ByRef MyX As Integer, ByRef MyY As Integer, ByRef L As List(Of ExtrudedStructure), ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            Dim R As New List(Of Integer)
            Dim k As Integer = -1
            For Each E As ExtrudedStructure In L
                k = k + 1
                If E.IsDetected(MyX, MyY, ChangeHasOccured) Then R.Add(k)
            Next
            Return R
        End Function

        ''' <summary>
        ''' Builds a uniform surcharge for each TYPE_ELEMENT triangle at the basement excavation
        ''' level BaseEL − BasementH, raises the shared qMax and colours the surcharge. Colours use
        ''' qMax as it stands at that moment, so triangles handled before a larger value appears are
        ''' scaled against a smaller maximum until SetColoringAllTriangles runs.
        ''' </summary>
        Public Sub SetUniformSurchargesForNonWallTriangles(ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim BasementExcavation As Double = Me.BaseEL - Me.BasementH
            For Each T As MeshTriangle In Me.Triangles
                If T.TYPE = MeshTriangle.TYPE_ELEMENT Then
                    T.SetUniformAreaSurcharge(Me.VertProj, BasementExcavation)
                    ' Math.Max only raises qMax; SetQmax is the way to lower it.
                    qMax = Math.Max(ExtrudedStructure.qMax, T.U.qZ(0))
                    T.U.Z(0) = Me.BaseEL - Me.BasementH
                    T.SetUniformAreaSurchargeColorFromMaxLimit(MyI)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recomputes qMax from scratch over every triangle of every structure; triangles without a
        ''' surcharge throw on U.qZ and are skipped by the empty Catch.
        ''' </summary>
        Public Shared Sub SetQmax(ByRef L As List(Of ExtrudedStructure))
            qMax = 0
            For Each EXT As ExtrudedStructure In L
                For Each T As MeshTriangle In EXT.Triangles
                    Try
                        qMax = Math.Max(qMax, T.U.qZ(0))
                    Catch ex As Exception

                    End Try
                Next
            Next
        End Sub
        ''' <summary>
        ''' Recolours every structure's slab surcharges against the current qMax.
        ''' </summary>
        Public Shared Sub SetColoringAllTrianglesForAll(ByRef L As List(Of ExtrudedStructure), ByRef MyI As MODprojectInfo.ProjectInformation)
            For Each EXT As ExtrudedStructure In L
                EXT.SetColoringAllTriangles(MyI)
            Next
        End Sub
        Public Sub SetColoringAllTriangles(ByRef MyI As MODprojectInfo.ProjectInformation)
            For Each T As MeshTriangle In Me.Triangles
                If T.TYPE = MeshTriangle.TYPE_ELEMENT Then
                    If T.U IsNot Nothing Then
                        T.SetUniformAreaSurchargeColorFromMaxLimit(MyI)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' AveLocation is the footing-area-weighted mean of the footing centres. Example: footings
        ''' of area 30 at x 0 and area 10 at x 8 give x = (0 + 80) / 40 = 2. Radius is then the
        ''' largest plan distance from that point to any footing centre or footing plan node. Every
        ''' wall must have a footing.
        ''' </summary>
        Public Sub SetAverageLocationAndRadius()
            ' Without walls there are no footings to average, so the previous AveLocation and
            ' Radius stay.
            If Walls.Count = 0 Then Exit Sub
            AveLocation.X = 0
            AveLocation.Y = 0
            Dim TotalArea As Double
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                Dim AFOOT As Double
                AFOOT = w.Foot.Bx * w.Foot.By
                TotalArea += AFOOT
                AveLocation.X += (w.Foot.x * AFOOT)
                AveLocation.Y += (w.Foot.y * AFOOT)
            Next
            AveLocation.X *= (1.0 / TotalArea)
            AveLocation.Y *= (1.0 / TotalArea)
            Radius = 0
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                Radius = Math.Max(Radius, Math.Sqrt((AveLocation.X - w.Foot.x) ^ 2 + (AveLocation.Y - w.Foot.y) ^ 2))
                Dim N3 As New List(Of MOD_RC_Slab.Node3D)
                ' Plan nodes of the footing at stage 0, so its outline is included in the radius.
                N3 = w.Foot.ReturnPlanNodeList(0)
                For Each NW As MOD_RC_Slab.Node3D In N3
                    Radius = Math.Max(Radius, Math.Sqrt((NW.X - AveLocation.X) ^ 2 + (NW.Y - AveLocation.Y) ^ 2))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Tests the section line through (Xint, Yint) at angle THETArad against the circle of
        ''' Radius around AveLocation. The point LineCircleIntersect returns is moved into section
        ''' coordinates (shifted so the section point is at the origin, rotated by −THETArad, then
        ''' shifted by Xint in x) and must lie within Xmin..Xmax widened by Radius on each side.
        ''' </summary>
        Public Function IntersectsWithCrossSection(ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, ByRef Xmin As Double, ByRef Xmax As Double) As Boolean
            Dim Xarr(0) As Double
            Dim Yarr(0) As Double
            Dim IsInterSct As Boolean
            Dim DX As Double
            Dim DY As Double
            IsInterSct = LineCircleIntersect(Xint, Yint, THETArad, Me.AveLocation.X, Me.AveLocation.Y, Me.Radius, Xarr(0), Yarr(0))
            If Not IsInterSct Then
                Return False
            Else
                ' For a zero angle the section x already equals plan x, so the transform is
                ' skipped.
                If THETArad <> 0 Then
                    DX = (0 - Xint)
                    DY = (0 - Yint)
                    Move_Coordinates(Xarr, Yarr, DX, DY)
                    DY = 0
                    DX = 0
                    Rotate_CoordinatesMult(Xarr, Yarr, DY, DX, -THETArad)
                    Move_Coordinates(Xarr, Yarr, Xint, 0)
                End If
                If Xarr(0) >= Xmin - Me.Radius And Xarr(0) <= Xmax + Me.Radius Then Return True
                Return False
            End If

        End Function
        ''' <summary>
        ''' Like IntersectsWithCrossSection but for the segment N1–N2: the intersection point must
        ''' lie on the segment, judged by the two partial plan distances adding up to no more than
        ''' 1.01 times the whole. Example: length 100 with partial distances 110 and 10 gives 120
        ''' &gt; 101, so the point lies beyond N2 and the result is False.
        ''' </summary>
        Public Function IntersectsWithCrossSectionLine(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D) As Boolean
            Dim Xarr(0) As Double
            Dim Yarr(0) As Double
            Dim IsInterSct As Boolean
            Dim NN As MOD_RC_Slab.Node3D
            Dim THETArad As Double
            Dim D0 As Double
            Dim D1 As Double
            THETArad = FindAnglefromX(N1, N2)
            IsInterSct = LineCircleIntersect(N1.X, N1.Y, THETArad, Me.AveLocation.X, Me.AveLocation.Y, Me.Radius, Xarr(0), Yarr(0))
            If Not IsInterSct Then
                Return False
            Else
                NN = New MOD_RC_Slab.Node3D
                NN.X = Xarr(0)
                NN.Y = Yarr(0)
                Dim Dt As Double = Mod_Math.Node_DistancePlan(N1, N2)
                D0 = Mod_Math.Node_DistancePlan(N1, NN)
                D1 = Mod_Math.Node_DistancePlan(NN, N2)
                If Math.Round(D0 + D1, 3) > 1.01 * Math.Round(Dt, 3) Then
                    Return False

                End If
                If THETArad <> 0 Then
                    Dim DX As Double = (0 - N1.X)
                    Dim DY As Double = (0 - N1.Y)
                    Move_Coordinates(Xarr, Yarr, DX, DY)
                    DY = 0
                    DX = 0
                    Rotate_CoordinatesMult(Xarr, Yarr, DY, DX, -THETArad)
                    Move_Coordinates(Xarr, Yarr, N1.X, 0)
                End If
                Return True
            End If

        End Function

        ''' <summary>
        ''' Draws the building as cut by the section at stage MyN. Slab surcharges are drawn while
        ''' the structure is active. Wall footings crossed by the section are drawn while active, or
        ''' after deactivation if KeepExternalWalls is set. With OptShowNames, the name and ID go
        ''' above TopEL at the centroid's section position.
        ''' </summary>
        Public Sub DrawOnSection(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCLOAD As Double, ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, OptShowNames As Boolean)
            Dim PX As New NODE
            PX.X = Xint
            PX.Y = Yint
            Dim PN As New Pen(Color.Orange, 2)
            Dim MyNdeact0 As Boolean = True
            Dim IncludeStructure As Boolean = True
            ' Deactivate −1 keeps everything; otherwise, from stage Deactivate on, the slabs are
            ' hidden and the walls follow KeepExternalWalls.
            If Me.Deactivate < 0 Then
                MyNdeact0 = True
                IncludeStructure = True
            Else
                If MyN >= Me.Deactivate Then
                    IncludeStructure = False
                    MyNdeact0 = Me.KeepExternalWalls
                End If
            End If
            Dim IncludeText As Boolean = True
            ' Text is suppressed at small scales: footing text below ScaleX 2 (US) or 6, surcharge
            ' text below 3 or 9.
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                If MyG.ScaleX < 2 Then IncludeText = False
            Else
                If MyG.ScaleX < 6 Then IncludeText = False
            End If

            Dim MyP As MOD_Draw2DPlan.NODE
            Dim eP As MOD_Draw2DPlan.NODE
            If IncludeStructure Then
                Dim IncludeSurchText As Boolean = True
                If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                    If MyG.ScaleX < 3 Then IncludeSurchText = False
                Else
                    If MyG.ScaleX < 9 Then IncludeSurchText = False
                End If

                For Each T As MeshTriangle In Triangles
                    If T.U IsNot Nothing And T.TYPE = MeshTriangle.TYPE_ELEMENT Then
                        ' The triangle's section outline is drawn only when the surcharge drawing
                        ' reports that it drew something.
                        If MOD_Surcharges.UniformSurcharge_Draw(MyN, g, T.U, Yint, Xo, Yo, MyG, MyI, SCLOAD, MyFontSmall, THETArad, Xint, IncludeSurchText) Then
                            T.DrawIntersectedTriangleSection(g, PX, THETArad, VertProj, Xo, Yo, MyG, PN)
                        End If
                    End If
                Next
            End If
            'draw walls and shear walls
            MyP = New MOD_Draw2DPlan.NODE
            MyP.X = Xint
            MyP.Y = Yint
            If MyNdeact0 Then
                For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                    ' Only walls whose centre line NN1–NN2 is crossed by the section line are
                    ' drawn.
                    If Mod_Math.VectorLineSegmentIntersect(MyP, THETArad, w.NN1, w.NN2, eP, False) Then
                        If w.Foot IsNot Nothing Then
                            w.Foot.DrawOnRotatedAxis(g, MyG.ScaleX, MyG.ScaleY, MyG, MyN, Xo, Yo, MyI, False, IncludeText, Mod_Math.DEG(THETArad), Xint, Yint, True, IncludeText)
                        End If

                    End If
                Next
            End If

            If MyNdeact0 And OptShowNames Then
                Dim N0 As MOD_Draw2DPlan.NODE
                N0 = AveLocation
                ''determine location for text
                Rotate_Coordinates(N0, Xint, Yint, -THETArad)
                Dim X1 As Integer = Xo + ((N0.X - MyG.Xmin) * MyG.ScaleX)
                ' 30 pixels above the building top.
                Dim Y1 As Integer = Yo + ((MyG.Ymax - Me.TopEL) * MyG.ScaleY) - 30
                Dim L1 As Integer = CInt(g.MeasureString(Me.GoogleID, MyFontSmall).Width)
                ' If the ID text fits within 1.1 times the building's screen radius, the name and
                ' ID are drawn horizontally, 15 pixels apart. Otherwise both lines are drawn
                ' turned 90°, and only when their height fits within the screen radius.
                If L1 <= 1.1 * MyG.ScaleX * Radius Then
                    RotateStringCentered(g, Name, 0, X1, Y1, MyFontMedium, False)
                    Y1 += 15
                    RotateStringCentered(g, GoogleID, 0, X1, Y1, MyFontSmall, False)
                Else
                    Dim L2 As String = Name & vbNewLine & GoogleID
                    If g.MeasureString(L2, MyFontSmall).Height < MyG.ScaleX * Radius Then
                        Y1 += (-L1 / 2)
                        RotateStringCentered(g, L2, 90, X1, Y1, MyFontSmall, False)
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Draws only the structures whose circle crosses the section within the graph's x range.
        ''' </summary>
        Public Shared Sub DrawExtrudedBuildingsOnSection(ByRef MyN As Integer, ByRef EXT As List(Of ExtrudedStructure),
                                            ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation,
                                            ByRef SCLOAD As Double, ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, OptDrawText As String)
            For Each EXS As ExtrudedStructure In EXT
                If EXS.IntersectsWithCrossSection(Xint, Yint, THETArad, MyG.Xmin, MyG.Xmax) Then
                    EXS.DrawOnSection(MyN, g, MyG, Xo, Yo, MyI, SCLOAD, Xint, Yint, THETArad, OptDrawText)
                End If
            Next
        End Sub
        ''' <summary>
        ''' True while the wall footings act at stage MyN: always when Deactivate is negative or not
        ''' yet reached, and afterwards only if KeepExternalWalls. Example: Deactivate 3 gives True
        ''' for stages 0 to 2, then KeepExternalWalls from stage 3 on.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean
            Dim IncludeStructure As Boolean = True
            Dim MyNdeact0 As Boolean = True
            If Me.Deactivate < 0 Then
                MyNdeact0 = True
                IncludeStructure = True
            Else
                If MyN >= Me.Deactivate Then
                    IncludeStructure = False
                    MyNdeact0 = Me.KeepExternalWalls
                End If
            End If
            Return MyNdeact0
        End Function
        ''' <summary>
        ''' Adds this building's loads to the wall results at stage MyN1. Slab surcharges of
        ''' triangles within a strip around the wall section are placed while the structure is
        ''' active; wall footing stresses are added whenever the footings still act. It returns
        ''' without effect once the structure is deactivated without kept walls.
        ''' </summary>
        Public Sub CalculateSurchargeOnWall(ByRef MyN1 As Integer, ByRef ST As MOD_StageClass.Stage,
                                            ByRef MyW As MOD_WallTemplate.WallResults, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySoils As MODsoils.Soil(),
                                    ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim IncludeStructure As Boolean = True
            Dim MyNdeact0 As Boolean = True
            If Not Deactivate < 0 Then
                If MyN1 >= Deactivate Then
                    IncludeStructure = False
                    MyNdeact0 = KeepExternalWalls
                End If
            End If
            If Not IncludeStructure And Not MyNdeact0 Then Exit Sub
            Dim angRad As Double = Mod_Math.RAD(DS.AngleFromY)
            ' Strip half-widths on either side of the section: 15, or 5 when UnitSystem > 1.
            Dim A1 As Double = 15.0
            Dim A2 As Double = 15.0
            If DS.ProjectInfo.UnitSystem > 1 Then
                A1 = 5.0
                A2 = 5.0
            End If
            ' The x range comes from the first stage of Staging(Windex): its first surface point
            ' on the left and GetRightXLimit on the right.
            Dim XL As Double = DS.Staging(Windex).S(0).SurfaceL(0).X
            Dim XR As Double = DS.Staging(Windex).S(0).GetRightXLimit
            If IncludeStructure Then
                For Each T As MeshTriangle In Triangles
                    If T.U IsNot Nothing And T.TYPE = MeshTriangle.TYPE_ELEMENT Then
                        If T.IsWithinZone(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, angRad, A1, A2, VertProj, XL, XR) Then
                            'set surcharge on wall
                            T.U.Windex = -1 'to flag teh index to stage surface
                            Call MOD_Surcharges.UniformSurcharge_PlaceToWall(MyN1, T.U, ST, MyW, Windex, DS.ProjectInfo.UnitSystem, tempUserCode, SoilCase1, -1, DS, DR_Side, EchoString, UseStandardFactorB, StandardFactor, P3)
                        End If
                    End If
                Next
            End If
            ' Footing stresses are computed for every wall, without a strip test like the one used
            ' for slabs.
            If MyNdeact0 Then
                For Each w As ExtrudedWall In Walls
                    Call MOD_Footings.Calculate_FootingStressesOnWallBase(w.Foot, MyW, ST, MyN1, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, -1, Windex, MySoils, DS.Staging(Windex).MyWall, True, MyScratch, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Runs CalculateSurchargeOnWall for each structure that crosses the section and is active
        ''' at stage MyN, noting each examined structure in EchoString.
        ''' </summary>
        Public Shared Sub CalculateLoadsOnSection(ByRef MyN As Integer, ByRef EXT As List(Of ExtrudedStructure), ByRef ST As MOD_StageClass.Stage,
                                            ByRef MyW As MOD_WallTemplate.WallResults, ByRef Windex As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySoils As MODsoils.Soil(),
                                    ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' The section passes through the stage-0 wall position at angle AngleFromY, converted
            ' to radians.
            Dim Xint As Double = DS.Staging(0).MyWall.X
            Dim Yint As Double = DS.Staging(0).MyWall.Y
            Dim THETArad As Double = Mod_Math.RAD(DS.AngleFromY)
            Dim XL As Double = ST.SurfaceL(0).X
            Dim XR As Double = ST.GetRightXLimit
            For Each EXS As ExtrudedStructure In EXT
                If EXS.IntersectsWithCrossSection(Xint, Yint, THETArad, XL, XR) Then
                    If EXS.IsActive(MyN) Then
                        EchoString &= "* Extruded Structure " & EXS.Name & " examined." & vbNewLine
                        EXS.CalculateSurchargeOnWall(MyN, ST, MyW, Windex, DS.ProjectInfo.UnitSystem, tempUserCode, SoilCase1, DS, DR_Side, EchoString, UseStandardFactorB, StandardFactor, MySoils, MyScratch, P3)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Point-in-polygon test of the plan centroid AveLocation against the perimeter points PT.
        ''' </summary>
        Public Function StructuresLatLongInsidePerimeter(ByRef P As MOD_ProjectAreas.ProjectArea, ByRef MyI As MODprojectInfo.ProjectInformation) As Boolean
            If Mod_Math.PointInPolygon(P.Perimeter.PT, AveLocation.X, Me.AveLocation.Y) Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Sizes the per-stage load lists once, then adds loads from every structure whose circle
        ''' crosses the section between the project's Left and Right limits.
        ''' </summary>
        Public Shared Sub FEM_Place_AllStructures(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef EXT As List(Of ExtrudedStructure),
                                               ByRef Extrudedloads As ExtrudedBuildingLoad)
            Dim Xint As Double = DS.Staging(0).MyWall.X
            Dim Yint As Double = DS.Staging(0).MyWall.Y
            Dim THETAdeg As Double = DS.AngleFromY
            Extrudedloads.redimStgs(DS.GetNumberOfStages)
            For Each EXT1 As MOD_ExtrudedStructure.ExtrudedStructure In EXT
                If EXT1.IntersectsWithCrossSection(Xint, Yint, Mod_Math.RAD(THETAdeg), DS.ProjectInfo.Left, DS.ProjectInfo.Right) Then
                    EXT1.FEM_PLace_2D_Loads_AllStages(DS, Extrudedloads)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Places loads for each stage from 0 to GetNumberOfStages inclusive at which IsActive
        ''' holds, refreshing that stage's temporary soil code first.
        ''' </summary>
        Public Sub FEM_PLace_2D_Loads_AllStages(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Extrudedloads As ExtrudedBuildingLoad)
            Dim UserCode1 As Integer = DS.Return_UserCodeIndex
            Dim STmax As Integer = DS.GetNumberOfStages
            Dim tempUserCode As MOD_SoilCodes.General_SoilCode = Nothing
            For iST As Integer = 0 To STmax
                If IsActive(iST) Then
                    DS.Return_TempUserCode(iST, tempUserCode)
                    Call FEM_Place_2D_LOADS(iST, DS, tempUserCode, UserCode1, Extrudedloads)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Appends strip loads for stage MyN1 to four parallel lists in Extrudedloads (pressure,
        ''' level, start x and end x), so each entry has the same index in all four. Slab surcharges
        ''' cut by the section give their pressure times FS at the surcharge level; footings cut by
        ''' the section give their load per area times FS at the footing level.
        ''' </summary>
        Public Sub FEM_Place_2D_LOADS(ByRef MyN1 As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef Extrudedloads As ExtrudedBuildingLoad)
            Dim angRad As Double = Mod_Math.RAD(DS.AngleFromY)
            Dim XL As Double = DS.ProjectInfo.Left
            Dim XR As Double = DS.ProjectInfo.Right
            Dim FS As Double = ReturnLoadFactorSimpleFE(DS.Staging(0).S(MyN1), tempUserCode, SoilCase1)
            For Each T As MeshTriangle In Triangles
                If T.U IsNot Nothing And T.TYPE = MeshTriangle.TYPE_ELEMENT Then
                    Dim xy() As Double
                    If T.U.InteresectedPointList(MyN1, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, angRad, XL, XR, xy) Then
                        Dim q As Double = T.U.qZ(0) * FS
                        Dim zo As Double = T.U.Z(0)
                        Extrudedloads.q(MyN1).Add(q)
                        Extrudedloads.zo(MyN1).Add(zo)
                        Extrudedloads.xi(MyN1).Add(xy(0))
                        Extrudedloads.xf(MyN1).Add(xy(1))
                    End If
                End If
            Next
            Dim eP As New MOD_Draw2DPlan.NODE
            Dim MyP As New MOD_Draw2DPlan.NODE
            eP.X = DS.Staging(0).MyWall.X
            eP.Y = DS.Staging(0).MyWall.Y
            For Each ww As ExtrudedWall In Walls
                If VectorLineSegmentIntersect(eP, angRad, ww.NN1, ww.NN2, MyP, False) Then
                    If ww.Foot IsNot Nothing Then
                        Dim ptXY As List(Of Double) = ww.Foot.IntersectionPTSalongLine(DS.AngleFromY, eP.X, eP.Y)
                        If ptXY IsNot Nothing Then
                            ' Pressure per area from the total footing load. Example: P 600 on a 3
                            ' × 10 footing with FS 1.5 gives 20 × 1.5 = 30.
                            Dim q As Double = ww.Foot.P(0) / (ww.Foot.Bx * ww.Foot.By) * FS
                            Dim zo As Double = ww.Foot.z(0)
                            Extrudedloads.q(MyN1).Add(q)
                            Extrudedloads.zo(MyN1).Add(zo)
                            Extrudedloads.xi(MyN1).Add(ptXY.Item(0))
                            Extrudedloads.xf(MyN1).Add(ptXY.Item(1))
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns the load factor F_LP of soil case SoilCase1 in the stage's temporary code when
        ''' the stage uses a soil code or multiple codes, and 1.0 otherwise.
        ''' </summary>
        Public Function ReturnLoadFactorSimpleFE(ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer)
            Dim Fconst As Double
            Dim FconstU As Double
            If MyST.SoilCode_Use Then
                Fconst = tempUserCode.S(SoilCase1).F_LP
                FconstU = tempUserCode.S(SoilCase1).F_LPfavor
            ElseIf MyST.UseMultipleCodes Then
                Fconst = tempUserCode.S(SoilCase1).F_LP
                FconstU = tempUserCode.S(SoilCase1).F_LPfavor
            Else
                Fconst = 1.0
            End If
            Return Fconst
        End Function
        ''' <summary>
        ''' Deletes structures whose plan centroid lies outside the area perimeter. Nothing is
        ''' removed for an empty list or for a perimeter with fewer than three global points.
        ''' </summary>
        Public Shared Sub RemoveStructuresOutsidePerimeter(ByRef P As MOD_ProjectAreas.ProjectArea, ByRef MyI As MODprojectInfo.ProjectInformation,
                                              ByRef L As List(Of ExtrudedStructure))
            If L.Count = 0 Then Exit Sub
            P.Perimeter.SetLocalCoordinatesFromGlobal(MyI)
            If P.Perimeter.PT_GLOBAL.Count <= 2 Then Exit Sub
            ' Walking backwards keeps RemoveAt from shifting the items still to be checked.
            For k As Integer = L.Count - 1 To 0 Step -1
                If Not L.Item(k).StructuresLatLongInsidePerimeter(P, MyI) Then L.RemoveAt(k)
            Next
        End Sub
        ''' <summary>
        ''' Shifts every elevation of the building by DZ: TopEL, both vertex lists, surcharge
        ''' levels, wall nodes and elevations, and footing levels. BaseEL is left alone;
        ''' MoveBuildingForTopoAtGround assigns it after calling this.
        ''' </summary>
        Public Sub MoveElevations(ByRef DZ As Double)
            Me.TopEL += DZ
            For k = 0 To VertLatLong.Count - 1
                Mod_Math.MoveNodeZ(Me.VertLatLong(k), DZ)
            Next
            For k = 0 To VertProj.Count - 1
                Mod_Math.MoveNodeZ(Me.VertProj(k), DZ)
            Next
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                If t.U IsNot Nothing Then t.U.MoveZ(DZ, 0, True)
            Next
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                w.NN1.Z += DZ
                w.NN2.Z += DZ
                w.TopEL += DZ
                w.BaseEL += DZ
                If w.Foot IsNot Nothing Then w.Foot.z(0) += DZ
            Next
        End Sub
        ''' <summary>
        ''' Shifts the plan geometry by DX and DY: projected vertices, footing centres, wall end
        ''' nodes, slab surcharge polygons and the centroid. The lat/long vertices and all
        ''' elevations stay put.
        ''' </summary>
        Public Sub MoveInPlan(ByRef DX As Double, ByRef DY As Double)
            For k = 0 To VertProj.Count - 1
                MoveNode(VertProj(k), DX, DY)
            Next
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                If w.Foot IsNot Nothing Then
                    w.Foot.x += DX
                    w.Foot.y += DY
                End If
                MoveNode(w.NN1, DX, DY)
                MoveNode(w.NN2, DX, DY)
            Next
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                If t.TYPE = MOD_ExtrudedStructure.MeshTriangle.TYPE_ELEMENT Then
                    If t.U IsNot Nothing Then
                        ' Each slab surcharge polygon point is moved, keeping it on the projected
                        ' vertices moved above.
                        For k = 0 To t.U.X.GetUpperBound(0)
                            t.U.X(k) += DX
                            t.U.Y(k) += DY
                        Next
                    End If
                End If
            Next
            MoveNode(Me.AveLocation, DX, DY)
        End Sub
        Public Shared Sub MoveAllStructuresPlan(ByRef L As List(Of ExtrudedStructure), ByRef DX As Double, ByRef DY As Double)
            For Each E As ExtrudedStructure In L
                E.MoveInPlan(DX, DY)
            Next
        End Sub
        Public Shared Sub MoveElevations(ByRef DZ As Double, ByRef L As List(Of ExtrudedStructure))
            For Each E As ExtrudedStructure In L
                E.MoveElevations(DZ)
            Next
        End Sub
        ''' <summary>
        ''' Gives the building's side code relative to the design section's walls from its centroid
        ''' rotated into section coordinates about the stage-0 wall: 0 left of the first wall, −1
        ''' between the first wall and the stage-1 wall, 1 otherwise. Without a right wall the
        ''' result is always 0, and a centroid exactly on the first wall gives 1.
        ''' </summary>
        Public Function ApplicableToWallSimple(ByRef DS As MOD_DesignSectionClass.DesignSection) As Integer
            Dim GetExtXcoord As Double
            Dim WallSide As Integer = 0
            If DS.UseRightWall Then
                GetExtXcoord = AveLocation.X
                Dim Ydum As Double = AveLocation.Y
                If DS.AngleFromY <> 0 Then
                    Rotate_Coordinates(GetExtXcoord, Ydum, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
                End If
                If GetExtXcoord < DS.Staging(0).MyWall.X Then
                    WallSide = 0
                ElseIf GetExtXcoord > DS.Staging(0).MyWall.X And GetExtXcoord < DS.Staging(1).MyWall.X Then
                    WallSide = -1
                Else
                    WallSide = 1
                End If
            End If
            Return WallSide
        End Function
        ''' <summary>
        ''' −1 when the rotated centroid lies at or left of MyW's x, otherwise 1.
        ''' </summary>
        Public Function GetWallSide(ByRef MyW As MOD_WallTemplate.WallInstance, ByRef DS As MOD_DesignSectionClass.DesignSection) As Integer
            Dim WallSide As Integer = 1
            Dim GetExtXcoord As Double
            GetExtXcoord = AveLocation.X
            Dim Ydum As Double = AveLocation.Y
            If DS.AngleFromY <> 0 Then
                Rotate_Coordinates(GetExtXcoord, Ydum, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
            End If
            If GetExtXcoord <= MyW.X Then WallSide = -1
            Return WallSide
        End Function
        ''' <summary>
        ''' Folds each wall's worst damage into one summary through SetMaxBLDGsettlementDamage,
        ''' starting from indices of −1. It then sets DZmax to the largest of the walls' maximum
        ''' settlements, storing each wall's own value as well. With no wall results the summary
        ''' keeps the −1 indices and DZmax 0.
        ''' </summary>
        Public Sub SetCriticalBuildingDamageSummary()
            Dim DamageOut As New MOD_BuildingDamage.Building_SettlementDamage
            DamageOut.DamageIndex_BoscardinCording = -1
            DamageOut.DamageIndex_Hogging = -1
            DamageOut.DamageIndex_Cr = -1
            DamageOut.DamageIndexMax = -1
            DamageOut.DZmax = 0
            If WallDamageResults IsNot Nothing Then
                For iw As Integer = 0 To WallDamageResults.Count - 1
                    Dim DamageTemp As New MOD_BuildingDamage.Building_SettlementDamage
                    DamageTemp = WallDamageResults(iw).SetMaxBLDGsettlementDamage
                    DamageOut = WallDamageResults(iw).SetMaxBLDGsettlementDamage(DamageTemp, DamageOut)
                Next
                DamageOut.DZmax = 0.0
                For iw As Integer = 0 To WallDamageResults.Count - 1
                    WallDamageResults(iw).DZmax = WallDamageResults(iw).ReturnMaxSettlement
                    DamageOut.DZmax = Math.Max(DamageOut.DZmax, WallDamageResults(iw).DZmax)
                Next
            End If
            WallDamageSummary = DamageOut
        End Sub
        ''' <summary>
        ''' Builds a 16-row table indexed (field, column), with one column per wall plus an optional
        ''' header column 0. Example: three walls with headers give columns 0 to 3. Fields 1 to 7
        ''' are rounded to 6 decimals and fields 8 to 11 to RoundDX + 1.
        ''' </summary>
        Public Function GenerateDamageMaxSummaryForAllWalls(ByRef MyI As MODprojectInfo.ProjectInformation, Optional IncludeHeadersB As Boolean = True) As String(,)
            Dim Jmax As Integer = WallDamageResults.Count - 1
            Dim iW1 As Integer = -1
            If IncludeHeadersB Then Jmax += 1
            Dim MAXDAM(15, Jmax) As String
            If IncludeHeadersB Then
                iW1 += 1
                MAXDAM(0, iW1) = "Stage"
                MAXDAM(1, iW1) = Mod_Math.GREEK_Epsilon & ".H.Max"
                MAXDAM(2, iW1) = Mod_Math.GREEK_Epsilon & ".T.Max"
                MAXDAM(3, iW1) = Mod_Math.GREEK_Epsilon & ".P.Max"
                MAXDAM(4, iW1) = Mod_Math.GREEK_BETA
                MAXDAM(5, iW1) = Mod_Math.GREEK_THETA & ".out"
                MAXDAM(6, iW1) = Mod_Math.GREEK_GAMMA & ".Max"
                MAXDAM(7, iW1) = Mod_Math.GREEK_GAMMA & ".Ave"
                MAXDAM(8, iW1) = "C.p (" & MyI.UnitD & ")"
                MAXDAM(9, iW1) = "C.t (" & MyI.UnitD & ")"
                MAXDAM(10, iW1) = "Cr.p (" & MyI.UnitD & ")"
                MAXDAM(11, iW1) = "Cr.t (" & MyI.UnitD & ")"
                MAXDAM(12, iW1) = "Damage Cat"
                MAXDAM(13, iW1) = "Dam. Crack width"
                MAXDAM(14, iW1) = "Dam. Boscardin"
                MAXDAM(15, iW1) = "Dam. Burland"
            End If
            Dim BD As New MOD_BuildingDamage.BuildingDamageAssessmentMethods
            For iW = 0 To WallDamageResults.Count - 1
                Dim D As New MOD_BuildingDamage.Building_SettlementDamage
                D = WallDamageResults(iW).SetMaxBLDGsettlementDamage
                iW1 = iW1 + 1
                MAXDAM(0, iW1) = iW & ": " & WallDamageResults(iW).Describe
                MAXDAM(1, iW1) = Math.Round(D.eH, 6)
                MAXDAM(2, iW1) = Math.Round(D.eT, 6)
                MAXDAM(3, iW1) = Math.Round(D.eP, 6)
                MAXDAM(4, iW1) = Math.Round(D.Beta, 6)
                MAXDAM(5, iW1) = Math.Round(D.ROToutOfPlane, 6)
                MAXDAM(6, iW1) = Math.Round(D.gammaMax, 6)
                MAXDAM(7, iW1) = Math.Round(D.gammaAve, 6)
                MAXDAM(8, iW1) = Math.Round(D.Cp, MyI.RoundDX + 1)
                MAXDAM(9, iW1) = Math.Round(D.Ct, MyI.RoundDX + 1)
                MAXDAM(10, iW1) = Math.Round(D.CrPmax, MyI.RoundDX + 1)
                MAXDAM(11, iW1) = Math.Round(D.CrTmax, MyI.RoundDX + 1)
                MAXDAM(12, iW1) = BD.ReturnDamageCatDescribe(D.DamageIndexMax)
                MAXDAM(13, iW1) = BD.ReturnDamageCatDescribe(D.DamageIndex_Cr)
                MAXDAM(14, iW1) = BD.ReturnDamageCatDescribe(D.DamageIndex_BoscardinCording)
                MAXDAM(15, iW1) = BD.ReturnDamageCatDescribe(D.DamageIndex_Hogging)
            Next
            Return MAXDAM
        End Function
        ''' <summary>
        ''' Converts stored values with the factors in u: lengths and elevations by L, pressures by
        ''' S, and wall unit weight by g. Only the Z of the lat/long vertices is scaled, since their
        ''' X and Y are angles. Walls and triangles convert their own data.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            NodeList_ModifyUnits(Me.VertProj, u, DoRound)
            For k = 0 To VertLatLong.Count - 1
                Dim nd As NODE = VertLatLong(k)
                nd.Z *= u.L
                VertLatLong(k) = nd
            Next
            If DoRound Then
                For k = 0 To VertLatLong.Count - 1
                    Dim nd As NODE = VertLatLong(k)
                    nd.Z = Math.Round(nd.Z, u.rL)
                    VertLatLong(k) = nd
                Next
            End If
            For Each T As MeshTriangle In Triangles
                T.ModifyUnits(u, DoRound)
            Next
            Node_ModifyUnits(AveLocation, u, DoRound)
            BaseEL *= u.L : BasementH *= u.L : qSLAB *= u.S : qFOOT *= u.S : qLL *= u.S : qDL *= u.S
            gWall *= u.g
            TopEL *= u.L
            Tslab *= u.L
            Hfloor *= u.L
            tWall *= u.L
            Radius *= u.L
            If DoRound Then
                BaseEL = Math.Round(BaseEL, u.rL)
                BasementH = Math.Round(BasementH, u.rL)
                qSLAB = Math.Round(qSLAB, u.rS)
                qFOOT = Math.Round(qFOOT, u.rS)
                qLL = Math.Round(qLL, u.rS)
                qDL = Math.Round(qDL, u.rS)
                gWall = Math.Round(gWall, u.rg)
                TopEL = Math.Round(TopEL, u.rL)
                Tslab = Math.Round(Tslab, u.rL)
            End If
            For Each w As ExtrudedWall In Walls
                w.ModifyUnits(u, DoRound)
            Next
        End Sub
        ''' <summary>
        ''' Rotates the projected vertices, the walls and the triangle surcharge polygons about
        ''' REFPT by ANGrad.
        ''' </summary>
        Public Sub RotateCoord(ByRef REFPT As NODE, ByRef ANGrad As Double)
            Rotate_CoordinatesMult(VertProj, REFPT.X, REFPT.Y, ANGrad)
            For Each w As ExtrudedWall In Walls
                w.RotateCoordinates(REFPT, ANGrad)
            Next
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Triangles
                t.Rotate(REFPT, ANGrad)
            Next
        End Sub
        Public Shared Sub RotateCoordList(ByRef L As List(Of ExtrudedStructure), ByRef REFPT As NODE, ByRef ANGRad As Double)
            For Each s As ExtrudedStructure In L
                s.RotateCoord(REFPT, ANGRad)
            Next
        End Sub

        ''' <summary>
        ''' Sums the plan areas of the slab surcharge polygons; triangles without a surcharge add
        ''' nothing.
        ''' </summary>
        Public Function ReturnBaseArea() As Double
            Dim BA As Double
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                If t.TYPE = MOD_ExtrudedStructure.MeshTriangle.TYPE_ELEMENT Then
                    If t.U IsNot Nothing Then BA += Mod_Math.Region_Area(t.U.X, t.U.Y, True)
                End If
            Next
            Return BA
        End Function

        ''' <summary>
        ''' Floor area estimate: base area times the storey count (TopEL − BaseEL + BasementH) /
        ''' Hfloor. Example: base 400, height 36 over a 12 basement and Hfloor 3.2 give 400 × 48 /
        ''' 3.2 = 6000. TopEL is recomputed from VertProj as a side effect, and with Hfloor 0 or
        ''' less only the base area is returned.
        ''' </summary>
        Public Function ReturnTotalEstimatedBuildingFloorArea() As Double
            Dim AL = Me.ReturnBaseArea()
            'Determine top elevation
            If VertProj.Count > 0 Then
                TopEL = VertProj(0).Z
                For Each n As NODE In VertProj
                    TopEL = Math.Max(TopEL, n.Z)
                Next
            End If
            Dim H1 As Double = TopEL - BaseEL + BasementH
            If Hfloor > 0 Then
                Return AL * H1 / Hfloor
            End If
            Return AL
        End Function
        ''' <summary>
        ''' Exits for an empty list, cost analysis mode 0 or an unknown profile tag. Per-building
        ''' labels need HF × ScaleX of at least 30 pixels (HF 6, or 10 for US units), so ScaleX 4 in
        ''' metric shows none. The project totals box is drawn centred at the top whenever the total
        ''' average maximum exceeds 0.
        ''' </summary>
        Public Shared Sub DrawCostAtStageAllBuildings(ByRef g As Graphics, ByRef BL As List(Of ExtrudedStructure), ByRef P3 As MOD_3D_Project.Project3D_Deep,
            ByRef MyG As MODgraphs.GraphSetting, ByRef iST As Integer, ByRef MyBrush As Brush, ByRef MyFont As Font, ByRef Xo As Integer, ByRef Yo As Integer, ByRef yT1 As Integer)
            If BL.Count = 0 Then Exit Sub
            If P3.BuildingDamageCostAnalysis.AnalysisMode = 0 Then Exit Sub
            Dim HF As Double = 6.0
            If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then HF = 10.0
            Dim P As MOD_BuildingDamageCostProfile.BuildingDamageCostProfile
            P = MOD_BuildingDamageCostProfile.BuildingDamageCostProfile.GetByTag(P3.BuildingDamageCostAnalysis.ProfileTag, P3.BuildingDamageCostProfiles)
            If P Is Nothing Then Exit Sub
            If HF * MyG.ScaleX >= 30 Then
                For Each ext As ExtrudedStructure In BL
                    ext.DrawCostAtStage(g, MyG, iST, MyBrush, MyFont, P.CurrencyDescribe, Xo, Yo, P.AreaUnits)
                Next
            End If
            'draw total cost at center Top for stage ST
            If P3.BuildingDamageSummary.TotalCostAverageMax > 0 Then
                Dim MyLine As String = P.CurrencyDescribe & " " & Math.Round(P3.BuildingDamageSummary.TotalCostAverageMax, 2) & ": Total average cost" & vbNewLine
                MyLine &= P.CurrencyDescribe & " " & Math.Round(P3.BuildingDamageSummary.TotalCost95percentMax, 2) & ": Total 95% cost" & vbNewLine
                ' Horizontal centre of the plotted x range, in pixels.
                Dim XC As Single = Xo + (MyG.ScaleX * (MyG.Xmax - MyG.Xmin)) / 2
                Dim BR As New SolidBrush(Color.FromArgb(235, Color.LightGray))
                DrawCenterTextAt(g, MyLine, MyFontLarge, Brushes.Black, XC, (60 + yT1), BR)
            End If
        End Sub
        Public Sub DrawCostAtStage(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef iST As Integer, ByRef MyBrush As Brush, ByRef MyFont As Font, ByRef UnitCurrency As String, ByRef Xo As Integer, ByRef Yo As Integer, ByRef UnitArea As String)
            If Me.WallDamageSummary.TotalCostAverageMax = 0 Then Exit Sub
            Dim myLine As String = ""
            Dim iSTmax As Integer = Math.Min(iST, DamageStageCosts.Count - 1)
            If iSTmax >= 0 Then
                Select Case MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults
                    Case MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost, MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults_None
                        myLine = UnitCurrency & " " & Math.Round(WallDamageSummary.TotalCostAverageMax, 2)
                        If WallDamageSummary.TotalCostAverageMax <> DamageStageCosts(iSTmax).TOTAL_AVERAGE_COST Then
                            myLine &= vbNewLine
                            myLine &= "(" & UnitCurrency & " " & Math.Round(DamageStageCosts(iSTmax).TOTAL_AVERAGE_COST, 2) & ")" & "@STG"
                        End If
                    Case MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults_Cost_Average
                        myLine = Math.Round(WallDamageSummary.UnitAreaCostAverage, 2) & " " & UnitCurrency & "/" & UnitArea
                        If WallDamageSummary.UnitAreaCostAverage <> DamageStageCosts(iSTmax).COST_AVERAGE Then
                            myLine &= vbNewLine
                            myLine &= "(" & Math.Round(DamageStageCosts(iSTmax).COST_AVERAGE, 2) & " " & UnitCurrency & "/" & UnitArea & ")" & "@STG"
                        End If
                    Case MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults_Cost_95
                        myLine = Math.Round(WallDamageSummary.UnitAreaCost95percent, 2) & " " & UnitCurrency & "/" & UnitArea
                        If WallDamageSummary.UnitAreaCost95percent <> DamageStageCosts(iSTmax).COST_95_PERCENT Then
                            myLine &= vbNewLine
                            myLine &= "(" & Math.Round(DamageStageCosts(iSTmax).COST_95_PERCENT, 2) & " " & UnitCurrency & "/" & UnitArea & ")" & "@STG"
                        End If
                    Case MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost_95
                        myLine = UnitCurrency & " " & Math.Round(Me.WallDamageSummary.TotalCost95percentMax, 2)
                        If WallDamageSummary.TotalCost95percentMax <> DamageStageCosts(iSTmax).TOTAL_95_COST Then
                            myLine &= vbNewLine
                            myLine &= "(" & UnitCurrency & " " & Math.Round(DamageStageCosts(iSTmax).TOTAL_95_COST, 2) & ")" & "@STG"
                        End If
                    ' Category mode shows only the maximum damage index.
                    Case MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults_DamageCategory
                        myLine = "CAT. " & WallDamageSummary.DamageIndexMax

                End Select
            End If
            Dim X1 As Integer = Xo + ((AveLocation.X - MyG.Xmin) * MyG.ScaleX)
            Dim Y1 As Integer = Yo + ((MyG.Ymax - AveLocation.Y) * MyG.ScaleY)
            g.DrawString(myLine, MyFont, MyBrush, X1, Y1)
        End Sub

        Public Shared Sub ApplyDamageModeToList(ByRef L As List(Of MOD_ExtrudedStructure.ExtrudedStructure), ByRef ValMode As Integer)
            For Each ES In L
                ES.DamageAnalysisMode = ValMode
            Next
        End Sub
        ''' <summary>
        ''' Return damage cost at stage ND for ExtrudedStructure
        ''' </summary>
        ''' <param name="MyN">Stage index</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnWallDamageCostAtStage(ByRef MyN As Integer) As MOD_BuildingDamageCostProfile.BuildingDamageCost
            If MyN < 0 Then Return Nothing
            If DamageStageCosts.Count = 0 Then Return Nothing
            Dim k = DamageStageCosts.Count - 1
            ' Stages beyond the stored list return the last cost. Example: three stored costs and
            ' MyN 5 return item 2.
            Return DamageStageCosts.Item(Math.Min(k, MyN))
        End Function

        ''' <summary>
        ''' when there is topography defined then set the buidling ground elevations ate the topography surface
        ''' </summary>
        ''' <param name="B"></param>
        ''' <param name="P3"></param>
        ''' <remarks></remarks>
        Public Shared Sub SetBuildingsForTopoAtGround(ByRef B As List(Of ExtrudedStructure), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Needs topography points on the first 3D surface; otherwise the buildings stay where
            ' they are.
            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Exit Sub
            Dim NDTM As New CalnotoCadMark2.Dtm.sDtm
            NDTM.Initialize()
            Call NDTM.importFromTopoPoints(P3.Surfaces3D(0).TopoPoints.Points)
            ' The ground model is triangulated once and shared by all buildings.
            Call NDTM.Triangulate()
            For Each ext As ExtrudedStructure In B
                Call ext.MoveBuildingForTopoAtGround(NDTM)
            Next
        End Sub
        ''' <summary>
        ''' Sets BaseEL to ground level and moves the building by the change. Without walls the
        ''' ground at the centroid is used, and the building stays put if no ground triangle is
        ''' found there. With walls, the lowest ground found among the centroid and the footing
        ''' centres is used.
        ''' </summary>
        Public Sub MoveBuildingForTopoAtGround(ByRef nDTM As CalnotoCadMark2.Dtm.sDtm)
            Dim tv As CalnotoCadMark2.Dtm.sDtmVertexL
            Dim MyTriangleList As List(Of CalnotoCadMark2.Dtm.sDtmTriangleL)
            If Me.Walls.Count = 0 Then
                tv = New CalnotoCadMark2.Dtm.sDtmVertexL
                tv.x = Me.AveLocation.X
                tv.y = Me.AveLocation.Y

                MyTriangleList = nDTM.FindTriangleContainingPointInRange(tv, True, nDTM.VertexSearchRange)
                If MyTriangleList IsNot Nothing Then
                    If MyTriangleList.Count > 0 Then
                        Dim zx As Double = nDTM.InterpolatePointElevationInTriangle(tv.x, tv.y, MyTriangleList.Item(0).id)
                        Dim DZ = zx - Me.BaseEL
                        Me.MoveElevations(DZ)
                        Me.BaseEL = zx
                    End If
                End If
            Else
                Dim zB As Double
                Dim wasCreated As Boolean
                tv = New CalnotoCadMark2.Dtm.sDtmVertexL
                tv.x = Me.AveLocation.X
                tv.y = Me.AveLocation.Y

                MyTriangleList = nDTM.FindTriangleContainingPointInRange(tv, True, nDTM.VertexSearchRange)
                If MyTriangleList IsNot Nothing Then
                    If MyTriangleList.Count > 0 Then
                        zB = nDTM.InterpolatePointElevationInTriangle(tv.x, tv.y, MyTriangleList.Item(0).id)
                        wasCreated = True
                    End If
                End If
                For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                    tv = New CalnotoCadMark2.Dtm.sDtmVertexL
                    tv.x = w.Foot.x
                    tv.y = w.Foot.y
                    MyTriangleList = nDTM.FindTriangleContainingPointInRange(tv, True, nDTM.VertexSearchRange)
                    If MyTriangleList IsNot Nothing Then
                        If MyTriangleList.Count > 0 Then
                            Dim ZX As Double = nDTM.InterpolatePointElevationInTriangle(tv.x, tv.y, MyTriangleList.Item(0).id)
                            If Not wasCreated Then zB = ZX
                            wasCreated = True
                            ' The lowest ground point wins. Example: ground at 12.0 at the
                            ' centroid and at 11.5 and 12.4 under two footings gives 11.5; with
                            ' BaseEL 10, the building moves up 1.5.
                            Dim newZz As Double = Math.Min(zB, ZX)
                            zB = newZz
                        End If
                    End If
                Next
                Dim DZ = zB - Me.BaseEL
                Me.MoveElevations(DZ)
                Me.BaseEL = zB

            End If
        End Sub
        ''' <summary>
        ''' returns list of indexes to list of buildings in order of decreasing cost 
        ''' </summary>
        ''' <param name="L">List of buildings</param>
        ''' <returns>list of indexes to L items ordered in decreasing total building cost</returns>
        ''' <remarks></remarks>
        Public Shared Function ReturnListOfMaxCost(ByRef L As List(Of ExtrudedStructure), Optional ByRef MaxNumber As Integer = -1) As List(Of Integer)
            Dim R As New List(Of Integer) 'initial list
            Dim C As New List(Of Double) 'initial list
            For k = 0 To L.Count - 1
                R.Add(k)
                C.Add(L.Item(k).WallDamageSummary.TotalCostAverageMax)
            Next
            'seort descending
            If L.Count > 1 Then
                ' Exchange sort on cost that swaps the index list in step, so R ends in decreasing
                ' cost. Example: costs [5, 9, 7] give R [1, 2, 0].
                For k = 0 To L.Count - 2
                    For k2 = k + 1 To L.Count - 1
                        If C(k) < C(k2) Then
                            SwapValues(C(k), C(k2))
                            SwapValues(R(k), R(k2))
                        End If
                    Next
                Next
            End If
            ' A MaxNumber of 0 or less keeps all; otherwise the list is cut to the MaxNumber most
            ' costly.
            If MaxNumber > 0 Then
                If R.Count > MaxNumber Then R.RemoveRange(MaxNumber, R.Count - MaxNumber)
                R.TrimExcess()
            End If
            Return R
        End Function
        'returns a table with information on the properties of buildings and predicted damage
        Public Shared Function GenerateDamageSummaryTableListOfBuildings(ByRef L As List(Of ExtrudedStructure), ByRef iL As List(Of Integer),
                    ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CT As MOD_COST.COST) As String(,)
            Dim iLmax As Integer = iL.Count
            ' Indexed (column, row): two header rows, then one row per entry of iL, in iL's order.
            Dim TBL(7, iLmax + 1) As String
            Dim irow As Integer = 0
            TBL(0, irow) = "Structure"
            TBL(1, irow) = "x"
            TBL(2, irow) = "y"
            TBL(3, irow) = "Hor."
            TBL(4, irow) = GREEK_DELTA & ".z"
            TBL(5, irow) = "Damage"
            TBL(6, irow) = "Est. Cost"
            TBL(7, irow) = "Est. Cost"
            irow = irow + 1
            TBL(0, irow) = "Name"
            TBL(1, irow) = "(" & MyI.UnitL & ")"
            TBL(2, irow) = "(" & MyI.UnitL & ")"
            TBL(3, irow) = GREEK_Epsilon & ".h"
            TBL(4, irow) = MyI.UnitD
            TBL(5, irow) = "Cat."
            TBL(6, irow) = CT.CUR.DES & "/" & MyI.UnitL & "2"
            TBL(7, irow) = CT.CUR.DES

            For k = 0 To iL.Count - 1
                Dim m = iL(k)
                irow = irow + 1
                TBL(0, irow) = L(m).Name
                TBL(1, irow) = Math.Round(L(m).AveLocation.X, 0)
                TBL(2, irow) = Math.Round(L(m).AveLocation.Y, 0)
                TBL(3, irow) = Math.Round(L(m).WallDamageSummary.eH, 6)
                TBL(4, irow) = Math.Round(L(m).WallDamageSummary.DZmax * MyI.ConvLD, MyI.RoundDX)
                ' Categories of 0 or below are left blank.
                If L(m).WallDamageSummary.DamageIndexMax > 0 Then
                    Dim BD As New MOD_BuildingDamage.BuildingDamageAssessmentMethods
                    TBL(5, irow) = BD.ReturnDamageCatDescribe(L(m).WallDamageSummary.DamageIndexMax)
                Else
                    TBL(5, irow) = " "
                End If

                TBL(6, irow) = Math.Round(L(m).WallDamageSummary.UnitAreaCostAverage, 1)
                TBL(7, irow) = Math.Round(L(m).WallDamageSummary.TotalCostAverageMax, 1)
            Next
            Return TBL
        End Function


    End Class
    ''' <summary>
    ''' defines plane triangle fractions on extruded structures. These may be vertical or at an slant in plan and to modify this feature
    ''' rorizontal slabs or walls can be generated 
    ''' </summary>
    ''' <remarks></remarks>

    Public Class MeshTriangle
        ''' <summary>
        ''' Indices into the owning structure's vertex lists; every method here that takes a vertex
        ''' list expects that same list.
        ''' </summary>
        Public N1 As Integer  'node 1 index
        Public N2 As Integer  'node 2 index
        Public N3 As Integer  'node 3 index
        Public h1 As Double 'vertical space to slab at node1
        Public h2 As Double 'vertical space to slab at node2
        Public h3 As Double 'vertical space to slab at node3
        Public q1 As Double 'vertical surcharge at node1
        Public q2 As Double 'vertical surcharge at node2
        Public q3 As Double 'vertical surcharge at node3
        Public Color1 As Double  'displacement at node 1 divided by maximum allowed displacement
        Public Color2 As Double  'displacement at node 2 divided by maximum allowed displacement
        Public Color3 As Double  'displacement at node 3 divided by maximum allowed displacement
        Public Normal As NODE  'vector perpendicular to plane of traingle
        Public TYPE As Integer  ' 0 for normal element 1 for vertical wall bearing element
        Public Const TYPE_ELEMENT As Integer = 0
        Public Const TYPE_WALL As Integer = 1
        Public U As MOD_Surcharges.UniformAreaSurcharge
        ''' <summary>
        ''' Converts clear heights by L and pressures by S; the node indices, colours and normal are
        ''' left as they are.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u1 As ModMain.UnitConversion, ByRef DoRound As Boolean)
            'modify units and round all data to fit soil units 
            h1 *= u1.L : h2 *= u1.L : h3 *= u1.L
            q1 *= u1.S : q2 *= u1.S : q3 *= u1.S
            If U IsNot Nothing Then U.ModifyUnits(u1, DoRound)
        End Sub
        ''' <summary>
        ''' True when two node indices coincide, as happens when ConsolidateMesh merges two of the
        ''' triangle's vertices.
        ''' </summary>
        Public Function IsDegenerate() As Boolean
            If (N1 = N2) Or (N2 = N3) Or (N3 = N1) Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Connected means sharing exactly two node indices, that is, an edge; a triangle with the
        ''' same three nodes does not count.
        ''' </summary>
        Public Function IsConnectedTo(ByRef T2 As MeshTriangle) As Boolean
            Dim n As Integer = 0
            Dim L As New List(Of Integer)
            L.Add(N1)
            L.Add(N2)
            L.Add(N3)
            If L.Contains(T2.N1) Then n = n + 1
            If L.Contains(T2.N2) Then n = n + 1
            If L.Contains(T2.N3) Then n = n + 1
            If n = 2 Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Compares the absolute x and y parts of the normals, so triangles facing opposite ways in
        ''' the same vertical plane still match; Z is ignored.
        ''' </summary>
        Public Function OrientationMatchesXY(ByRef T2 As MeshTriangle, Optional ByRef TOL As Double = 0.05) As Boolean
            If Math.Abs(Math.Abs(T2.Normal.X) - Math.Abs(Me.Normal.X)) > TOL Then Return False
            If Math.Abs(Math.Abs(T2.Normal.Y) - Math.Abs(Me.Normal.Y)) > TOL Then Return False
            Return True
        End Function

        Public Function BaseElevation(ByRef v As List(Of NODE)) As Double
            Dim R As Double = v(N1).Z
            R = Math.Min(R, v(N2).Z)
            R = Math.Min(R, v(N3).Z)
            Return R
        End Function
        Public Function TopElevation(ByRef v As List(Of NODE)) As Double
            Dim R As Double = v(N1).Z
            R = Math.Max(R, v(N2).Z)
            R = Math.Max(R, v(N3).Z)
            Return R
        End Function
        ''' <summary>
        ''' Replaces U with a single-stage, permanent, active surcharge over the triangle's plan
        ''' outline at level BuildingBaseEL, carrying the mean of the three vertex pressures.
        ''' Example: q 0.2, 0.3 and 0.4 give 0.3. The outline is reversed when not clockwise, so
        ''' every outline ends clockwise.
        ''' </summary>
        Public Sub SetUniformAreaSurcharge(ByRef v As List(Of NODE), ByRef BuildingBaseEL As Double)
            'generate U
            Dim Av As Double = (q1 + q2 + q3) / 3.0
            U = New MOD_Surcharges.UniformAreaSurcharge
            U.X = New Double(2) {}
            U.Y = New Double(2) {}
            U.IsActive = New Boolean(0) {}
            U.qZ = New Double(0) {}
            U.Z = New Double(0) {}
            U.IsPerm = True
            U.IsActive(0) = True
            U.X(0) = v(N1).X
            U.X(1) = v(N2).X
            U.X(2) = v(N3).X
            U.Y(0) = v(N1).Y
            U.Y(1) = v(N2).Y
            U.Y(2) = v(N3).Y
            U.qZ(0) = Av
            U.Z(0) = BuildingBaseEL
            U.MyColor = Color.FromArgb(100, Color.Orange)
            If MOD_Draw2DPlan.Path_IsClockWise(U.X, U.Y) = False Then
                Array_ReverseOrder(U.X)
                Array_ReverseOrder(U.Y)
            End If
        End Sub
        ''' <summary>
        ''' The colour comes from the surcharge divided by a reference pressure: at least 5, or 250
        ''' for UnitSystem &gt; 1 (further converted above 2), raised to qMax when that is larger.
        ''' Example: UnitSystem 1, qMax 3 and qZ 2 give 2 / 5 = 0.4.
        ''' </summary>
        Public Sub SetUniformAreaSurchargeColorFromMaxLimit(ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim qD As Double = 5
            If MyI.UnitSystem > 1 Then
                qD = 5 * 50
                If MyI.UnitSystem > 2 Then qD *= MOD_UnitConversions.DetermineUnitConvertorStress(2, MyI.UnitSystem)
            End If
            qD = Math.Max(ExtrudedStructure.qMax, qD)
            Dim Rm As Double = Me.U.qZ(0) / qD
            Me.U.MyColor = Color.FromArgb(100, interpolatedColor(Rm))
        End Sub
        ''' <summary>
        ''' Finds where the section line through NC at THETArad cuts the three plan edges and
        ''' interpolates each cut's Z linearly by plan distance from the edge's first node. The cuts
        ''' come back in section coordinates, up to three, in edge order N1–N2, N1–N3, N2–N3.
        ''' </summary>
        Public Function IntersectionNodesForSection(ByRef NC As NODE, ByRef THETArad As Double, ByRef vp As List(Of NODE)) As List(Of NODE)
            Dim RT As New List(Of NODE)
            Dim NS As NODE
            Dim D1 As Double
            Dim Dt As Double
            Dt = Math.Sqrt((vp(Me.N2).X - vp(Me.N1).X) ^ 2 + (vp(Me.N2).Y - vp(Me.N1).Y) ^ 2)
            If Mod_Math.VectorLineSegmentIntersect(NC, THETArad, vp(N1), vp(N2), NS, False) Then
                D1 = Math.Sqrt((NS.X - vp(Me.N1).X) ^ 2 + (NS.Y - vp(Me.N1).Y) ^ 2)
                ' Example: a cut 3 from N1 on an edge 12 long rising from Z 0 to Z 8 gets Z 2.
                NS.Z = vp(Me.N1).Z + (vp(Me.N2).Z - vp(Me.N1).Z) * D1 / Dt
                RT.Add(NS)
            End If
            If Mod_Math.VectorLineSegmentIntersect(NC, THETArad, vp(N1), vp(N3), NS, False) Then
                D1 = Math.Sqrt((NS.X - vp(Me.N1).X) ^ 2 + (NS.Y - vp(Me.N1).Y) ^ 2)
                Dt = Math.Sqrt((vp(Me.N3).X - vp(Me.N1).X) ^ 2 + (vp(Me.N3).Y - vp(Me.N1).Y) ^ 2)
                NS.Z = vp(Me.N1).Z + (vp(Me.N3).Z - vp(Me.N1).Z) * D1 / Dt
                RT.Add(NS)
            End If
            If Mod_Math.VectorLineSegmentIntersect(NC, THETArad, vp(N2), vp(N3), NS, False) Then
                D1 = Math.Sqrt((NS.X - vp(Me.N2).X) ^ 2 + (NS.Y - vp(Me.N2).Y) ^ 2)
                Dt = Math.Sqrt((vp(Me.N3).X - vp(Me.N2).X) ^ 2 + (vp(Me.N3).Y - vp(Me.N2).Y) ^ 2)
                NS.Z = vp(Me.N2).Z + (vp(Me.N3).Z - vp(Me.N2).Z) * D1 / Dt
                RT.Add(NS)
            End If
            If RT.Count > 0 Then
                For k = 0 To RT.Count - 1
                    'rotate back coordinate for intersection node.  
                    Call Mod_Math.MoveNode(RT(k), 0 - NC.X, 0 - NC.Y)
                    ' The same shift, rotate by −THETArad and shift back that the building's
                    ' cross-section tests use.
                    Call Mod_Math.Rotate_Coordinates(RT(k), 0, 0, -THETArad)
                    Call Mod_Math.MoveNode(RT(k), NC.X, NC.Y)
                Next
            End If
            Return RT
        End Function
        ''' <summary>
        ''' Draws the cut as a polyline, with section x across and elevation Z up.
        ''' </summary>
        Public Sub DrawIntersectedTriangleSection(ByRef g As Graphics, ByRef NC As NODE, ByRef angRAD As Double, ByRef vp As List(Of NODE),
                ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyPen As Pen)
            Dim RT As New List(Of NODE)
            RT = IntersectionNodesForSection(NC, angRAD, vp)
            If RT.Count = 0 Then Exit Sub
            Dim MyPathPoints() As PointF
            ReDim MyPathPoints(RT.Count - 1)
            For k = 0 To RT.Count - 1
                MyPathPoints(k).X = Xo + ((RT(k).X - MyG.Xmin) * MyG.ScaleX)
                MyPathPoints(k).Y = Yo + ((MyG.Ymax - RT(k).Z) * MyG.ScaleY)
            Next
            Dim GRPA As New Drawing2D.GraphicsPath
            GRPA.AddLines(MyPathPoints)
            g.DrawPath(MyPen, GRPA)
        End Sub
        ''' <summary>
        ''' True when the triangle touches the strip from −MinusZone to +PlusZone around the wall
        ''' section and lies within Xmin..Xmax along it. The first vertex found inside the strip
        ''' settles the answer: all three vertices are transformed to the wall's frame, and any with
        ''' x in range gives True. If no vertex lies in the strip, the section line's cut points are
        ''' checked instead.
        ''' </summary>
        Public Function IsWithinZone(ByRef xWall As Double, ByRef yWall As Double, ByRef THETArad As Double,
                     ByRef PlusZone As Double, ByRef MinusZone As Double, ByRef VP As List(Of NODE), ByRef Xmin As Double, ByRef Xmax As Double) As Boolean
            Dim BDeg As Double = DEG(THETArad)
            ' Strip edges are offset from the wall point along BDeg + 90, a direction square to
            ' the section.
            Dim N0 As MOD_RC_Slab.Node3D = OffSetNode(xWall, yWall, 0.0, PlusZone, BDeg + 90, 0.0)
            Dim M0 As MOD_RC_Slab.Node3D = OffSetNode(xWall, yWall, 0, -MinusZone, BDeg + 90, 0)
            Dim nl As List(Of MOD_RC_Slab.Node3D)
            nl = Me.ReturnNodeList(VP)
            For k = 0 To nl.Count - 1
                If PointIsWithinStrip(N0, M0, THETArad, nl(k)) Then
                    Call Mod_Math.TransformCoordinatesXrefNodes(nl, xWall, yWall, BDeg, False)
                    For k2 = 0 To nl.Count - 1
                        If nl(k2).X >= Xmin And nl(k2).X <= Xmax Then Return True
                    Next
                    Return False
                End If
            Next

            Dim NC As New MOD_Draw2DPlan.NODE
            NC.X = xWall
            NC.Y = yWall
            Dim RT As New List(Of MOD_Draw2DPlan.NODE)
            RT = IntersectionNodesForSection(NC, THETArad, VP)
            If RT.Count > 0 Then
                For k = 0 To RT.Count - 1
                    If RT(k).X >= Xmin And RT(k).X <= Xmax Then Return True
                Next
                Return False
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Copies the three vertices into new nodes in N1, N2, N3 order, so callers can transform
        ''' the result without changing v.
        ''' </summary>
        Public Function ReturnNodeList(ByRef v As List(Of NODE)) As List(Of MOD_RC_Slab.Node3D)
            Dim R As New List(Of MOD_RC_Slab.Node3D)
            Dim nodeA As New MOD_RC_Slab.Node3D
            With nodeA
                .X = v(N1).X
                .Y = v(N1).Y
                .Z = v(N1).Z
            End With
            R.Add(nodeA)
            Dim nodeB As New MOD_RC_Slab.Node3D
            With nodeB
                .X = v(N2).X
                .Y = v(N2).Y
                .Z = v(N2).Z
            End With
            R.Add(nodeB)
            Dim nodeC As New MOD_RC_Slab.Node3D
            With nodeC
                .X = v(N3).X
                .Y = v(N3).Y
                .Z = v(N3).Z
            End With
            R.Add(nodeC)
            Return R
        End Function
        ''' <summary>
        ''' Same as ReturnNodeList, but in the DeepExLink.Vertex type.
        ''' </summary>
        Public Function ReturnVertexList(ByRef v As List(Of NODE)) As List(Of DeepExLink.Vertex)
            Dim R As New List(Of DeepExLink.Vertex)
            Dim vertexA As New DeepExLink.Vertex()
            With vertexA
                .x = v(N1).X
                .y = v(N1).Y
                .z = v(N1).Z
            End With
            R.Add(vertexA)
            Dim vertexB As New DeepExLink.Vertex()
            With vertexB
                .x = v(N2).X
                .y = v(N2).Y
                .z = v(N2).Z
            End With
            R.Add(vertexB)
            Dim vertexC As New DeepExLink.Vertex()
            With vertexC
                .x = v(N3).X
                .y = v(N3).Y
                .z = v(N3).Z
            End With
            R.Add(vertexC)
            Return R
        End Function
        ''' <summary>
        ''' Only the surcharge polygon turns here; the owning structure rotates the shared vertices
        ''' itself.
        ''' </summary>
        Public Sub Rotate(REFpt As NODE, ByRef ANGrad As Double)
            If U IsNot Nothing Then Call Rotate_CoordinatesMult(U.X, U.Y, REFpt.X, REFpt.Y, ANGrad)
        End Sub
    End Class
    ''' <summary>
    ''' Base class for extrude walls where one or several triangles can share a plane
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ExtrudedWall
        Public Name As String
        Public BaseEL As Double
        Public TopEL As Double
        ''' <summary>
        ''' Indices into the owning structure's Triangles.
        ''' </summary>
        Public TLIST As New List(Of Integer)
        ''' <summary>
        ''' Wall ends in plan, set by SetNodes; only X and Y are written there.
        ''' </summary>
        Public NN1 As NODE
        Public NN2 As NODE
        Public LL As Double  'line loads on center line of walls
        Public DL As Double
        Public Foot As MOD_Footings.Footing
        Public Type As Integer
        Public IsLocationType As Integer  'shear wall
        Public LoadBearingType As Integer 'shear wall
        Public eCrit As Double = 0.003 'value of ecrit(m / m)
        Public MatCritIndex As Integer = -1  'index to soil code grouping for safe strain
        ''' <summary>
        ''' Line loads are force per length, hence the factor F / L.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            BaseEL *= U.L : TopEL *= U.L
            Node_ModifyUnits(NN1, U, DoRound)
            Node_ModifyUnits(NN2, U, DoRound)
            LL *= (U.F / U.L)
            DL *= (U.F / U.L)
            If Foot IsNot Nothing Then Foot.UnitConvert_Footing(U, DoRound)
        End Sub
        ''' <summary>
        ''' Each wall's ID is its list position.
        ''' </summary>
        Public Shared Sub WriteListToXML(ByRef w As XmlWriter, ByRef L As List(Of ExtrudedWall), Optional ByRef GENNAME As String = "ExtrudedWalls")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", GENNAME)
            Dim N As Integer = -1
            For Each MyBuilding As MOD_ExtrudedStructure.ExtrudedWall In L
                N = N + 1
                MyBuilding.WriteToXML(w, N)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears L first, then reads only ExtrudedWall children.
        ''' </summary>
        Public Shared Sub ReadListXML(ByRef w1 As XmlNodeList, ByRef L As List(Of ExtrudedWall))
            L.Clear()
            For Each w As XmlNode In w1
                Select Case w.LocalName
                    Case "ExtrudedWall"
                        Dim EX As New MOD_ExtrudedStructure.ExtrudedWall
                        EX.ReadXML(w.ChildNodes)
                        L.Add(EX)
                    Case Else
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Persists the name, elevations, end nodes, line loads, TLIST and footing.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("ExtrudedWall")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("BaseEL", Me.BaseEL)
            w.WriteElementString("TopEL", Me.TopEL)
            WriteNode3ToXML(w, Me.NN1, "NN1", "NN1")
            WriteNode3ToXML(w, Me.NN2, "NN2", "NN2")
            w.WriteElementString("LL", Me.LL)
            w.WriteElementString("DL", Me.DL)
            WriteIntegerListToXML(w, "TLIST", Me.TLIST, "LIST")
            If Me.Foot IsNot Nothing Then Me.Foot.WriteToXML(w, "Foot", "Footing")
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef w1 As XmlNodeList)
            For Each k As XmlNode In w1
                Select Case k.LocalName
                    Case "Name"
                        Me.Name = k.InnerText
                    Case "BaseEL"
                        Me.BaseEL = k.InnerText
                    Case "TopEL"
                        Me.TopEL = k.InnerText
                    Case "NN1"
                        ReadNodeFromXML(k, Me.NN1)
                    Case "NN2"
                        ReadNodeFromXML(k, Me.NN2)
                    Case "LL"
                        Me.LL = k.InnerText
                    Case "DL"
                        Me.DL = k.InnerText
                    Case "TLIST"
                        ReadIntegerListFromXML(k, Me.TLIST)
                    Case "Foot"
                        ' A new footing is made just before reading, so a record without Foot
                        ' leaves Foot as Nothing.
                        Me.Foot = New MOD_Footings.Footing(False)
                        Me.Foot.ReadXML(k.ChildNodes)
                End Select
            Next
        End Sub
        Public Sub SetBaseAndTopEL(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle))
            Me.BaseEL = Me.GetBaseEL(v, T)
            Me.TopEL = Me.GetTopEL(v, T)
        End Sub
        Public Sub SetLineLoads(ByRef B As ExtrudedStructure)
            Me.LL = 0
            ' Self-weight line load of the wall above its base, clamped at zero, plus the basement
            ' wall below. Example: gWall 0.15, tWall 1.0, height 30 and BasementH 6 give 4.5 + 0.9
            ' = 5.4 per unit length.
            Me.DL = Math.Max(B.gWall * B.tWall * (TopEL - BaseEL), 0.0)
            Me.DL += B.gWall * B.tWall * B.BasementH
        End Sub
        ''' <summary>
        ''' Lowest vertex over the wall's triangles; 0 when TLIST is empty.
        ''' </summary>
        Public Function GetBaseEL(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle)) As Double
            Dim R As Double

            If TLIST.Count > 0 Then
                R = T.Item(TLIST(0)).BaseElevation(v)
                If TLIST.Count > 1 Then
                    For j = 1 To TLIST.Count - 1
                        R = Math.Min(R, T.Item(TLIST(j)).BaseElevation(v))
                    Next
                End If
            End If
            Return R
        End Function
        ''' <summary>
        ''' Highest vertex over the wall's triangles.
        ''' </summary>
        Public Function GetTopEL(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle)) As Double
            Dim R As Double

            If TLIST.Count >= 0 Then
                R = T.Item(TLIST(0)).TopElevation(v)
                If TLIST.Count > 1 Then
                    For j = 1 To TLIST.Count - 1
                        R = Math.Max(R, T.Item(TLIST(j)).TopElevation(v))
                    Next
                End If
            End If
            Return R
        End Function
        ''' <summary>
        ''' Picks two wall nodes far apart in plan as the wall ends. Starting from the first
        ''' triangle's N1, the first pass finds the node farthest from it; the second pass looks
        ''' from that node and replaces the start only where a node lies farther than the first
        ''' pass's best. Example: collinear nodes at x 4, 0 and 10, starting at 4 with 0 second:
        ''' pass one picks 10 (distance 6), pass two picks 0 (distance 10), so the ends are 0 and
        ''' 10.
        ''' </summary>
        Public Sub SetNodes(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle))
            If TLIST.Count <= 0 Then Exit Sub
            'first determine the basemost dimension in the x-y perimeter
            Dim DX As Double
            Dim D1 As Double
            Dim n1 As Integer = T.Item(Me.TLIST(0)).N1
            Dim n2 As Integer = T.Item(Me.TLIST(0)).N2
            DX = Mod_Math.Node_DistancePlan(v(n1), v(n2))
            For k = 0 To TLIST.Count - 1
                D1 = Mod_Math.Node_DistancePlan(v(n1), v(T.Item(Me.TLIST(k)).N1))
                If D1 > DX Then
                    DX = D1
                    n2 = T.Item(Me.TLIST(k)).N1
                End If
                D1 = Mod_Math.Node_DistancePlan(v(n1), v(T.Item(Me.TLIST(k)).N2))
                If D1 > DX Then
                    DX = D1
                    n2 = T.Item(Me.TLIST(k)).N2
                End If
                D1 = Mod_Math.Node_DistancePlan(v(n1), v(T.Item(Me.TLIST(k)).N3))
                If D1 > DX Then
                    DX = D1
                    n2 = T.Item(Me.TLIST(k)).N3
                End If
            Next
            For k = 0 To TLIST.Count - 1
                D1 = Mod_Math.Node_DistancePlan(v(n2), v(T.Item(Me.TLIST(k)).N1))
                If D1 > DX Then
                    DX = D1
                    n1 = T.Item(Me.TLIST(k)).N1
                End If
                D1 = Mod_Math.Node_DistancePlan(v(n2), v(T.Item(Me.TLIST(k)).N2))
                If D1 > DX Then
                    DX = D1
                    n1 = T.Item(Me.TLIST(k)).N2
                End If
                D1 = Mod_Math.Node_DistancePlan(v(n2), v(T.Item(Me.TLIST(k)).N3))
                If D1 > DX Then
                    DX = D1
                    n1 = T.Item(Me.TLIST(k)).N3
                End If
            Next
            Me.NN1.X = v(n1).X
            Me.NN1.Y = v(n1).Y
            Me.NN2.X = v(n2).X
            Me.NN2.Y = v(n2).Y
        End Sub
        ''' <summary>
        ''' Replaces the footing with a rectangular footing under the wall. Width is BL (3, or 1.5
        ''' when UnitSystem &gt; 1), length is the wall's plan length, thickness is 2·BL/3 rounded
        ''' to one decimal (2.0 or 1.0), and mesh spacing is BL/6. Its top sits at BuildingBaseEL,
        ''' its centre at the midpoint of NN1–NN2, and its angle is the wall direction in degrees
        ''' minus 90. The stage-0 load is line load times length. Example: DL 5.4 over length 10
        ''' gives 54.
        ''' </summary>
        Public Sub SetFooting(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef BuildingBaseEL As Double)
            Me.Foot = New MOD_Footings.Footing(False)
            Dim BL As Double = 3.0
            If MyI.UnitSystem > 1 Then BL = 1.5
            Me.Foot.Name = Me.Name
            Me.Foot.IsRectangular = True
            Me.Foot.Dx = BL / 6.0
            Me.Foot.Dy = Me.Foot.Dx
            Me.Foot.nMin = 5.0
            Me.Foot.Bx = BL
            ' L is the height from the building base to the wall top.
            Me.Foot.L = Me.TopEL - BuildingBaseEL
            Me.Foot.T = Math.Round(2 * BL / 3.0, 1)
            Me.Foot.By = Mod_Math.Node_DistancePlan(Me.NN1, Me.NN2)
            Foot.RedimStages(0, False)
            Me.Foot.z(0) = BuildingBaseEL - Foot.T
            Me.Foot.IsActive(0) = True
            Me.Foot.x = 0.5 * (Me.NN1.X + Me.NN2.X)
            Me.Foot.y = 0.5 * (Me.NN1.Y + Me.NN2.Y)
            Me.Foot.THETA = 180.0 * Mod_Math.FindAnglefromX(Me.NN1, Me.NN2) / Math.PI - 90.0
            Dim Pmat1 As Double = MOD_3D_Project.Project3D.Concrete(0).g * Me.Foot.Bx * Me.Foot.By * Me.Foot.T
            Me.Foot.P(0) = (Me.DL + Me.LL) * Me.Foot.By

        End Sub
        ''' <summary>
        ''' Level of the footing top, where the wall starts.
        ''' </summary>
        Public Function WallBaseEL() As Double
            Return Foot.z(0) + Foot.T
        End Function

        ''' <summary>
        ''' Clear height from the footing top to the wall top.
        ''' </summary>
        Public Function WallHeight() As Double
            Return Me.TopEL - ((Foot.z(0) + Foot.T))
        End Function

        ''' <summary>
        ''' Same side test as ExtrudedStructure.ApplicableToWallSimple, using the footing centre
        ''' instead of the building centroid.
        ''' </summary>
        Public Function ApplicableToWallSimple(ByRef DS As MOD_DesignSectionClass.DesignSection) As Integer
            Dim GetExtXcoord As Double  'x midwall of structure
            Dim WallSide As Integer = 0
            If DS.UseRightWall Then
                GetExtXcoord = Me.Foot.x
                Dim Ydum As Double = Me.Foot.y
                If DS.AngleFromY <> 0 Then
                    Rotate_Coordinates(GetExtXcoord, Ydum, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
                End If
                If GetExtXcoord < DS.Staging(0).MyWall.X Then
                    WallSide = 0
                ElseIf GetExtXcoord > DS.Staging(0).MyWall.X And GetExtXcoord < DS.Staging(1).MyWall.X Then
                    WallSide = -1
                Else
                    WallSide = 1
                End If
            End If
            Return WallSide
        End Function
        ''' <summary>
        ''' Same as ExtrudedStructure.GetWallSide, using the footing centre.
        ''' </summary>
        Public Function GetWallSide(ByRef MyW As MOD_WallTemplate.WallInstance, ByRef DS As MOD_DesignSectionClass.DesignSection) As Integer
            Dim WallSide As Integer = 1
            Dim GetExtXcoord As Double  'x midwall of structure
            GetExtXcoord = Me.Foot.x
            Dim Ydum As Double = Me.Foot.y
            If DS.AngleFromY <> 0 Then
                Rotate_Coordinates(GetExtXcoord, Ydum, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
            End If
            If GetExtXcoord <= MyW.X Then WallSide = -1
            Return WallSide
        End Function
        ''' <summary>
        ''' Turns the end nodes and footing centre about REFPT and adds the angle, in degrees, to
        ''' the footing orientation.
        ''' </summary>
        Public Sub RotateCoordinates(ByRef REFPT As NODE, ByRef ANGrad As Double)
            Rotate_Coordinates(NN1, REFPT.X, REFPT.Y, ANGrad)
            Rotate_Coordinates(NN2, REFPT.X, REFPT.Y, ANGrad)
            Rotate_Coordinates(Foot.x, Foot.y, REFPT.X, REFPT.Y, ANGrad)
            Foot.THETA += DEG(ANGrad)
        End Sub

    End Class
    ''' <summary>
    ''' manages the process of generating building damage results for extruded walls
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BuildingDamageGeneratorForExtrudedStructures
        ''' <summary>
        ''' Builds settlement results for one wall over nST stages from its plan ends, the
        ''' footing-top level and the clear height above it; each stage's positions are then derived
        ''' from the wall nodes. LoadBearingType and IsLocationType are both set to 1, and the
        ''' wall's critical strain settings are copied across.
        ''' </summary>
        Public Shared Function GenerateForExtrudedWall(ByRef w As MOD_ExtrudedStructure.ExtrudedWall, ByRef nST As Integer, ByRef DL1 As Double,
            ByRef ItemIndx As Integer) As MOD_BuildingDamage.BuildingWallSettlementResults
            Dim R As New MOD_BuildingDamage.BuildingWallSettlementResults
            Dim Lx As Double
            Dim H As Double
            Dim BaseEL As Double
            Lx = Mod_Math.Node_DistancePlan(w.NN1, w.NN2)
            H = w.WallHeight
            BaseEL = w.WallBaseEL()
            Call R.SetAll(nST, DL1, w.NN1.X, w.NN1.Y, w.NN2.X, w.NN2.Y, BaseEL, H)
            For iStg As Integer = 0 To R.RES.Count - 1
                Call R.SetXYfromWallFromNodes(R.RES(iStg))
            Next
            R.Index = ItemIndx
            R.Describe = ItemIndx & ":" & w.Name
            R.HwallCLEAR = H
            R.LwallCLEAR = Lx
            R.Describe = w.Name
            R.LoadBearingType = 1 'Load bearing wall
            R.IsLocationType = 1  'shear wall
            R.WallType = w.Type
            R.MatCritIndex = w.MatCritIndex 'index to soil code grouping for safe strain
            R.eCrit = w.eCrit 'value to test settlement criterion e <= ecrit(m / m)
            Return R
        End Function
        Public Sub SetXwallFromNodes()


        End Sub
    End Class
    ''' <summary>
    ''' Exposes a list of vectors to the CalnotoCadMark2 search routines through VertexProvider.
    ''' </summary>
    Public Class NodeProvider
        Implements CalnotoCadMark2.VertexProvider
        Public PT As List(Of CalnotoCadMark2.sVector3)

        ''' <summary>
        ''' Returns the stored vector at index, which must lie within PT.
        ''' </summary>
        Public Function GetPointByIndex(index As Integer) As CalnotoCadMark2.searchableByPosition Implements CalnotoCadMark2.VertexProvider.GetPointByIndex

            Return PT(index)
        End Function

        Public Function GetPointIndicesList() As List(Of Integer) Implements CalnotoCadMark2.VertexProvider.GetPointIndicesList
            Dim R As List(Of Integer)

            Return R
        End Function
    End Class

End Module
