Namespace CalnotoCad
Partial Friend Class encapWall
    ''' <summary>
    ''' The rows of the wall's info table in the drawing: its name, kind, section and (with
    ''' showSpacing, for piles) the spacing; with showMaterials the concrete and steel strengths.
    ''' </summary>
    Private Function RETURN_WallStringListDXF(ByRef W As Wall, ByRef MyI As MODprojectInfo.ProjectInformation, ByVal showMaterials As Boolean,
                                              ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal stage As Integer, ByVal wallIndex As Integer,
                                              ByVal showSpacing As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of String)
        ' Builds the wall's info rows in a fixed order: name, kind label, section line, then the
        ' optional spacing and material strengths. A row is added only when its value is set, so
        ' the list may be shorter than the full set. MyI supplies the length unit that is appended
        ' to dimension rows.
        Dim rows As New List(Of String)
        If W Is Nothing Then Return rows
        If Not String.IsNullOrEmpty(W.Name) Then rows.Add(W.Name)
        ' Indexed by WallType. Entry 7 is empty and adds no row, and types outside 0 to 9 add no
        ' kind row either.
        Dim kinds() As String = {"Soldier piles", "Sheet piles", "Secant piles", "Tangent piles", "Diaphragm wall", "Soldier piles and tremied concrete", "Custom wall", "", "Combined sheet piles", "Box sheet piles"}
        If W.WallType >= 0 AndAlso W.WallType < kinds.Length AndAlso kinds(W.WallType) <> "" Then rows.Add(kinds(W.WallType))
        Dim unitL As String = " " & MyI.UnitL
        ' Types 1, 8 and 9 show the sheet designation, and type 4 shows W as thickness t. Every
        ' other type shows the beam designation and W as diameter D; for example, W = 0.6 with
        ' unit m gives "D = 0.60 m".
        Select Case W.WallType
            Case 1, 8, 9
                If Not String.IsNullOrEmpty(W.Sheet.Designation) Then rows.Add(W.Sheet.Designation)
            Case 4
                rows.Add(String.Format("t = {0:0.00}", W.W) & unitL)
            Case Else
                If Not String.IsNullOrEmpty(W.Beam.DES) Then rows.Add(W.Beam.DES)
                rows.Add(String.Format("D = {0:0.00}", W.W) & unitL)
        End Select
        ' Spacing is shown only for pile kinds 0, 2, 3 and 5.
        If showSpacing AndAlso (W.WallType = 0 Or W.WallType = 2 Or W.WallType = 3 Or W.WallType = 5) Then
            rows.Add(String.Format("s = {0:0.00}", W.S) & unitL)
        End If
        If showMaterials Then
            ' Strengths of zero or less are skipped. The others show at most one decimal and carry
            ' no unit.
            If W.Fc > 0 Then rows.Add(String.Format("fc = {0:0.#}", W.Fc))
            If W.FySteel > 0 Then rows.Add(String.Format("fy = {0:0.#}", W.FySteel))
        End If
        Return rows
    End Function
End Class
End Namespace
