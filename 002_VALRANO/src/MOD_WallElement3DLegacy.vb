Module MOD_WallElement3DLegacy

    Public Class WallElement3D

        Public Name As String
        ''' <summary>
        ''' Created empty, so segments can be added without a null check.
        ''' </summary>
        Public Segments As New List(Of WallTemplateWithLengths)
        Public Location As New TemplateOffset
        Public LocationRef As New TemplateOffset 'this dictates the rotation of the object respect to the shape
        'it is always defined as the vertical bounding box of the shape polygon

        Public Sub SetActualLocation()

        End Sub

    End Class

    Public Class WallTemplateWithLengths

        Public Name As String
        ''' <summary>
        ''' Lstart and Lend are measured in the same positive downstream direction, so Lend should
        ''' not be smaller than Lstart.
        ''' </summary>
        Public Lstart As Double
        Public Lend As Double 'this will be the end coordinate of the template on the Sheet pile wall
        'this Lstart and Lend define the placement of the template in the longitudinal direction of the wall
        'the Lstart and Lend are ALWAYS measured positive downstream of the wall alignment
        Public WallTemplateTag As String
        ''' <summary>
        ''' Held as a String, not as a numeric index.
        ''' </summary>
        Public WallTemplateIndex As String  'contains the tag of the wall so that it would be easy to identify the wall based on the walltypetag

        Public Offset As New TemplateOffset

    End Class

    Public Class WallTemplate
        ''' <summary>
        ''' All three lists start empty, so a template may hold any mix of concrete, beam and sheet
        ''' sections.
        ''' </summary>
        Public ConcSecs As New List(Of ConcreteSectionTemplate)
        Public Beams As New List(Of SteelBeamTemplate)
        Public Sheets As New List(Of SheetPileTemplate)

        Public WallSectionRef As Integer
        Public Description As String

    End Class

    Public Class TemplateOffset
        Public IsWorld As Boolean
        Public Rotation As Double
        Public x As Double
        Public y As Double
        Public z As Double
    End Class


    Public Class ConcreteSectionTemplate

        Public ConcSec As New ConcreteSection(0)
        Public ConcDet As New ConcreteDetailedSection
        Public Offset As New TemplateOffset

    End Class

    'this is not currently translated for draft cross-sections
    Public Class SheetPileTemplate
        ''' <summary>
        ''' MySheet and MyPoly start as Nothing. Only Offset is created with the template.
        ''' </summary>
        Public MySheet As SheetPile
        Public MyPoly As sPolygonCl
        Public SectionArrange As Integer
        Public Offset As New TemplateOffset

    End Class

    Public Class SteelBeamTemplate

        ''' <summary>
        ''' MyBeam starts as Nothing. Only Offset is created with the template.
        ''' </summary>
        Public MyBeam As SteelBeam
        Public Offset As New TemplateOffset

    End Class

End Module
