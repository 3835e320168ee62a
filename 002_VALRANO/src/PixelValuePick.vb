''' <summary>
''' Reads a value off a scanned design chart (a bitmap): the chart's sectors are calibrated by an
''' XML file, one PixelValuePick per sector.
''' </summary>
Public Class PixelValuePick
    Public Sub ReadXML(ByVal fileName As String, ByRef sectors() As PixelValuePick)
        Throw New NotImplementedException
    End Sub

    Public Function ReturnValueFromSectorVal(ByVal chart As Image, ByVal sectorValue As Double, ByVal xValue As Double, ByVal yValue As Double, ByRef sectors() As PixelValuePick, ByRef echo As String, ByRef result As Double) As Boolean
        Throw New NotImplementedException
    End Function
End Class
