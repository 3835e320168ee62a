Partial Module MOD_3D_Project

    ''' <summary>Extension of the project file (written by Project3D_Deep.WriteToXML).</summary>
    Public Const FileEXT As String = ".xml"

    ''' <summary>
    ''' The sections linked to the parent of section nSection (its children), in index order; Nothing
    ''' when it has none.
    ''' </summary>
    Public Sub FindAllChildrenIndexes(ByRef ic() As Integer, ByVal nSection As Integer, ByRef P3 As Project3D_Deep)
        ic = Nothing
        If P3 Is Nothing OrElse P3.DesignSections Is Nothing Then Exit Sub
        Dim iP As Integer = GetMyDSparent(P3.DesignSections, nSection)
        If iP < 0 OrElse iP > P3.DesignSections.GetUpperBound(0) Then Exit Sub
        Dim L As List(Of Integer) = MOD_DesignSectionClass.DesignSection.ListOfLinkedDS(P3.DesignSections, iP)
        If L.Count > 0 Then ic = L.ToArray()
    End Sub

End Module
