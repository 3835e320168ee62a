''' <summary>
''' A concrete section detailed bar by bar: the outline, the positioned rebars and steel beams,
''' the axial-moment interaction envelope and the drawing of the section.
''' </summary>
Module MOD_ConcreteDetailSection

    Public Structure sNode
        Public X As Double
        Public Y As Double
        Public Sub New(ByVal X As Double, ByVal Y As Double)
            Me.X = X
            Me.Y = Y
        End Sub
    End Structure

    ''' <summary>One bar at (X, Y) (section units, origin at the section centre), its bar, group
    ''' ("TOP", "BOTTOM", "LEFT", "RIGHT" or "Group n" for user layers) and selection state.</summary>
    Public Structure RebarPositioned
        Public X As Double
        Public Y As Double
        Public R As Rebar
        Public GROUP As String
        Public IsSelected As Boolean
        Public IsDetected As Boolean
    End Structure

    ''' <summary>A steel beam embedded in a concrete section, centred at (X, Y).</summary>
    Public Class SteelBeamPositioned
        Public BM As MOD_SteelBeams.SteelBeam
        Public X As Double
        Public Y As Double
        Public Angle As Double
    End Class

    Public Class ConcreteDetailedSection
        Public Outline() As sNode
        Public MyRB() As RebarPositioned
        Public GRP As String = ""
        ''' <summary>Interaction envelope: design moments Menv with their axial loads Nenv
        ''' (compression positive).</summary>
        Public Menv() As Double
        Public Nenv() As Double

        Public Sub SetFromConcreteSection(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Angle As Double, ByVal OptTop As Boolean, ByVal OptSides As Boolean, ByVal OptBot As Boolean,
                                          ByVal View As Integer, ByVal IsBeam As Boolean, ByVal GeneralMode As Integer,
                                          Optional ByRef MCONC() As StructuralMaterial = Nothing, Optional ByRef MREB() As StructuralMaterial = Nothing,
                                          Optional ByRef MyI As ProjectInformation = Nothing)
            Throw New NotImplementedException
        End Sub

        Public Sub GenerateEnvelope(ByRef MREB() As StructuralMaterial, ByRef MCONC() As StructuralMaterial, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef CC As ConcreteCode,
                                    ByVal PHI_GFRP As Double, ByRef MyI As ProjectInformation, Optional ByVal OptUnfactored As Boolean = False)
            Throw New NotImplementedException
        End Sub

        Public Sub DetermineAllowableMomentsFromEnvelope(ByRef Mneg As Double, ByRef Mpos As Double, ByVal P As Double, ByVal OptInterpolate As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub Add_ReinforcementLine(ByRef RL As MOD_ConcreteSections.ReinforcementLayer, ByVal Group As String, ByRef Bars() As RebarPositioned)
            Throw New NotImplementedException
        End Sub

        Public Function SetDrawScale(ByVal X0 As Double, ByVal Y0 As Double, ByVal Height As Double, ByVal Width As Double, ByRef MyI As ProjectInformation) As Double
            Throw New NotImplementedException
        End Function

        Public Sub Draw(ByRef g As Graphics, ByVal OptFill As Boolean, ByVal OptBars As Boolean, ByVal SCL As Double, ByVal X0 As Double, ByVal Y0 As Double, ByRef MyI As ProjectInformation,
                        ByVal Group As String, ByVal View As Integer, ByVal OptDimensions As Boolean, ByVal OptLabels As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawSelectedDetectionPaths(ByRef g As Graphics)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawPositionedRebars(ByRef g As Graphics, ByRef Bars() As RebarPositioned, ByVal OptFill As Boolean, ByVal X0 As Double, ByVal Y0 As Double, ByVal SCL As Double,
                                        ByVal Size As Double, ByRef MyI As ProjectInformation, ByVal MyColor As Color)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawPositionedRebarsRotated(ByRef g As Graphics, ByRef Bars() As RebarPositioned, ByVal OptFill As Boolean, ByVal X0 As Double, ByVal Y0 As Double, ByVal SCLP As Double,
                                               ByVal SCL As Double, ByVal Beta As Double, ByVal MyColor As Color, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawPositionedSteelBeamsRotated(ByRef g As Graphics, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef BMS As List(Of SteelBeamPositioned), ByVal OptFill As Boolean,
                                                   ByVal X0 As Double, ByVal Y0 As Double, ByVal SCLP As Double, ByVal SCL As Double, ByVal ThetaDeg As Double, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub SetDetectionStates(ByVal X As Double, ByVal Y As Double)
            Throw New NotImplementedException
        End Sub

        Public Function ReturnRebarDetectionString() As String
            Throw New NotImplementedException
        End Function
    End Class
End Module
