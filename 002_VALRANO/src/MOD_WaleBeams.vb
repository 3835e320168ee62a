''' <summary>Wale beams of a design section and the wale (box and ring) supports.</summary>
Module MOD_WaleBeams

    ''' <summary>The wale supports of the project (box wales Type 0, ring walers Type 1).</summary>
    Public WaleSupports As New List(Of WaleSupport)

    ''' <summary>
    ''' A wale support: a box wale (Type 0, width B and length L) or a ring waler (Type 1) with
    ''' the waler section SectionIndex (into the wale sections, or the hydraulic walers when
    ''' UseHydraulicWalers).
    ''' </summary>
    Public Class WaleSupport
        Public Name As String
        Public Type As Integer
        Public RadiusType As Integer
        Public SectionIndex As Integer
        Public UseHydraulicWalers As Boolean
        Public B As Double
        Public L As Double

        ''' <summary>Copies this support into W.</summary>
        Public Sub Copy(ByRef W As WaleSupport)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Lateral spring stiffness (force / length / length of wall) the support gives the wall.</summary>
        Public Function ReturnEquivalentLateralSpringStiffness(ByRef MyI As ProjectInformation, ByRef WaleSections() As WaleSection, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef Key As String, ByRef P3 As Project3D_Deep) As Double
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>A wale beam of a design section at (x, z) on wall Wallindex, carried by support Supportindex.</summary>
    Public Class WaleBeam
        Public Index As Integer
        Public x As Double
        Public z As Double
        Public Angle As Double
        Public Wallindex As Integer
        Public Supportindex As Integer
        Public WalerSectionType As Integer
        Public IsActive() As Boolean
        Public StressCheck() As Double

        Public Sub SolveWaleBeams(ByRef WB As List(Of WaleBeam), ByRef DS As DesignSection, ByRef WaleSections() As WaleSection, ByRef CodeCounter As Integer, ByVal DSindex As Integer,
                                  ByRef SC As Steel_Code, ByRef CC As ConcreteCode, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
