' Links the tunnel section form's segment and lining grids to the generic section model of the
' tunnel selected in LST, and builds that generic section for the standard shapes. Segment rows
' list exterior control segments first and interior ones after. A row index below the exterior
' count therefore addresses ControlableSegmentsEx, and any higher index addresses
' ControlableSegmentsIn after that count is subtracted; every reader and writer here repeats this
' split. Selecting a segment loads its linings into DGV_linings through TunnelSectionToFormLining,
' and grid edits go back either whole through FormToLinings or, for a section choice, directly
' through the combo handler. The Update…AnalysisSection methods, chosen by SHAPE_TYPE, replace a
' section's GenericSection with one closed control segment, a matching area polygon and an Lmax
' value.
Imports VALRANO.MOD_Tunnels

Partial Public Class FRM_TunnelSec
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Numbers rows 1-based across both lists, so a row index can serve as the combined segment
    ''' index. With 3 exterior and 2 interior segments the rows read 1 to 3, then 4 and 5.
    ''' </summary>
    Friend Sub usersectionToForm(ByVal section As genericTunnelSection)
        Dim i As Integer
        DGV_segments.Rows.Clear()
        
        For i = 0 To section.ControlableSegmentsEx.Count - 1
            Dim a() As String = {(i + 1).ToString, "segment" + (i + 1).ToString}
            DGV_segments.Rows.Add(a)
        Next
        ' se offsets the interior numbering so it continues after the last exterior row.
        Dim se As Integer = section.ControlableSegmentsEx.Count
        For i = 0 To section.ControlableSegmentsIn.Count - 1
            Dim a() As String = {(i + 1 + se).ToString, "segment" + (i + 1 + se).ToString}
            DGV_segments.Rows.Add(a)
        Next


    End Sub
    ''' <summary>
    ''' Disables the lining group when no segment row is selected, because the lining buttons read
    ''' SelectedRows(0) and need a segment.
    ''' </summary>
    Private Sub DGV_Segments_CellContentClick(sender As Object, e As System.EventArgs) Handles DGV_segments.CellContentClick

        If DGV_segments.SelectedRows.Count < 1 Then
            GRPB_segmentLining.Enabled = False
            Exit Sub
        End If
        Dim idx As Integer = DGV_segments.SelectedRows(0).Index
        TunnelSectionToFormLining(idx)
        GRPB_segmentLining.Enabled = True

    End Sub
    ''' <summary>
    ''' Loads the linings of the segment at combined index id, for the tunnel selected in LST, into
    ''' DGV_linings. This happens only for SHAPE_TYPE 4 sections that are already generated;
    ''' otherwise the grid is left empty. fire_linings is cleared while rows are added so
    ''' DGV_linings_CellContentClick does not write a half-filled grid back into the model.
    ''' </summary>
    Public Sub TunnelSectionToFormLining(ByRef id As Integer)
        Me.fire_linings = False
        Dim i, k As Integer
        k = LST.SelectedIndex
        DGV_linings.Rows.Clear()
        ' Skips when LST has no selection (-1) or its index is past the end of L.
        If k > -1 And k < L.Count Then
            If L(k).SHAPE_TYPE = 4 Then

                If L(k).GenericSection.SectionIsGenerated Then

                    If id < L(k).GenericSection.ControlableSegmentsEx.Count Then

                        For i = 0 To L(k).GenericSection.ControlableSegmentsEx(id).linings.Count - 1

                            Dim lin As segmentLining = L(k).GenericSection.ControlableSegmentsEx(id).linings(i)


                            ' The section column shows the DGV_USER_SECTION item at SectionId, so
                            ' SectionId must be a valid index into that list.
                            DGV_linings.Rows.Add(New String() {lin.name, DGV_USER_SECTION.Items(lin.SectionId), "edit"})
                        Next
                    Else
                        ' Example: with 3 exterior segments, id 4 maps to
                        ' ControlableSegmentsIn(1).
                        Dim exteriorCount As Integer = L(k).GenericSection.ControlableSegmentsEx.Count
                        For i = 0 To L(k).GenericSection.ControlableSegmentsIn(id - exteriorCount).linings.Count - 1

                            Dim lin As segmentLining = L(k).GenericSection.ControlableSegmentsIn(id - exteriorCount).linings(i)


                            DGV_linings.Rows.Add(New String() {lin.name, DGV_USER_SECTION.Items(lin.SectionId), "edit"})
                        Next

                    End If

                End If
            End If

        End If
        Me.fire_linings = True


    End Sub
    ''' <summary>
    ''' Mirrors the selected segment into the CAD window, with -1 meaning none.
    ''' </summary>
    Private Sub DGV_segments_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGV_segments.SelectionChanged
        If DGV_segments.SelectedRows.Count > 0 Then
            Me.Cadwindow.selectedSegment = DGV_segments.SelectedRows(0).Index
        Else
            Me.Cadwindow.selectedSegment = -1
        End If
    End Sub
    ''' <summary>
    ''' A new lining defaults to the first user section and is named from the row count. The whole
    ''' grid is then written back to the selected segment.
    ''' </summary>
    Private Sub BTN_SEG_add_Click(sender As Object, e As EventArgs) Handles BTN_SEG_add.Click
        DGV_linings.Rows.Add(New String() {"Lining" + (DGV_linings.Rows.Count + 1).ToString, DGV_USER_SECTION.Items(0), "edit"})

        Dim idx As Integer = DGV_segments.SelectedRows(0).Index
        FormToLinings(idx)
    End Sub
    Private Sub BTN_SEG_delete_Click(sender As Object, e As System.EventArgs) Handles BTN_SEG_delete.Click


        ' Removes the row of each selected cell, then rebuilds the segment's lining list from the
        ' rows that remain.
        For Each c As Object In DGV_linings.SelectedCells
            If c.Selected Then
                DGV_linings.Rows.RemoveAt(c.RowIndex)
            End If
        Next

        Dim idx As Integer = DGV_segments.SelectedRows(0).Index
        FormToLinings(idx)
    End Sub
    Private Sub DGV_linings_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_linings.CellContentClick

        ' fire_linings is false while TunnelSectionToFormLining fills the grid. Only clicks in the
        ' name column afterwards trigger a write-back.
        If Me.fire_linings Then
            If e.ColumnIndex = 0 Then


                Dim idx As Integer = DGV_segments.SelectedRows(0).Index
                FormToLinings(idx)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Rebuilds the lining list of the segment at combined index from the grid. The list is
    ''' cleared, then one segmentLining is added per row from the name cell and from the position of
    ''' the section cell text in DGV_USER_SECTION.Items, so grid order becomes list order. The shape
    ''' and generated checks match those of the loader.
    ''' </summary>
    Public Sub FormToLinings(ByRef index As Integer)
        Dim i, k As Integer
        k = LST.SelectedIndex
        If k > -1 And k < L.Count Then
            If L(k).SHAPE_TYPE = 4 Then


                If L(k).GenericSection.SectionIsGenerated Then


                    If index < L(k).GenericSection.ControlableSegmentsEx.Count Then


                        L(k).GenericSection.ControlableSegmentsEx(index).linings.Clear()


                        For i = 0 To DGV_linings.Rows.Count - 1
                            ' IndexOf gives -1 when the cell text matches no item.
                            Dim lin As New segmentLining(DGV_linings.Rows(i).Cells(0).Value, DGV_USER_SECTION.Items.IndexOf(DGV_linings.Rows(i).Cells(1).Value))

                            L(k).GenericSection.ControlableSegmentsEx(index).linings.Add(lin)


                        Next
                    Else
                        Dim ee As Integer = L(k).GenericSection.ControlableSegmentsEx.Count


                        L(k).GenericSection.ControlableSegmentsIn(index - ee).linings.Clear()


                        For i = 0 To DGV_linings.Rows.Count - 1
                            Dim lin As New segmentLining(DGV_linings.Rows(i).Cells(0).Value, DGV_USER_SECTION.Items.IndexOf(DGV_linings.Rows(i).Cells(1).Value))

                            L(k).GenericSection.ControlableSegmentsIn(index - ee).linings.Add(lin)


                        Next
                    End If


                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' The grid can reuse its editing ComboBox between edits, so the handler is removed before
    ''' being added to keep a single subscription.
    ''' </summary>
    Private Sub DGV_User_linings_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DGV_linings.EditingControlShowing
        If DGV_linings.CurrentCell.ColumnIndex = 1 Then
            Dim comboBox As ComboBox = CType(e.Control, ComboBox)
            If comboBox IsNot Nothing Then
                RemoveHandler comboBox.SelectionChangeCommitted, AddressOf DGV_User_linings_ComboBox_SelectionchangeCommitted
                AddHandler comboBox.SelectionChangeCommitted, AddressOf DGV_User_linings_ComboBox_SelectionchangeCommitted
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the chosen section index straight into the lining at the current grid row, without a
    ''' full rebuild. This relies on grid row i matching linings(i), which holds after a load or a
    ''' FormToLinings rebuild.
    ''' </summary>
    Private Sub DGV_User_linings_ComboBox_SelectionchangeCommitted(ByVal sender As Object, ByVal e As EventArgs)
        Dim comboBox As ComboBox = CType(sender, ComboBox)

        Dim rowIndex As Integer = DGV_linings.CurrentCell.RowIndex
        Dim columnIndex As Integer = DGV_linings.CurrentCell.ColumnIndex
        If rowIndex >= 0 Then
            ' Uses the same exterior/interior split on the selected segment row as the loader and
            ' writer.
            If DGV_segments.SelectedRows(0).Index < L(LST.SelectedIndex).GenericSection.ControlableSegmentsEx.Count Then
                L(LST.SelectedIndex).GenericSection.ControlableSegmentsEx(DGV_segments.SelectedRows(0).Index).linings(rowIndex).SectionId = comboBox.SelectedIndex
            Else
                L(LST.SelectedIndex).GenericSection.ControlableSegmentsIn(DGV_segments.SelectedRows(0).Index - L(LST.SelectedIndex).GenericSection.ControlableSegmentsEx.Count).linings(rowIndex).SectionId = comboBox.SelectedIndex

            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the lining section editor positioned on the row's current section; Math.Max turns a -1
    ''' from unmatched text into 0. After the modal dialog closes, the combos are refreshed so they
    ''' reflect any change made there.
    ''' </summary>
    Private Sub DGV_linings_CellContentClick_1(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_linings.CellContentClick
        Dim dgv As Object = CType(sender, DataGridView)
        If TypeOf (dgv.Columns(e.ColumnIndex)) Is DataGridViewButtonColumn Then
            Dim liningIndex As Integer
            liningIndex = Math.Max(0, DGV_USER_SECTION.Items.IndexOf(DGV_linings.Rows(e.RowIndex).Cells(1).Value))
            Dim farmTunnels As New FRM_liningSections(liningIndex)
            farmTunnels.ShowDialog()
            farmTunnels.Dispose()
            updateLiningSectionCombos()
            NewComboboxUpdate()

        End If
    End Sub
    ''' <summary>
    ''' Dispatches on shape: 0 circular, 1 rectangular, 2 horseshoe, 3 oval. Any other value,
    ''' including the 4 handled by the grids above, leaves GenericSection as it is.
    ''' </summary>
    Friend Sub updategenericsection(ByRef o As TunnelSection)
        If o.SHAPE_TYPE = 2 Then UpdateHorseSHoeAnalysisSection(o)
        If o.SHAPE_TYPE = 1 Then UpdateRectAnalysisSection(o)
        If o.SHAPE_TYPE = 0 Then UpdateCircularAnalysisSection(o)
        If o.SHAPE_TYPE = 3 Then UpdateOvalAnalysisSection(o)
    End Sub
    ''' <summary>
    ''' Builds a circle of radius r as 50 nodes plus a closing repeat of node 0. Node i lies at
    ''' angle π/2 − 2πi/50, mapped to (r cos, −r sin). Node 0 is (0,−r), the angle reaches 0 at
    ''' (r,0) between nodes 12 and 13, and node 25 is (0,r), so the points run bottom, +x side, top,
    ''' −x side. A non-positive r leaves the section untouched.
    ''' </summary>
    Friend Sub UpdateCircularAnalysisSection(ByRef o As TunnelSection)
        If o.r > 0 Then
            Dim csl As New List(Of controlSegment)
            Dim cs As New controlSegment
            Dim a As Integer = 50
            '@initializations
            Dim i As Integer
            'a=50 is the number of segments into which every permeable line is segmentized
            For i = 0 To a - 1
                cs.actualsegment.n.Add(New MeshNode(i, o.r * Math.Cos((Math.PI / 2 - ((i) / (a)) * 2 * (Math.PI))), -o.r * Math.Sin((Math.PI / 2 - ((i) / (a)) * 2 * (Math.PI))), 0))
            Next
            ' The closing node repeats node 0 with the same id so the polygon is closed.
            cs.actualsegment.n.Add(New MeshNode(0, o.r * Math.Cos((Math.PI / 2)), -o.r * Math.Sin((Math.PI / 2)), 0))
            ' The initial lining is added only when HAS_INITIAL_PROP is set, while the final
            ' lining is always added, so the segment has one or two linings.
            If o.HAS_INITIAL_PROP Then
                cs.linings.Add(New segmentLining("Initial lining", o.LiningId_Initial))
            End If
            cs.linings.Add(New segmentLining("Final lining", o.LiningId_final))

            csl.Add(cs)
            ' Replaces any previous generic section, which drops linings edited through the grids.
            o.GenericSection = New genericTunnelSection
            o.GenericSection.Lmax = o.r

            o.GenericSection.ExPolUser.pointlist.Add(New userSegment(o.r, 0))
            o.GenericSection.ExPolUser.pointlist.Add(New userSegment(-o.r, 0, o.r, 0, 0))
            o.GenericSection.ExPolUser.pointlist.Add(New userSegment(o.r, 0, o.r, 0, 0))

            o.GenericSection.ControlableSegmentsEx = csl
            ' Builds the area polygon from the same formula as the control segment; polysegmentEx
            ' receives a copy made by copyme.
            Dim msp = New MeshPolySegment
            For i = 0 To a - 1
                msp.n.Add(New MeshNode(i, o.r * Math.Cos((Math.PI / 2 - ((i) / (a)) * 2 * (Math.PI))), -o.r * Math.Sin((Math.PI / 2 - ((i) / (a)) * 2 * (Math.PI))), 0))
            Next
            msp.n.Add(New MeshNode(0, o.r * Math.Cos((Math.PI / 2)), -o.r * Math.Sin((Math.PI / 2)), 0))
            o.GenericSection.Areas.Add(msp)
            o.GenericSection.polysegmentEx = msp.copyme


        End If
    End Sub
    ''' <summary>
    ''' Builds an ellipse with semi-axis rH along x and rV along y. ra is the ellipse's polar radius
    ''' at t = 2πi/50: t=0 and t=π give rH, and t=π/2 would give rV. Because the angle is negative
    ''' and y is negated, each node equals (ra cos t, ra sin t), starting at (rH,0) and running
    ''' counterclockwise.
    ''' </summary>
    Friend Sub UpdateOvalAnalysisSection(ByRef o As TunnelSection)
        If o.rH > 0 And o.rV > 0 Then
            Dim csl As New List(Of controlSegment)
            Dim cs As New controlSegment
            Dim a As Integer = 50
            '@initializations
            Dim i As Integer
            Dim ra As Double

            For i = 0 To a - 1
                ra = (o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(-i * 2 * Math.PI / a)) ^ 2 + (o.rH * Math.Sin(-i * 2 * Math.PI / a)) ^ 2))

                cs.actualsegment.n.Add(New MeshNode(i, ra * Math.Cos((-i / (a)) * 2 * (Math.PI)), -ra * Math.Sin((-i / (a)) * 2 * (Math.PI)), 0))
            Next
            ' At angle 0, ra reduces to rH, so the closing node repeats (rH,0).
            ra = (o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(0)) ^ 2 + (o.rH * Math.Sin(0)) ^ 2))

            cs.actualsegment.n.Add(New MeshNode(0, ra * Math.Cos((0)), -ra * Math.Sin(0), 0))
            cs.linings.Add(New segmentLining("Wall lining", o.LiningId_wall))


            csl.Add(cs)
            o.GenericSection = New genericTunnelSection
            ' Lmax is the larger semi-axis; for example, rH=5 and rV=3 give 5.
            o.GenericSection.Lmax = Math.Max(o.rV, o.rH)


            o.GenericSection.ControlableSegmentsEx = csl
            Dim msp = New MeshPolySegment
            For i = 0 To a - 1
                ra = (o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(-i * 2 * Math.PI / a)) ^ 2 + (o.rH * Math.Sin(-i * 2 * Math.PI / a)) ^ 2))
                msp.n.Add(New MeshNode(i, ra * Math.Cos((-i / (a)) * 2 * (Math.PI)), -ra * Math.Sin((-i / (a)) * 2 * (Math.PI)), 0))
            Next
            ra = (o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(0)) ^ 2 + (o.rH * Math.Sin(0)) ^ 2))

            msp.n.Add(New MeshNode(0, ra * Math.Cos((0)), -ra * Math.Sin(0), 0))
            o.GenericSection.Areas.Add(msp)
            o.GenericSection.polysegmentEx = msp.copyme


        End If
    End Sub
    ''' <summary>
    ''' Builds a section spanning x from −b to 0 with its floor at y=0. Vertical walls rise to H,
    ''' and a circular arch rises R above H.
    ''' </summary>
    Friend Sub UpdateHorseSHoeAnalysisSection(ByRef o As TunnelSection)
        If o.b > 0 And o.H > 0 Then
            Dim csl As New List(Of controlSegment)
            Dim cs As New controlSegment
            cs.actualsegment.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            cs.actualsegment.n.Add(New MeshNode(1, (o.b / 2 - o.b / 2), 0, 0))

            Dim radius_Area As Double
            Dim center_Y_Area As Double

            Dim alpha_Area As Double
            Dim R_base As Double
            R_base = o.r
            Dim b_base As Double
            b_base = o.b

            Dim h_base As Double
            h_base = (o.H)



            ' Gives the radius of the circle through a chord of width b with rise R, computed as
            ' b²/(8R)+R/2. Example: b=10 and R=2 give 7.25.
            radius_Area = ((b_base ^ 2) / (8 * R_base)) + (R_base / 2)
            ' Places the centre so the arch crown sits at H+R; in the example the centre is at
            ' H−5.25.
            center_Y_Area = h_base + R_base - radius_Area 'vale 0 se lh+R=Rarch
            ' alpha is half the arch angle. Because (radius−R)²+(b/2)² equals radius², the point
            ' at angle π/2−alpha lands at x=b/2, y=H, which is the top of the right wall once
            ' shifted by −b/2.
            alpha_Area = (Math.PI / 2 - (Math.Atan2((radius_Area - R_base), (b_base / 2))))


            Dim angolo As Double = 15
            Dim xar, yar As Double
            Dim i As Integer


            ' Adds 16 arch nodes (15 chords), with ids 3 to 18, running from (0,H) over the crown
            ' to (−b,H). The wall from (0,0) up to (0,H) is the edge between consecutive nodes.
            For i = 0 To angolo
                xar = 0 + radius_Area * Math.Cos((Math.PI / 2 - alpha_Area) + (i / (angolo)) * (2 * alpha_Area))
                yar = center_Y_Area + radius_Area * Math.Sin((Math.PI / 2 - alpha_Area) + (i / (angolo)) * (2 * alpha_Area))
                cs.actualsegment.n.Add(New MeshNode(i + 3, xar - o.b / 2, yar, 0))

            Next


            cs.actualsegment.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            cs.linings.Add(New segmentLining("Lining", o.LiningId_base))

            csl.Add(cs)
            o.GenericSection = New genericTunnelSection
            ' Lmax is the smaller of the width and the crown height.
            o.GenericSection.Lmax = Math.Min(b_base, h_base + R_base)

            o.GenericSection.ControlableSegmentsEx = csl
            ' The area polygon lists the wall tops explicitly (ids 2 and 18) and only the interior
            ' arch points i=1 to 14, so it traces the same outline with different node ids.
            Dim msp = New MeshPolySegment
            msp.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            msp.n.Add(New MeshNode(1, (o.b / 2 - o.b / 2), 0, 0))


            msp.n.Add(New MeshNode(2, +o.b / 2 - o.b / 2, o.H, 0))
            For i = 1 To angolo - 1
                xar = 0 + radius_Area * Math.Cos((Math.PI / 2 - alpha_Area) + (i / (angolo)) * (2 * alpha_Area))
                yar = center_Y_Area + radius_Area * Math.Sin((Math.PI / 2 - alpha_Area) + (i / (angolo)) * (2 * alpha_Area))
                msp.n.Add(New MeshNode(2 + i, xar - o.b / 2, yar, 0))
            Next


            msp.n.Add(New MeshNode(3 + angolo, (-o.b / 2 - o.b / 2), o.H, 0))
            msp.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))


            o.GenericSection.Areas.Add(msp)
            o.GenericSection.polysegmentEx = msp.copyme


        End If
    End Sub
    ''' <summary>
    ''' Builds a rectangle from x=−b to 0 and y=0 to H, closed by repeating node 0. Lmax is the mean
    ''' of b and H; for example, b=4 and H=6 give 5.
    ''' </summary>
    Friend Sub UpdateRectAnalysisSection(ByRef o As TunnelSection)
        If o.b > 0 And o.H > 0 Then
            Dim csl As New List(Of controlSegment)
            Dim cs As New controlSegment
            cs.actualsegment.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            cs.actualsegment.n.Add(New MeshNode(1, (o.b / 2 - o.b / 2), 0, 0))
            cs.actualsegment.n.Add(New MeshNode(2, (o.b / 2 - o.b / 2), o.H, 0))
            cs.actualsegment.n.Add(New MeshNode(3, (-o.b / 2 - o.b / 2), o.H, 0))
            cs.actualsegment.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            cs.linings.Add(New segmentLining("lining", o.LiningId_base))

            csl.Add(cs)
            o.GenericSection = New genericTunnelSection
            o.GenericSection.Lmax = (o.b + o.H) / 2

            o.GenericSection.ControlableSegmentsEx = csl
            Dim msp = New MeshPolySegment
            msp.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            msp.n.Add(New MeshNode(1, (o.b / 2 - o.b / 2), 0, 0))
            msp.n.Add(New MeshNode(2, (o.b / 2 - o.b / 2), o.H, 0))
            msp.n.Add(New MeshNode(3, (-o.b / 2 - o.b / 2), o.H, 0))
            msp.n.Add(New MeshNode(0, (-o.b / 2 - o.b / 2), 0, 0))
            o.GenericSection.Areas.Add(msp)
            o.GenericSection.polysegmentEx = msp.copyme
        End If
    End Sub

#Region "permeability menu"
    Private Sub Button2N_Click(sender As Object, e As EventArgs) Handles Button2N.Click
        Me.CNTM_Perm.Show()
    End Sub
    ''' <summary>
    ''' Three preset menu items share this handler, and each supplies its value through its Tag.
    ''' </summary>
    Private Sub ConcreteLining10E10MsecToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConcreteLining10E10MsecToolStripMenuItem.Click, ConcreteWithGrouting1510E10MsecToolStripMenuItem.Click, Permeable0001MsecToolStripMenuItem.Click

        Dim val As Double = DirectCast(sender, Object).tag

        ' The presets are in m/sec. In US units (ft/sec) the preset is multiplied by 3.3.
        ' Example: a tag of 1E-10 becomes 3.3E-10.
        If (MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US) Then
            val *= 3.3
        End If
        Me.TXT_Permeability.Text = val
        ' With no tunnel selected, L(-1) raises and the exception is swallowed, so only the text
        ' box changes.
        Try
            L(Me.LST.SelectedIndex).Permeability = val


        Catch ex As Exception
        End Try


    End Sub
#End Region

End Class
