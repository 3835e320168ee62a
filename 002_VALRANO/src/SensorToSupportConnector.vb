''' <summary>
''' Links monitoring sensors to a support (anchor, strut or wale, by ITEM_TAG): each
''' SensorLocationConnection names a sensor, the channel read and a partial factor; CALC_TYPE says
''' how the forces of several sensors combine (0 maximum, 1 average, 2 factored average).
''' </summary>
Friend Class SensorLocationConnection
    Public SensorTag As String = ""
    Public ChannelIndex As Integer = -1
    Public PartialFactor As Double = 1
    ''' <summary>Plan position of the sensor on the support.</summary>
    Public N3 As New sNodeCl
End Class

Friend Enum OBJECT_TYPE
    ANCHOR = 0
    STRUT = 1
    WALE = 2
End Enum

Friend Class SensorToSupportConnector
    Public Name As String
    Public TYPE As OBJECT_TYPE
    Public ITEM_TAG As String = ""
    Public CALC_TYPE As Integer
    Public SENSOR_CONNECT As New List(Of SensorLocationConnection)

    ''' <summary>
    ''' Links channel 0 of sensor SensorTag, with its partial factor, to the support ITEM_TAG (an anchor when the project has
    ''' an anchor of that tag, else a strut): to the support's connector of the list, made when it has none.
    ''' </summary>
    Public Shared Sub Link(ByRef L As List(Of SensorToSupportConnector), ByVal ITEM_TAG As String, ByVal SensorTag As String, ByVal PartialFactor As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim C As SensorToSupportConnector = L.FirstOrDefault(Function(q) q.ITEM_TAG = ITEM_TAG)
        If C Is Nothing Then
            C = New SensorToSupportConnector With {.Name = ITEM_TAG, .ITEM_TAG = ITEM_TAG, .TYPE = If(MOD_Anchors3D.Anchor3D.ReturnIndexFromTag(P3.Anchors3D, ITEM_TAG) >= 0, OBJECT_TYPE.ANCHOR, OBJECT_TYPE.STRUT)}
            L.Add(C)
        End If
        C.SENSOR_CONNECT.RemoveAll(Function(q) q.SensorTag = SensorTag)
        C.SENSOR_CONNECT.Add(New SensorLocationConnection With {.SensorTag = SensorTag, .ChannelIndex = 0, .PartialFactor = PartialFactor})
    End Sub
End Class
