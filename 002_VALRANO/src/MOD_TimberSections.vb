''' <summary>Timber member sections (struts and walers) and the member check parameters.</summary>
Module MOD_TimberSections

    ''' <summary>
    ''' One timber section: rectangular (SectionType 0, b × D) or round (1, diameter D); A its
    ''' area (UnitA), TimbMatIndex the timber material.
    ''' </summary>
    Public Class TimberSection
        Public Name As String
        Public SectionType As Integer
        Public D As Double
        Public b As Double
        Public A As Double
        Public TimbMatIndex As Integer
        Public GradeType As Integer
        Public WoodType As Integer

        ''' <summary>Moment of inertia about the strong axis (UnitI).</summary>
        Public Function ReturnIxx() As Double
            If SectionType = 1 Then Return Math.PI * D ^ 4 / 64.0#
            Return b * D ^ 3 / 12.0#
        End Function

        Public Function ReturnE(ByRef MyI As ProjectInformation, ByRef Timber() As StructuralMaterial) As Double
            If Timber Is Nothing OrElse TimbMatIndex < 0 OrElse TimbMatIndex > Timber.GetUpperBound(0) Then Return 0
            Return Timber(TimbMatIndex).E * MyI.ConvFY / MyI.ConvDX ^ 2
        End Function

        Public Function ReturnEI(ByRef MyI As ProjectInformation, ByRef Timber() As StructuralMaterial) As Double
            Return ReturnE(MyI, Timber) * ReturnIxx() * MyI.ConvDX ^ 4
        End Function

        ''' <summary>Weight per length of the member (UnitWDL).</summary>
        Public Function GetWeight(ByRef Timber() As StructuralMaterial, ByRef MyI As ProjectInformation) As Double
            If Timber Is Nothing OrElse TimbMatIndex < 0 OrElse TimbMatIndex > Timber.GetUpperBound(0) Then Return 0
            Dim Area As Double = If(A > 0, A, If(SectionType = 1, Math.PI * D * D / 4.0#, b * D))
            Return Area * MyI.ConvDX ^ 2 * Timber(TimbMatIndex).g
        End Function

        ''' <summary>The edited sections (the editor's list of objects) become the section list L.</summary>
        Public Shared Sub PassFromObjectToList(ByRef Objs As List(Of Object), ByRef L As List(Of TimberSection))
            If Objs Is Nothing Then Exit Sub
            If L Is Nothing Then L = New List(Of TimberSection)
            L.Clear()
            For Each O As Object In Objs
                Dim T As TimberSection = TryCast(O, TimberSection)
                If T IsNot Nothing Then L.Add(T)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Parameters and results of a member check: unbraced lengths Lx, Ly, Lb, Ltotal, effective
    ''' length factors Kx, Ky, Cb and Cm factors, the load angles, and the capacities found
    ''' (Pa axial, MaX / MaY moment, VcapXX / VcapYY shear) with the check ratios.
    ''' </summary>
    Public Structure Beam_Check
        Public Lx As Double
        Public Ly As Double
        Public Lb As Double
        Public Ltotal As Double
        Public Kx As Double
        Public Ky As Double
        Public Cb As Double
        Public CmX As Double
        Public CmY As Double
        Public AnA As Double
        Public AnB As Double
        Public UseAngleA As Boolean
        Public IncludeWeight As Boolean
        Public Pa As Double
        Public MaX As Double
        Public MaY As Double
        Public VcapXX As Double
        Public VcapYY As Double
        Public StressCheck As Double
        Public StressCheckV As Double
    End Structure

End Module
