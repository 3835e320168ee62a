' Groundwater of the design-section stages: water levels, pore pressures and the water pressures on the walls.
Module MODwater

    ''' <summary>Surcharge type of a water load (Surcharge.Type).</summary>
    Public Const WaterSurcharge As Integer = 5

    ''' <summary>Water of the whole section: unit weight g and the dewatering option.</summary>
    Public Structure GroundWater
        Public g As Double
        Public OptionDewaterOnBothSides As Boolean
    End Structure

    ''' <summary>
    ''' Water of one stage: Z behind the wall (driving side), Zexc on the excavation side, or a
    ''' custom water surface.
    ''' </summary>
    Public Class GroundWaterStageData
        Public Z As Double
        Public Zexc As Double
        Public Dexc As Double
        Public Mode As Integer = 1
        Public Type As Integer
        Public CustomSurface As New SurfaceLine
        Public UseCustomSurface As Boolean
        Public IsTidal As Boolean
        Public UseLining As Boolean
        Public UpdatePressures As Boolean = True
        Public ConstantHead As Boolean
        Public UsePorePressureLines As Boolean

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadFromXML(ByRef wn As System.Xml.XmlNodeList)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Water elevation at X in stage MyN; WLindx gets the water zone (0 behind wall 1, 1 in front, 2 behind the right wall).</summary>
    Public Function Water_EL(ByVal MyN As Integer, ByVal X As Double, ByRef DS As DesignSection, Optional ByRef WLindx As Integer = 0) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>Water elevation at X from a stage's water data, for a wall at WallX.</summary>
    Public Function Water_EL(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal WallX As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function Y_water(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal WallX As Double) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>Hydrostatic water pressure at (X, Y, Z) of stage MyN (Z the elevation).</summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyWinst As Object, ByRef MyST As Object, ByRef MySTF As Object,
                                 ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation,
                                 ByRef DS As DesignSection, ByRef MyW As Object, ByRef P3 As Object) As Double
        Throw New NotImplementedException
    End Function

    Public Function Water_U(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal Y As Double, ByVal WallX As Double,
                            ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection) As Double
        Throw New NotImplementedException
    End Function

    Public Function Water_LineF(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyWinst As Object, ByRef MyST As Object,
                                ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal LF As Double, ByVal MyU As Integer,
                                ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef MyW As Object, ByRef P3 As Object, ByRef MySTF As Object) As Double
        Throw New NotImplementedException
    End Function

    Public Function Water_between_two_points(ByRef DS As DesignSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y1 As Double, ByVal Y2 As Double,
                                             ByRef Zwater As Double, ByRef P3 As Object) As Double
        Throw New NotImplementedException
    End Function

    Public Sub Set_GroundWaterEL(ByRef GW As GroundWater, ByVal FromStage As Integer, ByVal ToStage As Integer, ByRef DS As DesignSection, ByVal Windex As Integer)
        Throw New NotImplementedException
    End Sub

    Public Sub CopyWater(ByRef W1 As GroundWater, ByRef W2 As GroundWater, ByVal CopyWeight As Boolean, ByVal CopyOptions As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub PassLeftZSideWaterToRightZexc(ByRef S As List(Of Stage), ByRef Sprev As List(Of Stage))
        Throw New NotImplementedException
    End Sub

    Public Sub Pass_LininingBooleansOnModeL(ByRef DS As DesignSection)
        Throw New NotImplementedException
    End Sub

    Public Sub Calculate_WaterPressures(ByVal MyN As Integer, ByRef MyW As Object, ByRef MyST As Object, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring,
                                        ByRef MyI As ProjectInformation, ByRef MySoils() As Soil, ByRef tempUserCode As Object, ByRef DS As DesignSection,
                                        ByRef UseCustomLineMode As Boolean, ByRef MyWinst As Object, ByVal RecordXML As Boolean, ByRef MyScratch As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    Public Sub Calculate_WaterPressures_2WALLS(ByVal MyN As Integer, ByRef MyW As Object, ByRef MyST As Object, ByRef MyST2 As Object,
                                               ByRef GWT As GroundWaterStageData, ByRef GWT2 As GroundWaterStageData, ByRef MyB As Boring, ByVal Windex As Integer,
                                               ByRef MyI As ProjectInformation, ByRef MySoils() As Soil, ByRef tempUserCode As Object, ByRef DS As DesignSection,
                                               ByRef UseCustomLineMode As Boolean, ByVal RecordXML As Boolean, ByRef MyScratch As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    Public Sub Place_NetWaterPressuresToWall(ByVal MyN As Integer, ByRef MyW As Object, ByVal MyDrSide As Integer, ByVal F_WaterDR As Double,
                                             ByVal F_WaterRES As Double, ByVal UseNetWater As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub Set_StandardGWTboundary(ByRef Pw(,) As GroundWaterPoint, ByVal i As Integer, ByVal j As Integer, ByVal H As Double)
        Throw New NotImplementedException
    End Sub

    Public Function FlowQuantity(ByRef Pw(,) As GroundWaterPoint, ByVal i1 As Integer, ByVal i2 As Integer, ByRef Ny_A() As Integer) As Double
        Throw New NotImplementedException
    End Function

    Public Sub WaterFlow_InsertBoundaryPointsAtLayers(ByRef MyB As Boring, ByRef Pw(,) As GroundWaterPoint, ByRef MyI As ProjectInformation)
        Throw New NotImplementedException
    End Sub

End Module
