' Bundles references to a project's design data (sections, supports, soils, borings and drawing
' settings) in one object. It also wraps each design section in an encapDesignSection that
' receives that bundle. The constructor stores the passed arrays and lists themselves, so element
' changes made through either side are visible to both. Borings are the exception: they are copied
' into a list of their own.
Imports VALRANO.calnotoCad


Namespace CalnotoCad
Friend Class globalArrayReferenceClass
    Friend rTiebacks() As Tieback
    Friend rStruts() As Strut
    Friend rSlabs() As ConcreteSection
    ''' <summary>
    ''' The constructor replaces this one-element default with the passed array.
    ''' </summary>
    Friend rSprings() As Spring = New Spring(0) {}
    Friend rDesignSections() As DesignSection
    Friend rWaleSections() As WaleSection
    Friend rWallSections() As Wall
    Friend rTimberLaggingSections() As TimberLagging
    Friend rConcreteLaggingSections() As ConcreteLagging
    Friend rBorings As New List(Of Boring)
    Friend rSoils() As Soil
    Friend rHydraulicStruts As List(Of HydraulicStrut)
    Friend rTimberStruts As List(Of TimberSection)
    Friend rDrawResultSettings() As DataSeriesSettings

    Friend rHydraulicWaleSections As List(Of HydraulicWale)
    Friend rDrState As classDrawingUI
    Friend rParentDirectory As String
    Public Sub New(ByRef ref_DrawingUI As classDrawingUI,
                   ByRef ref_DesignSection() As DesignSection,
                   ByRef ref_Tiebacks() As Tieback,
                   ByRef ref_Struts() As Strut,
                   ByRef ref_Slabs() As ConcreteSection,
                   ByRef ref_Springs() As Spring,
                   ByRef ref_WaleSections() As WaleSection,
                   ByRef ref_WallSections() As Wall,
                   ByRef ref_TimberLaggingSections() As TimberLagging,
                   ByRef ref_ConcreteLaggingSections() As ConcreteLagging,
                   ByRef ref_Borings As List(Of Boring),
                   ByRef ref_Soils() As Soil,
                   ByRef ref_HydraulicStruts As List(Of HydraulicStrut),
                   ByRef ref_DrawResultSettings() As DataSeriesSettings,
                   ByRef ref_ParentDirectory As String,
                   ByRef ref_TimberStruts As List(Of TimberSection))
        rDrState = ref_DrawingUI
        rDesignSections = ref_DesignSection
        rTiebacks = ref_Tiebacks
        rStruts = ref_Struts
        rSlabs = ref_Slabs
        rSprings = ref_Springs
        rWaleSections = ref_WaleSections
        rWallSections = ref_WallSections
        rTimberLaggingSections = ref_TimberLaggingSections
        rConcreteLaggingSections = ref_ConcreteLaggingSections
        ' AddRange copies the borings, so later additions or removals on the caller's list do not
        ' reach rBorings; a Nothing list makes AddRange throw.
        rBorings.AddRange(ref_Borings)
        rSoils = ref_Soils
        rHydraulicStruts = ref_HydraulicStruts
        rDrawResultSettings = ref_DrawResultSettings
        rParentDirectory = ref_ParentDirectory
        rTimberStruts = ref_TimberStruts
    End Sub
End Class

Friend Class deepXprojectClass
    Friend refs As globalArrayReferenceClass
    Friend designSections As New List(Of encapDesignSection)

    ''' <summary>
    ''' refs must be set before initSectionList runs, because each wrapper is built with it.
    ''' </summary>
    Public Sub New(ByRef paramArrays As globalArrayReferenceClass)
        refs = paramArrays
        initSectionList(paramArrays.rDesignSections)
    End Sub
    Friend Sub initSectionList(ByRef sectionArray() As DesignSection)
        Dim index As Int32 = 0

        ' index advances in step with the loop, so sectionArray(index) is the current section and
        ' the wrappers keep the array's order.
        For Each section As DesignSection In sectionArray
            designSections.Add(New encapDesignSection(sectionArray(index), refs))
            index = index + 1
        Next
    End Sub
End Class
End Namespace
