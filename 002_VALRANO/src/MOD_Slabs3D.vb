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
            ReDim IsActive(0)
            IsActive(0) = OptSetActive
        End Sub

        Public Sub StringToSlab3D(ByRef e As String, ByRef n As Integer, ByVal DIVS As String, ByVal MyVER As Double)
            ' The lines written by D3_Slab3DToString.
            Name = GetTextToCharNew(e, n, DIVS)
            DS_Index = CInt(GetTextToCharNew(e, n, DIVS))
            SL_Index = CInt(GetTextToCharNew(e, n, DIVS))
            PER_Index = CInt(GetTextToCharNew(e, n, DIVS))
            ACT_SUR = CBool(GetTextToCharNew(e, n, DIVS))
            Allign = CInt(GetTextToCharNew(e, n, DIVS))
            AutoSupZ = CBool(GetTextToCharNew(e, n, DIVS))
            RelateToDS = CBool(GetTextToCharNew(e, n, DIVS))
            SUR_Index = CInt(GetTextToCharNew(e, n, DIVS))
            Type = CInt(GetTextToCharNew(e, n, DIVS))
            UserZ = CBool(GetTextToCharNew(e, n, DIVS))
            Z = CDbl(GetTextToCharNew(e, n, DIVS))
            Zoff = CDbl(GetTextToCharNew(e, n))
            SP_Index = CInt(GetTextToCharNew(e, n, DIVS))
            UserActive = CBool(GetTextToCharNew(e, n))
            Dim j As Integer = CInt(GetTextToCharNew(e, n))
            If j >= 0 Then
                ReDim IsActive(j)
                For i As Integer = 0 To j
                    IsActive(i) = CBool(GetTextToCharNew(e, n))
                Next
            Else
                IsActive = Nothing
            End If
            If MyVER >= 18.12 Then Tag = GetTextToCharNew(e, n)
        End Sub

        Public Sub DrawPlan(ByRef g As Graphics, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D),
                            ByRef SUR3D As List(Of MOD_Surfaces3D.Surface3D), ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                            ByRef MyI As ProjectInformation, ByVal SCLP As Double)
            ' A perimeter slab fills its perimeter, a surface slab its surface.
            If PER IsNot Nothing AndAlso PER_Index >= 0 AndAlso PER_Index < PER.Count Then
                PER(PER_Index).DrawPlan(g, NN, NV, MyG, MyI, Xo, Yo, SCLP, Color.FromArgb(90, Color.Gray), 0.0#)
            ElseIf SUR3D IsNot Nothing AndAlso SUR_Index >= 0 AndAlso SUR_Index < SUR3D.Count Then
                SUR3D(SUR_Index).DrawPlan(g, NN, NV, PER, Xo, Yo, MyG, MyI, SCLP)
            End If
        End Sub

        ''' <summary>After design section DSindx is deleted: slabs related to it are removed, those
        ''' of later design sections move down one index.</summary>
        Public Shared Sub RemoveOrMatchDSitemsForDeletedDS(ByVal DSindx As Integer, ByRef SL3 As List(Of Slab3D), ByRef DSs() As DesignSection)
            If SL3 Is Nothing Then Exit Sub
            For i As Integer = SL3.Count - 1 To 0 Step -1
                If SL3(i).DS_Index = DSindx Then
                    If SL3(i).RelateToDS Then
                        SL3.RemoveAt(i)
                    Else
                        SL3(i).DS_Index = -1
                    End If
                ElseIf SL3(i).DS_Index > DSindx Then
                    SL3(i).DS_Index -= 1
                End If
            Next
        End Sub
    End Class

    Public Sub Delete_Slab3D(ByRef SL3 As List(Of Slab3D), ByVal n As Integer)
        If SL3 IsNot Nothing AndAlso n >= 0 AndAlso n < SL3.Count Then SL3.RemoveAt(n)
    End Sub
End Module
