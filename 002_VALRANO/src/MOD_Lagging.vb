''' <summary>Lagging between soldier piles: the timber and concrete lagging sections, the analysis options and the lagging design.</summary>
Module MOD_Lagging

    ''' <summary>Timber lagging section of thickness Thick.</summary>
    Public Class TimberLagging
        Public Name As String = ""
        Public Thick As Double
        Public Fb As Double
        Public Fv As Double
        Public TimberMat_Index As Integer

        ''' <summary>Takes the allowable bending and shear stresses from the timber material.</summary>
        Public Sub SetProperties(ByRef MyI As ProjectInformation, ByRef M As MOD_Materials.StructuralMaterial)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Concrete lagging: a slab section MySlab spanning between piles, with arching angle ArchAngle (degrees).</summary>
    Public Class ConcreteLagging
        Public Name As String = ""
        Public MySlab As New MOD_RC_Slab.Slab_Section
        Public ArchAngle As Double
    End Class

    ''' <summary>
    ''' Options of the lagging analysis of a wall: pressure reduction for arching, the clear span
    ''' used, and the design factor.
    ''' </summary>
    Public Class LaggingAnalysisSettings
        Public UseArchingReduction As Boolean = True
        Public ReductionFactor As Double = 1.0
        Public UseClearSpan As Boolean = True
        Public MomentCoefficient As Double = 8.0
        Public ShearCoefficient As Double = 2.0

        Public Sub CopyTo(ByRef L2 As LaggingAnalysisSettings)
            Throw New NotImplementedException
        End Sub

        Public Overloads Function Equals(ByRef L2 As LaggingAnalysisSettings) As Boolean
            Throw New NotImplementedException
        End Function

        Public Overloads Function ToString(ByRef DIVS As String) As String
            Throw New NotImplementedException
        End Function

        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef n As Integer, ByRef MyVER As Double)
            Throw New NotImplementedException
        End Sub

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadXML(ByRef node As System.Xml.XmlNode)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>
    ''' Designs the lagging of wall section Wsec in stage MyN: the lagging between the piles carries
    ''' the apparent (total) pressure of the stage, reduced for arching, over the clear span; the
    ''' timber or concrete lagging section is checked in bending and shear (times the driving earth
    ''' factor when UseWfactor).
    ''' </summary>
    Public Sub Lagging_Design(ByRef Wres As WallResults, ByVal MyN As Integer, ByRef ST As Stage, ByRef TimberSections() As TimberLagging, ByRef ConcreteSections() As ConcreteLagging,
                              ByRef MyI As ProjectInformation, ByVal UseWfactor As Boolean, ByVal DriveEarthFactor As Double, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

End Module
