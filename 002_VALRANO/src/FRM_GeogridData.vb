''' <summary>
''' Takes the data of one geogrid product, picked from the catalogue TXTdata\GeogridCatalogue.csv
''' (SI units, shown in the project's) and editable in the grid. Opens itself; on OK PassValues is
''' True and PassToGeotextile copies the values into a section of the caller.
''' </summary>
Friend Class FRM_GeogridData

    Public PassValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Private Catalogue As New List(Of GeoGrid)

    Public Sub New()
        InitializeComponent()
        O = New GeoGrid
        If O Is Nothing Then Exit Sub
        Catalogue = ReadCatalogue(ParentDirectory & "TXTdata\GeogridCatalogue.csv", Project3D.GeneralInfo.UnitSystem)
        For Each G In Catalogue
            CBX_Catalogue.Items.Add(G.Name)
        Next
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    ''' <summary>The catalogue's geogrids, one a line after the heading, in unit system MyU.</summary>
    Public Shared Function ReadCatalogue(ByVal FileName As String, ByVal MyU As Integer) As List(Of GeoGrid)
        Dim L As New List(Of GeoGrid)
        If Not IO.File.Exists(FileName) Then Return L
        Dim U As UnitConversion = DetermineUnitConvertor(2, MyU)
        Dim Lines() As String = IO.File.ReadAllLines(FileName)
        For k As Integer = 1 To Lines.Length - 1 ' after the heading
            If Lines(k).Trim = "" Then Continue For
            Dim G As New GeoGrid
            G.FromString(Lines(k) & vbCrLf, 0, ",", 0)
            If MyU <> 2 Then
                ' lengths, apertures and ribs, strength per length of wall (ModifyUnits_GeoGrid takes
                ' the strength as a member weight); masses in lb where the screen shows lbs
                G.LL = Math.Round(G.LL * U.L, 2) : G.LW = Math.Round(G.LW * U.L, 2) : G.ULS = Math.Round(G.ULS * U.F, 3)
                G.AL = Math.Round(G.AL * U.Dx, 3) : G.AT = Math.Round(G.AT * U.Dx, 3) : G.WLR = Math.Round(G.WLR * U.Dx, 3)
                G.WTR = Math.Round(G.WTR * U.Dx, 3) : G.TJ = Math.Round(G.TJ * U.Dx, 3)
                G.TLR = Math.Round(G.TLR * U.Dx, 3) : G.TTR = Math.Round(G.TTR * U.Dx, 3)
                If MyU = 1 Then G.Uweight = Math.Round(G.Uweight / 4.8824, 3) : G.Rweight = Math.Round(G.Rweight / 0.45359, 1)
            End If
            L.Add(G)
        Next
        Return L
    End Function

    Private Sub CBX_Catalogue_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Catalogue.SelectedIndexChanged
        If CBX_Catalogue.SelectedIndex < 0 Then Exit Sub
        O = New GeoGrid
        FormFieldRows.CopyFields(Catalogue(CBX_Catalogue.SelectedIndex), O)
        FormFieldRows.ShowObject(DGV, O, Stage)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        PassValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>Copies the values entered into G.</summary>
    Public Sub PassToGeotextile(ByRef G As GeoGrid)
        FormFieldRows.CopyFields(O, G)
    End Sub

End Class
