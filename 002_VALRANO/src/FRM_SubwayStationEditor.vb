' Edits a StationTemplate in place through a modal dialog. The constructor fills the controls from
' the template, shows the form, and copies the values back only if OK was pressed. The shape combo
' index controls which group boxes are visible. Index 2 also means the grid rows replace the
' template's point list.
Imports System.Windows.Forms

Public Class FRM_SubwayStationEditor
    Dim obj As StationTemplate
    Public GetVals As Boolean
    Friend Sub New(ByRef o As StationTemplate)

        ' This call is required by the designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.LAB_L1.Text = Project3D.GeneralInfo.UnitL
        ' Every length label shows the same project length unit.
        LAB_L2.Text = LAB_L1.Text
        LAB_L3.Text = LAB_L1.Text
        LAB_L4.Text = LAB_L1.Text

        LAB_L5.Text = LAB_L1.Text
        UpdateFRM(o)
        ' ShowDialog blocks until OK or Cancel closes the form, so the constructor returns only
        ' after editing ends, and o is changed only when OK set GetVals.
        ShowDialog()

        If GetVals Then GetFRM(o)
    End Sub

    Private Sub UpdateFRM(ByRef o As StationTemplate)
        TXT_Name.Text = o.Name
        TXT_Width.Text = CStr(o.width)
        TXT_Length.Text = CStr(o.Length)
        TXT_R.Text = CStr(o.Radius)
        TXT_ELbase.Text = CStr(o.EL_BASE)
        UpdatePTdrid(o, DGV)
        ' Setting SelectedIndex raises CBX_SHAPE_SelectedIndexChanged, which shows the group box
        ' for this shape.
        CBX_SHAPE.SelectedIndex = o.GENERAL_SHAPE_TYPE
    End Sub
    Private Sub UpdatePTdrid(ByRef o As StationTemplate, ByRef d As DataGridView)
        d.Rows.Clear()
        ' Starts at -1 so the first increment gives 0, which matches the row just added.
        Dim count As Integer = -1
        For Each pt As AlignmentNode In o.Points
            count += 1
            d.Rows.Add()
            d.Item(0, count).Value = pt.Point.X
            d.Item(1, count).Value = pt.Point.Y
            ' A shape code outside the column's item range leaves the cell blank.
            If pt.Shape >= 0 AndAlso pt.Shape < Me.COL_SHAPE.Items.Count Then d.Item(2, count).Value = Me.COL_SHAPE.Items(pt.Shape)
        Next
    End Sub
    Private Sub GetFRM(ByRef o As StationTemplate)
        ' All text is parsed before anything is assigned to o, so a CDbl failure throws before o
        ' is partly changed.
        Dim w As Double = CDbl(TXT_Width.Text)
        Dim l As Double = CDbl(TXT_Length.Text)
        Dim r As Double = CDbl(TXT_R.Text)
        Dim el As Double = CDbl(TXT_ELbase.Text)
        Dim pts As New System.Collections.Generic.List(Of AlignmentNode)
        If CBX_SHAPE.SelectedIndex = 2 Then
            For i = 0 To DGV.Rows.Count - 1
                ' Skips the grid's placeholder row for new entries.
                If Not DGV.Rows(i).IsNewRow Then
                    Dim an As New AlignmentNode
                    ' An empty cell holds Nothing, which CDbl turns into 0.
                    an.Point.X = CDbl(DGV.Item(0, i).Value)
                    an.Point.Y = CDbl(DGV.Item(1, i).Value)
                    ' IndexOf gives -1 for a blank or unlisted cell, and UpdatePTdrid later shows
                    ' -1 as a blank cell.
                    an.Shape = COL_SHAPE.Items.IndexOf(DGV.Item(2, i).Value)
                    pts.Add(an)
                End If
            Next
        End If
        o.Name = TXT_Name.Text
        o.width = w
        o.Length = l
        o.Radius = r
        o.GENERAL_SHAPE_TYPE = CBX_SHAPE.SelectedIndex
        o.EL_BASE = el
        ' For any other shape, the existing Points are kept unchanged.
        If o.GENERAL_SHAPE_TYPE = 2 Then
            o.Points.Clear()
            For Each pt As AlignmentNode In pts
                o.Points.Add(pt)
            Next
        Else

        End If
    End Sub

    Private Sub CBX_SHAPE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SHAPE.SelectedIndexChanged
        Dim rect, circ, uncv As Boolean
        ' Only one flag is set, so index -1 hides both groups and disables the point grid.
        Select Case CBX_SHAPE.SelectedIndex
            Case 0
                rect = True
            Case 1
                circ = True
            Case 2
                uncv = True
        End Select
        GRB_RECT.Visible = rect
        GRB_CIRC.Visible = circ
        GRB_PTS.Enabled = uncv
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' The constructor reads this after ShowDialog returns, so Cancel or closing the window
        ' leaves the template untouched.
        GetVals = True
        Me.Close()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub
End Class
