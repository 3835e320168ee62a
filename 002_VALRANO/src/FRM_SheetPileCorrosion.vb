''' <summary>
''' The sheet-pile corrosion settings (MOD_SheetPileCorrosion) of design section nDS: the settings of
''' stage MyN are shown as rows; OK writes them back and gives every stage of the section's walls the
''' same settings, which the sheet-pile check and redesign read (ExamineCorrosion switches them on).
''' Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_SheetPileCorrosion

    Public GetVals As Boolean
    Private ReadOnly DS As MOD_DesignSectionClass.DesignSection
    Private S As MOD_SheetPileCorrosion.SheetPileCorrosion

    Public Sub New(ByVal nDS As Integer, ByVal MyN As Integer)
        InitializeComponent()
        DS = MOD_3D_Project.Project3D.DesignSections(nDS)
        S = DS.Staging(0).S(Math.Max(0, Math.Min(MyN, DS.Staging(0).S.Count - 1))).SheetPileCorrosionSettings
        If S Is Nothing Then S = New MOD_SheetPileCorrosion.SheetPileCorrosion(DS.ProjectInfo.UnitSystem)
        FormFieldRows.ShowObject(DGV, S)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        FormFieldRows.WriteObject(DGV, S)
        For Each H In DS.Staging
            For Each ST In H.S
                S.Copy(ST.SheetPileCorrosionSettings, True)
            Next
        Next
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
