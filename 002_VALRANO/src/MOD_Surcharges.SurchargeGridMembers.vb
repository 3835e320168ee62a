' Stores, rebuilds and converts two kinds of geometry data: grids of node coordinates with result
' arrays, and vehicles described by axle arrays. For a grid, the scalar settings come from XML or
' from the delimited text that ToString writes and FromString reads back. Resize then allocates
' the node and result arrays, and GenerateRectGrid fills the node coordinates when the grid is
' rectangular. The result arrays qZ, u, sVT and sVE share their third index range with IsActive.
' Vehicles round-trip through XML element by element, and shared helpers write and read whole
' arrays of vehicles under a Number element.
Imports System.Xml
Imports VALRANO.ModMain
Imports VALRANO.MOD_2DPLOTS
Imports VALRANO.MODULE_NewDrawingEngine
Imports VALRANO.UpliftForces
Imports VALRANO.MOD_NewDrawingFunctions

Partial Module MOD_Surcharges
    Partial Public Class SurchargeGrid

        ''' <summary>
        ''' Each value is converted implicitly from the element's text. Element names not listed
        ''' here are ignored. Only scalar settings and IsActive are restored; node and result arrays
        ''' keep whatever size and contents they already had.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each node As XmlNode In wn
                Select Case node.LocalName
                    Case "DX"
                        DX = node.InnerText
                    Case "DY"
                        DY = node.InnerText
                    Case "nX"
                        nX = node.InnerText
                    Case "nY"
                        nY = node.InnerText
                    Case "Xo"
                        Xo = node.InnerText
                    Case "Yo"
                        Yo = node.InnerText
                    Case "Zo"
                        Zo = node.InnerText
                    Case "THETA"
                        THETA = node.InnerText
                    Case "IsRect"
                        IsRect = node.InnerText
                    Case "IsActive"
                        ReadBooleanArrayFromXML(node, IsActive)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' The parameters hide the fields of the same names, so these bounds can differ from the
        ''' stored nX and nY. Only IsActive keeps its old values (Preserve). Every other array is
        ''' reallocated to zeros.
        ''' </summary>
        Public Sub Resize(ByRef nX As Integer, ByRef nY As Integer, ByRef nST As Integer)

            ReDim Preserve IsActive(nST)
            ReDim x(nX, nY)
            ReDim y(nX, nY)
            ReDim z(nX, nY)
            ReDim qZ(nX, nY, nST)
            ReDim u(nX, nY, nST)
            ReDim sVT(nX, nY, nST)
            ReDim sVE(nX, nY, nST)
            ReDim v(nX, nY)

        End Sub

        ''' <summary>
        ''' Node (i, j) is placed at (Xo + DX*i, Yo + DY*j) at height Zo. For example, Xo = 10, DX =
        ''' 2.5 and i = 4 give x = 20. THETA is not applied. The arrays must already be sized to at
        ''' least (nX, nY), for example by Resize. Otherwise the first out-of-range index raises,
        ''' the Catch ends the fill, and later nodes stay unset.
        ''' </summary>
        Public Sub GenerateRectGrid()
            Dim i, j As Integer
            Dim ux, uy As Double

            Try
                For i = 0 To nX
                    For j = 0 To nY

                        x(i, j) = Xo + DX * i
                        y(i, j) = Yo + DY * j
                        z(i, j) = Zo


                    Next j
                Next i
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' U2 must already exist. Settings, IsActive and node coordinates are copied. The result
        ''' arrays and v in U2 come back zeroed from Resize, not copied.
        ''' </summary>
        Public Sub CopyTo(ByRef U2 As SurchargeGrid)
            Dim i, j, nST, k As Integer

            Try
                U2.Name = Name
                U2.DX = DX
                U2.DY = DY
                U2.nX = nX
                U2.nY = nY
                U2.THETA = THETA
                U2.Xo = Xo
                U2.Yo = Yo
                U2.Zo = Zo
                U2.IsRect = IsRect

                ' If IsActive is Nothing this throws, the Catch ends the copy, and U2 keeps only
                ' the scalar settings.
                nST = IsActive.GetUpperBound(0)
                ReDim U2.IsActive(nST)
                ' Resize uses ReDim Preserve on IsActive, so the array allocated just above keeps
                ' its size.
                Call U2.Resize(nX, nY, nST)
                For k = 0 To nST
                    U2.IsActive(k) = IsActive(k)
                Next k

                For i = 0 To nX
                    For j = 0 To nY
                        U2.x(i, j) = x(i, j)
                        U2.y(i, j) = y(i, j)
                        U2.z(i, j) = z(i, j)
                    Next j
                Next i


            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Zeroes the four result arrays using the stored nX and nY, leaving coordinates and
        ''' IsActive untouched.
        ''' </summary>
        Public Sub ResetResults(ByRef nST As Integer)

            ReDim qZ(nX, nY, nST)
            ReDim u(nX, nY, nST)
            ReDim sVT(nX, nY, nST)
            ReDim sVE(nX, nY, nST)

        End Sub

        ''' <summary>
        ''' Produces the text layout that FromString parses. The lines are: the name; Xo, Yo, Zo,
        ''' THETA, IsRect; nX, nY, DX, DY; the IsActive upper bound; then one flag per line. Fields
        ''' within a line are separated by DIVS and every line ends with vbCrLf. For example, two
        ''' flags give the lines "1", "True" and "False".
        ''' </summary>
        Public Overloads Function ToString(ByVal DIVS As String) As String
            Dim i, n As Integer
            ToString = ""
            ToString = ToString & Name & vbCrLf
            ToString = ToString & Xo & DIVS & Yo & DIVS & Zo & DIVS & THETA & DIVS & IsRect & vbCrLf
            ToString = ToString & nX & DIVS & nY & DIVS & DX & DIVS & DY & vbCrLf

            Try
                ' A grid whose IsActive was never allocated writes -1 here, so no flag lines
                ' follow.
                n = IsActive.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try
            ToString = ToString & n & vbCrLf

            If n >= 0 Then
                For i = 0 To n
                    ToString = ToString & IsActive(i) & vbCrLf
                Next i
            End If
        End Function
        ''' <summary>
        ''' Parses one ToString record from e, starting at offset n. Each field is the text up to
        ''' the next DIVS or vbCrLf. The step past the separator is 1 for DIVS and 2 for vbCrLf, so
        ''' DIVS must be a single character. Because n is ByRef, the caller ends positioned at the
        ''' next record.
        ''' </summary>
        Public Overloads Function FromString(ByVal MyVER As Double, ByVal DIVS As String, ByRef e As String, ByRef n As Integer)
            Dim m As Integer
            Dim i As Integer

            ' For example, with e = "G1" & vbCrLf & "0,..." and n = 0, m is 2, the name becomes
            ' "G1" and n moves to 4.
            m = e.IndexOf(vbCrLf, n)
            Dim xx As String = e.Substring(n, m - n)
            Me.Name = xx
            n = n + xx.Length + 2
            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.Xo = xx
            n = n + xx.Length + 1

            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.Yo = xx
            n = n + xx.Length + 1

            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.Zo = xx
            n = n + xx.Length + 1

            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.THETA = xx
            n = n + xx.Length + 1

            m = e.IndexOf(vbCrLf, n)
            xx = e.Substring(n, m - n)
            Me.IsRect = xx
            n = n + xx.Length + 2

            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.nX = xx
            n = n + xx.Length + 1

            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.nY = xx
            n = n + xx.Length + 1

            m = e.IndexOf(DIVS, n)
            xx = e.Substring(n, m - n)
            Me.DX = xx
            n = n + xx.Length + 1

            m = e.IndexOf(vbCrLf, n)
            xx = e.Substring(n, m - n)
            Me.DY = xx
            n = n + xx.Length + 2

            ' If the count line cannot be read, i keeps its default of 0 and one flag line is
            ' still expected.
            Try
                m = e.IndexOf(vbCrLf, n)
                xx = e.Substring(n, m - n)
                i = xx
                n = n + xx.Length + 2
            Catch ex As Exception
            End Try

            ' A count of -1 leaves a single-element IsActive here. Resize below is then called
            ' with -1 as its third bound.
            If i >= 0 Then
                ReDim Me.IsActive(i)
                For j = 0 To i
                    m = e.IndexOf(vbCrLf, n)
                    xx = e.Substring(n, m - n)
                    Me.IsActive(j) = xx
                    n = n + xx.Length + 2
                Next j
            Else
                Try
                    ReDim Me.IsActive(0)
                Catch ex As Exception

                End Try
            End If

            ' The node and result arrays are allocated only after the sizes have been parsed.
            ' Rectangular grids get their coordinates rebuilt immediately because the text holds
            ' no node coordinates.
            Me.Resize(nX, nY, i)
            If IsRect Then Call GenerateRectGrid()

        End Function

        ''' <summary>
        ''' Multiplies every length by U.L. THETA is left unscaled and the result arrays are not
        ''' touched. When DoRound is set, only the scalar settings are rounded to U.rL decimals,
        ''' while node coordinates keep full precision.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Dim nX, nY, i, j As Integer
            DX = DX * U.L
            DY = DY * U.L
            Xo = Xo * U.L
            Yo = Yo * U.L
            Zo = Zo * U.L
            Try
                ' The loop bounds come from the arrays themselves, not from the fields. The first
                ' dimension is taken from x and the second from y. If the arrays are unallocated,
                ' the Catch skips the node loop but the scaled scalars remain.
                nX = x.GetUpperBound(0)
                nY = y.GetUpperBound(1)

                For i = 0 To nX
                    For j = 0 To nY
                        x(i, j) = x(i, j) * U.L
                        y(i, j) = y(i, j) * U.L
                        z(i, j) = z(i, j) * U.L
                    Next j
                Next i

            Catch ex As Exception
            End Try


            If DoRound Then
                DX = Math.Round(DX, U.rL)
                DY = Math.Round(DY, U.rL)
                Xo = Math.Round(Xo, U.rL)
                Yo = Math.Round(Yo, U.rL)
                Zo = Math.Round(Zo, U.rL)
            End If

        End Sub

    End Class

    Partial Public Class Vehicle

        Public name As String
        Public WheelDiameter, WheelThick, Width, Height As Double
        Public Lend, Lstart, Ltract, Lfront As Double
        Public nAxles As Integer
        ''' <summary>
        ''' AxleLoad, AxleWidth and AxleOffset are indexed by axle; the constructor fills indices 0
        ''' to nAxles - 1.
        ''' </summary>
        Public AxleLoad() As Double
        Public AxleWidth() As Double
        Public AxleOffset() As Double
        Public IsTandem() As Boolean
        Public Type As Integer
        Public IsActive() As Boolean
        Public X() As Double
        Public Y() As Double 'projections
        Public Z() As Double
        Public THETA() As Double
        ''' <summary>
        ''' The xA, yA and zA arrays are not written by WriteToXML or read by ReadXML.
        ''' </summary>
        Public xA(,,) As Double
        Public yA(,,) As Double
        Public zA(,,) As Double
        Public DetectPath As DetectionPath

        ''' <summary>
        ''' Applies fixed default dimensions to a vehicle sized by Redimension. Each axle gets load
        ''' 1, the default width, and offset 12 times its index, so three axles sit at 0, 12 and 24.
        ''' GenerateCoordinates runs last, after all these values are set.
        ''' </summary>
        Public Sub New(ByVal nA As Integer, ByVal nSt As Integer, ByVal tempS As String, ByVal MyType As Integer, ByRef MyU As Integer)
            Dim i, j As Integer
            Dim D As Double
            nAxles = nA
            j = nA - 1
            Me.name = tempS
            Call Redimension(nA, nSt)
            Type = MyType
            WheelDiameter = 3
            WheelThick = 1
            Width = 6
            Lend = 6
            Lstart = 6
            Height = 12
            Ltract = 24
            Lfront = 10
            D = 12
            For i = 0 To j
                AxleLoad(i) = 1.0#
                AxleWidth(i) = Width
                AxleOffset(i) = D * i
            Next i
            Call GenerateCoordinates()
        End Sub
        ''' <summary>
        ''' Leaves every array as Nothing; ReadXMLarray relies on this before ReadXML fills the
        ''' fields.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Number holds the upper bound, not the count: three vehicles write 2, and Nothing or no
        ''' array writes -1. Each vehicle is written as a Vehicle element whose ID is its index.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As XmlWriter, ByRef U() As Vehicle, ByRef GENNAME As String, ByRef ID As String)
            Dim i, n As Integer
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "options")
            n = -1
            If Not U Is Nothing Then
                n = U.GetUpperBound(0)
            End If
            w.WriteElementString("Number", n)
            If n >= 0 Then
                For i = 0 To n
                    U(i).WriteToXML(w, "Vehicle", i)
                Next i
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects Number before the Vehicle elements, because it sizes U to n + 1 entries.
        ''' Vehicles are then stored in document order. With Number = -1, U is left as it was.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As XmlNodeList, ByRef U() As Vehicle)
            Dim n, j As Integer
            n = -1
            j = -1
            For Each node As XmlNode In wn
                Select Case node.LocalName
                    Case "Number"
                        n = node.InnerText
                        If n >= 0 Then ReDim U(n)
                    Case "Vehicle"
                        j = j + 1
                        U(j) = New Vehicle()
                        U(j).ReadXML(node.ChildNodes)

                End Select
            Next


        End Sub

        ''' <summary>
        ''' Element names here must match the Select Case labels in ReadXML for a round trip. Arrays
        ''' go through WriteDoubleArrayToXM and WriteBooleanArrayToXM.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("name", name)
            w.WriteElementString("WheelDiameter", WheelDiameter)
            w.WriteElementString("WheelThick", WheelThick)
            w.WriteElementString("Width", Width)
            w.WriteElementString("Height", Height)
            w.WriteElementString("Lend", Lend)
            w.WriteElementString("Lstart", Lstart)
            w.WriteElementString("Ltract", Ltract)
            w.WriteElementString("Lfront", Lfront)
            w.WriteElementString("nAxles", nAxles)
            Call WriteDoubleArrayToXM(w, "AxleLoad", AxleLoad, "array")
            Call WriteDoubleArrayToXM(w, "AxleWidth", AxleWidth, "array")
            Call WriteDoubleArrayToXM(w, "AxleOffset", AxleOffset, "array")
            Call WriteBooleanArrayToXM(w, "IsTandem", IsTandem, "array")
            w.WriteElementString("Type", Type)
            Call WriteBooleanArrayToXM(w, "IsActive", IsActive, "array")
            Call WriteDoubleArrayToXM(w, "X", X, "array")
            Call WriteDoubleArrayToXM(w, "Y", Y, "array")
            Call WriteDoubleArrayToXM(w, "Z", Z, "array")
            Call WriteDoubleArrayToXM(w, "THETA", THETA, "array")

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Values are converted implicitly from element text and unknown elements are ignored.
        ''' GenerateCoordinates is not called here, so xA, yA and zA are not rebuilt.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)

            For Each node As XmlNode In wn
                Select Case node.LocalName
                    Case "name"
                        name = node.InnerText
                    Case "WheelDiameter"
                        WheelDiameter = node.InnerText
                    Case "WheelThick"
                        WheelThick = node.InnerText
                    Case "Width"
                        Width = node.InnerText
                    Case "Height"
                        Height = node.InnerText
                    Case "Lend"
                        Lend = node.InnerText
                    Case "Lstart"
                        Lstart = node.InnerText
                    Case "Ltract"
                        Ltract = node.InnerText
                    Case "Lfront"
                        Lfront = node.InnerText
                    Case "nAxles"
                        nAxles = node.InnerText
                    Case "AxleLoad"
                        ReadDoubleArrayFromXML(node, AxleLoad)
                    Case "AxleWidth"
                        ReadDoubleArrayFromXML(node, AxleWidth)
                    Case "AxleOffset"
                        ReadDoubleArrayFromXML(node, AxleOffset)
                    Case "IsTandem"
                        ReadBooleanArrayFromXML(node, IsTandem)
                    Case "Type"
                        Type = node.InnerText
                    Case "IsActive"
                        ReadBooleanArrayFromXML(node, IsActive)
                    Case "X"
                        ReadDoubleArrayFromXML(node, X)
                    Case "Y"
                        ReadDoubleArrayFromXML(node, Y)
                    Case "Z"
                        ReadDoubleArrayFromXML(node, Z)
                    Case "THETA"
                        ReadDoubleArrayFromXML(node, THETA)

                End Select
            Next

        End Sub

    End Class


End Module
