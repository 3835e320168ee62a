' Defines Surface3D, a plan-view surface (natural ground, excavation, water or topography) that
' holds one elevation per stage in Zuser, lists of node indices tied to a wall perimeter, and
' optional survey points from which a triangulated DTM is built and cached. Surfaces are created
' by the SetDefault methods from design-section staging data, duplicated with Copy, and saved
' either as delimited text (ToString and StringToSurface3D, which must handle fields in exactly
' the same order) or as XML (WriteToXML, ReadXML and the shared list helpers). After nodes or
' perimeters are renumbered, Examine_Surface3D moves NFIX, NVAR and iPER to their new positions.
' TopoStageCollection pairs a point set with the stage at which it was surveyed, and
' ReturnEffectiveItemIndex picks the set in force at a given stage.
Imports System.Xml

Imports DeepExLink.Utilities.XML
Imports VALRANO.calnotoCad.Dtm
Module MOD_Surfaces3D


    ''' <summary>
    ''' new Surface definition. Apart from Stage Survey, this includes more data which will be used in the future for shaping AutoCAD surfaces close to the top
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Surface3D
        ''' <summary>
        ''' Name is written verbatim as the first delimited text field, so it must not contain the
        ''' DIVS separator or a line break, or StringToSurface3D will split the record at the wrong
        ''' place.
        ''' </summary>
        Public Name As String
        Public UsePerimeter As Boolean
        ''' <summary>
        ''' Position of this surface's perimeter in the perimeter list. DrawPlan indexes PER with it
        ''' when UsePerimeter is set, and Examine_Surface3D either rewrites it to the perimeter's
        ''' new position or resets it to 0.
        ''' </summary>
        Public iPER As Integer

        Public ForceZ As Boolean
        Public ForceZfix As Boolean
        Public ForceZvar As Boolean
        Public ForceZper As Boolean

        Public NFIX() As Integer        'indici nodi fissi al perimetro del muro
        Public NVAR() As Integer        'indici nodi variabili relativi al perimetro

        ''' <summary>
        ''' GetMinElevation returns Z when Zuser has never been allocated.
        ''' </summary>
        Public Z As Double
        Public Zper As Double           'Max elevation of Surface
        Public Zfix As Double           'Max elevation of Surface
        Public Zvar As Double           'Max elevation of Surface
        ''' <summary>
        ''' Holds one of the four Type_ constants below. ToString encodes only Excavation and
        ''' Natural as flags, so Water and Topo keep their type in text form only through the
        ''' trailing Type line, which is written when MyVER is 20.2 or more.
        ''' </summary>
        Public Type As Integer
        Public Const Type_Natural As Integer = 0
        Public Const Type_Excavation As Integer = 1
        Public Const Type_Water As Integer = 2
        Public Const Type_Topo As Integer = 3

        Public MyColor As Color         'color for drawing, etc..
        ''' <summary>
        ''' Copy and ToString take the last stage index for both IsActive and Zuser from this
        ''' array's upper bound, so the two arrays are kept the same length. The SetDefault methods
        ''' give each of them GetNumberOfStages + 1 entries.
        ''' </summary>
        Public IsActive() As Boolean    'deprecated

        ''user defined vertical surface relative to global SurveyZ
        Public Zuser() As Double
        ''' <summary>
        ''' Zuser holds one elevation per stage index and is read by GetElevationAtXY and
        ''' GetMinElevation. UserZ is set True by the excavation and water defaults and False by the
        ''' natural default.
        ''' </summary>
        Public UserZ As Boolean

        '-----------------------Variables working only with topo----------------------

        ' Topographical defyinition for generation of surface
        Public TopoPoints As CalnotoCadMark2.TopoPointCollection

        ''defines whether the offset needs to be used for updating the surface
        'referenced to the MyperT
        Public UseWallOffset As Boolean

        ''index of MyperT
        Public WP_Index As Integer

        'Nickname of the node in the planimetry which is used to acquire the 3D coordinate and adjust the Surface3D
        ''position. This node may be a point in the section or not
        Public RefNode As MOD_Draw2DPlan.NODE

        'Nickname of the node in the survey which is used to acquire the 3D coordinate and adjust the Surface3D position
        ''position. This node may be a point in the section or not
        Public RefNodeSurvey As MOD_Draw2DPlan.NODE

        ''angle offset collected at the moment of the acquisition of the 3D coordinates
        'computed by the difference of atan2(RefnODES)
        Public RefAngle As Double

        ''if Surface3D is a topography, algorithm may need to check how many times the surface has been shot at a specific Stage
        ''in case of topography which deforms after excavation stages, each time a new topography shot is made, must be imported with the corresponding 
        ' shooting stage. In this manner the surface in the planimetry can be updated on a Stage base. This can be extremely important in Citymodels
        Public StageTopo As New List(Of TopoStageCollection)

        ''Lightweight implementation of a DTM object, used to select a point
        ''and compute the elevation, enhancing fast calculation via Octree partition of the triangulation
        Public SurfaceDtm As sDtmLite

        ''' <summary>
        ''' Full sDtm that GetDtm builds from SurfaceDtm on first use and returns on later calls.
        ''' </summary>
        Private dtmCache As sDtm

        ''' <summary>
        ''' Returns Nothing while both the cache and SurfaceDtm are Nothing. If the import throws,
        ''' the error is shown in a message box, but the object is cached in whatever state the
        ''' import left it, so later calls do not retry.
        ''' </summary>
        Public Function GetDtm() As sDtm
            If dtmCache Is Nothing AndAlso SurfaceDtm IsNot Nothing Then
                Dim _dtm As New sDtm
                Try
                    _dtm.importFromDTMlite(SurfaceDtm)
                Catch ex As Exception
                    MsgBox(ex.ToString, , "Import DTM generation error")
                End Try
                dtmCache = _dtm
            End If
            Return dtmCache
        End Function


        ''' <summary>
        ''' Imports TopoPoints into a temporary sDtm, triangulates it and stores the lightweight
        ''' form in SurfaceDtm. With no points, or fewer than three, SurfaceDtm is left unchanged.
        ''' </summary>
        Public Sub SetSurfaceDTMwithoutGrid()
            If TopoPoints Is Nothing Then Exit Sub
            If TopoPoints.Points.Count < 3 Then Exit Sub
            Dim _dtmCreate As New sDtm
            _dtmCreate.importFromTopoPoints(TopoPoints.Points)
            _dtmCreate.Triangulate()
            ''trim the DTM according to the Perimeter of the Natural surface
            SurfaceDtm = _dtmCreate.generateDTMlite
        End Sub


        ''' <summary>
        ''' Returns a new natural surface and leaves the instance it is called on unchanged. Stages
        ''' run from 0 to GetNumberOfStages inclusive: for GetNumberOfStages = 3, indices 0 to 3 are
        ''' filled, and each Zuser(i) is the Y of the first left surface point of stage i in
        ''' Staging(0).
        ''' </summary>
        Public Function SetDefault_NaturalSurface(ByRef NN() As MOD_Draw2DPlan.NODE_VAR, ByRef DS As MOD_DesignSectionClass.DesignSection) As Surface3D

            Dim i As Integer
            Dim j As Integer

            Dim MyS3D As Surface3D = New Surface3D

            MyS3D.Name = "Natural Surface"
            MyS3D.Type = Surface3D.Type_Natural
            MyS3D.MyColor = Color.Tan

            MyS3D.UsePerimeter = True
            MyS3D.iPER = 0
            ' ReDim with an upper bound allocates bound + 1 elements, which matches the inclusive
            ' loop below.
            ReDim MyS3D.IsActive(DS.GetNumberOfStages)
            ReDim MyS3D.Zuser(DS.GetNumberOfStages)
            MyS3D.UserZ = False

            For i = 0 To DS.GetNumberOfStages 'uso il nodo definito come active dalla geometria che lo deve includere
                MyS3D.IsActive(i) = True
                MyS3D.Zuser(i) = DS.Staging(0).S(i).SurfaceL(0).Y
            Next

            Return MyS3D

        End Function

        ''' <summary>
        ''' Returns a new excavation surface tied to perimeter iPER. getSide selects the staging
        ''' side: -1 copies each stage's first left surface Y, 1 copies the first right surface Y,
        ''' and any other value leaves every Zuser entry at 0.
        ''' </summary>
        Public Function SetDefault_ExcavationSurface(ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef iPER As Integer, ByVal getSide As Integer) As Surface3D

            Dim i As Integer
            Dim j As Integer

            Dim MyS3D As Surface3D = New Surface3D

            MyS3D.Name = "Excavation Surface"
            MyS3D.MyColor = Color.Khaki

            MyS3D.UsePerimeter = True
            MyS3D.iPER = iPER
            ReDim MyS3D.IsActive(DS.GetNumberOfStages)
            ReDim MyS3D.Zuser(DS.GetNumberOfStages)
            MyS3D.UserZ = True
            MyS3D.Type = Surface3D.Type_Excavation

            For i = 0 To DS.GetNumberOfStages 'uso il nodo definito come active dalla geometria che lo deve includere
                MyS3D.IsActive(i) = True
                If getSide = -1 Then
                    MyS3D.Zuser(i) = DS.Staging(0).S(i).SurfaceL(0).Y
                ElseIf getSide = 1 Then
                    MyS3D.Zuser(i) = DS.Staging(0).S(i).SurfaceR(0).Y
                End If
            Next

            Try
                ' Copy and ToString treat a Nothing node array as upper bound -1, while
                ' Examine_Surface3D reports that list as not defined.
                MyS3D.NFIX = Nothing
            Catch ex As Exception

            End Try
            Try
                MyS3D.NVAR = Nothing
            Catch ex As Exception

            End Try

            Return MyS3D

        End Function


        ''' <summary>
        ''' Built the same way as the excavation default, but for water: getSide -1 takes each
        ''' stage's Water.Z, 1 takes Water.Zexc, and any other value leaves the entries at 0.
        ''' </summary>
        Public Function SetDefault_WaterSurfaceSurface(ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef iPER As Integer, ByVal getSide As Integer) As Surface3D

            Dim i As Integer
            Dim j As Integer

            Dim MyS3D As Surface3D = New Surface3D

            MyS3D.Name = "Water"
            MyS3D.MyColor = Color.Blue

            MyS3D.UsePerimeter = True
            MyS3D.iPER = iPER
            ReDim MyS3D.IsActive(DS.GetNumberOfStages)
            ReDim MyS3D.Zuser(DS.GetNumberOfStages)
            MyS3D.UserZ = True
            MyS3D.Type = Surface3D.Type_Water

            For i = 0 To DS.GetNumberOfStages 'uso il nodo definito come active dalla geometria che lo deve includere
                MyS3D.IsActive(i) = True
                If getSide = -1 Then
                    MyS3D.Zuser(i) = DS.Staging(0).S(i).Water.Z
                ElseIf getSide = 1 Then
                    MyS3D.Zuser(i) = DS.Staging(0).S(i).Water.Zexc
                End If
            Next

            Try
                MyS3D.NFIX = Nothing
            Catch ex As Exception

            End Try
            Try
                MyS3D.NVAR = Nothing
            Catch ex As Exception

            End Try

            Return MyS3D

        End Function


        ''' <summary>
        ''' S3D2 is ByRef, so the caller's variable is pointed at a brand-new instance and any
        ''' object it referred to before is left as it was. NFIX, NVAR, IsActive and Zuser are
        ''' copied element by element into new arrays, the reference nodes go through Copy_Node3D,
        ''' and TopoPoints goes through CloneThroughSerialization.
        ''' </summary>
        Sub Copy(ByRef S3D1 As Surface3D, ByRef S3D2 As Surface3D)

            S3D2 = New Surface3D
            S3D2.Name = S3D1.Name
            S3D2.MyColor = S3D1.MyColor
            S3D2.ForceZ = S3D1.ForceZ
            S3D2.ForceZfix = S3D1.ForceZfix
            S3D2.ForceZper = S3D1.ForceZper
            S3D2.ForceZvar = S3D1.ForceZvar
            S3D2.iPER = S3D1.iPER

            S3D2.Type = S3D1.Type
            S3D2.UsePerimeter = S3D1.UsePerimeter
            S3D2.UseWallOffset = S3D1.UseWallOffset
            S3D2.UserZ = S3D1.UserZ

            S3D2.Z = S3D1.Z
            S3D2.Zper = S3D1.Zper
            S3D2.Zfix = S3D1.Zfix
            S3D2.Zvar = S3D1.Zvar



            Dim i As Integer
            Dim j As Integer

            ' GetUpperBound throws on a Nothing array. The catch maps a missing list to -1, and
            ' the copy then gets Nothing as well.
            Try
                j = S3D1.NFIX.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            If j < 0 Then
                S3D2.NFIX = Nothing
            Else
                ' S3D2 was just created, so ReDim Preserve here only allocates j + 1 elements.
                ReDim Preserve S3D2.NFIX(j)
                For i = 0 To j
                    S3D2.NFIX(i) = S3D1.NFIX(i)
                Next
            End If

            Try
                j = S3D1.NVAR.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            If j < 0 Then
                S3D2.NVAR = Nothing
            Else
                ReDim Preserve S3D2.NVAR(j)
                For i = 0 To j
                    S3D2.NVAR(i) = S3D1.NVAR(i)
                Next
            End If

            Try
                j = S3D1.IsActive.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            If j < 0 Then
                ' When the source has no IsActive, the copy still gets one-element IsActive and
                ' Zuser arrays (False and 0 at index 0) rather than Nothing.
                ReDim S3D2.IsActive(0)
                ReDim S3D2.Zuser(0)
            Else
                ' Zuser is sized and filled using IsActive's bound, so the source's Zuser must
                ' have at least as many entries as its IsActive.
                ReDim Preserve S3D2.IsActive(j)
                ReDim Preserve S3D2.Zuser(j)
                For i = 0 To j
                    S3D2.IsActive(i) = S3D1.IsActive(i)
                    S3D2.Zuser(i) = S3D1.Zuser(i)
                Next
            End If

            S3D2.UseWallOffset = S3D1.UseWallOffset
            S3D2.WP_Index = S3D1.WP_Index
            MOD_Draw2DPlan.Copy_Node3D(S3D1.RefNode, S3D2.RefNode)
            MOD_Draw2DPlan.Copy_Node3D(S3D1.RefNodeSurvey, S3D2.RefNodeSurvey)
            S3D2.RefAngle = S3D1.RefAngle

            If S3D1.TopoPoints IsNot Nothing Then
                S3D2.TopoPoints = DeepExLink.Utilities.XML.CloneThroughSerialization(S3D1.TopoPoints)
            End If

        End Sub


        ''' <summary>
        ''' An out-of-range n makes RemoveAt throw. The exception is swallowed, so the list stays
        ''' unchanged and the caller gets no signal.
        ''' </summary>
        Public Sub Delete_Surface3D(ByRef S3D As List(Of Surface3D), ByRef n As Integer)
            Try
                S3D.RemoveAt(n)
            Catch ex As Exception

            End Try
            Exit Sub
        End Sub
        ''' <summary>
        ''' Converts stored references from old to new positions. iOriginal(k), iOriginalV(k) and
        ''' iPerOriginal(k) give the old index now found at position k. Matched entries are
        ''' rewritten to k, unmatched NFIX and NVAR entries are gathered for removal, and an
        ''' unmatched perimeter turns UsePerimeter off. The function returns True when nothing could
        ''' be resolved and False otherwise.
        ''' </summary>
        Public Function Examine_Surface3D(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPerOriginal() As Integer) As Boolean

            Dim Err As Boolean
            Err = True

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            Dim A() As Integer

            Dim NNmax As Integer
            Dim NVmax As Integer

            Dim jOriginalMax As Integer
            Dim jNNmax As Integer = -1

            Dim Err1 As Boolean
            Dim Err2 As Boolean
            Dim Err3 As Boolean

            Try
                NNmax = NN.GetUpperBound(0)
            Catch ex As Exception

            End Try
            Try
                NVmax = NV.GetUpperBound(0)
            Catch ex As Exception

            End Try

            Try

                'individuazione noidi nodi fissi
                j = NFIX.GetUpperBound(0)     'suppongo sempre che sia coinciodente con le dimensioni di iOriginal
                jNNmax = -1
                ' Example: with iOriginal = {5, 9, 12} and NFIX = {9, 7, 12}, NFIX becomes {1, 7,
                ' 2} and A = {1}, because 7 is not found; A is then passed to Array_RemoveItems.
                For i = 0 To j
                    ' If iOriginal is Nothing, GetUpperBound throws before any match or removal is
                    ' recorded, so that entry is left as it is and the loop goes on to the next
                    ' one.
                    Try
                        jOriginalMax = iOriginal.GetUpperBound(0)
                        For k = 0 To jOriginalMax
                            If iOriginal(k) = NFIX(i) Then
                                NFIX(i) = k
                                GoTo jump0
                            End If
                        Next
                        jNNmax = jNNmax + 1
                        ' ReDim Preserve keeps A at exactly jNNmax + 1 entries. This lets the NVAR
                        ' pass below reuse A, because its first resize cuts off what is left from
                        ' this pass.
                        ReDim Preserve A(jNNmax)
                        A(jNNmax) = i
