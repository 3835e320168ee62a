Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.mod_2D_Construction
Imports VALRANO.MOD_SubwayAlignment
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_Anchors3D
Imports VALRANO.MOD_Soils
Imports VALRANO.MOD_Surfaces3D
Imports VALRANO.MOD_WallPerimeters
Imports System.IO
Imports System.Xml
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_Strut3D
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_SupportAxialProperty
Imports VALRANO.mod_2D_Grid
Imports VALRANO.MOD_3D_Project.MOD_DetectionWithinProject
Imports VALRANO.MOD_3D_Project.MOD_ItemListWithin3DProject
Imports VALRANO.MOD_3D_Project.MOD_ItemListWithinSubwayLines
Imports VALRANO.MOD_3D_Project.MOD_ItemListWithinDS
Imports VALRANO.MOD_3D_Project.MOD_ItemListWithinExtBLDGs


Module MOD_3D_Project
    Partial Public Class Project3D_Utilities

        Partial Public Class WallPerimeterWiz


            Public Shared Sub AddGroundAnchorsOnWallBracingLinesOnWallItems(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef WallIndex As Integer, ByRef MyWPindex As Integer, ByRef P3 As Project3D_Deep, Optional CheckIfSupportIsTieback As Boolean = False)
                '……1) GET LIST OF ALL SUPPORT INDICES THAT DEFINE WALL POSITION
                '……2) FIND MAX NUMER SUPPORTS THAT ANY BRACING LINE REFERENCES
                '……3) BUILD ARRAY COUNTS FOR EACH INDEX POSITION OF BRACING LINE GROUND ANCHORS
                '……          - MAKE ARRAY OF COUNTS LONG FOR ALL STRUTS TO ALLOW FOR STRUT REMOVAL AND REINSERTION (ANCHOR REGENERATION)
                '……4) LOOP THROUGH VERTICAL BRACING LINES ON DESIGN SECTION
                '……-----DETERMINE FIRST WALL SEGMNET (WALL ITEM AND WALL SEGEMENT) BRACING LINES ARE APPLIED TO
                '……-----FIND CORRESPONDING INDEX OF SUPPORT AT WALL
                '……-----REFERENCE STAGE OF SUPPORT INDEX
                '……-----LOOP AND ASSIGN ALL SUPPORTS NEEDING GROUND ANCHORS

                '……1) Get indices of all supports in current stage and they are in this design section.
                Dim IndicesOfAllSupportsInDS As New List(Of Integer)
                IndicesOfAllSupportsInDS = DS.ListOfSupportsAtWallWithoutStages(WallIndex, True)
                ' With no supports at this wall, no anchors are added.
                If IndicesOfAllSupportsInDS.Count = 0 Then Exit Sub
                'DS.Supports collection has all supports for all stages.

                '……2) Get the maximum number of braced supports on any line.
                Dim CountOfGroundAnchorsForEachIndex As New List(Of Integer)
                ' There is one counter per support index, kept across all segments.
                Dim j As Integer
                For j = 0 To IndicesOfAllSupportsInDS.Count - 1
                    CountOfGroundAnchorsForEachIndex.Add(0)
                Next

                Dim StageCount As Integer
                StageCount = DS.GetNumberOfStages()

                '……4) LOOP THROUGH VERTICAL BRACING LINES ON DESIGN SECTION
                '……-----DETERMINE FIRST WALL SEGMNET (WALL ITEM AND WALL SEGMENT) BRACING LINES ARE APPLIED TO
                '……-----FIND CORRESPONDING INDEX OF SUPPORT AT WALL
                '……-----REFERENCE STAGE OF SUPPORT INDEX
                '……-----LOOP AND ASSIGN ALL SUPPORTS NEEDING GROUND ANCHORS
                For s = 0 To WP.SEGS.Count - 1
                    For i = 0 To WP.SEGS(s).BracingLines.Count - 1
                        ' Bracing line i of each segment is paired with the i-th support in
                        ' IndicesOfAllSupportsInDS, so the order of that list decides which
                        ' support each line gets.
                        Dim SupportIndex As Integer = DS.GetSupportFirstStage(DS.Supports(IndicesOfAllSupportsInDS(i)))

                        '……Only support having this stage do we add a ground anchor
                        Dim SupHasStage As Boolean = True
                        ' With CheckIfSupportIsTieback set, only supports of type
                        ' GroundAnchorAxialJ2 get a row.
                        If CheckIfSupportIsTieback Then
                            If DS.Supports(IndicesOfAllSupportsInDS(i)).Type <> MOD_Supports.SupportType.Tieback Then
                                SupHasStage = False
                            End If
                        End If
                        ' A negative value from GetSupportFirstStage skips the row for this
                        ' bracing line.
                        If SupportIndex >= 0 And SupHasStage Then
                            Dim StAN As Integer
                            ' The count before the call marks where new anchors start, so only
                            ' rows added by this call are renamed.
                            StAN = P3.Anchors3D.Count
                            GroundAnchor.AddGroundAnchorRowOnWallItemsBracingLine(P3.Anchors3D, WP.SEGS(s).BracingLines(i), WP.SEGS(s), MyWPindex, s, StageCount, SupportIndex, P3)
                            Dim K As Integer
                            For K = StAN To P3.Anchors3D.Count - 1
                                CountOfGroundAnchorsForEachIndex(i) = CountOfGroundAnchorsForEachIndex(i) + 1
                                P3.Anchors3D(K).Name = ChrW(65 + i) & CountOfGroundAnchorsForEachIndex(i)
                            Next
                        End If

                    Next
                Next

            End Sub

            Public Shared Sub RenameWallItemsInPerimeter(ByRef WP As WallPerimeter, dxWrapper As DxLinkWrapperClass, ByRef NameSecondary As Boolean, ByRef PrefixMain As String, ByRef PrefixSec As String)
                '.....Get the wall perimter from link.
                Dim WAP As DeepExLink.WallPerimeterDx = dxWrapper.internalProject.CurrentModel().GetWallPerimeter(WP.Tag)
                ' A perimeter whose Tag is not found in the linked model is left unchanged.
                If (WAP Is Nothing) Then Exit Sub
                '.....Initialize main and secondary key indexes
                Dim MainKeyIndex As Integer = 1
                Dim SECNDkeyindex As Integer = 1

                For Each s In WAP.WallSegments
                    ' Assign prefixes to the segment 
                    UpdateSegmentPrefixes(s, PrefixMain, PrefixSec)
                    If Not s.useSingleSection Then
                        ' Sorting first makes the names follow item position along the segment.
                        s.SortItemListByPosition() ' Sort Default to First X
                        For Each w In s.ItemList
                            ' When NameSecondary is False, secondary items are named from the main
                            ' series and use up main numbers.
                            If (w.isSecondary() And NameSecondary) Then
                                w.Name = s.itemSecondaryKeyManager.getNameForIndex(SECNDkeyindex)
                                SECNDkeyindex += 1
                            Else
                                w.Name = s.itemKeyManager.getNameForIndex(MainKeyIndex)
                                MainKeyIndex += 1
                            End If
                        Next
                    End If

                Next


            End Sub
            Public Shared Sub UpdateSegmentPrefixes(ByVal seg As DeepExLink.WallSegmentDx, ByRef prefixMain As String, ByRef prefixSecondary As String)
                If (seg IsNot Nothing) Then
                    seg.SetPrefixes(prefixMain, prefixSecondary)
                End If
            End Sub

        End Class


        Public Class Surface3Dtool

            Public Shared Sub RegenFromAnchorLevelsInWallPerimeter(ByRef WP As WallPerimeter, ByRef iWP As Integer, ByRef A3 As List(Of Anchor3D), ByRef S3 As Surface3D, ByRef DELTA_EL As Double, ByRef FINAL_EL As Double, ByRef P3 As Project3D_Deep, Optional ResetAnchorActivations As Boolean = True)
                If A3.Count = 0 Then Exit Sub
                Dim IndAnchorsInDs As New List(Of Integer)
                Dim iWP2 As Integer
                ' Only anchors on perimeter iWP are used, and their positions in A3 are kept so
                ' their activations can be reset later.
                For i = 0 To A3.Count - 1
                    iWP2 = GroundAnchor.GetWallPerimeterIndex(A3(i), P3)
                    If iWP2 = iWP Then
                        IndAnchorsInDs.Add(i)
                    End If
                Next

                Dim myCount As Integer
                myCount = IndAnchorsInDs.Count - 1
                If myCount < 0 Then Exit Sub ' no anchors in wall

                Dim myList(myCount) As Double
                If IndAnchorsInDs.Count = 0 Then Exit Sub

                For i = 0 To IndAnchorsInDs.Count - 1
                    ' The level is the Z of the first node returned, the anchor's start node.
                    Dim myNOD As List(Of NODE) = A3(IndAnchorsInDs(i)).GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)
                    myList(i) = myNOD(0).Z
                Next

                Mod_Math.Array_removeDuplicate(myList)
                Mod_Math.Array_Sort(myList, True)

                Dim Count As Integer
                ' Count is taken after duplicates are removed, so anchors sharing an elevation
                ' yield one level.
                Count = myList.GetUpperBound(0) + 1

                ' One extra slot is added at the end for FINAL_EL.
                ReDim Preserve myList(Count)
                myList(Count) = FINAL_EL
                ' DELTA_EL is taken off the anchor levels only, and FINAL_EL in the last slot
                ' stays as given. Example: anchors at 10.0 and 6.0 with DELTA_EL 1.5 become levels
                ' 8.5 and 4.5.
                For i = 0 To Count - 1
                    myList(i) = myList(i) - DELTA_EL
                Next
                ' New levels make the calculated 3D frame stale, so it is flagged for
                ' recalculation.
                P3.Frame3DisCalculated = False
                Dim jj As Integer
                ' ReDim Preserve to zero keeps slot 0 and drops every earlier level, so the
                ' surface is rebuilt from index 1 onward.
                ReDim Preserve S3.Zuser(0)
                ReDim Preserve S3.IsActive(0)
                jj = 0
                ' Every anchor level is entered twice and the final level once, after the kept
                ' slot 0. Example: sorted levels a and b with FINAL_EL f give Zuser(1..5) = a, a,
                ' b, b, f, and jj = 5, so jj always ends as 2 * Count + 1.
                For i = 0 To Count
                    jj = jj + 1
                    ReDim Preserve S3.Zuser(jj)
                    ReDim Preserve S3.IsActive(jj)

                    S3.Zuser(jj) = myList(i)
                    S3.IsActive(jj) = True
                    If i < Count Then
                        jj = jj + 1
                        ReDim Preserve S3.Zuser(jj)
                        ReDim Preserve S3.IsActive(jj)

                        S3.Zuser(jj) = myList(i)
                        S3.IsActive(jj) = True
                    End If
                Next

                If ResetAnchorActivations = True Then
                    For i = 0 To IndAnchorsInDs.Count - 1
                        Dim Ind As Integer = IndAnchorsInDs(i)
                        ' ReDim without Preserve clears each anchor's activation array to default
                        ' values and sizes it to the new stage count jj.
                        ReDim A3(Ind).IsActive(jj)
                    Next

                    ' Each anchor on this perimeter gets SetActive(i + 1, jj) for every level i
                    ' from 1 to jj - 1 that lies below its start elevation. The final level at jj
                    ' is never tested.
                    For i = 1 To jj - 1
                        For j = 0 To IndAnchorsInDs.Count - 1
                            Dim Ind As Integer = IndAnchorsInDs(j)
                            Dim myStartElev As Double = A3(Ind).GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)
                            If myStartElev > S3.Zuser(i) Then
                                A3(Ind).SetActive(i + 1, jj)
                            End If
                        Next
                    Next
                End If

            End Sub
        End Class

    End Class
    Public Class RelPositionFromStart
        Public x1 As Double
        Public x2 As Double
        Public WaleIndex1 As Integer
        Public WaleIndex2 As Integer
        Public ND1 As NODE
        Public ND2 As NODE

        Public Sub CopyTo(ByRef R As RelPositionFromStart)
            ' R is ByRef, so a Nothing argument is replaced by a new instance that the caller
            ' receives.
            If R Is Nothing Then R = New RelPositionFromStart

            R.x1 = x1
            R.x2 = x2
            R.WaleIndex1 = WaleIndex1
            R.WaleIndex2 = WaleIndex2
            Copy_Node3D(ND1, R.ND1)
            Copy_Node3D(ND2, R.ND2)
        End Sub
        Public Function IntersectsWithOtherStrut(ByRef R As RelPositionFromStart, Optional DoNotConsiderStartEnds As Boolean = False) As Boolean
            Dim nInter As NODE
            If Not DoNotConsiderStartEnds Then
                ' Without the flag, touching at an end counts as an intersection.
                Return LineSegmentsIntesect(ND1, ND2, R.ND1, R.ND2, nInter)
            End If

            Dim retVal As Boolean = LineSegmentsIntesect(ND1, ND2, R.ND1, R.ND2, nInter)
            ' With DoNotConsiderStartEnds, a crossing that matches any end node of either strut in
            ' plan is not counted, so struts that only share an end node do not intersect.
            If retVal Then
                'PROCEED WITH REMAINING CHECKS
                'CHECK THAT IF INTERSECTION MATCHES A POINT, THAT THE POINT IS NOT EQUAL TO ND1 (x1) OR ND2 (x2)
                If NodesMatchPlan(nInter, ND1, False) Then Return False
                If NodesMatchPlan(nInter, ND2, False) Then Return False
                If NodesMatchPlan(nInter, R.ND1, False) Then Return False
                If NodesMatchPlan(nInter, R.ND2, False) Then Return False
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' This overload always counts end contacts and returns the crossing point in nInter.
        ''' </summary>
        Public Function IntersectsWithOtherStrut(ByRef R As RelPositionFromStart, ByRef nInter As NODE) As Boolean
            Return LineSegmentsIntesect(ND1, ND2, R.ND1, R.ND2, nInter)
        End Function
        Public Function IntersectsWithOtherStruts(ByRef R As List(Of RelPositionFromStart), Optional DoNotConsiderStartEnds As Boolean = False) As Boolean
            'Ruturn True if Strut intersects with any other strut
            If R.Count = 0 Then
                Return False
            Else
                For i = 0 To R.Count - 1
                    ' The search stops at the first strut that intersects.
                    If IntersectsWithOtherStrut(R(i), DoNotConsiderStartEnds) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

    End Class
    Public Class RelStrutPositionList

        'This class hols strut positions for a wale segent on 3Dproject ONLY.
        'The intention is to check if one or more strut had been already positioned
        Public WaleName As String
        Public WaleIndex As Integer
        Public R As New List(Of RelStrutPosition)

        Public Sub New(ByVal myName As String, ByVal MyWaleIndex As Integer)
            WaleName = myName
            WaleIndex = MyWaleIndex
        End Sub
        ''' <summary>
        ''' R must already be sorted by ascending x, since only adjacent pairs are checked, and
        ''' fewer than two entries never accept a strut. A new x strictly between two neighbours is
        ''' inserted between them. An x equal to an entry only fills that entry when its
        ''' StrutIndexPos is negative, so an occupied position returns False.
        ''' </summary>
        Public Function InsertAtX(ByRef rIn As RelStrutPosition, Optional ByVal Dclear As Double = -1.0) As Boolean
            '...TO BE INSERTED AT GIVEN "x" THIS FUNCTION WILL COMPARE EXISTING X VALUES ALREADY IN ARRAY "R"
            '...STRUTS WILL ONLY BE INSERTED AT EXISTING STRUTS IF AVAILABLE ROOM IS GRETER THAN STRUT SPACING

            'Inserts a strut using rel. coord
            If R.Count <= 1 Then Return False

            If Dclear < 0.0# Then
                '...DOES NOT APPLY!! CLEAR DISTANCE ACROSS (THIS LIGHT VERISON OF FUNCTION RETURNS FALSE
                For i = 0 To R.Count - 2
                    '...INSERT AT FIRST ROIM GREATER THAN STRUT SPACING COMPARE (x) VALUE
                    If (rIn.x > R(i).x) And (rIn.x < R(i + 1).x) Then
                        R.Insert(i + 1, rIn)
                        Return True
                    End If
                    If (rIn.x = R(i).x) And R(i).StrutIndexPos < 0 Then
                        R(i).StrutIndexPos = rIn.StrutIndexPos
                        R(i).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                    If (rIn.x = R(i + 1).x) And R(i + 1).StrutIndexPos < 0 Then
                        R(i + 1).StrutIndexPos = rIn.StrutIndexPos
                        R(i + 1).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                Next
            Else
                '...Dclear HAS VALUE AND WILL BE COMPARED TO TEST IF THERE IS ENOUGH ROOM BETWEEN
                '...EXISITNG STRUTS TO ALLOW INSERTION OF NEW ONE
                For i = 0 To R.Count - 2
                    '...INSERT AT FIRST ROIM GREATER THAN STRUT SPACING COMPARE (x) VALUE
                    If (rIn.x > R(i).x) And (rIn.x < R(i + 1).x) Then
                        ' The gap must be strictly larger than Dclear. Example: neighbours at 2.0
                        ' and 6.0 leave a gap of 4.0, which takes a strut with Dclear 3.0 but
                        ' rejects one with Dclear 4.0.
                        If R(i + 1).x - R(i).x > Dclear Then
                            R.Insert(i + 1, rIn)
                            Return True
                        Else
                            'There is not enough room on Wale for new strut
                            Return False
                        End If
                    End If
                    If (rIn.x = R(i).x) And R(i).StrutIndexPos < 0 Then
                        R(i).StrutIndexPos = rIn.StrutIndexPos
                        R(i).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                    If (rIn.x = R(i + 1).x) And R(i + 1).StrutIndexPos < 0 Then
                        R(i + 1).StrutIndexPos = rIn.StrutIndexPos
                        R(i + 1).IsWale1 = rIn.IsWale1
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Unlike InsertAtX, an x equal to an existing entry returns False here, even when that
        ''' entry has no strut. R is never changed.
        ''' </summary>
        Public Function XcanBeInserted(ByRef x As Double, Optional ByVal Dclear As Double = -1.0) As Boolean
            'Inserts a strut using rel. coord
            If R.Count <= 1 Then Return False

            If Dclear < 0.0# Then
                For i = 0 To R.Count - 2
                    '...INSERT AT FIRST ROIM GREATER THAN STRUT SPACING COMPARE (x) VALUE
                    If (x > R(i).x) And (x < R(i + 1).x) Then
                        Return True
                    End If
                Next
            Else
                For i = 0 To R.Count - 2
                    '...INSERT AT FIRST ROIM GREATER THAN STRUT SPACING COMPARE (x) VALUE
                    If (x > R(i).x) And (x < R(i + 1).x) Then
                        If R(i + 1).x - R(i).x > Dclear Then
                            Return True
                        Else
                            'There is not enough room on Wale for new strut
                            Return False
                        End If
                    End If
                Next
            End If
            Return False
        End Function

        Public Sub SortByX()
            If R.Count <= 1 Then Exit Sub
            For i = 0 To R.Count - 2
                For j = i + 1 To R.Count - 1
                    If R(i).x > R(j).x Then
                        Dim TP As New RelStrutPosition
                        R(j).CopyTo(TP)

                        ' Field values are swapped through CopyTo instead of the list entries, so
                        ' each object stays at its index and only its contents move. A reference
                        ' kept to R(i) sees different data after sorting.
                        R(i).CopyTo(R(j))
                        TP.CopyTo(R(i))
                    End If
                Next
            Next
        End Sub

        Public Function EndPosHasStrut() As Boolean
            'Returns TRUE if last element in the strut position array has a strut.
            'The function is being called to check if Wall Segment has room for start strut of next segment.
            If R.Count = 0 Then Return False
            Dim EndIndex As Integer = R.Count - 1
            If R(EndIndex).StrutIndexPos >= 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function StartPosHasStrut() As Boolean
            'Returns TRUE if first element in the strut position array has a strut.
            'The function is being called to check if Wall Segment has room for start strut of next segment.
            If R.Count = 0 Then Return False
            If R(0).StrutIndexPos >= 0 Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class
    Public Class RelStrutPosition
        Public StrutIndexPos As Integer
        Public IsWale1 As Boolean
        Public x As Double

        Public Sub New()
            ' -1 marks a position with no strut. StartPosHasStrut, EndPosHasStrut and InsertAtX
            ' treat any negative value as empty.
            StrutIndexPos = -1
        End Sub

        Public Sub CopyTo(ByRef R2 As RelStrutPosition)
            R2.StrutIndexPos = StrutIndexPos
            R2.IsWale1 = IsWale1
            R2.x = x
        End Sub

    End Class

    Public Class TopoPointSourceOptions
        Public SaveOptions As Integer

        Public Const Save_UseLocalFile As Integer = 0
        Public Const Save_ToProjectFile As Integer = 1

        Public FileSourceOptions As New FileReferenceSourceOptions(".xyh")

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TopoPointSourceOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("SaveOptions", SaveOptions)

            ' The element name written here, FileSourceOptions, is the name ReadXML looks for, so
            ' the two must change together.
            FileSourceOptions.WriteToXML(w, "Opts", GENNAME:="FileSourceOptions")

            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' Unknown elements are ignored, and missing ones leave the current values.
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "SaveOptions"
                        ' InnerText is converted to Integer on read, and text that is not numeric
                        ' throws.
                        SaveOptions = n.InnerText
                    Case "FileSourceOptions"
                        FileSourceOptions.ReadXML(n.ChildNodes)
                End Select
            Next
        End Sub

        Public Function FileToOpenExists(ByRef deepProjectPath As String, ByRef PathToOpen As String) As Boolean

            'Store Project path with extension if not already there.
            Dim strEXT As String = deepProjectPath

            ' The extension is added only when missing, so it is never doubled.
            If strEXT.EndsWith(FileEXT) = False Then
                strEXT = strEXT & FileEXT
            End If
            Dim filePath As String = FileSourceOptions.GetFilePath(strEXT)
            If filePath Is Nothing Then Return False

            ' PathToOpen is set even when the file is absent, so callers get the expected location
            ' either way.
            PathToOpen = filePath

            ' An unconnected source gives an empty path, which FileExists reports as absent.
            If My.Computer.FileSystem.FileExists(filePath) Then
                Return True
            End If
            Return False
        End Function

    End Class


    Public Class FileReferenceSourceOptions
        Public ConnectionType As Integer

        Public Const ConnectionType_NotConnected As Integer = 0
        Public Const ConnectionType_ImportedFileWithSameName As Integer = 1
        Public Const ConnectionType_ImportedFileWithDifferentName As Integer = 2
        Public Const ConnectionType_SpecifiedFileLocation As Integer = 3

        Public Extension As String
        Public FileName As String
        Public FullFilePath As String

        Public Sub New()

        End Sub

        Public Sub New(ByRef MyExtension As String)
            Extension = MyExtension
        End Sub

        Public Sub ImportToLocalDirectory(ByRef ProjectFileName1 As String, ByRef FileToIMP As String)
            'Import a File to the project Directory or Sub Directory.

            If ConnectionType = ConnectionType_NotConnected Then
                Exit Sub
            End If

            ' Only the two imported-file types copy anything. A specified location is used where
            ' it is.
            If ConnectionType = ConnectionType_SpecifiedFileLocation Then
                Exit Sub
            End If

            ' The target path is built from the project file name, so the project must exist on
            ' disk before a copy can be made.
            If Not My.Computer.FileSystem.FileExists(ProjectFileName1) Then
                Dim str12 As String
                str12 = "Project file needs to be saved first before importing topo file."
                MsgBox(str12, , MyProgName & ": Warning")
                Exit Sub
            End If

            If Not My.Computer.FileSystem.FileExists(FileToIMP) Then
                Dim str12 As String
                str12 = "File to import does not exist: " & FileToIMP
                MsgBox(str12, , MyProgName & ": Warning")
                Exit Sub
            End If

            Dim importedFileFullPath As String

            'Make a copy of the file in question using the extension of the project file
            'use a try catch to prevent error.
            importedFileFullPath = GetFilePath(ProjectFileName1)
            Try
                ' CopyFile is called without overwrite, so an existing target raises an error that
                ' is caught and reported instead of being replaced.
                My.Computer.FileSystem.CopyFile(FileToIMP, importedFileFullPath)

            Catch ex As Exception
                Dim str12 As String
                str12 = "Error copying/import topo file: " & ex.ToString
                MsgBox(str12, , MyProgName & ": Warning")
            End Try
        End Sub

        Public Function GetFilePath(ByRef ProjectFileName1 As String) As String
            'Return the full path of the referenced file.

            If ConnectionType = ConnectionType_NotConnected Then
                ' When not connected, the result is an empty string, not Nothing.
                Return ""
            End If

            If ConnectionType = ConnectionType_ImportedFileWithDifferentName Then
                'Extract Path from "ProjectFileName1".

                Dim lastSlashIndex As Integer
                Dim lastDotIndex As Integer
                lastSlashIndex = ProjectFileName1.LastIndexOf("\")
                lastDotIndex = ProjectFileName1.LastIndexOf(".")
                Dim pathString As String
                ' The project's folder, up to and including the last backslash, is joined to
                ' FileName. Example: "Jobs\Pit.prj" with FileName "site.xyh" gives
                ' "Jobs\site.xyh". A project name with no backslash gives FileName alone.
                pathString = ProjectFileName1.Substring(0, lastSlashIndex + 1)
                pathString = pathString & FileName

                Return pathString
            End If

            If ConnectionType = ConnectionType_ImportedFileWithSameName Then
                'Extract Path from "ProjectFileName1".

                Dim lastSlashIndex As Integer
                Dim lastDotIndex As Integer
                lastSlashIndex = ProjectFileName1.LastIndexOf("\")
                lastDotIndex = ProjectFileName1.LastIndexOf(".")
                Dim pathString As String
                ' The project path is cut at its last dot and Extension is appended with a single
                ' dot, so the file sits beside the project with the project's base name.
                If lastDotIndex >= 0 AndAlso Extension IsNot Nothing AndAlso Extension.StartsWith(".") Then
                    pathString = ProjectFileName1.Substring(0, lastDotIndex)
                Else
                    pathString = ProjectFileName1.Substring(0, lastDotIndex + 1)
                End If
                pathString = pathString & Extension

                Return pathString
            End If

            If ConnectionType = ConnectionType_SpecifiedFileLocation Then
                Return FullFilePath
            End If

            Return ""

        End Function

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "FileReferenceSourceOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("ConnectionType", ConnectionType)
            w.WriteElementString("Extension", Extension)
            w.WriteElementString("FileName", FileName)
            w.WriteElementString("FullFilePath", FullFilePath)

            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "ConnectionType"
                        ConnectionType = n.InnerText
                    Case "Extension"
                        Extension = n.InnerText
                    Case "FileName"
                        FileName = n.InnerText
                    Case "FullFilePath"
                        FullFilePath = n.InnerText
                End Select
            Next
        End Sub
    End Class
    Public Class TopoSurfaceShadeOptions
        'Used to generate a surface of for a topography image.
        Public MaxEL As Double
        Public MinEL As Double
        Public DV As Double = 1.0# 'foot


    End Class
    Public Class DetectionCollection

        Public valDETstr3D As New List(Of Integer)
        Public valDETanch3D As New List(Of Integer)
        Public valDETwales3D As New List(Of Integer)
        Public valNode3D As New List(Of Integer)
        Public valDETwallperimeter3D As New List(Of Integer)
        Public valDetBorings3D As New List(Of Integer)
        Public ValConnections As New List(Of Integer)
        Public valCrossSec As New List(Of Integer)
        Public valINCL As New List(Of Integer)
        Public valSens As New List(Of Integer)
        Public valUtils As New List(Of Integer)
        Public valEXTbuildings As New List(Of Integer)
        Public valTopo As New List(Of Integer)
        Public valSubwayLines As New List(Of Integer)
        Public valEmbank As New List(Of Integer)
        ''' <summary>
        ''' Substations are held as PairItemSelection values, while the other lists hold plain
        ''' indices.
        ''' </summary>
        Public valSubStations As New List(Of PairItemSelection)
        Public valDS As New List(Of Integer)
        Public valUtilityLines As New List(Of Integer)
        Public valBasementWalls As New List(Of Integer)

    End Class

End Module
