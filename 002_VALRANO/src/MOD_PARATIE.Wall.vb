Partial Module MOD_PARATIE

    ''' <summary>Young's modulus of material Index of the list M (0 when the index is outside it).</summary>
    Private Function MaterialE(ByRef M() As StructuralMaterial, ByVal Index As Integer) As Double
        If M Is Nothing OrElse Index < 0 OrElse Index > M.GetUpperBound(0) Then Return 0.0#
        Return M(Index).E
    End Function

    ''' <summary>
    ''' The material of wall section MyW in the nonlinear model: LabelW names it and Bn is its
    ''' Young's modulus (UnitE). Steel walls (soldier piles, sheets, combined and box sheets) take
    ''' the steel of SteelMatIndex, timber walls (timber sheets, timber piles) the timber of
    ''' TimberMatIndex, vinyl sheets their own modulus, the other (concrete) walls the concrete of
    ''' ConcMatIndex.
    ''' </summary>
    Public Sub WINPARA_SetDefaultWallMaterial(ByRef MyW As MOD_Walls.Wall, ByVal Windex As Integer, ByRef LabelW As String, ByRef Bn As Double,
                                              ByRef MC() As StructuralMaterial, ByRef MST() As StructuralMaterial, ByVal ShapeType As Integer,
                                              ByRef MTimber() As StructuralMaterial, ByRef MRebar() As StructuralMaterial)
        If MyW.WallType = 10 OrElse (MyW.WallType = 0 AndAlso MyW.WallTypeClassIndex = 33) Then
            LabelW = "TIMBER" & Windex
            Bn = MaterialE(MTimber, MyW.TimberMatIndex)
        ElseIf MyW.WallType = 11 Then
            LabelW = "VINYL" & Windex
            Bn = MyW.MyVinylSheet.E
        ElseIf MyW.WallType = 0 OrElse MyW.WallType = 1 OrElse MyW.WallType = 8 OrElse MyW.WallType = 9 Then
            LabelW = "STEEL" & Windex
            Bn = MaterialE(MST, MyW.SteelMatIndex)
        Else
            LabelW = "CONCRETE" & Windex
            Bn = MaterialE(MC, MyW.ConcMatIndex)
        End If
    End Sub

    ''' <summary>
    ''' Thickness (length) of the plate of unit width that has the bending stiffness of wall
    ''' section MyW, t = (12 I)^(1/3) with I the moment of inertia per unit wall length (length^4 /
    ''' length): sheets their own I per length (plus the king piles over the spacing when
    ''' UseKingPile), soldier piles the beam over the spacing, concrete walls the first concrete
    ''' section over the spacing. sOut receives the step.
    ''' </summary>
    Public Function PAR_GEN_WALL_TH(ByRef MyW As MOD_Walls.Wall, ByRef Bn As Double, ByVal UnitSystem As Integer, ByRef MyI As ProjectInformation,
                                    ByRef sOut As String, ByVal sHW As String, ByVal UseKingPile As Boolean, ByVal ShapeType As Integer,
                                    ByRef Winst As MOD_WallTemplate.WallInstance, ByRef P3 As Project3D_Deep) As Double
        Dim S As Double = If(MyW.S > 0, MyW.S, 1.0#)
        Dim C4 As Double = MyI.ConvDX ^ 4
        Dim I As Double
        Select Case MyW.WallType
            Case 1, 8, 9
                I = MyW.Sheet.Ixx * C4
                If UseKingPile Then I += MyW.Beam.Ixx * C4 / S
            Case 0
                I = MyW.Beam.Ixx * C4 / S
            Case Else
                If MyW.Diaphragm IsNot Nothing AndAlso MyW.Diaphragm.Length > 0 AndAlso MyW.Diaphragm(0) IsNot Nothing Then
                    I = MyW.Diaphragm(0).Return_Ixx(True, MyI) * C4 / S
                Else
                    I = MyW.Beam.Ixx * C4 / S
                End If
        End Select
        Dim t As Double = If(I > 0, (12.0# * I) ^ (1.0# / 3.0#), 0.0#)
        sOut = sHW & "Equivalent wall thickness t = (12 I)^(1/3) = " & Math.Round(t, 4) & MyI.UnitL & " (I = " & Math.Round(I, 6) & " " & MyI.UnitL & "4/" & MyI.UnitL & ")"
        Return t
    End Function

    ''' <summary>
    ''' The engine command that applies a pressure on wall WallName varying linearly from P1 at
    ''' elevation EL1 to P2 at EL2 (positive towards the right), for load step LoadStep, with Space
    ''' before it; AboveTop is the height above the wall top up to which the engine keeps the load.
    ''' An empty string for a segment of no length.
    ''' </summary>
    Public Function PAR_AddWallPressure(ByVal EL1 As Double, ByVal EL2 As Double, ByVal P1 As Double, ByVal P2 As Double, ByVal Space As String,
                                        ByVal LoadStep As Integer, ByVal WallName As String, ByVal AboveTop As Double) As String
        If Math.Abs(EL1 - EL2) < 0.000001 Then Return ""
        Dim F As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Return Space & "wallpressure " & WallName & " " & LoadStep.ToString(F) & " " & EL1.ToString(F) & " " & EL2.ToString(F) & " " &
               P1.ToString(F) & " " & P2.ToString(F) & " " & AboveTop.ToString(F) & vbCrLf
    End Function

End Module
