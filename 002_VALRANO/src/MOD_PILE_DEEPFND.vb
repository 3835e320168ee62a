''' <summary>Deep foundation piles (helical or driven / drilled) of footings, abutments and support elements.</summary>
Module MOD_PILE_DEEPFND

    ''' <summary>The project's non-helical pile sections (the sections of the global project).</summary>
    Public ReadOnly Property NonHelicalSections As List(Of Object)
        Get
            Return MOD_3D_Project.Project3D.NonHelicalSections
        End Get
    End Property

    ''' <summary>Helical_Pile.Type: 1 a single straight (discrete) pile.</summary>
    Public Enum PileType
        Discrete = 1
    End Enum

    ''' <summary>
    ''' A pile: head at (X, Y, Z), inclination Angle (degrees from the horizontal, 90 vertical), free
    ''' length Lfree and bonded / fixed length Lfix, shaft segments Li, helical (section Index into
    ''' the helical sections) or not, installation method PileInstallMethod
    ''' (MOD_PileAnalysisProfile.PileInstallationMethods), Type (1 straight pile), and per-stage
    ''' activity IsActive.
    ''' </summary>
    Public Class Helical_Pile
        Public Name As String = ""
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Angle As Double = 90
        Public Lfree As Double
        Public Lfix As Double = 10
        Public Li As New List(Of MOD_Lsection.Lsection)
        Public isHelical As Boolean = True
        Public Index As Integer
        Public Type As Integer = 1
        Public PileInstallMethod As Integer
        Public IsActive() As Boolean = {True}
        ''' <summary>Depths of the helix plates along the pile from its head (GeneratePlatePositions).</summary>
        Public PlateDepths As New List(Of Double)

        Public Sub GeneratePlatePositions(ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Length of the pile: the sum of its segments, else Lfree + Lfix.</summary>
        Public Function GetLength() As Double
            Throw New NotImplementedException
        End Function

        Public Function GetDiameterBasic(ByVal iSeg As Integer, ByRef MyI As ProjectInformation, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As Double
            Throw New NotImplementedException
        End Function

        Public Sub getembededpilerow_Properties(ByRef EI() As Double, ByRef EA() As Double, ByRef DEPTH() As Double, ByRef Wc() As Double, ByRef Segments As List(Of MOD_Lsection.Lsection),
                                                ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub Redim_InputDataNstages(ByVal nStages As Integer, ByVal OptPreserve As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub AddStage(ByVal iStage As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub CopyStage(ByVal i1 As Integer, ByVal i2 As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub DeleteStage(ByVal MyN As Integer, ByVal nST As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub CopySupport(ByRef P1 As Helical_Pile, ByRef P2 As Helical_Pile, ByVal CopyInput As Boolean, ByVal CopyStages As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub Draw(ByRef g As Graphics, ByRef H As MOD_Helical.Helical_Anchor, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                        ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font)
            Throw New NotImplementedException
        End Sub

        Public Sub drawNH(ByRef g As Graphics, ByRef NonHelicalSections As List(Of Object), ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                          ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font,
                          ByVal OptB1 As Boolean, ByVal OptB2 As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawDimensions(ByRef g As Graphics, ByRef H As MOD_Helical.Helical_Anchor, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                                  ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font)
            Throw New NotImplementedException
        End Sub

        Public Sub drawdimensionsNH(ByRef g As Graphics, ByRef NonHelicalSections As List(Of Object), ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                                    ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
