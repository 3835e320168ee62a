' Gives a Stage its XML loading and a set of queries over its two ground surfaces, and defines two
' small holder classes. The left surface's last point and the right surface's first point are read
' as the points beside the wall, while the far ends bound the model. BasalFSmethod pairs an
' equation code with a factor and can be copied, written as delimited text and round-tripped
' through XML. StageHolder groups a master wall, a gravity wall, groundwater, results and an
' ordered list of stages. It adds, deletes, copies and deep-clones stages and nests each part's
' XML under one element.
Imports VALRANO.MOD_StageHolders
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_RT_WALL
Imports System.Xml

Partial Module MOD_StageClass

    Partial Public Class Stage

        ''' <summary>
        ''' Each child is matched by local name in document order, and unknown names are skipped.
        ''' The Boolean fields go through CType, so text that is not a Boolean throws. If a name
        ''' repeats, the later value replaces the earlier one.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "Name" : Name = w.InnerText
                    Case "BaseWallIsActive" : BaseWallIsActive = CType(w.InnerText, Boolean)
                    Case "StageMethods" : ReadMethodsXML(w.ChildNodes)
                    Case "IncludeInReport" : IncludeInReport = CType(w.InnerText, Boolean)
                    Case "SurfaceL" : ReadDpointArrayFromXML(w, SurfaceL)
                    Case "SurfaceR" : ReadDpointArrayFromXML(w, SurfaceR)
                    Case "WaterData" : Water.ReadFromXML(w.ChildNodes)
                    Case Else
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The returned text is empty only in the sense that it is Nothing when no factor is
        ''' available. String concatenation treats Nothing as "", so callers can append the result
        ''' directly. For example, FSval 1.23456 gives " (req. 1.235)".
        ''' </summary>
        Public Function ToeFSreqString(ByRef FS As FS_option) As String
            If FS.IsAvailable Then Return " (req. " & Math.Round(FS.FSval, 3) & ")"
        End Function
        ''' <summary>
        ''' Gives the required factor when one is available and otherwise gives the caller's
        ''' fallback VALinit.
        ''' </summary>
        Public Function ToeFSvalWarning(ByRef FS As FS_option, VALinit As Double) As Double
            ToeFSvalWarning = VALinit
            If FS.IsAvailable Then ToeFSvalWarning = FS.FSval
        End Function
        ''' <summary>
        ''' iNext is reset first, so it stays -1 when nothing is found. A positive side searches the
        ''' right surface moving away from the wall. Zero or a negative side searches the left
        ''' surface backward.
        ''' </summary>
        Public Function PointClosestToELFound(ByRef x As Double, ByRef EL As Double, ByRef MySIde As Integer, ByRef PTint As Dpoint, ByRef iNext As Integer) As Boolean
            iNext = -1
            If MySIde > 0 Then
                PointClosestToELFound = PointClosestToELFound(x, EL, MySIde, PTint, SurfaceR, 1, iNext)
            Else
                PointClosestToELFound = PointClosestToELFound(x, EL, MySIde, PTint, SurfaceL, -1, iNext)
            End If
        End Function
        ''' <summary>
        ''' With DIR &gt;= 0 it scans segments whose ends both lie at or right of x and stops at the
        ''' first whose Y range contains EL. PTint gets X from Find_xVALinBetweenY and Y = EL, and
        ''' iNext is the segment end farther from x. For example, with S = (0,10),(5,10),(10,5), x =
        ''' 0 and EL = 7, segment 0 fails its Y test, segment 1 matches, and iNext = 2. The backward
        ''' branch mirrors this. When no segment qualifies, or S has fewer than two points, the
        ''' result is False and PTint is left untouched.
        ''' </summary>
        Public Function PointClosestToELFound(ByRef x As Double, ByRef EL As Double, ByRef MySIde As Integer, ByRef PTint As Dpoint, ByRef S() As Dpoint, ByRef DIR As Integer, ByRef iNext As Integer) As Boolean
            Dim myUB As Integer = S.GetUpperBound(0)
            If DIR >= 0 Then
                For i = 0 To myUB - 1
                    If S(i).X >= x And S(i + 1).X > x Then
                        If PointELisWithin(EL, S(i), S(i + 1)) Then
                            PTint.X = Find_xVALinBetweenY(EL, S(i), S(i + 1))
                            PTint.Y = EL
                            iNext = i + 1
                            Return True
                        End If
                    End If
                Next
            Else
                For i = myUB To 1 Step -1
                    If S(i).X <= x And S(i - 1).X < x Then
                        If PointELisWithin(EL, S(i - 1), S(i)) Then
                            PTint.X = Find_xVALinBetweenY(EL, S(i - 1), S(i))
                            PTint.Y = EL
                            iNext = i - 1
                            Return True
                        End If
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' The test is inclusive and works whichever endpoint is higher, so EL equal to either Y
        ''' counts. Any other EL falls through to the default False.
        ''' </summary>
        Public Function PointELisWithin(ByRef EL As Double, ByRef S1 As Dpoint, ByRef S2 As Dpoint) As Boolean
            If EL >= Math.Min(S1.Y, S2.Y) And EL <= Math.Max(S1.Y, S2.Y) Then Return True
        End Function
        ''' <summary>
        ''' Codes 1 to 5 have their own labels, and any other code reports Coulomb.
        ''' </summary>
        Public Function ReturnKpShortString() As String
            Select Case RESIST_KP_EQUATION_DFR
                Case 3 : Return "Lancellotta"
                Case 2 : Return "DM7.2"
                Case 1 : Return "Caquot"
                Case 4 : Return "EC7-Analytical"
                Case 5 : Return "EC7-Orr"
                Case Else : Return "Coulomb"
            End Select
        End Function
        ''' <summary>
        ''' This uses the same code mapping as ReturnKpShortString, so both functions need the same
        ''' case when a code is added.
        ''' </summary>
        Public Function ReturnKpLongString() As String
            Select Case RESIST_KP_EQUATION_DFR
                Case 3 : Return "Lancellotta equation considering a log-spiral response."
                Case 2 : Return "NAVFAC DM7.2 published charts, considering log-spiral response."
                Case 1 : Return "Caquot-Kerisel tabulated values, considering log-spiral response."
                Case 4 : Return "EC7-Analytical, Eq. C.6"
                Case 5 : Return "EC7- Modified by Orr & Babatunde, 2017"
                Case Else : Return "Coulomb wedge method (Note: May overpredict at large interface/wall friction values)."
            End Select
        End Function
        ''' <summary>
        ''' A negative side reads the left surface at the wall, and any other side reads the right
        ''' surface's first point.
        ''' </summary>
        Public Function ReturnSideElev(ByRef MySide As Integer) As Double
            If MySide < 0 Then Return SurfaceL(SurfaceL.GetUpperBound(0)).Y Else Return SurfaceR(0).Y
        End Function
        ''' <summary>
        ''' Returns the X of the right surface's last point, which is the model's right boundary.
        ''' </summary>
        Public Function GetRightXLimit() As Double
            Dim rUB As Integer
            rUB = SurfaceR.GetUpperBound(0)
            Return SurfaceR(rUB).X
        End Function
        Public Function GetRightLimitEL() As Double
            Dim rUB As Integer
            rUB = SurfaceR.GetUpperBound(0)
            Return SurfaceR(rUB).Y
        End Function
        ''' <summary>
        ''' By default the left level is Water.Z and the right level is Water.Zexc. With a custom
        ''' surface both come from that line instead: the left is evaluated at myX and the right at
        ''' the first X of the right surface.
        ''' </summary>
        Public Sub GetLeftRightWaterElev(ByRef ELWL As Double, ByRef ELWR As Double, ByRef myX As Double)
            ELWL = Water.Z
            ELWR = Water.Zexc
            If Water.UseCustomSurface Then
                ELWL = Water.CustomSurface.Y_Surface(myX)
                ELWR = Water.CustomSurface.Y_Surface(SurfaceR(0).X)
            End If
        End Sub
        ''' <summary>
        ''' Takes the absolute difference of the two elevations beside the wall, so left 10 with
        ''' right 4 and left 4 with right 10 both give 6.
        ''' </summary>
        Public Function GetExcavationHeight() As Double
            Dim ysrf As Double = SurfaceL(SurfaceL.GetUpperBound(0)).Y
            Return Math.Abs(ysrf - SurfaceR(0).Y)
        End Function
        Public Function GetSurfaceELleft() As Double
            Return SurfaceL(SurfaceL.GetUpperBound(0)).Y
        End Function
        Public Function GetSurfaceELright() As Double
            Return SurfaceR(0).Y
        End Function
        ''' <summary>
        ''' Returns the lower of the two elevations beside the wall, whichever side that is on.
        ''' </summary>
        Public Function GetExcavationLevel() As Double
            Return Math.Min(GetSurfaceELleft(), GetSurfaceELright())
        End Function
        ''' <summary>
        ''' The maximum is seeded with point 0, so the surface must hold at least one point.
        ''' </summary>
        Public Function GetMaxSurfaceELleft() As Double
            Dim ub As Integer = SurfaceL.GetUpperBound(0)
            GetMaxSurfaceELleft = SurfaceL(0).Y
            For i = 0 To ub
                GetMaxSurfaceELleft = Math.Max(GetMaxSurfaceELleft, SurfaceL(i).Y)
            Next
        End Function
        Public Function GetMaxSurfaceELright() As Double
            Dim ub As Integer = SurfaceR.GetUpperBound(0)
            GetMaxSurfaceELright = SurfaceR(0).Y
            For i = 0 To ub
                GetMaxSurfaceELright = Math.Max(GetMaxSurfaceELright, SurfaceR(i).Y)
            Next
        End Function
        ''' <summary>
        ''' Shifts every X of both surfaces, every custom slope line and the custom water surface by
        ''' DX, with Y unchanged. Only the water surface is checked for Nothing.
        ''' </summary>
        Public Sub MoveDX(ByRef DX As Double)
            Dim ub As Integer = SurfaceL.GetUpperBound(0)
            For i = 0 To ub
                SurfaceL(i).X += DX
            Next
            ub = SurfaceR.GetUpperBound(0)
            For i = 0 To ub
                SurfaceR(i).X += DX
            Next
            For Each s As SurfaceLine In CustomSlopeSurface
                s.Move(DX, 0.0#)
            Next
            If Water.CustomSurface IsNot Nothing Then Water.CustomSurface.Move(DX, 0.0#)
        End Sub
        ''' <summary>
        ''' Builds a summary in this order: analysis type, a line break, the driving method, DIVS,
        ''' the resisting method, DIVS, then the quake coefficients when enabled. For example,
        ''' drained, drive 0, resist 1, no wall friction, no quake and DIVS ";" give "Classical:
        ''' -Drained " + CrLf + "Drive: Ka; Resist: Kp;".
        ''' </summary>
        Public Function GET_ClassicalAssumptions(ByRef DIVS As String) As String
            Dim i As Integer = SoilCode_Index
            Dim c As Integer = SoilCode_Case
            Dim Dstr As String, rstr As String
            GET_ClassicalAssumptions = "Classical: "
            Select Case UndrainedAnalysis
                Case 0 : GET_ClassicalAssumptions &= "-Drained "
                Case 1 : GET_ClassicalAssumptions &= "-Undrained "
                Case 2 : GET_ClassicalAssumptions &= "-Undr par. "
            End Select
            GET_ClassicalAssumptions &= vbCrLf

            ' A code with no case leaves Dstr as Nothing, which concatenates as empty, so only
            ' "Drive: " is printed.
            Select Case Drive_PressureMethod
                Case 0 : Dstr = "Ka"
                Case 8 : Dstr = "Ka + " & Math.Round(Drive_KaKoRat, 3) & "(Ko-Ka)"
                Case 9 : Dstr = "Ka x " & Math.Round(Drive_Ka_Mult, 3)
                Case 3
                    Dstr = "Ka-Trap"
                    Dstr &= "Km= " & Math.Round(Drive_Ka_Mult, 3)
                    Dstr &= "Htr(%)= " & Math.Round(Drive_Ka_Htri, 0) & "/" & Math.Round(Drive_Ka_HtriBot, 0)
                Case 15
                    Dstr = "CTA-17 (Fact)"
                Case 6
                    Dstr = "FHWA"
                    Dstr &= ", Km= " & Math.Round(Drive_Ka_Mult, 3)
                    Dstr &= ", m= " & Math.Round(mClay, 3)
                Case 14
                    Dstr = "AASHTO-17, Temp Works"
                    ' This Km is a fixed 1.3333, shown as 1.333, rather than the stage's
                    ' Drive_Ka_Mult.
                    Dstr &= ", Km= " & Math.Round(1.3333, 3)
                    Dstr &= ", m= " & Math.Round(mClay, 3)

                Case 1 : Dstr = "Ko"
                Case 2
                    Dstr = "Peck 1969"
                    Dstr &= ", m= " & Math.Round(mClay, 3)
                Case 5
                    Dstr = "2 Step Rect"
                    Dstr &= ", RM1= " & Math.Round(Drive_TwoStep_RM1, 3) & "x H"
                    Dstr &= ", RM2= " & Math.Round(Drive_TwoStep_RM2, 3) & "x H"
                Case 4 : Dstr = "User Def."
            End Select
            If UseWallFRA Then Dstr &= ", + " & GREEK_DELTA
            ' The accumulated function value is folded in here, and Dstr, not the function
            ' variable, is what gets returned.
            Dstr = GET_ClassicalAssumptions & "Drive: " & Dstr
            Dstr &= DIVS

            ' These are separate If tests, but each needs a different code, so at most one sets
            ' rstr.
            If Resist_PressureMethod = 0 Then rstr = "Ko"
            If Resist_PressureMethod = 2 Then rstr = "Ko x " & Math.Round(Resist_Ko_M, 3)
            If Resist_PressureMethod = 1 Then rstr = "Kp"
            If Resist_PressureMethod = 3 Then rstr = "Kp/" & Math.Round(Resist_KpDIV, 3)
            If UseWallFRP Then rstr &= ",+ " & GREEK_DELTA & "-" & ReturnKpShortString()
            Dstr = Dstr & " Resist: " & rstr & DIVS

            If EQ_Use Then Dstr = Dstr & " EQ: Ax= " & Math.Round(EQ_ax, 2) & "g, Az= " & Math.Round(EQ_ay, 2) & "g "
            Return Dstr
        End Function

        ''' <summary>
        ''' ReDim replaces the caller's arrays with new ones sized to the surface, so the copies
        ''' share nothing with SurfaceR.
        ''' </summary>
        Public Sub GetRightSurfaceToArray(ByRef x() As Double, ByRef y() As Double)
            Dim UB As Integer
            UB = SurfaceR.GetUpperBound(0)
            ReDim x(UB) : ReDim y(UB)
            For i = 0 To UB
                x(i) = SurfaceR(i).X
                y(i) = SurfaceR(i).Y
            Next
        End Sub
        Public Sub GetLeftSurfaceToArray(ByRef x() As Double, ByRef y() As Double)
            Dim UB As Integer
            UB = SurfaceL.GetUpperBound(0)
            ReDim x(UB) : ReDim y(UB)
            For i = 0 To UB
                x(i) = SurfaceL(i).X
                y(i) = SurfaceL(i).Y
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Holds one basal stability equation code and its factor of safety.
    ''' </summary>
    Public Class BasalFSmethod
        Public BasalFS_equation As Integer
        Public FSbasal As Double
        Public Sub New(Optional ByVal MyMethod As Integer = 0)
            BasalFS_equation = MyMethod
        End Sub
        ''' <summary>
        ''' B2 is ByRef, so when it is Nothing the caller's variable receives the newly created
        ''' instance.
        ''' </summary>
        Public Sub Copy(ByRef B2 As BasalFSmethod)
            If B2 Is Nothing Then B2 = New BasalFSmethod
            B2.BasalFS_equation = BasalFS_equation
            B2.FSbasal = FSbasal
        End Sub
        ''' <summary>
        ''' B2 is cleared and refilled with fresh copies, so the two lists share no items. If the
        ''' same list is passed as both arguments, it ends up empty, because clearing happens before
        ''' reading.
        ''' </summary>
        Public Sub Copy(ByRef B1 As List(Of BasalFSmethod), ByRef B2 As List(Of BasalFSmethod))
            B2.Clear()
            Dim ub As Integer = B1.Count - 1
            Dim TB As BasalFSmethod
            For i = 0 To ub
                TB = New BasalFSmethod
                B1(i).Copy(TB)
                B2.Add(TB)
            Next
        End Sub
        ''' <summary>
        ''' Only the first entry with code 2 counts. FS is written only on a match, and otherwise
        ''' the result is False.
        ''' </summary>
        Public Function HasBASALFS_Equation_Circular(ByRef L As List(Of BasalFSmethod), ByRef FS As Double) As Boolean
            Dim ub As Integer = L.Count - 1
            For i = 0 To ub
                If L(i).BasalFS_equation = 2 Then
                    FS = L(i).FSbasal
                    Return True
                End If
            Next
        End Function
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Return BasalFS_equation & DIVS & FSbasal & vbCrLf
        End Function
        ''' <summary>
        ''' Reads the two fields in the order ToString writes them: the code up to DIVS, then the
        ''' factor up to a carriage return.
        ''' </summary>
        Public Sub FromString(ByRef S As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            BasalFS_equation = CType(GetTextToCharNew(S, n, DIVS), Integer)
            FSbasal = CType(GetTextToCharNew(S, n, ControlChars.Cr), Double)
        End Sub
        ''' <summary>
        ''' Each item gets a running ID starting at 0, which is converted to text for WriteToXML's
        ''' String parameter.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of BasalFSmethod), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim IDcount As Integer = -1
            For Each S As BasalFSmethod In L
                IDcount += 1
                S.WriteToXML(w, IDcount)
            Next
            w.WriteEndElement()
        End Sub
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("BasalFSmethod")
            w.WriteAttributeString("ID", ID)
            ' These element names must match the ones ReadXML checks, including the capital E in
            ' BasalFS_Equation.
            w.WriteElementString("BasalFS_Equation", BasalFS_equation)
            w.WriteElementString("FSbasal", FSbasal)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is cleared first, so it holds only what the XML supplies, and non-matching children
        ''' are ignored.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of BasalFSmethod))
            Dim B As BasalFSmethod
            L.Clear()
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "BasalFSmethod"
                        B = New BasalFSmethod
                        B.ReadXML(w.ChildNodes)
                        L.Add(B)
                    Case Else
                End Select
            Next
        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "BasalFS_Equation" : BasalFS_equation = CType(w.InnerText, Integer)
                    Case "FSbasal" : FSbasal = CType(w.InnerText, Double)
                    Case Else
                End Select
            Next
        End Sub
    End Class
End Module

Module MOD_StageHolders
    ''' <summary>
    ''' The first three fields are created with the holder, but Water starts as Nothing until it is
    ''' copied or read in.
    ''' </summary>
    Public Class StageHolder
        Public MyWall As New WallInstance  'Master wall instance
        Public RT_Wal As New RT_Wall
        Public S As New List(Of Stage)
        Public Wres As New WallResults  'results for graphs
        Public Water As GroundWater
        ''' <summary>
        ''' The name uses the count before the add, so with three stages the new one is "Stage 2".
        ''' It copies the last stage only when at least two already exist, and otherwise it keeps a
        ''' fresh Stage's defaults.
        ''' </summary>
        Public Sub AddStage()
            Dim Si As Integer = S.Count - 1
            Dim TEMP As New Stage
            TEMP.Name = "Stage " & Si
            If Si > 0 Then S(Si).Copy(TEMP, True, True, True, True)
            S.Add(TEMP)
        End Sub
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim UB As Integer = S.Count - 1
            ' A lone stage is never removed, so a holder with stages keeps at least one.
            If UB = 0 Then Exit Sub
            S.RemoveAt(MyN)
        End Sub
        Public Sub CopyStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            ' MyN1 is the source and MyN2 the target, and the target stage keeps its place in the
            ' list.
            S(MyN1).Copy(S(MyN2), True, True, True, True)
        End Sub
        ''' <summary>
        ''' The wall, gravity wall, every stage and the water are copied into new objects. Wres is
        ''' not copied, so the clone keeps the results object its own constructor creates.
        ''' </summary>
        Public Function Clone() As StageHolder
            Dim SE As Stage
            Clone = New StageHolder
            MyWall.Copy(Clone.MyWall, True)
            Copy_RT_Wall(RT_Wal, Clone.RT_Wal)
            For Each Se0 As Stage In S
                SE = New Stage
                Se0.Copy(SE, True, True, True, True)
                Clone.S.Add(SE)
            Next
            CopyWater(Water, Clone.Water, True, False)
        End Function
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of StageHolder))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim IDcount As Integer = -1
            For Each S As StageHolder In L
                IDcount += 1
                S.WriteToXML(w, IDcount)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Children are written as wall, water, gravity wall and then stages. ReadXML dispatches by
        ''' name, so it does not depend on this order.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("StageHolder")
            w.WriteAttributeString("ID", ID)
            MyWall.WriteToXML(w, "Wall")
            WriteGroundWaterToXML(w, Water, "Water")
            RT_Wal.WriteToXML(w, "Gravity wall")
            Stage.WriteXMLlist(w, "Stages", S)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is cleared first, and each StageHolder child becomes a new holder read from that node.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of StageHolder))
            Dim ST As StageHolder
            L.Clear()
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "StageHolder"
                        ST = New StageHolder
                        ST.ReadXML(w)
                        L.Add(ST)
                    Case Else
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Iterating the node walks its child nodes. Each part is routed by local name, and
        ''' unrecognized children are skipped.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNode)
            For Each w As XmlNode In wn
                Select Case w.LocalName
                    Case "WallInstance" : MyWall.ReadXML(w.ChildNodes)
                    Case "GroundWater" : ReadGroundWaterXML(w.ChildNodes, Water)
                    Case "RT_Wall" : RT_Wal.ReadXML(w)
                    Case "Stages" : Stage.ReadXMLlist(w.ChildNodes, S)
                    Case Else
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Both flags are pushed to every stage, with the second argument stored as each stage's
        ''' UseWallFRP. An empty list returns at once.
        ''' </summary>
        Public Sub ApplyWallFrictionUse(ByRef UseWallFRA As Boolean, ByRef UseWallFRB As Boolean)
            Dim UB As Integer = S.Count
            If UB = 0 Then Exit Sub
            For i = 0 To UB - 1
                S(i).UseWallFRA = UseWallFRA
                S(i).UseWallFRP = UseWallFRB
            Next
        End Sub
    End Class
End Module
