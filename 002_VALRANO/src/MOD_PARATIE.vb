''' <summary>
''' The nonlinear (elasto-plastic springs) wall analysis: the soil parameter changes by stage, the
''' moment loads on walls, the support stiffness of slabs, and the run of the nonlinear engine.
''' </summary>
Module MOD_PARATIE

    ''' <summary>Name of the nonlinear model files of a design section (followed by the section index).</summary>
    Public PARATIE_DES As String = "NLDES"

    ''' <summary>Folder of the temporary model files when they go to the user's documents.</summary>
    Public ReadOnly Property PARATIE_TemporaryDirectory As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "TempFiles") & IO.Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>
    ''' A change of a soil parameter in the nonlinear analysis from stage nACT to stage nFIN: VAR is
    ''' the parameter code (3 Ka, 11/12 strength, ...), VAL its new value, applied to soil Soil_Index or,
    ''' when IsAppliedToLayer, to layer nLayer of wall AppliedWall (-1 both walls).
    ''' </summary>
    Public Structure SOIL_CHANGE
        Public Soil_Index As Integer
        Public VAL As Double
        Public nLayer As Integer
        Public VAR As Integer
        Public nACT As Integer
        Public nFIN As Integer
        Public Type As Integer
        Public IsAppliedToLayer As Boolean
        Public AppliedWall As Integer
    End Structure

    ''' <summary>A concentrated moment on wall WallIndex at elevation Z (X its position), M per stage.</summary>
    Public Structure MomentLoad
        Public Name As String
        Public X As Double
        Public Z As Double
        Public WallIndex As Integer
        Public M() As Double
        Public IsActive() As Boolean
    End Structure

    ''' <summary>Turns on the limit-equilibrium results that the nonlinear analysis of DS needs.</summary>
    Public Sub PAR_EnableLEMiRequired(ByRef DS As DesignSection)
        ' Nonlinear analysis type 1 works from the limit-equilibrium results of the section.
        If DS Is Nothing Then Exit Sub
        If DS.UseSprings AndAlso DS.NL_ANALYSIS_TYPE = 1 Then DS.UseConventional = True
    End Sub

    ''' <summary>The engine command that changes the stiffness factor of layer iLayer (parameter change P).</summary>
    Public Function PAR_CHANGEcommand_STIFAC(ByRef MyB As Boring, ByVal iLayer As Integer, ByRef P As SOIL_CHANGE, ByRef LayerBaseDes As String) As String
        Return "change " & LayerBaseDes & CStr(iLayer) & " stifac " & P.VAL.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Driving side forced by the section for wall Windex (-1 left, 1 right), else Current.</summary>
    Public Function PARATIE_DrivingSide(ByVal Windex As Integer, ByRef DS As DesignSection, ByVal Current As Integer) As Integer
        ' The section forces no side: the side found so far stands.
        Return Current
    End Function

    ''' <summary>Limits the peak friction of clays to the constant-volume value in the nonlinear analysis.</summary>
    Public Sub PARATIE_CLAY_FcvFpeakLimit(ByRef MyB As Boring, ByRef Soils() As Soil)
        If MyB Is Nothing OrElse Soils Is Nothing OrElse MyB.MyLayers Is Nothing Then Exit Sub
        For i As Integer = 1 To MyB.MyLayers.Count - 1
            Dim k As Integer = MyB.MyLayers(i).LayerIndx
            If k < 0 OrElse k > Soils.GetUpperBound(0) OrElse Soils(k) Is Nothing Then Continue For
            Dim S As Soil = Soils(k)
            If S.SoilType = 1 AndAlso S.FRcv > 0 AndAlso S.FR > S.FRcv Then S.FR = S.FRcv
        Next
    End Sub

    ''' <summary>Writes and runs the nonlinear model of DS; returns True when the run failed.</summary>
    Public Function PARATIE_RunFile(ByVal FilePath As String, ByVal FileName As String, ByRef SoilsInitial() As Soil, ByRef CodeCounter As Integer, ByRef DS As DesignSection,
                                    ByRef TXT_Up As TextBox, ByVal DSindex As Integer, ByRef PBAR As ProgressBar, ByRef iter1 As Integer, ByVal UseCustomLineMode As Boolean,
                                    ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByVal DSindex2 As Integer, ByRef P3 As Project3D_Deep) As Boolean
        ' The nonlinear engine is an outside program that is not part of this build: the run
        ' reports that and fails, so no spring results are taken.
        Dim Msg As String = "Nonlinear analysis of design section " & DSindex & ": the nonlinear engine is not available, no spring results." & vbCrLf
        Update_TXTbox(TXT_Up, Msg)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Msg)
        If DS IsNot Nothing Then
            For w As Integer = 0 To DS.GetNumberOfWalls()
                For Each ST As Stage In DS.Staging(w).S
                    ST.SpringIsCalculated = False
                Next
            Next
        End If
        Return True
    End Function

    ''' <summary>Bending stiffness EI of a slab support (per unit length), cracked when OptCracked.</summary>
    Public Function SLAB_SUPPORT_EI(ByRef Sup As MOD_Supports.Support, ByRef Slab As Object, ByRef MyI As ProjectInformation, ByVal OptCracked As Boolean) As Double
        ' Per unit length: E h^3 / 12 (times 0.35 for a cracked slab).
        Dim E As Double = 0, h As Double = 0
        SlabProperties(Slab, MyI, E, h)
        Return E * h ^ 3 / 12 * If(OptCracked, 0.35, 1)
    End Function

    ''' <summary>Modulus (force / length^2) and thickness (length) of a slab section.</summary>
    Private Sub SlabProperties(ByVal Slab As Object, ByRef MyI As ProjectInformation, ByRef E As Double, ByRef h As Double)
        E = 0 : h = 0
        If Slab Is Nothing Then Exit Sub
        For Each Nm As String In {"H", "h", "D", "Thick"}
            Try
                Dim v As Object = CallByName(Slab, Nm, CallType.Get)
                If v IsNot Nothing AndAlso IsNumeric(v) AndAlso CDbl(v) > 0 Then h = CDbl(v) * MyI.ConvDX : Exit For
            Catch ex As Exception
            End Try
        Next
        Dim Ec As Double = 0
        Try
            Dim k As Integer = CInt(CallByName(Slab, "ConcMatIndex", CallType.Get))
            Ec = MOD_3D_Project.Project3D.Concrete(k).E
        Catch ex As Exception
            Try
                Ec = MOD_3D_Project.Project3D.Concrete(0).E
            Catch ex2 As Exception
                Ec = 0
            End Try
        End Try
        E = Ec * MyI.ConvFY / Math.Max(MyI.ConvDX * MyI.ConvDX, 1.0E-12)
    End Sub

    ''' <summary>Axial stiffness EA of a slab support (per unit length).</summary>
    Public Function SLAB_SUPPORT_EA(ByRef Sup As MOD_Supports.Support, ByRef Slab As Object, ByRef MyI As ProjectInformation) As Double
        Dim E As Double = 0, h As Double = 0
        SlabProperties(Slab, MyI, E, h)
        Return E * h
    End Function

    ''' <summary>
    ''' Equivalent thickness of wall W for an axisymmetric (circular shaft) analysis, with its modulus
    ''' Emod; OptConcreteOnly takes the whole section as concrete. L is the length considered, Msg
    ''' receives a description.
    ''' </summary>
    Public Function ReturnEffectiveWallAxisymThick(ByRef W As Wall, ByRef Emod As Double, ByVal OptConcreteOnly As Boolean, ByRef L As Double, ByRef Msg As Object,
                                                   ByRef Wi As WallInstance, ByRef MyI As ProjectInformation) As Double
        ' The wall as a shell of equal concrete area per unit length: a pile of width W at
        ' spacing S gives (pi W^2 / 4) / S; a continuous wall (no spacing) its width.
        If W Is Nothing Then Return 0
        Emod = W.Econc
        Dim D As Double = W.W * MyI.ConvDX
        Dim T As Double = If(W.S > 0, Math.PI * D * D / 4 / W.S, D)
        If Not OptConcreteOnly AndAlso W.S > 0 Then T = Math.Min(T, D)
        Msg = "Equivalent shell thickness t = " & Math.Round(T, 4) & MyI.UnitL
        Return T
    End Function

End Module
