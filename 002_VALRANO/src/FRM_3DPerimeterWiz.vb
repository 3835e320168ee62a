''' <summary>
''' Shows the vertices of a 3D perimeter in an editable grid and writes the edited coordinates back
''' into node arrays. The constructors that take a perimeter fill the grid, open the form modally
''' with ShowDialog, and copy the rows back only if OK set GetVals. GetGridToPerimeter rebuilds the
''' vertex list from new plain nodes. GetGridToPerimeterNodes instead overwrites the nodes the
''' vertices already point to. OK and Cancel only hide the form, which ends ShowDialog so the
''' constructor can continue.
''' </summary>
Public Class FRM_3DPerimeterWiz
    ''' <summary>
    ''' Only the OK handler sets this. The constructors read it after the dialog closes to decide
    ''' whether to write back.
    ''' </summary>
    Public GetVals As Boolean
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' Records the form's controls under the given XML node. This overload never shows the
        ' dialog.
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    Public Sub New(ByRef P3 As Object)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        ' Reads nodes from the perimeter's own arrays, unlike the two-argument overload, which
        ' uses Project3D's arrays.
        UpdatePerGrid(P3, DGR, Project3D.GeneralInfo, P3.NODES, P3.NODES_VAR)
        ShowDialog()
        If GetVals Then
            GetGridToPerimeter(P3, DGR, Project3D.GeneralInfo, P3.NODES, P3.NODES_VAR)
        End If
    End Sub
    Public Sub New(ByRef P3 As Object, ByVal DoNotEnablePointAdd As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        UpdatePerGrid(P3, DGR, Project3D.GeneralInfo, Project3D.NODES, Project3D.NODES_VAR)
        ' With no rows added or deleted, grid row K stays vertex K, which GetGridToPerimeterNodes
        ' relies on.
        If DoNotEnablePointAdd Then
            DGR.AllowUserToAddRows = False
            DGR.AllowUserToDeleteRows = False
        End If
        ' Hidden in in-place mode because that path never creates nodes.
        CHK_ReUseNodes.Visible = Not DoNotEnablePointAdd
        ShowDialog()
        If GetVals Then
            If DoNotEnablePointAdd Then
                GetGridToPerimeterNodes(P3, DGR, Project3D.GeneralInfo, Project3D.NODES, Project3D.NODES_VAR)
            Else
                GetGridToPerimeter(P3, DGR, Project3D.GeneralInfo, Project3D.NODES, Project3D.NODES_VAR)
            End If
        End If
    End Sub
    Private Sub InitFormLocale()
        ' Localization failures are swallowed so the form still opens.
        Try
            MOD_Localization.InitFormLocale(Me)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Row 0 of SVal holds the headers and row K+1 holds vertex K. For example, three vertices give
    ''' I=2 and data rows 1 to 3. Variable nodes show only their first Z entry. If N1 is Nothing,
    ''' the grid is left unfilled.
    ''' </summary>
    Private Sub UpdatePerGrid(ByRef P3 As Perimeter3D, ByRef D As DataGridView, ByRef MyI As ProjectInformation, ByRef NN As NODE(), ByRef NV As NODE_VAR())
        Dim I, J, K As Integer
        If P3.N1 Is Nothing = False Then
            I = P3.N1.GetUpperBound(0)
            Dim SVal(3, I + 1) As String
            SVal(1, 0) = "X (" & MyI.UnitL & ")"
            SVal(2, 0) = "Y (" & MyI.UnitL & ")"
            SVal(3, 0) = "Elev. (" & MyI.UnitL & ")"
            For K = 0 To I
                J = K + 1
                If P3.IsVAR(K) Then
                    SVal(0, J) = "NV: " & NV(P3.N1(K)).Name
                    SVal(1, J) = NV(P3.N1(K)).X
                    SVal(2, J) = NV(P3.N1(K)).Y
                    SVal(3, J) = NV(P3.N1(K)).Z(0)
                Else
                    SVal(0, J) = "ND: " & NN(P3.N1(K)).Name
                    SVal(1, J) = NN(P3.N1(K)).X
                    SVal(2, J) = NN(P3.N1(K)).Y
                    SVal(3, J) = NN(P3.N1(K)).Z
                End If
            Next
            GenerateGridFromString(D, SVal, True, False)
            D.AllowUserToAddRows = True
            For K = 0 To D.Columns.Count - 1
                D.Columns(K).ReadOnly = False
            Next
            D.AllowUserToDeleteRows = True
            D.RowHeadersWidth = 100
            D.Enabled = True
            D.EditMode = DataGridViewEditMode.EditOnKeystroke
            D.ReadOnly = False
        End If
    End Sub
    ''' <summary>
    ''' Each grid row that is not the new-row placeholder becomes a temporary node, with X, Y and Z
    ''' taken from columns 0 to 2. J ends as the last collected index.
    ''' </summary>
    Private Sub GetGridToPerimeter(ByRef P3 As Perimeter3D, ByRef D As DataGridView, ByRef MyI As ProjectInformation, ByRef NN As NODE(), ByRef NV As NODE_VAR())
        Dim I As Integer = D.Rows.Count - 1
        Dim J As Integer = -1
        Dim K As Integer
        Dim TNN() As NODE
        For K = 0 To I
            If D.Rows(K).IsNewRow = False Then
                Try
                    J += 1
                    ReDim Preserve TNN(J)
                    TNN(J).Name = "N" & J
                    TNN(J).X = D(0, K).Value
                    TNN(J).Y = D(1, K).Value
                    TNN(J).Z = D(2, K).Value
                Catch ex As Exception

                End Try
            End If
        Next
        ' An empty grid leaves the perimeter and the nodes untouched.
        If J < 0 Then Return
        ' The node array is replaced by exactly the grid's nodes, and vertex J points to node J.
        ' ReDim without Preserve also clears OFF.
        If CHK_ReUseNodes.Checked Then
            ReDim NN(J)
            ReDim P3.N1(J)
            ReDim P3.IsVAR(J)
            ReDim P3.OFF(J)
            I = J
            For J = 0 To I
                NN(J).Name = TNN(J).Name
                NN(J).X = TNN(J).X
                NN(J).Y = TNN(J).Y
                NN(J).Z = TNN(J).Z
                P3.N1(J) = J
                P3.IsVAR(J) = False
            Next
        Else
            ' New nodes are appended after the existing ones. For example, with 5 nodes (IJ=4) and
            ' 3 rows (J=2), OI=5, NN grows to 0..7, and the vertices point to nodes N5, N6 and N7.
            Dim IJ As Integer = -1
            If NN Is Nothing = False Then
                IJ = NN.GetUpperBound(0)
            End If
            Dim OI As Integer = IJ + 1
            I = IJ + 1 + J
            ReDim Preserve NN(I)
            ReDim P3.N1(J)
            ReDim P3.IsVAR(J)
            ReDim P3.OFF(J)

            For K = 0 To J
                Dim Index As Integer = K + OI
                NN(Index).Name = "N" & Index
                NN(Index).X = TNN(K).X
                NN(Index).Y = TNN(K).Y
                NN(Index).Z = TNN(K).Z
                P3.N1(K) = Index
                P3.IsVAR(K) = False
            Next
        End If
    End Sub
    ''' <summary>
    ''' Overwrites the coordinates of the nodes each vertex already references and keeps their
    ''' names. For variable nodes, only Z(0) changes.
    ''' </summary>
    Private Sub GetGridToPerimeterNodes(ByRef P3 As Perimeter3D, ByRef D As DataGridView, ByRef MyI As ProjectInformation, ByRef NN As NODE(), ByRef NV As NODE_VAR())
        Dim I As Integer = D.Rows.Count - 1
        Dim J As Integer = -1
        Dim K As Integer
        Dim TNN() As NODE
        For K = 0 To I
            If D.Rows(K).IsNewRow = False Then
                Try
                    J += 1
                    ReDim Preserve TNN(J)
                    TNN(J).Name = "N" & J
                    TNN(J).X = D(0, K).Value
                    TNN(J).Y = D(1, K).Value
                    TNN(J).Z = D(2, K).Value
                    If P3.IsVAR(K) Then
                        NV(P3.N1(J)).X = TNN(J).X
                        NV(P3.N1(J)).Y = TNN(J).Y
                        NV(P3.N1(J)).Z(0) = TNN(J).Z
                    Else
                        NN(P3.N1(J)).X = TNN(J).X
                        NN(P3.N1(J)).Y = TNN(J).Y
                        NN(P3.N1(J)).Z = TNN(J).Z
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' The flag must be set before hiding, because hiding returns control to the constructor that
    ''' reads it.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' VoiceOffForForm stays set while the form is open and is cleared when the form is hidden.
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then VoiceOffForForm = False
    End Sub
End Class
