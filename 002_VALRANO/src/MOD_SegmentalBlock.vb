''' <summary>Segmental (stacked) block walls: the blocks of a gravity wall and their per-stage results.</summary>
Module MOD_SegmentalBlock

    ''' <summary>A rectangular notch b1 x h1 (section units) cut out of one corner of a block.</summary>
    Public Class BlockCope
        Public HasCope As Boolean
        Public b1 As Double
        Public h1 As Double

        Public Function Clone() As BlockCope
            Return CType(Me.MemberwiseClone(), BlockCope)
        End Function
    End Class

    ''' <summary>
    ''' One block of a stacked wall: height h and bottom width b (length units), top width Btop,
    ''' Offset from the block below and OffsetTop (slant of the left face over the block height) in
    ''' section units (times ConvDX gives length), unit weight gamma, interface friction angle PHI
    ''' (degrees) and shear key capacity ShearKeyCap (force per length). PT is the block outline once
    ''' positioned (PositionBlockList), closed, clockwise from the bottom-left corner.
    ''' </summary>
    Public Class SegmentalBlock
        Public Name As String = ""
        Public h As Double = 1
        Public b As Double = 1
        Public Btop As Double = 1
        Public Offset As Double
        Public OffsetTop As Double
        Public gamma As Double
        Public PHI As Double = 30
        Public ShearKeyCap As Double
        Public CopeTopR As New BlockCope
        Public CopeBottomL As New BlockCope
        Public CopeBottomR As New BlockCope
        Public PT As New List(Of Dpoint)

        Public Function Clone() As SegmentalBlock
            Throw New NotImplementedException
        End Function

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public ReadOnly Property RightSideXmin As Double
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public Sub RotateCoordinates(ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
            Throw New NotImplementedException
        End Sub

        Public Sub Draw(ByRef g As Graphics, ByRef P As Pen, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting)
            Throw New NotImplementedException
        End Sub

        Public Function WnetBlock(ByVal x As Double, ByVal y As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Function AssemblePointsFromStack(ByRef L As List(Of SegmentalBlock), ByVal Xo As Double, ByVal Yo As Double, ByVal Theta As Double, ByRef MyI As ProjectInformation, ByVal TopEL As Double) As List(Of Dpoint)
            Throw New NotImplementedException
        End Function

        Public Shared Sub PositionBlockList(ByRef L As List(Of SegmentalBlock), ByVal Xo As Double, ByVal Yo As Double, ByVal Theta As Double, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Shared Function WeightAndCentroid(ByRef L As List(Of SegmentalBlock), ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of SegmentalBlock), ByVal ElementName As String)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub ReadXMLlist(ByRef xn As System.Xml.XmlNode, ByRef L As List(Of SegmentalBlock))
            Throw New NotImplementedException
        End Sub

        Public Shared Function WriteSegmentBlockXMLstring(ByRef L As List(Of SegmentalBlock)) As String
            Throw New NotImplementedException
        End Function

        Public Shared Sub readXMLStringSegmentBlocks(ByVal s As String, ByRef L As List(Of SegmentalBlock))
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Stability results of the wall above one block, for one stage.</summary>
    Public Structure BlockStageResult
        Public FSrot As Double
        Public FSslide As Double
        Public q_L As Double
        Public q_R As Double
    End Structure

    ''' <summary>Results of the wall above one block, by stage (RES(stage)).</summary>
    Public Class BlockStageGroupResults
        Public RES() As BlockStageResult = {}

        Public Sub Resize(ByVal n As Integer)
            ReDim Preserve RES(n)
        End Sub

        Public Sub PassFromStage(ByRef ST As Stage, ByRef R As RT_Wall, ByVal MyN As Integer)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
