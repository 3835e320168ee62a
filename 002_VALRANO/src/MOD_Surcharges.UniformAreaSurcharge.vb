' Models a uniform soil surcharge over a plan-view polygon. The polygon corners sit in X and Y.
' The per-stage arrays Z (elevation), qZ (load) and IsActive (on/off) share one stage index. The
' constructor or GenerateFromPoints builds an instance, and MoveCoordXY, MoveZ and ModifyUnits
' edit it in place. CopyTo, the ToString/FromString pair and the WriteToXML/ReadXML pair copy or
' persist the same fields, and each reader expects the layout its writer produces. PlaceWallIndex
' sets Windex from where the polygon lies against the design section's walls, and DrawPlan renders
' the polygon for one stage.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml

Partial Module MOD_Surcharges

    '--------------------------------------------------------------------
    '                 UNIFORM AREA OF SOIL SURCHARGE
    '--------------------------------------------------------------------
    Partial Public Class UniformAreaSurcharge
        'helper
        Public MyColor As System.Drawing.Color = System.Drawing.Color.Orange
        ''' <summary>
        ''' Builds a square of side DX centred on (X1, Y1); for example X1=10, Y1=5, DX=4 gives
        ''' corners (12,3), (12,7), (8,7), (8,3). Z1 must hold at least nST+1 values, and every
        ''' stage gets the same load q1.
        ''' </summary>
        Public Sub New(ByVal MyN As Integer, ByVal nST As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1() As Double, q1 As Double, ByVal DX As Double, ByVal tempS As String)
            Name = tempS
            ' The stage arrays get upper bound nST, and the IsActive entries start False, so
            ' stages before MyN stay inactive.
            ReDim IsActive(nST), Z(nST), qZ(nST)
            ReDim Preserve X(3), Y(3)
            ' The corners run clockwise in plan: right-bottom, right-top, left-top, left-bottom.
            ' DrawPlan joins them in this order and closes the polygon.
            X(0) = X1 + DX * 0.5
            X(1) = X(0)
            X(2) = X1 - DX * 0.5
            X(3) = X(2)

            Y(0) = Y1 - DX * 0.5
            Y(1) = Y1 + DX * 0.5
            Y(2) = Y(1)
            Y(3) = Y(0)

            For i As Integer = 0 To nST
                Z(i) = Z1(i)
                qZ(i) = q1
            Next
            ' The surcharge is active from stage MyN to the last stage; if MyN exceeds nST, no
            ' stage is active.
            For i As Integer = MyN To nST
                IsActive(i) = True
            Next
            IsPerm = False
            MyColor = System.Drawing.Color.Orange
        End Sub
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Shifts every corner by (DX, DY). If the corner arrays are not allocated, the exception
        ''' is swallowed and nothing moves.
        ''' </summary>
        Public Sub MoveCoordXY(ByVal DX As Double, ByVal DY As Double)
            Try
                For i As Integer = 0 To X.GetUpperBound(0)
                    X(i) += DX : Y(i) += DY
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' With MoveallB False, only the elevation at stage MyN changes; otherwise every stage is
        ''' raised by DZ. An out-of-range MyN is caught silently. The ByRef arguments are only read.
        ''' </summary>
        Public Sub MoveZ(ByRef DZ As Double, ByRef MyN As Integer, ByRef MoveallB As Boolean)
            Try
                If MoveallB = False Then
                    Z(MyN) += DZ
                Else
                    For i As Integer = 0 To Z.GetUpperBound(0)
                        Z(i) += DZ
                    Next
                End If


            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Gives U2 newly allocated arrays filled element by element, so a later ReDim or edit on
        ''' either object leaves the other's arrays untouched. The stage count comes from IsActive's
        ''' bound, so Z and qZ must be at least that long.
        ''' </summary>
        Public Sub CopyTo(ByRef U2 As UniformAreaSurcharge)
            Try
                U2.Name = Name
                U2.IsPerm = IsPerm
                U2.MyColor = MyColor
                U2.Windex = Windex

                Dim ub As Integer
                ub = IsActive.GetUpperBound(0)
                ReDim U2.Z(ub), U2.qZ(ub), U2.IsActive(ub)
                For i As Integer = 0 To ub
                    U2.IsActive(i) = IsActive(i)
                    U2.Z(i) = Z(i)
                    U2.qZ(i) = qZ(i)
                Next
                ub = X.GetUpperBound(0)
                ReDim U2.X(ub), U2.Y(ub)
                For i As Integer = 0 To ub
                    U2.X(i) = X(i)
                    U2.Y(i) = Y(i)
                Next

            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Text layout, one record per line: Name, IsPerm and Windex joined by DIVS; the colour as
        ''' an ARGB integer; the stage upper bound; one "IsActive, Z, qZ" line per stage; the corner
        ''' upper bound; then one "X, Y" line per corner. FromString reads back exactly this order.
        ''' </summary>
        Public Overloads Function ToString(ByVal DIVS As String) As String
            ToString = ""
            ' An empty name is written as a single space, and the object's own Name is changed to
            ' that space as well.
            If Name = "" Then Name = " "
            ToString &= Name & DIVS & IsPerm & DIVS & Windex & vbCrLf
            ToString &= MyColor.ToArgb & vbCrLf

            Dim ub As Integer
            Try
                ' If the stage arrays are missing, a bound of -1 is written and no stage lines
                ' follow.
                ub = IsActive.GetUpperBound(0)
            Catch ex As Exception
                ub = -1
            End Try
            ToString &= ub & vbCrLf
            If ub >= 0 Then
                For i As Integer = 0 To ub
                    ToString &= IsActive(i) & DIVS & Z(i) & DIVS & qZ(i) & vbCrLf
                Next
            End If

            Try
                ub = X.GetUpperBound(0)
            Catch ex As Exception
                ub = -1
            End Try
            ToString &= ub & vbCrLf
            If ub >= 0 Then
                For i As Integer = 0 To ub
                    ToString &= X(i) & DIVS & Y(i) & vbCrLf
                Next
            End If

        End Function

        ''' <summary>
        ''' n is a character cursor into E, moved past each field it reads: by the field length plus
        ''' 1 for a DIVS separator, or plus 2 for vbCrLf. So DIVS is taken as one character, and on
        ''' return n points just past this record. Strings become Boolean, Integer and Double
        ''' through implicit conversion.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef E As String, ByVal MyVER As Double, ByVal DIVS As String)
            Dim i1 As Integer
            Dim s As String
            Dim [iN] As Integer

            i1 = E.IndexOf(DIVS, n)
            s = E.Substring(n, i1 - n)
            Name = s
            n += s.Length + 1

            i1 = E.IndexOf(DIVS, n)
            s = E.Substring(n, i1 - n)
            IsPerm = s
            n += s.Length + 1

            i1 = E.IndexOf(vbCrLf, n)
            s = E.Substring(n, i1 - n)
            Windex = s
            n += s.Length + 2

            i1 = E.IndexOf(vbCrLf, n)
            s = E.Substring(n, i1 - n)
            ' The colour line is the signed ARGB integer written by ToString, so Color.FromArgb
            ' gives back the same colour.
            [iN] = s
            MyColor = System.Drawing.Color.FromArgb([iN])
            n += s.Length + 2

            Try
                i1 = E.IndexOf(vbCrLf, n)
                s = E.Substring(n, i1 - n)
                [iN] = s
                n += s.Length + 2
            Catch ex As Exception
            End Try

            ' A stage upper bound below zero leaves single-element stage arrays rather than
            ' Nothing, so later GetUpperBound calls still work.
            If [iN] >= 0 Then
                ReDim IsActive([iN]), Z([iN]), qZ([iN])

                For i As Integer = 0 To [iN]

                    i1 = E.IndexOf(DIVS, n)
                    s = E.Substring(n, i1 - n)
                    IsActive(i) = s
                    n += s.Length + 1

                    i1 = E.IndexOf(DIVS, n)
                    s = E.Substring(n, i1 - n)
                    Z(i) = s
                    n += s.Length + 1

                    i1 = E.IndexOf(vbCrLf, n)
                    s = E.Substring(n, i1 - n)
                    qZ(i) = s
                    n += s.Length + 2

                Next
            Else
                Try
                    ReDim IsActive(0), Z(0), qZ(0)
                Catch ex As Exception
                End Try
            End If

            Try
                i1 = E.IndexOf(vbCrLf, n)
                s = E.Substring(n, i1 - n)
                [iN] = s
                n += s.Length + 2
            Catch ex As Exception
            End Try

            ' The same negative-bound rule applies to the corner arrays: X and Y are given one
            ' element each.
            If [iN] >= 0 Then
                ReDim X([iN]), Y([iN])

                For i As Integer = 0 To [iN]

                    i1 = E.IndexOf(DIVS, n)
                    s = E.Substring(n, i1 - n)
                    X(i) = s
                    n += s.Length + 1

                    i1 = E.IndexOf(vbCrLf, n)
                    s = E.Substring(n, i1 - n)
                    Y(i) = s
                    n += s.Length + 2
                Next

            Else
                Try
                    ReDim X(0), Y(0)
                Catch ex As Exception
                End Try
            End If

        End Sub
        ''' <summary>
        ''' Lengths (corners and Z) are multiplied by U.L, and loads by U.S. With rounding on, they
        ''' are rounded to U.rL and U.rS decimals. The two Try blocks are separate, so a failure on
        ''' the corners does not stop the stage arrays from converting.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)

            Try
                Dim ub As Integer
                ub = X.GetUpperBound(0)
                For i As Integer = 0 To ub
                    X(i) *= U.L : Y(i) *= U.L
                Next
                If DoRound = True Then
                    For i As Integer = 0 To ub
                        X(i) = Math.Round(X(i), U.rL)
                        Y(i) = Math.Round(Y(i), U.rL)
                    Next
                End If
            Catch ex As Exception
            End Try

            Try
                Dim ub As Integer
                ub = IsActive.GetUpperBound(0)
                For i As Integer = 0 To ub
                    Z(i) *= U.L : qZ(i) *= U.S
                Next
                If DoRound = True Then
                    For i As Integer = 0 To ub
                        Z(i) = Math.Round(Z(i), U.rL)
                        qZ(i) = Math.Round(qZ(i), U.rS)
                    Next
                End If

            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Creates the area-surcharge form with the given index and 0 as its second argument. Any
        ''' exception during construction is swallowed.
        ''' </summary>
        Public Sub LaunchEdit(ByVal Index As Integer)
            Try
                Dim Fedit As FRM_AreaSurcharge = New FRM_AreaSurcharge(Index, 0)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Every stage up to iStage takes the ground elevation found at the first corner's X for
        ''' stage iStage, and the load Q1. Only stage iStage is set active; earlier stages stay
        ''' False. Y1 must be at least as long as X1.
        ''' </summary>
        Public Sub GenerateFromPoints(ByRef DS As DesignSection, ByRef iStage As Integer, ByRef X1() As Double, ByRef Y1() As Double, ByRef Q1 As Integer, ByRef P3 As Project3D_Deep)
            ReDim IsActive(iStage), Z(iStage), qZ(iStage)
            Dim i As Integer
            Dim ub As Integer = X1.GetUpperBound(0)
            Dim Yt As Double = Y_SurfaceGeneral(iStage, X1(0), DS, P3)
            For i = 0 To iStage
                Z(i) = Yt
                qZ(i) = Q1
            Next
            IsActive(iStage) = True
            ReDim X(ub), Y(ub)
            For i = 0 To ub
                X(i) = X1(i)
                Y(i) = Y1(i)

            Next
        End Sub
        ''' <summary>
        ''' Each element's own PlaceWallIndex is called, and each call has its own Try, so one
        ''' failing element does not stop the rest. Me itself is not used.
        ''' </summary>
        Public Sub PlaceWallIndexes(ByRef U() As UniformAreaSurcharge, ByRef DS As DesignSection)
            Try
                Dim ub As Integer = U.GetUpperBound(0)
                For i As Integer = 0 To ub
                    Try
                        Call U(i).PlaceWallIndex(U(i), DS)
                    Catch ex As Exception
                    End Try
                Next i
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Windex is 0 when there is no right wall or the polygon lies wholly at or left of
        ''' Staging(0)'s wall X. Otherwise it is -1, or 1 when the polygon lies wholly right of
        ''' Staging(1)'s wall X. With walls at 0 and 20: x from -5 to -1 gives 0, x from 5 to 8
        ''' gives -1, and x from 22 to 25 gives 1.
        ''' </summary>
        Public Sub PlaceWallIndex(ByRef U As UniformAreaSurcharge, ByRef DS As DesignSection)
            Dim xMIN, xMax As Double
            xMIN = Mod_Math.Array_FindMin(U.X)
            xMax = Mod_Math.Array_FindMax(U.X)
            If DS.UseRightWall = False Then
                U.Windex = 0
            Else
                If xMax <= DS.Staging(0).MyWall.X Then
                    U.Windex = 0
                Else
                    U.Windex = -1 'Left
                    If xMIN > DS.Staging(1).MyWall.X Then U.Windex = 1 'right
                End If
            End If


        End Sub
        ''' <summary>
        ''' Writes a GENNAME element holding a Number child and one UniformAreaSurcharge child per
        ''' item, each with ID equal to its array index.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As XmlWriter, ByRef U() As UniformAreaSurcharge, ByVal GENNAME As String, ByRef ID As String)
            Dim i As Integer
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            Dim ub As Integer = -1
            If U Is Nothing = False Then
                ub = U.GetUpperBound(0)
            End If
            ' Number holds the upper bound, not the count: -1 for a Nothing array, 0 for a single
            ' item.
            w.WriteElementString("Number", ub)
            If ub >= 0 Then
                For i = 0 To ub

                    U(i).WriteToXML(w, "UniformAreaSurcharge", i)
                Next i
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' These child element names, including the lowercase "z", must match the cases in ReadXML,
        ''' or the field is skipped on load.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            MOD_XML.WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")

            MOD_XML.WriteDoubleArrayToXM(w, "z", Z, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "qZ", qZ, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "X", X, "array")
            MOD_XML.WriteDoubleArrayToXM(w, "Y", Y, "array")
            w.WriteElementString("IsPerm", IsPerm)
            w.WriteElementString("MyColor", MyColor.ToArgb)
            w.WriteElementString("Windex", Windex)

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Number must come before the item elements, because the array is sized only when Number
        ''' is read. Items fill U from index 0 in document order.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As XmlNodeList, ByRef U() As UniformAreaSurcharge)
            Dim w As XmlNode
            Dim i As Integer
            Dim ub As Integer
            ' U is reset to Nothing, so a Number of -1 gives back an empty (Nothing) array.
            U = Nothing
            i = -1
            For Each w In wn
                Select Case w.LocalName
                    Case "Number"
                        ub = w.InnerText
                        If ub >= 0 Then ReDim U(ub)
                    Case "UniformAreaSurcharge"

                        i = i + 1
                        U(i) = New UniformAreaSurcharge()
                        U(i).ReadXML(w.ChildNodes)
                        ' A missing or empty name is replaced by "Area surcharge " followed by its
                        ' index, for example "Area surcharge 0".
                        If U(i).Name = "" Then U(i).Name = "Area surcharge " & i
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Unknown child elements are ignored, and a field with no element keeps its current value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            Dim w As Xml.XmlNode
            For Each w In wn
                Select Case w.LocalName
                    Case "Name" : Name = w.InnerText
                    Case "IsActive" : MOD_XML.ReadBooleanArrayFromXML(w, IsActive)
                    Case "z" : MOD_XML.ReadDoubleArrayFromXML(w, Z)
                    Case "qZ" : MOD_XML.ReadDoubleArrayFromXML(w, qZ)
                    Case "X" : MOD_XML.ReadDoubleArrayFromXML(w, X)
                    Case "Y" : MOD_XML.ReadDoubleArrayFromXML(w, Y)
                    Case "IsPerm" : IsPerm = w.InnerText
                    Case "MyColor" : MyColor = System.Drawing.Color.FromArgb(w.InnerText)
                    Case "Windex" : Windex = w.InnerText

                End Select
            Next

        End Sub


        '#..................................................................................
        '#                   DRAWING
        '#..................................................................................
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef GRPB As GraphicsPath)
            ' Draws the surcharge for stage MyN, clamped to the last stage held in IsActive. An
            ' inactive stage gets a light-grey hatched fill, a light-grey outline and a
            ' BlanchedAlmond label (the Black set just before is overwritten). An active stage is
            ' filled with MyColor.
            Dim pp As Pen = New Pen(System.Drawing.Color.Orange)
            pp.DashStyle = Drawing2D.DashStyle.Dot
            Dim myBrush As Object

            Dim iP As Integer
            Dim [iS] As Integer
            Dim ub As Integer = X.GetUpperBound(0)
            Dim ixx(ub) As Integer
            Dim iyy(ub) As Integer
            Dim i1 As Integer
            Dim s As String
            Dim F As Font = New Font("Verdana", 8, FontStyle.Bold)
            Dim b As System.Drawing.SolidBrush = New SolidBrush(Color.Black)

            [iS] = Math.Min(MyN, IsActive.GetUpperBound(0))

            If IsActive([iS]) = False Then
                myBrush = New HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, System.Drawing.Color.Empty)
                b.Color = Color.Black
                pp.Color = System.Drawing.Color.LightGray
                b.Color = System.Drawing.Color.BlanchedAlmond
            Else
                myBrush = New SolidBrush(MyColor)
            End If

            Dim path As New Drawing2D.GraphicsPath()

            ' World-to-screen mapping: x = MyXo + (X - Xmin)*ScaleX, and y = MyYo + (Ymax -
            ' Y)*ScaleY, which flips y so north points up. For example Xmin=0, ScaleX=20, MyXo=50
            ' puts X=12 at pixel 290. Assigning to Integer rounds the result.
            For iP = 0 To ub
                ixx(iP) = MyXo + ((X(iP) - MyG.Xmin) * MyG.ScaleX)
                iyy(iP) = MyYo + ((MyG.Ymax - Y(iP)) * MyG.ScaleY)
            Next iP

            For iP = 0 To ub - 1
                path.AddLine(ixx(iP), iyy(iP), ixx(iP + 1), iyy(iP + 1))
            Next iP
            ' This last segment closes the polygon from the final corner back to the first.
            path.AddLine(ixx(ub), iyy(ub), ixx(0), iyy(0))
            ' When the caller passes a path, this outline is added to it without joining it to
            ' earlier figures.
            If GRPB Is Nothing = False Then GRPB.AddPath(path, False)
            g.FillPath(myBrush, path)
            g.DrawPath(pp, path)
            ' The label with the name and the stage load is drawn only when zoomed past 10 pixels
            ' per unit, placed 20 pixels left of the first corner.
            If MyG.ScaleX > 10 Then
                i1 = 0.5 * (ixx(0) + ixx(1)) - 40

                s = Me.Name & " q=" & Math.Round(qZ([iS]), 2) & " " & MyI.UnitS
                g.DrawString(s, F, b, ixx(0) - 20, iyy(0))
            End If
            ' The pen, font, brushes and path are all created in this call, so they are disposed
            ' here.
            pp.Dispose() : F.Dispose() : b.Dispose() : DirectCast(myBrush, Brush).Dispose() : path.Dispose()
        End Sub

        ''' <summary>
        ''' Same as the overload above, except that an active stage is filled with MyColorUser
        ''' instead of MyColor.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef GRPB As GraphicsPath, ByRef MyColorUser As Color)
            Dim pp As Pen = New Pen(System.Drawing.Color.Orange)
            pp.DashStyle = Drawing2D.DashStyle.Dot
            Dim myBrush As Object

            Dim iP As Integer
            Dim [iS] As Integer
            Dim ub As Integer = X.GetUpperBound(0)
            Dim ixx(ub) As Integer
            Dim iyy(ub) As Integer
            Dim i1 As Integer
            Dim s As String
            Dim F As Font = New Font("Verdana", 8, FontStyle.Bold)
            Dim b As System.Drawing.SolidBrush = New SolidBrush(Color.Black)

            [iS] = Math.Min(MyN, IsActive.GetUpperBound(0))

            If IsActive([iS]) = False Then
                myBrush = New HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.LightGray, System.Drawing.Color.Empty)
                b.Color = Color.Black
                pp.Color = System.Drawing.Color.LightGray
                b.Color = System.Drawing.Color.BlanchedAlmond
            Else
                myBrush = New SolidBrush(MyColorUser)
            End If

            Dim path As New Drawing2D.GraphicsPath()

            For iP = 0 To ub
                ixx(iP) = MyXo + ((X(iP) - MyG.Xmin) * MyG.ScaleX)
                iyy(iP) = MyYo + ((MyG.Ymax - Y(iP)) * MyG.ScaleY)
            Next iP

            For iP = 0 To ub - 1
                path.AddLine(ixx(iP), iyy(iP), ixx(iP + 1), iyy(iP + 1))
            Next iP
            path.AddLine(ixx(ub), iyy(ub), ixx(0), iyy(0))
            If GRPB Is Nothing = False Then GRPB.AddPath(path, False)
            g.FillPath(myBrush, path)
            g.DrawPath(pp, path)
            If MyG.ScaleX > 10 Then
                i1 = 0.5 * (ixx(0) + ixx(1)) - 40

                s = Me.Name & " q=" & Math.Round(qZ([iS]), 2) & " " & MyI.UnitS
                g.DrawString(s, F, b, ixx(0) - 20, iyy(0))
            End If
            pp.Dispose() : F.Dispose() : b.Dispose() : DirectCast(myBrush, Brush).Dispose() : path.Dispose()
        End Sub

    End Class


End Module
