Imports VALRANO.MOD_WallTemplate

''' <summary>
''' Moment and shear capacities of the sheet-pile walls: steel, box, combined (king piles with
''' sheets between) and vinyl sheet piles, at every wall point for one stage. The capacities are
''' per wall spacing S like the other wall capacities; the wall factor of safety is divided out
''' by the caller (Mcap_DIVIDE, Vcap_DIVIDE).
''' </summary>
Partial Module MOD_Walls

    Private Function WallSteelCode(ByRef DS As DesignSection) As Steel_Code
        Return SteelCodes(Math.Max(0, Math.Min(DS.MySteelCode, SteelCodes.Count - 1)))
    End Function

    Private Function WallPointXML(ByRef MyW As WallResults, ByVal i As Integer, ByVal MyN As Integer) As MyXML_Result
        If MyW.MyXML IsNot Nothing AndAlso i <= MyW.MyXML.GetUpperBound(0) AndAlso MyN <= MyW.MyXML.GetUpperBound(1) AndAlso MyW.MyXML(i, MyN) IsNot Nothing Then Return MyW.MyXML(i, MyN)
        Return New MyXML_Result
    End Function

    Private Function WallPointSkipped(ByRef MyW As WallResults, ByVal i As Integer, ByVal MyN As Integer) As Boolean
        Return MyW.DoNotUseBaseWall IsNot Nothing AndAlso i <= MyW.DoNotUseBaseWall.GetUpperBound(0) AndAlso MyN <= MyW.DoNotUseBaseWall.GetUpperBound(1) AndAlso MyW.DoNotUseBaseWall(i, MyN)
    End Function

    ''' <summary>
    ''' Bending capacity of a steel section modulus Sx (UnitSxx) with the steel code factor Rb, reduced
    ''' linearly by the axial load P (force) against the squash load Rc·Fy·A: Rb·Fy·Sx·(1 - P / Pc).
    ''' </summary>
    Private Function SteelMcap(ByVal Sx As Double, ByVal A As Double, ByVal Fy As Double, ByVal P As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation) As Double
        Dim M As Double = C.Rb * Fy * Sx * MyI.ConvFY * MyI.ConvDX
        Dim Pc As Double = C.Rc * Fy * A * MyI.ConvFY
        If Pc > 0 AndAlso P > 0 Then M *= Math.Max(0, 1 - P / Pc)
        Return M
    End Function

    ''' <summary>Steel (and box) sheet-pile walls: the sheet's section modulus per length times the wall spacing.</summary>
    Sub SHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByRef MyU As Integer,
                            ByRef Windex As Integer, ByRef DS As DesignSection, ByRef FS_STR_WALL As Double, ByRef MyWsec As Wall)
        Dim MyI As ProjectInformation = DS.ProjectInfo
        Dim C As Steel_Code = WallSteelCode(DS)
        Dim S As Double = If(MyWsec.S > 0, MyWsec.S, 1.0#)
        For i As Integer = 0 To MyW.Nd
            If WallPointSkipped(MyW, i, MyN) Then Continue For
            Dim P As Double = If(MyP IsNot Nothing AndAlso i <= MyP.GetUpperBound(0), MyP(i), 0)
            Dim M As Double = SteelMcap(MyWsec.Sheet.Sxx * S, MyWsec.Sheet.A * S, MyWsec.FySteel, P, C, MyI)
            MyW.MultL(i, MyN) = M
            MyW.MultR(i, MyN) = M
            WallPointXML(MyW, i, MyN).Add_SimpleEqual("Sheet pile moment capacity M", "cap", Math.Round(M, MyI.RoundM), MyI.UnitM)
        Next
    End Sub

    ''' <summary>
    ''' Combined walls: per spacing S (the system width) the combined section of king piles and
    ''' sheets, its smaller section modulus and area per length (CombinedSheet, from the catalogue).
    ''' </summary>
    Sub COMBINEDSHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyWsec As Wall, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByRef MyU As Integer,
                                    ByRef Windex As Integer, ByRef DS As DesignSection, ByRef aUD As Double, ByRef MyW As WallResults)
        Dim MyI As ProjectInformation = DS.ProjectInfo
        Dim C As Steel_Code = WallSteelCode(DS)
        Dim S As Double = If(MyWsec.S > 0, MyWsec.S, 1.0#)
        Dim Sx As Double = MyWsec.CombinedSheet.Sxx * S
        Dim A As Double = MyWsec.CombinedSheet.A * S
        Dim Fy As Double = If(MyWsec.Beam.Fy > 0, MyWsec.Beam.Fy, MyWsec.FySteel)
        For i As Integer = 0 To MyW.Nd
            If WallPointSkipped(MyW, i, MyN) Then Continue For
            Dim P As Double = If(MyP IsNot Nothing AndAlso i <= MyP.GetUpperBound(0), MyP(i), 0)
            Dim M As Double = SteelMcap(Sx, A, Fy, P, C, MyI)
            MyW.MultL(i, MyN) = M
            MyW.MultR(i, MyN) = M
            WallPointXML(MyW, i, MyN).Add_SimpleEqual("Combined wall moment capacity M", "cap", Math.Round(M, MyI.RoundM), MyI.UnitM)
        Next
    End Sub

    ''' <summary>Vinyl sheet piles: the allowable moment per length (service codes) or the ultimate one, times the spacing.</summary>
    Sub VinylSHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByRef MyU As Integer,
                                 ByRef Windex As Integer, ByRef DS As DesignSection, ByRef FS_STR_WALL As Double, ByRef MyWsec As Wall)
        Dim V As MOD_VinylSheetPiles.VinylSheetPile = MyWsec.MyVinylSheet
        If V Is Nothing Then Exit Sub
        Dim S As Double = If(MyWsec.S > 0, MyWsec.S, 1.0#)
        Dim M As Double = If(WallSteelCode(DS).IsService OrElse V.Mult <= 0, V.Mallow, V.Mult) * S
        For i As Integer = 0 To MyW.Nd
            If WallPointSkipped(MyW, i, MyN) Then Continue For
            MyW.MultL(i, MyN) = M
            MyW.MultR(i, MyN) = M
        Next
    End Sub

    ''' <summary>Shear capacity of a steel sheet-pile wall at every point (Vcap_SheetPile).</summary>
    Public Sub VSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallResults)
        VSheet(MyWsec.Sheet, MyWsec, MyN, MyU, DS, MyW)
    End Sub

    ''' <summary>Shear capacity of a box sheet-pile wall: that of its equivalent sheet.</summary>
    Public Sub VBoxSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallResults)
        If MyWsec.MyBoxSheet Is Nothing Then Exit Sub
        VSheet(MyWsec.MyBoxSheet.SheetEquivalent, MyWsec, MyN, MyU, DS, MyW)
    End Sub

    Private Sub VSheet(ByVal SH As MOD_SheetPiles.SheetPile, ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallResults)
        If SH.b <= 0 Then Exit Sub
        Dim iCode As Integer = Math.Max(0, Math.Min(DS.MySteelCode, SteelCodes.Count - 1))
        For i As Integer = 0 To MyW.Nd
            If WallPointSkipped(MyW, i, MyN) Then Continue For
            Dim V As Double = Vcap_SheetPile(SH, iCode, MyWsec, MyU, WallPointXML(MyW, i, MyN), DS.ProjectInfo)
            MyW.VultL(i, MyN) = V
            MyW.VultR(i, MyN) = V
        Next
    End Sub

    ''' <summary>
    ''' Shear capacity of a combined wall: the king piles' webs (Vcap_SoldierPile) per spacing, two
    ''' for double H piles (class 27; the pipe reader sets UseDoubleChannel for its symmetry alone).
    ''' </summary>
    Public Sub VCombinedSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallResults, ByRef Winst As WallInstance)
        Dim iCode As Integer = Math.Max(0, Math.Min(DS.MySteelCode, SteelCodes.Count - 1))
        Dim nK As Double = If(MyWsec.WallTypeClassIndex = 27, 2.0#, 1.0#)
        Dim B As SteelBeam = MyWsec.Beam
        If B.Fy <= 0 Then B.Fy = MyWsec.FySteel
        For i As Integer = 0 To MyW.Nd
            If WallPointSkipped(MyW, i, MyN) Then Continue For
            Dim V As Double = nK * Vcap_SoldierPile(B, iCode, MyU, WallPointXML(MyW, i, MyN), SteelCodes(iCode), DS.ProjectInfo)
            MyW.VultL(i, MyN) = V
            MyW.VultR(i, MyN) = V
        Next
    End Sub

End Module

Partial Module MOD_Walls

    ''' <summary>
    ''' A steel beam of a wall section given by the user: it acts from Ztop down to Zbot with modulus E,
    ''' inertia I and thickness t (material UserMatIndex); ERC1 and ERC2 are its end-rotation factors.
    ''' </summary>
    Public Structure UserBeam
        Public Ztop As Double
        Public Zbot As Double
        Public E As Double
        Public UserMatIndex As Integer
        Public t As Double
        Public I As Double
        Public ERC1 As Double
        Public ERC2 As Double
    End Structure

End Module
