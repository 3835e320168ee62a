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
End Class
