' A modal dialog that collects the options for generating from a perimeter: a choice from four
' radio buttons, a design section, a wall, and start and end points with their elevations. The
' perimeter constructor fills the lists from the project's design sections and the perimeter's
' nodes, sets defaults by unit system, and then shows itself modally. Callers read SelectedVal,
' DS_Index and WallIndex after that constructor returns. Picking a design section refills the wall
' list, and picking a start or end point shows that node's elevation from ELv.
Imports Elegant
Public Class FRM_3D_GenFromPerimeterOptions

    ''' <summary>
    ''' Stays -1 when the dialog is cancelled or when OK is pressed with none of the four radio
    ''' buttons checked.
    ''' </summary>
    Public SelectedVal As Integer = -1
    Public DS_Index As Integer
    Public WallIndex As Integer
    ''' <summary>
    ''' Holds one elevation per perimeter node, rounded to 3 decimals and in the same order as the
    ''' start and end lists, so a combo index reads its elevation directly.
    ''' </summary>
    Public ELv As New List(Of Double)

    ''' <summary>
    ''' Builds the form without showing it and passes it, with xDoc and node, to
    ''' AddControlFormToXml.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale(Me)
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    Friend Sub New(ByRef PER As Perimeter3D)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale(Me)
        With Project3D
            Update_DS_List(.DesignSections)
        End With

        ' Setting the index raises CBX_DS_SelectedIndexChanged, which fills CBX_WI, so the next
        ' line finds wall items to select.
        CBX_DS.SelectedIndex = nDesignSection
        CBX_WI.SelectedIndex = 0
        CBX_AnchorGenOptions.SelectedIndex = 0

        LAB_L1.Text = Project3D.GeneralInfo.UnitL
        LAB_L2.Text = Project3D.GeneralInfo.UnitL
        LAB_L3.Text = Project3D.GeneralInfo.UnitL
        LAB_L4.Text = Project3D.GeneralInfo.UnitL

        If PER Is Nothing = False Then
            If PER.N1 Is Nothing = False Then
                Dim np As Integer
                For np = 0 To PER.N1.GetUpperBound(0)
                    If PER.IsVAR(np) = True Then
                        ' For variable nodes Z is indexed, and only its first element is used as
                        ' the elevation.
                        CBX_StartPT.Items.Add(CStr(np + 1) + ": " + Project3D.NODES_VAR(PER.N1(np)).Name)
                        CBX_EndPT.Items.Add(CStr(np + 1) + ": " + Project3D.NODES_VAR(PER.N1(np)).Name)
                        ELv.Add(Math.Round(Project3D.NODES_VAR(PER.N1(np)).Z(0), 3))
                    Else
                        CBX_StartPT.Items.Add(CStr(np + 1) + ": " + Project3D.NODES(PER.N1(np)).Name)
                        CBX_EndPT.Items.Add(CStr(np + 1) + ": " + Project3D.NODES(PER.N1(np)).Name)
                        ELv.Add(Math.Round(Project3D.NODES(PER.N1(np)).Z, 3))
                    End If
                Next np
                ' These assignments raise the selection handlers that fill the elevation labels;
                ' with 5 nodes the start is index 0 and the end is index 4.
                CBX_StartPT.SelectedIndex = 0
                CBX_EndPT.SelectedIndex = CBX_EndPT.Items.Count - 1

                np = 0
                If PER.IsVAR(np) = True Then
                    LAB_EL1.Text = CStr(Math.Round(Project3D.NODES_VAR(PER.N1(np)).Z(0), 3))
                Else
                    LAB_EL1.Text = CStr(Math.Round(Project3D.NODES(PER.N1(np)).Z, 3))
                End If

            End If
        Else
            ' Without a perimeter there are no nodes to choose, so the option that uses start and
            ' end points is turned off.
            RB_TYPE_4_TOPO_EXC.Enabled = False
        End If

        If Project3D.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then
            TXT_CantileverMax.Text = 10
            TXT_SupportVert.Text = 10
            TXT_DSTEP.Text = 2
        Else
            TXT_CantileverMax.Text = 3.5
            TXT_SupportVert.Text = 3.5
            TXT_DSTEP.Text = 0.5
        End If

        ' The constructor blocks here until the dialog closes.
        Me.ShowDialog()
    End Sub

    Private Sub BTNOk_Click(sender As System.Object, e As System.EventArgs) Handles BTNOk.Click
        If RB_TYPE_0_WP_ALL.Checked = True Then SelectedVal = 0
        If RB_TYPE_1_WP.Checked = True Then SelectedVal = 1
        If RB_TYPE_2_SUR.Checked = True Then SelectedVal = 2
        ' The fourth radio button maps to 3, not 4.
        If RB_TYPE_4_TOPO_EXC.Checked = True Then SelectedVal = 3

        DS_Index = CBX_DS.SelectedIndex
        WallIndex = CBX_WI.SelectedIndex
        ' A modal form closed by Close stays alive, so its fields stay readable after ShowDialog
        ' returns (Hide would leave the main window disabled under Mono).
        Me.Close()
    End Sub


    ''' <summary>
    ''' Closes without setting the result fields, so SelectedVal stays -1.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As System.Object, e As System.EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    Private Sub RB_TYPE_1_WP_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TYPE_1_WP.CheckedChanged
        If RB_TYPE_1_WP.Checked = True Then
            GRB_Wall.Visible = True
        End If
    End Sub

    Private Sub RB_TYPE_2_SUR_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TYPE_2_SUR.CheckedChanged
        If RB_TYPE_2_SUR.Checked = True Then
            GRB_Wall.Visible = False
        End If
    End Sub

    Private Sub RB_TYPE_0_WP_ALL_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TYPE_0_WP_ALL.CheckedChanged
        If RB_TYPE_0_WP_ALL.Checked = True Then
            GRB_Wall.Visible = True
        End If
    End Sub


    Private Sub Update_DS_List(ByRef DS() As DesignSection)
        CBX_DS.Items.Clear()
        Dim nd As Integer
        For nd = 0 To DS.GetUpperBound(0)
            CBX_DS.Items.Add(DS(nd).Name)
        Next nd
    End Sub

    Private Sub CBX_DS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DS.SelectedIndexChanged
        Dim selIndex = CBX_DS.SelectedIndex

        Try
            If selIndex >= 0 Then
                With Project3D
                    CBX_WI.Items.Clear()
                    Dim nw As Integer
                    ' The upper bound is the value returned by GetNumberOfWalls, and the loop
                    ' includes it; any exception stops the filling and keeps the items added so
                    ' far.
                    For nw = 0 To .DesignSections(selIndex).GetNumberOfWalls()
                        CBX_WI.Items.Add(.DesignSections(selIndex).Staging(nw).MyWall.Name)
                    Next nw
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RB_TYPE_4_TOPO_EXC_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TYPE_4_TOPO_EXC.CheckedChanged
        Panel6.Enabled = RB_TYPE_4_TOPO_EXC.Checked
    End Sub

    Private Sub CBX_StartPT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_StartPT.SelectedIndexChanged
        Try
            ' An index of -1 or one past the end of ELv throws, and the label keeps its previous
            ' text.
            LAB_EL1.Text = ELv(CBX_StartPT.SelectedIndex)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CBX_EndPT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_EndPT.SelectedIndexChanged
        Try
            LAB_EL2.Text = ELv(CBX_EndPT.SelectedIndex)
        Catch ex As Exception

        End Try
    End Sub

End Class