jump0:
                    Catch ex As Exception
                    End Try
                Next
                ' Err1 becomes False only when NFIX itself is Nothing or the removal call throws.
                ' Individual unmatched entries do not count as a failure.
                If jNNmax >= 0 Then
                    Array_RemoveItems(NFIX, A)
                End If

                Err1 = True

            Catch ex As Exception
                Err1 = False
            End Try


            ' Same remapping for the variable nodes, matched against iOriginalV, with unmatched
            ' positions gathered in A and passed with NVAR to Array_RemoveItems.
            Try

                'individuazione noidi nodi variabili
                j = NVAR.GetUpperBound(0)     'suppongo sempre che sia coinciodente con le dimensioni di iOriginalV
                jNNmax = -1
                For i = 0 To j
                    Try
                        jOriginalMax = iOriginalV.GetUpperBound(0)
                        For k = 0 To jOriginalMax
                            If iOriginalV(k) = NVAR(i) Then
                                NVAR(i) = k
                                GoTo jump1
                            End If
                        Next
                        jNNmax = jNNmax + 1
                        ReDim Preserve A(jNNmax)
                        A(jNNmax) = i
jump1:
                    Catch ex As Exception

                    End Try

                Next
                If jNNmax >= 0 Then
                    Array_RemoveItems(NVAR, A)
                End If

                Err2 = True

            Catch ex As Exception
                Err2 = False
            End Try


            Try

                ' iPER is kept only if it appears in iPerOriginal, and moves to its position there.
                ' Otherwise, or when iPerOriginal is Nothing, the perimeter is switched off and iPER
                ' is reset to 0.
                j = iPER
                For i = 0 To iPerOriginal.GetUpperBound(0)
                    If j = iPerOriginal(i) Then
                        iPER = i
                        GoTo jump2
                    End If
                Next
                ' Reached only when no entry matches. The throw sends this case into the catch,
                ' which turns the perimeter off.
                Throw New Exception
