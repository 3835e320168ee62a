''' <summary>
''' Lets the user pick one of the sections an optimization found. MyVAL is the position picked in
''' the list (MyVAL2 in the second list, when one is given). With a list of indices, MyVAL stays at
''' the position handed in when the dialog is cancelled; with lists of descriptions it is -1.
''' </summary>
Public Class FRM_OptimizeSlabsSelect

    Public MyVAL As Integer = -1
    Public MyVAL2 As Integer = -1

    ''' <summary>Picks from sections given by index, value and description.</summary>
    Public Sub New(ByVal Indices() As Integer, ByVal Values() As Double, ByVal Descriptions() As String, ByVal Selected As Integer, ByVal Title As String)
        InitializeComponent()
        Me.Text = Title
        LBL_Caption.Text = Title
        Dim n As Integer = If(Indices Is Nothing, 0, Indices.Length)
        For i As Integer = 0 To n - 1
            LST_List.Items.Add(If(Descriptions IsNot Nothing AndAlso i < Descriptions.Length, Descriptions(i), CStr(Indices(i))))
        Next
        MyVAL = If(Selected >= 0 AndAlso Selected < n, Selected, 0)
        HideSecondList()
        ShowAndPick()
    End Sub

    ''' <summary>Picks one description.</summary>
    Public Sub New(ByVal DesList() As String, ByVal Subtitle As String, ByVal Title As String)
        InitializeComponent()
        Me.Text = Title
        LBL_Caption.Text = Subtitle
        If DesList IsNot Nothing Then LST_List.Items.AddRange(DesList)
        HideSecondList()
        ShowAndPick()
    End Sub

    ''' <summary>Picks one description from each of two lists (AllowZero: the second list may be left unpicked when 1).</summary>
    Public Sub New(ByVal DesList() As String, ByVal Title As String, ByVal Subtitle As String, ByVal Selected As Integer, ByVal DesListP() As String, ByVal Caption2 As String, ByVal AllowZero As Integer)
        InitializeComponent()
        Me.Text = Title
        LBL_Caption.Text = Subtitle
        LBL_Caption2.Text = Caption2
        If DesList IsNot Nothing Then LST_List.Items.AddRange(DesList)
        If DesListP IsNot Nothing Then LST_List2.Items.AddRange(DesListP)
        If Selected >= 0 AndAlso Selected < LST_List.Items.Count Then LST_List.SelectedIndex = Selected
        If LST_List2.Items.Count > 0 AndAlso AllowZero = 0 Then LST_List2.SelectedIndex = 0
        Me.ShowDialog()
    End Sub

    Private Sub HideSecondList()
        LBL_Caption2.Visible = False
        LST_List2.Visible = False
    End Sub

    Private Sub ShowAndPick()
        If MyVAL >= 0 AndAlso MyVAL < LST_List.Items.Count Then LST_List.SelectedIndex = MyVAL
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        If LST_List.SelectedIndex < 0 Then
            MsgBox("Pick a section from the list.", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        MyVAL = LST_List.SelectedIndex
        MyVAL2 = LST_List2.SelectedIndex
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub LST_List_DoubleClick(sender As Object, e As EventArgs) Handles LST_List.DoubleClick
        If Not LST_List2.Visible Then BTN_OK.PerformClick()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
