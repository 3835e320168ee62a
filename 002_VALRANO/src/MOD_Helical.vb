''' <summary>Helical anchors and piles: the shaft sections with their helix plates.</summary>
Module MOD_Helical

    ''' <summary>
    ''' A helix plate: diameter Dh, spacing S to the next plate, thickness Th, Pitch, effective
    ''' bearing area AhelixEffective (0: the plate area less the shaft) and unit bearing capacity Qs
    ''' (0: computed from the soil). Ah is the area of the plate used for the tip.
    ''' </summary>
    Public Class Helical_Plate
        Public Dh As Double = 10
        Public S As Double = 3
        Public Th As Double = 0.5
        Public Pitch As Double = 3
        Public AhelixEffective As Double
        Public Qs As Double
        Public Ah As Double

        Public Sub CopyTo(ByRef P2 As Helical_Plate)
            If P2 Is Nothing Then P2 = New Helical_Plate
            P2.Dh = Dh : P2.S = S : P2.Th = Th : P2.Pitch = Pitch
            P2.AhelixEffective = AhelixEffective : P2.Qs = Qs : P2.Ah = Ah
        End Sub
    End Class

    ''' <summary>
    ''' A helical anchor / pile section: pipe shaft (diameter Dp, thickness Tp, area A, inertia I,
    ''' section moduli Sxx/Zxx, radius of gyration r, polar J, modulus E, steel Fy/Fu), torsion
    ''' (elastic Ty, plastic Tplastic, torque factor kT, torque rating), helix plates MyPlates
    ''' (Nhelix of them, all the same unless UseDifferentPlates), shaft friction and grout options,
    ''' and the anchor data MyTB used when it acts as a tieback. MAN/WEB/TEL: maker details.
    ''' </summary>
    Public Class Helical_Anchor
        Public Name As String = ""
        Public MAN As String = ""
        Public WEB As String = ""
        Public TEL As String = ""
        Public Dp As Double
        Public Tp As Double
        Public A As Double
        Public I As Double
        Public Sxx As Double
        Public Zxx As Double
        Public r As Double
        Public J As Double
        Public E As Double = 29000
        Public Fy As Double = 50
        Public Fu As Double = 65
        Public Ty As Double
        Public Tplastic As Double
        Public kT As Double = 10
        Public TorqueRating As Double
        Public UseTorqueRatingMethod As Boolean
        Public Nhelix As Integer = 1
        Public UseDifferentPlates As Boolean
        Public MyPlates As New List(Of Helical_Plate) From {New Helical_Plate}
        Public ShaftIsGrouted As Boolean
        Public ShaftGroutDiameter As Double
        Public Qshaft As Double
        Public InitialOffset As Double
        Public QuT As Double
        ''' <summary>-1 (True) includes the shaft friction in the capacity, 0 not.</summary>
        Public IncludeShaftFriction As Integer
        Public DFRP As Double
        Public DFRC As Double
        Public UseLimitingEffectiveStress As Boolean
        Public LimitSVE As Double
        Public UseSoilBonds As Boolean
        Public ElasticModification As Double = 1
        Public MyTB As MOD_Tiebacks.Tieback

        ''' <summary>Copies every field of H1 into H2 (the plates and anchor data as copies).</summary>
        Public Sub Copy(ByRef H1 As Helical_Anchor, ByRef H2 As Helical_Anchor)
            If H1 Is Nothing Then Exit Sub
            If H2 Is Nothing Then H2 = New Helical_Anchor
            Dim Plates As New List(Of Helical_Plate)
            For Each P As Helical_Plate In H1.MyPlates
                Dim P2 As New Helical_Plate
                P.CopyTo(P2)
                Plates.Add(P2)
            Next
            For Each F As Reflection.FieldInfo In GetType(Helical_Anchor).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                F.SetValue(H2, F.GetValue(H1))
            Next
            H2.MyPlates = Plates
            Dim TB As Object = H1.MyTB
            H2.MyTB = CType(DeepCopyArrays(TB), MOD_Tiebacks.Tieback)
        End Sub

        ''' <summary>Copies of the arrays held in the public fields of a structure (boxed in O).</summary>
        Private Shared Function DeepCopyArrays(ByVal O As Object) As Object
            For Each F As Reflection.FieldInfo In O.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                Dim A As Array = TryCast(F.GetValue(O), Array)
                If A IsNot Nothing Then F.SetValue(O, A.Clone())
            Next
            Return O
        End Function

        ''' <summary>Plate i (the first plate for every helix unless UseDifferentPlates).</summary>
        Public Function Plate(ByVal i As Integer) As Helical_Plate
            If MyPlates Is Nothing OrElse MyPlates.Count = 0 Then Return New Helical_Plate
            If Not UseDifferentPlates Then Return MyPlates(0)
            Return MyPlates(Math.Min(Math.Max(i, 0), MyPlates.Count - 1))
        End Function
    End Class

    ''' <summary>
    ''' Adds to H the helical sections of the catalogue file (TXTdata\HelicalCatalogue.csv: name,
    ''' Dp, Tp, A, I, Sxx, Fy, plate Dh, Th, torque rating per line, in the US units of the
    ''' program) converted to unit system MyU. H Nothing starts an empty list; no file adds none.
    ''' </summary>
    Public Sub Import_Magnum(ByRef H() As Helical_Anchor, ByVal MyU As Integer)
        Dim L As New List(Of Helical_Anchor)
        If H IsNot Nothing Then L.AddRange(H)
        Dim F As String = IO.Path.Combine(ModMain.ParentDirectory, "TXTdata", "HelicalCatalogue.csv")
        If IO.File.Exists(F) Then
            Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            ' Section sizes in in (or in2, in4, in3), Fy in ksi, torque in kip-ft; the other unit
            ' systems take cm and MPa-like values through the project's conversions.
            Dim U As ModMain.UnitConversion = MOD_UnitConversions.DetermineUnitConvertor(1, Math.Max(MyU, 1))
            For Each Ln As String In IO.File.ReadAllLines(F)
                Dim T() As String = Ln.Split(","c)
                If T.Length < 10 OrElse Ln.TrimStart().StartsWith("#") Then Continue For
                Dim v(8) As Double
                Dim Ok As Boolean = True
                For k As Integer = 1 To 9
                    If Not Double.TryParse(T(k).Trim(), Globalization.NumberStyles.Float, Inv, v(k - 1)) Then Ok = False
                Next
                If Not Ok Then Continue For
                Dim A As New Helical_Anchor With {.Name = T(0).Trim(), .MAN = "Catalogue"} ' generic shaft sizes, no maker's data
                A.Dp = v(0) * U.Dx : A.Tp = v(1) * U.Dx : A.A = v(2) * U.A : A.I = v(3) * U.I : A.Sxx = v(4) * U.Sx
                A.Fy = v(5) * U.FC
                A.MyPlates(0).Dh = v(6) * U.Dx
                A.MyPlates(0).Th = v(7) * U.Dx
                A.TorqueRating = v(8) * U.M
                L.Add(A)
            Next
        End If
        H = L.ToArray()
    End Sub

End Module
