''' <summary>
''' A modal dialog for editing mesh settings. The six-argument constructor loads the controls from
''' its ByRef arguments, shows the form, and writes the control values back into the caller's
''' variables only if OK set GetVals; Cancel just hides the form, so the variables stay unchanged.
''' The other constructor instead adds the form's controls to the given XML node.
''' </summary>
Friend Class MeshProperties

    ''' <summary>
    ''' Only the OK handler sets this flag; the constructor reads it after ShowDialog returns.
    ''' </summary>
    Public GetVals As Boolean
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        InitFormLocale(Me)
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    Public Sub New(ByRef MyCoarseSize As Integer, ByRef MyAlgo As Integer, ByRef RefineMeshB As Boolean, ByRef MeshRefDX As Double, ByRef HS_Model As Integer, ByRef ImposeKo As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        InitFormLocale(Me)
        CBX_Coarse.SelectedIndex = MyCoarseSize
        CBX_Solver.SelectedIndex = MyAlgo
        CHK_RefineSurfaces.Checked = RefineMeshB
        LAB_L1.Text = Project3D.GeneralInfo.UnitL
        CBX_HS_MODEL.SelectedIndex = HS_Model
        ' A non-positive step is shown as "Default". For example, -1 displays "Default" and is
        ' read back as -1.
        If MeshRefDX > 0 Then
            WriteTextBox(MeshRefDX, TXT_DX, 0, False)
        Else
            TXT_DX.Text = "Default"
        End If
        CHK_KoImposed.Checked = ImposeKo
        ' This call blocks until OK or Cancel hides the form.
        Me.ShowDialog()
        If GetVals Then
            MyCoarseSize = CBX_Coarse.SelectedIndex
            MyAlgo = CBX_Solver.SelectedIndex
            RefineMeshB = CHK_RefineSurfaces.Checked
            HS_Model = CBX_HS_MODEL.SelectedIndex
            ImposeKo = CHK_KoImposed.Checked
            If TXT_DX.Text = "Default" Then
                MeshRefDX = -1
            Else
                ' Any text other than "Default" is parsed as a number.
                MeshRefDX = CDbl(TXT_DX.Text)
            End If
        End If

    End Sub

    Private Sub BTN_ok_Click(sender As Object, e As EventArgs) Handles BTN_ok.Click
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub CHK_RefineSurfaces_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_RefineSurfaces.CheckedChanged
        ' The step panel is visible only while refinement is checked.
        PAN_MESH_REF.Visible = CHK_RefineSurfaces.Checked
    End Sub

    Private Sub TXT_DX_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DX.Validating
        Try
            Dim s As String = sender.text
            ErrorProvider1.SetError(sender, "")
            ' Empty text is changed to "Default" and accepted without a number check.
            If s = "" Or s = "Default" Then
                sender.text = "Default"
                Return
            End If
            ValidateNumber(sender)
            Dim dx As Double = TXT_DX.Text
            Dim val As Double = sender.text
            ' Zero or a negative value is rejected. Any exception keeps focus in the box and shows
            ' its message.
            If val <= 0 Then
                Throw New Exception("Value must be greater than 0")
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub


End Class