jump2:
                Err3 = True

            Catch ex As Exception
                Err3 = False
                UsePerimeter = False
                iPER = 0
            End Try

            ' A True result means failure. It is True when all three lookups failed, and also, by
            ' the check below, when the perimeter lookup succeeded, UsePerimeter was already False
            ' and neither node list could be processed.
            If Err1 = False And Err2 = False And Err3 = False Then
                Err = True  'non sono riuscito a definire nessun nodo
            Else
                Err = False
            End If

            ' UsePerimeter is cleared only in the catch above, which also sets Err3 False. So this
            ' branch sees UsePerimeter False only when it was already False on entry.
            If Err3 = True And UsePerimeter = False Then
                If Err1 = False And Err2 = False Then Err = True
            End If

            Return Err

        End Function

        ''' <summary>
        ''' Builds DIVS-separated text lines in the exact order StringToSurface3D reads them, adding
        ''' to the function's implicit return variable. The lines hold, in order: Name and the four
        ''' ForceZ flags; iPER, the excavation and natural flags, the ARGB colour, UsePerimeter and
        ''' the four elevations; UserZ; UseWallOffset and WP_Index. Then come the stage, fixed-node
        ''' and variable-node blocks, and last the Type line when MyVER is at least 20.2.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String

            Dim i As Integer
            Dim j As Integer

            Dim ExFL As Boolean 'ExcavationFlag
            Dim NatF As Boolean 'Natural Surface Flag
            Dim WatF As Boolean 'Natural Surface Flag
            Dim TopoF As Boolean 'Natural Surface Flag

            If Type = Type_Excavation Then ExFL = True
            If Type = Type_Natural Then NatF = True


            ' Values are joined with VB's default conversions, so Booleans appear as True or False
            ' and Doubles use the current culture's decimal separator. The reader converts them
            ' back the same way.
            ToString &= Name & DIVS
            ToString &= ForceZ & DIVS & ForceZfix & DIVS & ForceZper & DIVS & ForceZvar & vbCrLf
            'Apply changes version 9.2
            ToString &= iPER & DIVS & ExFL & DIVS & NatF & DIVS

            ToString &= MyColor.ToArgb & DIVS
            ToString &= UsePerimeter & DIVS & Z & DIVS & Zfix & DIVS & Zper & DIVS & Zvar & vbCrLf
            ToString &= UserZ & vbCrLf
            'Apply update FOR VERSION 8.0413
            ToString &= UseWallOffset & DIVS & WP_Index & vbCrLf


            ' A line with the last stage index (-1 when IsActive is Nothing) comes first, followed
            ' by one "Zuser DIVS IsActive" line per stage.
            Try
                j = IsActive.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            ToString &= j & vbCrLf
            If j >= 0 Then
                For i = 0 To j
                    ToString &= Zuser(i) & DIVS & IsActive(i) & vbCrLf
                Next
            End If

            ' The header line's text is never parsed; StringToSurface3D skips one whole line
            ' before each node block.
            ToString &= "*** FIXED NODES IN SURFACE " & Name & ", THIS LINE IS IGNORED" & vbCrLf
            Try
                j = NFIX.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            ' The upper bound is written rather than a count: an empty list writes -1 and three
            ' nodes write 2.
            ToString &= j & vbCrLf
            If j >= 0 Then
                For i = 0 To j
                    ToString &= NFIX(i) & vbCrLf
                Next
            End If

            ToString &= "*** VARIABLE NODES IN SURFACE " & Name & ", THIS LINE IS IGNORED" & vbCrLf
            Try
                j = NVAR.GetUpperBound(0)
            Catch ex As Exception
                j = -1
            End Try
            ToString &= j & vbCrLf
            If j >= 0 Then
                For i = 0 To j
                    ToString &= NVAR(i) & vbCrLf
                Next
            End If


            ' The reader must be given the same MyVER, otherwise it looks for a Type line that is
            ' not there, or misses one that is.
            If MyVER >= 20.2 Then
                ToString &= Type & vbCrLf
            End If

            Return ToString

        End Function

        ''' <summary>
        ''' Parses a record starting at cursor n and leaves n just past the last field read, so
        ''' consecutive surfaces can be read from one string. Each field ends at the next DIVS or
        ''' line break, and n advances by the field length plus 1 or plus 2, so DIVS must be exactly
        ''' one character long. Example: with e = "Wall;True..." and n = 0, the first DIVS is at 4,
        ''' Name becomes "Wall" and n becomes 5. A missing separator makes IndexOf return -1 and
        ''' Substring throw.
        ''' </summary>
        Public Sub StringToSurface3D(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            Dim c As Integer

            Dim f As String

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            Name = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            ' Assigning the String to a Boolean or Double field uses VB's implicit conversion, so
            ' the True/False text and culture-formatted numbers written by ToString convert back,
            ' while any other text throws.
            ForceZ = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            ForceZfix = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            ForceZper = f
            n = n + f.Length + 1

            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            ForceZvar = f
            n = n + f.Length + 2

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            iPER = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            Dim ExFl As Boolean
            ExFl = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            Dim NatFl As Boolean
            NatFl = f
            n = n + f.Length + 1

            ' Below version 20.19 the type comes from the two flags, with Natural winning when
            ' both are set; when neither is set, Type keeps its previous value. From 20.2 the
            ' trailing Type line sets it instead.
            If MyVER < 20.19 Then
                If ExFl Then Type = Type_Excavation
                If NatFl Then Type = Type_Natural
            End If

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            n = n + f.Length + 1
            ' The colour is stored as the signed 32-bit integer produced by Color.ToArgb.
            c = CInt(f)
            MyColor = Color.FromArgb(c)

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            UsePerimeter = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            Z = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            Zfix = f
            n = n + f.Length + 1

            j = e.IndexOf(DIVS, n)
            f = e.Substring(n, j - n)
            Zper = f
            n = n + f.Length + 1

            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            Zvar = f
            n = n + f.Length + 2

            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            UserZ = f
            n = n + f.Length + 2

            'Apply update FOR VERSION 8.0413
            If MyVER >= 8.071 Then
                j = e.IndexOf(DIVS, n)
                f = e.Substring(n, j - n)
                UseWallOffset = f
                n = n + f.Length + 1

                j = e.IndexOf(vbCrLf, n)
                f = e.Substring(n, j - n)
                WP_Index = f
                n = n + f.Length + 2
            Else
                UseWallOffset = True
                WP_Index = 0
            End If

            ' This line holds an upper bound: 3 means four "Zuser DIVS IsActive" lines follow.
            ' With -1, IsActive gets a single entry and Zuser keeps whatever it held before.
            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            c = CInt(f)
            n = n + f.Length + 2

            If c >= 0 Then
                ReDim IsActive(c)
                ReDim Zuser(c)
                For k = 0 To c
                    j = e.IndexOf(DIVS, n)
                    f = e.Substring(n, j - n)
                    Zuser(k) = f
                    n = n + f.Length + 1

                    j = e.IndexOf(vbCrLf, n)
                    f = e.Substring(n, j - n)
                    IsActive(k) = f
                    n = n + f.Length + 2
                Next
            Else
                ReDim IsActive(0)
            End If

            ' Skips the fixed-node header line without looking at its text.
            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            n = n + f.Length + 2

            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            c = CInt(f)
            n = n + f.Length + 2
            ' A bound of -1 sets NFIX to Nothing, which matches how ToString writes a Nothing
            ' array.
            If c >= 0 Then
                ReDim NFIX(c)
                For i = 0 To c
                    j = e.IndexOf(vbCrLf, n)
                    f = e.Substring(n, j - n)
                    NFIX(i) = f
                    n = n + f.Length + 2
                Next
            Else
                Try
                    NFIX = Nothing
                Catch ex As Exception

                End Try
            End If


            ' Skips the variable-node header line.
            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            n = n + f.Length + 2

            j = e.IndexOf(vbCrLf, n)
            f = e.Substring(n, j - n)
            c = CInt(f)
            n = n + f.Length + 2
            If c >= 0 Then
                ReDim NVAR(c)
                For i = 0 To c
                    j = e.IndexOf(vbCrLf, n)
                    f = e.Substring(n, j - n)
                    NVAR(i) = f
                    n = n + f.Length + 2
                Next
            Else
                Try
                    NVAR = Nothing
                Catch ex As Exception

                End Try
            End If
            'Apply new changes starting FROM V9.2
            If MyVER >= 20.2 Then
                ' The trailing Type value is read through GetTextToCharNew, using the cursor n and
                ' vbCrLf as the terminator.
                Type = GetTextToCharNew(e, n, vbCrLf)
            End If

            Exit Sub

        End Sub

        ''' <summary>
        ''' Draws only when UsePerimeter is set, passing PER(iPER) and MyColor to
        ''' DrawPlan_PerimeterSurface along with the same origin, scale and settings. iPER must
        ''' therefore be a valid index into PER. The Select Case on Type has no statements in any
        ''' branch, so all types are drawn the same way.
        ''' </summary>
        Sub DrawPlan(ByRef g As Graphics, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCLP As Double)

            Select Case Type
                Case Surface3D.Type_Natural

                Case Surface3D.Type_Excavation

                Case Surface3D.Type_Water

            End Select

            If UsePerimeter Then
                Dim drawColor As Color = MyColor
                'richiamo metodo a parte per costruire perimetri
                '------------------------------------
                MOD_Draw2DPlan.DrawPlan_PerimeterSurface(g, PER(iPER), NN, NV, MyG, MyI, Xo, Yo, SCLP, drawColor, 0)
                '------------------------------------                
            End If

        End Sub


        Function GetElevationAtXY(ByRef x As Double, ByRef y As Double, ByRef MyN1 As Integer) As Double
            ' x and y do not enter the result, which is the elevation of the stage. MyN1 is
            ' clamped to the last Zuser index: with entries 0 to 3, a request for stage 7 returns
            ' Zuser(3). MyN1 must not be negative and Zuser must not be Nothing.
            Dim myN As Integer = Math.Min(Zuser.GetUpperBound(0), MyN1)
            Return Zuser(myN)
        End Function

        'Scrivi la classe
        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Surface3D))

            ' Writes one GENNAME element with ID "list", holding one "Surface3D" child per item
            ' with its list position as ID. ReadXMLlist recognises the children only by that
            ' element name.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")

            Dim i As Integer
            i = -1

            Dim MyS3D As Surface3D
            For Each MyS3D In L
                i = i + 1
                MyS3D.WriteToXML(wn, "Surface3D", i)
            Next

            wn.WriteEndElement()

        End Sub


        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Surface3D))

            ' L is cleared even when wn holds no Surface3D nodes, so existing items are always
            ' discarded. Children with other names are ignored.
            L.Clear()


            Dim xObj As XmlNode
            For Each xObj In wn
                Select Case xObj.LocalName

                    Case "Surface3D"

                        Dim MyNewA As New Surface3D
                        MyNewA.ReadXML(xObj.ChildNodes)
                        L.Add(MyNewA)

                End Select
            Next


        End Sub

        ''' <summary>
        ''' Each field becomes a child element. Booleans and numbers reach WriteElementString's
        ''' String parameter through implicit conversion, and ReadXML reverses this with CBool, CInt
        ''' and CDbl. TopoPoints and SurfaceDtm are embedded as XML text and are left out when
        ''' Nothing.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)

            wn.WriteElementString("UsePerimeter", UsePerimeter)
            wn.WriteElementString("iPER", iPER)

            wn.WriteElementString("ForceZ", ForceZ)
            wn.WriteElementString("ForceZfix", ForceZfix)
            wn.WriteElementString("ForceZvar", ForceZvar)
            wn.WriteElementString("ForceZper", ForceZper)

            Call WriteIntegerArrayToXML(wn, "NFIX", NFIX, "array")
            Call WriteIntegerArrayToXML(wn, "NVAR", NVAR, "array")

            wn.WriteElementString("Z", Z)
            wn.WriteElementString("Zper", Zper)
            wn.WriteElementString("Zfix", Zfix)
            wn.WriteElementString("Zvar", Zvar)
            wn.WriteElementString("Type", Type)

            wn.WriteElementString("MyColor", MyColor.ToArgb)
            Call WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            Call WriteDoubleArrayToXM(wn, "Zuser", Zuser, "array")

            wn.WriteElementString("UserZ", UserZ)

            wn.WriteElementString("UseWallOffset", UseWallOffset)
            wn.WriteElementString("WP_Index", WP_Index)

            Call WriteNode3ToXML(wn, RefNode, "RefNode", "Ref")
            Call WriteNode3ToXML(wn, RefNodeSurvey, "RefNodeSurvey", "Ref")
            wn.WriteElementString("RefAngle", RefAngle)

            If TopoPoints IsNot Nothing Then
                wn.WriteElementString("TopoPointCollection", MOD_DxLinkTopoPointWrapper.ExportToXmlString(TopoPoints, True))
            End If

            ' StageTopo starts as an empty list, so this element is normally written even when
            ' there is no stage topography.
            If StageTopo IsNot Nothing Then
                TopoStageCollection.WriteXMLlist(wn, "StageTopo", StageTopo)
            End If


            If SurfaceDtm IsNot Nothing Then wn.WriteElementString("SurfaceDTM", DeepExLink.Utilities.XML.ExportToXMLstring(SurfaceDtm, True))

            wn.WriteEndElement()

        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)

            Dim xObj As XmlNode
            ' Children are matched by element name, so their order does not matter, and a missing
            ' element leaves its field at the current value. Conversion errors from CBool, CInt or
            ' CDbl are not caught here.
            For Each xObj In wn

                Select Case xObj.LocalName

                    Case "Name"

                        Name = xObj.InnerText

                    Case "UsePerimeter"

                        UsePerimeter = CBool(xObj.InnerText)

                    Case "iPER"

                        iPER = CInt(xObj.InnerText)

                    Case "ForceZ"

                        ForceZ = CBool(xObj.InnerText)

                    Case "ForceZfix"

                        ForceZfix = CBool(xObj.InnerText)

                    Case "ForceZvar"

                        ForceZvar = CBool(xObj.InnerText)

                    Case "ForceZper"

                        ForceZper = CBool(xObj.InnerText)

                    Case "NFIX"

                        Call ReadIntegerArrayFromXML(xObj, NFIX)

                    Case "NVAR"

                        Call ReadIntegerArrayFromXML(xObj, NVAR)

                    Case "Z"

                        Z = CDbl(xObj.InnerText)

                    Case "Zper"

                        Zper = CDbl(xObj.InnerText)

                    Case "Zfix"

                        Zfix = CDbl(xObj.InnerText)

                    Case "Zvar"

                        Zvar = CDbl(xObj.InnerText)

                    Case "Type"

                        Type = CInt(xObj.InnerText)

                    Case "MyColor"

                        MyColor = Color.FromArgb(CInt(xObj.InnerText))

                    Case "IsActive"

                        Call ReadBooleanArrayFromXML(xObj, IsActive)

                    Case "Zuser"

                        Call ReadDoubleArrayFromXML(xObj, Zuser)

                    Case "UserZ"

                        ' Uses implicit String-to-Boolean conversion instead of CBool, which gives
                        ' the same result for True/False text.
                        UserZ = xObj.InnerText

                    Case "UseWallOffset"

                        UseWallOffset = CBool(xObj.InnerText)

                    Case "WP_Index"

                        WP_Index = CInt(xObj.InnerText)

                    Case "RefNode"

                        Call ReadNodeFromXML(xObj, RefNode)

                    Case "RefNodeSurvey"

                        Call ReadNodeFromXML(xObj, RefNodeSurvey)

                    Case "RefAngle"

                        RefAngle = CDbl(xObj.InnerText)


                    Case "TopoPointCollection"

                        TopoPoints = MOD_DxLinkTopoPointWrapper.ImportFromXml(xObj.InnerText)

                    Case "StageTopo"

                        ' ReadXMLlist clears StageTopo first, so the loaded stages replace any
                        ' that were already present.
                        TopoStageCollection.ReadXMLlist(xObj.ChildNodes, StageTopo)

                    Case "SurfaceDTM"
                        SurfaceDtm = DeepExLink.Utilities.XML.ImportFromXMLString(Of sDtmLite)(xObj.InnerText)

                End Select

            Next
            ' When points were loaded but no DTM was stored, the lightweight DTM is rebuilt from
            ' them. This path needs more than three points, one more than SetSurfaceDTMwithoutGrid
            ' itself requires.
            If TopoPoints IsNot Nothing Then
                If TopoPoints.Points.Count > 3 Then
                    If SurfaceDtm Is Nothing Then
                        SetSurfaceDTMwithoutGrid()
                    End If

                End If
            End If
        End Sub


        ''background bound studio
        Public Sub SetMaxTopoPointEL(ByRef ELMax As Double)
            ' ELMax is an in/out accumulator that can only grow. With ELMax = 10 and point z
            ' values 8 and 12 it ends at 12; with no points it comes back unchanged, so the caller
            ' must seed it.
            If TopoPoints Is Nothing Then Exit Sub
            If TopoPoints.Points.Count = 0 Then Exit Sub
            For i As Integer = 0 To TopoPoints.Points.Count - 1
                ELMax = Math.Max(ELMax, TopoPoints.Points(i).z)
            Next
        End Sub
        Public Sub SetMinTopoPointEL(ByRef ELMin As Double)
            ' Mirror of SetMaxTopoPointEL: ELMin can only decrease, and the seed value is returned
            ' as it was when there are no points.
            If TopoPoints Is Nothing Then Exit Sub
            If TopoPoints.Points.Count = 0 Then Exit Sub
            For i As Integer = 0 To TopoPoints.Points.Count - 1
                ELMin = Math.Min(ELMin, TopoPoints.Points(i).z)
            Next
        End Sub

        ''represent the minimum elevation of the whole surface (if multistage). 
        Function GetMinElevation() As Double
            ' Array_FindMin is given the per-stage elevations; the single Z value is the fallback.
            If Zuser IsNot Nothing Then
                Return Array_FindMin(Zuser)
            Else
                Return Z
            End If
        End Function

        Sub ModifyUnitsTopoMetricFromEnglish()
            ' Multiplies each point's x, y and z by 0.3048, the number of metres in a foot.
            ' TopoPoints must not be Nothing, and calling this twice scales the points twice.
            Dim convert As Double = 0.3048
            For Each p In TopoPoints.Points
                p.x *= convert
                p.y *= convert
                p.z *= convert
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Collection of TopoPoints which has been defined at given stage. 
    ''' Add together surface3D to keep track of multistage topography
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TopoStageCollection

        ''stage at which the survey has been collected
        Public MyStage As Integer

        ''topography collected at MyStage
        Public TopoPoints As CalnotoCadMark2.TopoPointCollection

        Public Function Clone() As TopoStageCollection
            ' Copies the stage number and, when present, passes the points through
            ' CloneThroughSerialization; Nothing points stay Nothing.
            Dim output As New TopoStageCollection
            output.MyStage = MyStage
            If TopoPoints IsNot Nothing Then
                output.TopoPoints = CloneThroughSerialization(TopoPoints)
            End If
            Return output
        End Function

        ''return the effective item starting by stageN of the stage collection.
        ''the collection if from Topo Point Collection
        Shared Function ReturnEffectiveItemIndex(ByRef MyN As Integer, ByRef L As List(Of TopoStageCollection)) As Integer
            ' Picks the entry with the highest MyStage not above MyN. Example: for stages {0, 3,
            ' 5}, MyN = 4 selects the stage-3 entry and MyN = -1 returns -1. Because the
            ' comparison is strict, the first of two entries with the same stage wins, and
            ' negative MyStage values are never chosen since minStage starts at -1.
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1

            Dim minStage As Integer = -1
            Dim indexOut As Integer = -1

            For i As Integer = 0 To L.Count - 1
                If L(i).MyStage <= MyN And L(i).MyStage > minStage Then
                    minStage = L(i).MyStage
                    indexOut = i
                End If
            Next

            Return indexOut
        End Function

        Sub WriteToXML(ByRef wn As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TOPOSTAGECOLLECTION")
            ' Writes MyStage and, when present, the points as an embedded XML string, under a
            ' GENNAME element tagged with ID.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("MyStage", MyStage)
            If TopoPoints IsNot Nothing Then
                wn.WriteElementString("TopoPointCollection", MOD_DxLinkTopoPointWrapper.ExportToXmlString(TopoPoints, True))
            End If
            wn.WriteEndElement()
        End Sub

        Sub ReadXML(ByRef wn As XmlNodeList)
            ' Children are read by name; a missing TopoPointCollection leaves TopoPoints at its
            ' current value.
            For Each xObj As XmlNode In wn
                Select Case xObj.LocalName
                    Case "MyStage"
                        MyStage = CInt(xObj.InnerText)
                    Case "TopoPointCollection"
                        TopoPoints = MOD_DxLinkTopoPointWrapper.ImportFromXml(xObj.InnerText)
                End Select
            Next
        End Sub

        Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of TopoStageCollection))

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")

            Dim i As Integer
            i = -1

            Dim MyS3D As TopoStageCollection
            For Each MyS3D In L
                i = i + 1
                ' Each item's position is passed as the String ID through implicit conversion and
                ' written under the upper-case name. ReadXMLlist accepts both that name and the
                ' mixed-case form.
                MyS3D.WriteToXML(wn, i, "TOPOSTAGECOLLECTION")
            Next

            wn.WriteEndElement()

        End Sub


        Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of TopoStageCollection))

            ' L is cleared first, then one new item is added per recognised child; nodes with
            ' other names are skipped.
            L.Clear()


            Dim xObj As XmlNode
            For Each xObj In wn
                Select Case xObj.LocalName

                    Case "TopoStageCollection", "TOPOSTAGECOLLECTION"

                        Dim MyNewA As New TopoStageCollection
                        MyNewA.ReadXML(xObj.ChildNodes)
                        L.Add(MyNewA)

                End Select
            Next


        End Sub


    End Class


End Module
