''' <summary>
''' Estimates strain-dependent soil stiffness for each construction stage and turns it into
''' stiffness multipliers. For each stage, a shear strain is derived from the stage's maximum
''' settlement and from the wall or surface height. Soils with SpringType 3 get a modulus reduced
''' from Go by that strain, kept no lower than their base E. SetEratiosForAllStages runs settlement
''' calculations for stages that lack them, fills a soil-by-stage modulus table and divides it by
''' each soil's E. SetNLengineSTIFFACcommands then reads one stage column of that ratio table and
''' emits a command for each eligible layer.
''' </summary>
Module MOD_HSsmall
    Public Class HSsmall_Calculator

        ''' <summary>
        ''' Shear modulus drops with strain as Go/(1 + 0.385*gStrain/g70), then E = 2G(1+v). At
        ''' gStrain = g70, G = Go/1.385. Strain and g70 must be in the same units.
        ''' </summary>
        Public Function HSsmall_EatShearStrain(ByRef gStrain As Double, ByRef S As MODsoils.Soil) As Double
            Dim Ge As Double = S.Go / (1.0# + 0.385 * gStrain / S.g70)
            HSsmall_EatShearStrain = 2.0# * Ge * (1.0# + S.v)
        End Function

        Public Function SetNLengineSTIFFACcommands(
  ByRef MyN As Integer,
  ByRef Lsi() As Integer,
  ByVal Eratios(,) As Double,
  ByRef MySoils() As MODsoils.Soil,
  ByRef tempSPACE As String,
  ByRef MyB As MOD_BoringClass.Boring,
  ByRef LayerBaseDes As String) As String

            Dim UU As Integer
            Dim i As Integer
            Dim L1 As Integer
            UU = Lsi.GetUpperBound(0)
            ' Lsi holds a soil index for each layer position. The position i goes to the command
            ' builder, while L1 is the row in Eratios and MySoils.
            For i = 0 To UU
                L1 = Lsi(i)
                ' Only SpringType 3 soils with a positive ratio at stage MyN produce a command, so
                ' the zeros that SetEratios leaves where no reduced modulus exists are skipped. If
                ' nothing qualifies, the result stays Nothing.
                If MySoils(L1).SpringType = 3 And Eratios(L1, MyN) > 0.0# Then
                    Dim MyPar As MOD_PARATIE.SOIL_CHANGE
                    MyPar.VAL = Math.Round(Eratios(L1, MyN), 5)
                    Dim ref1 As String = MOD_PARATIE.PAR_CHANGEcommand_STIFAC(MyB, i, MyPar, LayerBaseDes)
                    ' Each command is prefixed by tempSPACE and appended in layer order.
                    SetNLengineSTIFFACcommands = SetNLengineSTIFFACcommands & tempSPACE & ref1
                End If
            Next i
        End Function

        Public Sub SetEratiosForAllStages(
    ByRef ST As List(Of MOD_StageClass.Stage),
    ByRef ERatios(,) As Double,
    ByRef MySoils() As MODsoils.Soil,
    ByRef MyW As MOD_WallTemplate.WallResults,
    ByRef DS As MOD_DesignSectionClass.DesignSection,
    ByRef Windex As Integer,
    ByRef MyB As MOD_BoringClass.Boring,
    ByRef SoilCodeIndex1 As Integer,
    ByRef MyWi As MOD_WallTemplate.WallInstance,
    ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim Esoil(,) As Double
            ' SetForAllStages must run first, because SetEratios takes its array dimensions from
            ' the Esoil table it fills.
            SetForAllStages(ST, Esoil, MySoils, MyW, DS, Windex, MyB, SoilCodeIndex1, MyWi, P3)
            SetEratios(ERatios, Esoil, MySoils)
        End Sub
        Private Sub SetEratios(ByRef Eratios(,) As Double, ByRef Esoil(,) As Double, ByRef MySoils() As MODsoils.Soil)
            Dim xU As Integer = Esoil.GetUpperBound(0)
            Dim yU As Integer = Esoil.GetUpperBound(1)
            ' ReDim discards earlier content, so cells left unset stay 0. This happens where Esoil
            ' is -1 or the soil E is not positive. Example: an Esoil of 30000 with an E of 10000
            ' gives a ratio of 3.
            ReDim Eratios(xU, yU)
            Dim i As Integer
            Dim j As Integer
            For i = 0 To xU
                For j = 0 To yU
                    If Esoil(i, j) > 0.0# And MySoils(i).E > 0.0# Then
                        Eratios(i, j) = Esoil(i, j) / MySoils(i).E
                    End If
                Next j
            Next i
        End Sub

        Public Sub SetForAllStages(
    ByRef ST As List(Of MOD_StageClass.Stage),
    ByRef Esoil(,) As Double,
    ByRef MySoils() As MODsoils.Soil,
    ByRef MyW As MOD_WallTemplate.WallResults,
    ByRef DS As MOD_DesignSectionClass.DesignSection,
    ByRef Windex As Integer,
    ByRef MyB As MOD_BoringClass.Boring,
    ByRef SoilCodeIndex1 As Integer,
    ByRef MyWi As MOD_WallTemplate.WallInstance,
    ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim X As Integer
            Dim U As Integer = ST.Count - 1
            Dim i As Integer
            Dim UU As Integer = MySoils.GetUpperBound(0)
            ' Esoil is indexed by (soil, stage).
            ReDim Esoil(UU, U)
            Dim userC As MOD_SoilCodes.General_SoilCode
            Dim outF As String
            Dim myVAL As Boolean
            Dim TempE(UU) As Double
            For X = 0 To U

                If ST(X).SETTL_Calculated = False Then

                    ' Settlements are calculated only for stages not yet done. Clough_Factors
                    ' stays True afterwards, while the Clough spring flag is restored to its prior
                    ' value after the call.
                    DS.Return_TempUserCode(X, SoilCodeIndex1, userC)
                    ST(X).Clough_Factors = True
                    myVAL = ST(X).SETTL_Spring_Clough
                    ST(X).SETTL_Spring_Clough = True  ' In case this is ever set to false and this displacement is on a sheetpile say, then the excavator spring stiffness is based on an infinte Ep, thus distributing force all the way to base.  If you set Ep=200,000 you get the same
                    STORER_SETTLEMENTS(X, MyW, ST(X), DS.Supports, MyB, Windex, DS.ProjectInfo.UnitSystem,
                      MySoils, userC, DS, DS.UseCustomLineMode, outF, vbTab, False, ST(X).MyXML, MyWi, -1, P3)
                    ST(X).SETTL_Spring_Clough = myVAL
                End If
                ' SetSoilE resizes TempE itself, and the result is then copied into column X.
                SetStageEsoils(ST(X), P3.GeneralInfo, TempE, MySoils)
                For i = 0 To UU
                    Esoil(i, X) = TempE(i)
                Next i
            Next X
        End Sub

        Public Sub SetStageEsoils(
    ByRef ST As MOD_StageClass.Stage,
    ByRef MyI As MODprojectInfo.ProjectInformation,
    ByRef Esoils() As Double,
   ByRef MySoils() As MODsoils.Soil
    )

            Dim Smax As Double = ST.SETTL_Max

            ' The shear strain estimate starts at 4/3 of the stage's maximum settlement and is
            ' normalized by a length below.
            Dim gamma_max As Double = 4.0# / 3.0# * Smax

            Dim gamma As Double

            ' DY is the absolute height difference between the last left surface point and the
            ' first right surface point.
            Dim DY As Double = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y) - Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)

            ' The divisor is the larger of the active wall height and 1.8 times DY. Example with
            ' ConvDX = 1: Smax 3 gives gamma_max 4, and an active height of 10 with DY 4 gives
            ' max(10, 7.2) = 10, so gamma is 0.4.
            gamma = gamma_max * MyI.ConvDX / Math.Max(ST.WallTopActive - ST.WallBottomActive, 1.8 * DY)

            ' With no level difference across the wall, the strain is zeroed, so SetSoilE marks
            ' every soil -1 and this stage yields no ratios or commands.
            If DY = 0.0# Then
                gamma = 0.0#
            End If


            SetSoilE(Esoils, MySoils, gamma)

        End Sub

        Public Sub SetSoilE(ByRef Esoil() As Double, ByRef MySoils() As MODsoils.Soil, ByRef gamma As Double)
            ReDim Esoil(MySoils.GetUpperBound(0))
            Dim iL As Integer
            ' The loop starts at 1, so Esoil(0) keeps the 0 from ReDim and never gets a ratio.
            For iL = 1 To MySoils.GetUpperBound(0)
                If MySoils(iL).SpringType = 3 And gamma > 0.0# Then '  we actually need to estimate gamma so far we only do a standard condition
                    Esoil(iL) = HSsmall_EatShearStrain(gamma, MySoils(iL))
                    ' The modulus is floored at the base E, so every computed ratio is at least 1.
                    Esoil(iL) = Math.Max(Esoil(iL), MySoils(iL).E)
                Else
                    Esoil(iL) = -1.0#
                End If
            Next iL
        End Sub

    End Class
End Module
