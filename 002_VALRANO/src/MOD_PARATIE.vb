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
        Throw New NotImplementedException
    End Sub

    ''' <summary>The engine command that changes the stiffness factor of layer iLayer (parameter change P).</summary>
    Public Function PAR_CHANGEcommand_STIFAC(ByRef MyB As Boring, ByVal iLayer As Integer, ByRef P As SOIL_CHANGE, ByRef LayerBaseDes As String) As String
        Throw New NotImplementedException
    End Function

    ''' <summary>Driving side forced by the section for wall Windex (-1 left, 1 right), else Current.</summary>
    Public Function PARATIE_DrivingSide(ByVal Windex As Integer, ByRef DS As DesignSection, ByVal Current As Integer) As Integer
        Throw New NotImplementedException
    End Function

    ''' <summary>Limits the peak friction of clays to the constant-volume value in the nonlinear analysis.</summary>
    Public Sub PARATIE_CLAY_FcvFpeakLimit(ByRef MyB As Boring, ByRef Soils() As Soil)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Writes and runs the nonlinear model of DS; returns True when the run failed.</summary>
    Public Function PARATIE_RunFile(ByVal FilePath As String, ByVal FileName As String, ByRef SoilsInitial() As Soil, ByRef CodeCounter As Integer, ByRef DS As DesignSection,
                                    ByRef TXT_Up As TextBox, ByVal DSindex As Integer, ByRef PBAR As ProgressBar, ByRef iter1 As Integer, ByVal UseCustomLineMode As Boolean,
                                    ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByVal DSindex2 As Integer, ByRef P3 As Project3D_Deep) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>Bending stiffness EI of a slab support (per unit length), cracked when OptCracked.</summary>
    Public Function SLAB_SUPPORT_EI(ByRef Sup As MOD_Supports.Support, ByRef Slab As Object, ByRef MyI As ProjectInformation, ByVal OptCracked As Boolean) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>Axial stiffness EA of a slab support (per unit length).</summary>
    Public Function SLAB_SUPPORT_EA(ByRef Sup As MOD_Supports.Support, ByRef Slab As Object, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>
    ''' Equivalent thickness of wall W for an axisymmetric (circular shaft) analysis, with its modulus
    ''' Emod; OptConcreteOnly takes the whole section as concrete. L is the length considered, Msg
    ''' receives a description.
    ''' </summary>
    Public Function ReturnEffectiveWallAxisymThick(ByRef W As Wall, ByRef Emod As Double, ByVal OptConcreteOnly As Boolean, ByRef L As Double, ByRef Msg As Object,
                                                   ByRef Wi As WallInstance, ByRef MyI As ProjectInformation) As Double
        Throw New NotImplementedException
    End Function

End Module
