''' <summary>
''' Slab3D: a horizontal slab of the 3D project at elevation Z. A perimeter slab (Type 0) covers
''' a wall perimeter (PER_Index); a surface slab covers a 3D surface (SUR_Index). A slab related
''' to a design section follows the support SP_Index of design section DS_Index, whose section is
''' the project slab SL_Index.
''' </summary>
Module MOD_Slabs3D

    Public Class Slab3D
        Public Name As String = ""
        Public Tag As String = ""
        Public Type As Integer
        Public PER_Index As Integer = -1
        Public SUR_Index As Integer = -1
        Public DS_Index As Integer = -1
        Public SL_Index As Integer
        Public SP_Index As Integer = -1
        Public RelateToDS As Boolean
        ''' <summary>True: the slab's own IsActive flags decide per stage.</summary>
        Public UserActive As Boolean
        ''' <summary>True: a 3D-only slab is active with its surface.</summary>
        Public ACT_SUR As Boolean
        Public Allign As Integer
        Public AutoSupZ As Boolean
        Public UserZ As Boolean
        Public Z As Double
        Public Zoff As Double
        Public IsActive() As Boolean

        ''' <summary>OptSetActive: start with one stage flag set active.</summary>
        Public Sub New(ByVal OptSetActive As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub StringToSlab3D(ByRef e As String, ByRef n As Integer, ByVal DIVS As String, ByVal MyVER As Double)
            Throw New NotImplementedException
        End Sub

        Public Sub DrawPlan(ByRef g As Graphics, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D),
                            ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D), ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                            ByRef MyI As ProjectInformation, ByVal SCLP As Double)
            Throw New NotImplementedException
        End Sub

        ''' <summary>After design section DSindx is deleted: slabs related to it are removed, those
        ''' of later design sections move down one index.</summary>
        Public Shared Sub RemoveOrMatchDSitemsForDeletedDS(ByVal DSindx As Integer, ByRef SL3 As List(Of Slab3D), ByRef DSs() As DesignSection)
            Throw New NotImplementedException
        End Sub
    End Class

    Public Sub Delete_Slab3D(ByRef SL3 As List(Of Slab3D), ByVal n As Integer)
        Throw New NotImplementedException
    End Sub
End Module
