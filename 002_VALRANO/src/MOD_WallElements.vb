''' <summary>
''' Wall elements: members (liners, facing walls, columns) standing against a base wall over
''' Top..Bottom at X. They take their share of the base wall moments and shears, and have their
''' own section (WallProperty per stage) and capacities.
''' </summary>
Module MOD_WallElements

    ''' <summary>
    ''' One wall element. Per-stage arrays run over stages 0..nStages; result arrays (j, stage)
    ''' over the element points EL(j) (top down).
    ''' </summary>
    Public Class WallElement
        Public Name As String = ""
        ''' <summary>Base wall the element stands against.</summary>
        Public WallIndex As Integer
        Public X As Double
        Public Top As Double
        Public Bottom As Double
        ''' <summary>Length Top - Bottom.</summary>
        Public L As Double
        ''' <summary>+1 on the left (excavation side) face, -1 on the right, 0 at the wall axis.</summary>
        Public PositionOption As Integer
        Public IsSlave As Boolean
        Public UseDifferentWallSections As Boolean
        Public Fix_Rot_Top As Boolean
        Public Fix_Rot_Bot As Boolean
        Public Fix_Tr_Top As Boolean
        Public Fix_Tr_Bot As Boolean

        '---- per stage
        Public IsActive() As Boolean
        ''' <summary>Wall section (index into the wall sections) in each stage.</summary>
        Public WallProperty() As Integer
        Public HasFS_Buckling_Hoop() As Boolean
        Public FS_HoopBuck() As Double
        Public Shear_ReinforcementIsChecked() As Boolean
        Public Shear_MeetsMinArea() As Boolean
        Public Shear_MeetsSpacing() As Boolean
        Public Shear_MinShearAreaCode() As Double
        Public Shear_MaxSpaceV() As Double
        Public Shear_MinSpaceV() As Double

        '---- per point and stage
        Public EL() As Double
        Public MI(,) As Double
        Public MJ(,) As Double
        Public VI(,) As Double
        Public VJ(,) As Double
        Public MultR(,) As Double
        Public MultL(,) As Double
        Public VultR(,) As Double
        Public VultL(,) As Double

        ''' <summary>Sizes the per-stage input arrays to stages 0..nST; new stages copy the last old one.</summary>
        Public Sub ResetStages(ByVal nST As Integer)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Clears the results: points 0..nEL, stages 0..nST.</summary>
        Public Sub ResetResultElements(ByVal nEL As Integer, ByVal nST As Integer)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Every stage takes the section of the base wall MyW when the element uses the same section.</summary>
        Public Sub PassSameWallSectionIndex(ByRef MyW As WallInstance, ByRef WSEC() As Wall)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Highest top of the active elements of wall Windex (the wall top when none).</summary>
        Public Function WallElementsTopEL(ByRef MyWall As WallInstance, ByRef WE As List(Of WallElement), ByVal Windex As Integer) As Double
            Throw New NotImplementedException
        End Function

        ''' <summary>Lowest bottom of the elements of wall Windex (the wall bottom when none).</summary>
        Public Function WallElementsBotEL(ByRef MyWall As WallInstance, ByRef WE As List(Of WallElement), ByVal Windex As Integer) As Double
            Throw New NotImplementedException
        End Function

        ''' <summary>Adds the element tops of wall Windex above WallTop to the wall points EL (sorted top down).</summary>
        Public Sub InsertWallElementTopPointsToWall(ByRef WE As List(Of WallElement), ByRef EL() As Double, ByVal Windex As Integer, ByVal WallTop As Double)
            Throw New NotImplementedException
        End Sub

        ''' <summary>In stage MyN, the base wall takes no structural result above its top when elements rise above it.</summary>
        Public Sub DeactivateBaseWallSTRaboveCurrentWallTop(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef WE As List(Of WallElement), ByVal Windex As Integer)
            Throw New NotImplementedException
        End Sub

        ''' <summary>In stage MyN, the soil springs of wall points above the top of the wall instance are switched off.</summary>
        Public Sub DeactivateWallSpringsAboveCurrentWallTop(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef WE As List(Of WallElement), ByVal Windex As Integer, ByRef Winst As WallInstance, ByRef H As StageHolder)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Sets Top, Bottom and L of all elements from the stage and wall data.</summary>
        Public Sub SetElevationsAllElements(ByRef DS As DesignSection, ByVal nW As Integer)
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Shares the moments and shears of the base wall results in stage MyN with the active
        ''' elements of wall Windex, in proportion to their bending stiffness EI.
        ''' </summary>
        Public Sub DistributeBaseWallMomentsToElements(ByRef MyW As WallResults, ByVal Windex As Integer, ByRef WE As List(Of WallElement), ByRef WSEC() As Wall, ByVal MyN As Integer,
                                                       ByRef MyI As ProjectInformation, ByVal OptMoments As Boolean, ByVal OptShears As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Envelopes over the elements (kept for the reports).</summary>
        Public Sub SetEnvelopes(ByRef WE As List(Of WallElement), ByRef DS As DesignSection)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Moment and shear capacities of element iElem in each stage with the concrete code CC.</summary>
        Public Sub CalculateCapacity(ByVal iElem As Integer, ByVal UserSoilCodeIndex As Integer, ByRef DS As DesignSection, ByVal DSindex As Integer, ByRef CC As ConcreteCode, ByRef WSEC() As Wall, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Hoop stress and buckling safety of a ring element in stage MyN.</summary>
        Public Sub ComputeHoopStresses(ByVal MyN As Integer, ByRef WSEC() As Wall, ByRef S As ScratchWriter, ByRef ST As Stage, ByRef MyWall As WallInstance, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Adds an element to wall Windex from stage MyN on, at X from ELtop to ELbot.</summary>
    Public Sub AddNewWallElement(ByRef DS As DesignSection, ByVal Windex As Integer, ByVal MyN As Integer, ByVal X As Double, ByVal ELtop As Double, ByVal ELbot As Double)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Checks the elements (wall index, elevations, sections); problems are added to ErrMsg.</summary>
    Public Sub WallElementsIntegrityCheck(ByRef DS As DesignSection, ByRef ErrMsg As String, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Wall elements are analysed only by the beam methods: the classical (conventional) analysis ignores them.</summary>
    Public Sub WallElementClassicalWarning(ByRef DS As DesignSection)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Clears the results of all wall elements.</summary>
    Public Sub ResetWallElements(ByRef DS As DesignSection)
        Throw New NotImplementedException
    End Sub

End Module
