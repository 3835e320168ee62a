''' <summary>Embankment cross-section templates used by the embankments of the 3D model.</summary>
Module MOD_EmbankmentTemplate

    ''' <summary>
    ''' A trapezoidal embankment section: top elevation TOP_EL and width TOP_WIDTH, side slopes
    ''' H:V on the left and right, fill soil SOIL_INDEX (1-based), and an optional wall along it
    ''' (section WallSectionIndex, top at WallTopEL when UseStickUpElevation, embedded
    ''' WallEmbedBelowBase below the base). TAG identifies it.
    ''' </summary>
    Public Class EmbankmentTemplate
        Public TAG As String = ""
        Public NAME As String = "Embankment"
        Public TOP_EL As Double
        Public TOP_WIDTH As Double = 10
        Public SLOPE_LEFT_H As Double = 2
        Public SLOPE_LEFT_V As Double = 1
        Public SLOPE_RIGHT_H As Double = 2
        Public SLOPE_RIGHT_V As Double = 1
        Public SOIL_INDEX As Integer = 1
        Public UseWall As Boolean
        Public WallSectionIndex As Integer
        Public UseStickUpElevation As Boolean
        Public WallTopEL As Double
        Public WallEmbedBelowBase As Double

        ''' <summary>The template of List whose TAG is Tag, or Nothing.</summary>
        Public Shared Function ReturnBasedOnTag(ByVal Tag As String, ByRef List As List(Of EmbankmentTemplate)) As EmbankmentTemplate
            If List Is Nothing Then Return Nothing
            For Each T As EmbankmentTemplate In List
                If T IsNot Nothing AndAlso T.TAG = Tag Then Return T
            Next
            Return Nothing
        End Function

        ''' <summary>A copy of the template; CopyTag keeps the tag, else the copy has none.</summary>
        Public Function Clone(Optional ByVal CopyTag As Boolean = False) As EmbankmentTemplate
            Dim MyClone As EmbankmentTemplate = CType(Me.MemberwiseClone(), EmbankmentTemplate)
            If Not CopyTag Then MyClone.TAG = ""
            Return MyClone
        End Function

        ''' <summary>Width of the base at height H below the top.</summary>
        Public Function BaseWidth(ByVal H As Double) As Double
            Return TOP_WIDTH + H * SLOPE_LEFT_H / SLOPE_LEFT_V + H * SLOPE_RIGHT_H / SLOPE_RIGHT_V
        End Function
    End Class

End Module
