' Runs a modal editor over a list of 3D strut definitions. The main constructor feeds each strut
' the caller passes through CopyTo into a new Strut3DD held in STR3D. It fills the combo boxes
' from the project's nodes, wale segments, section catalogues and bearing plates, then blocks in
' ShowDialog. Picking a strut in LST_Struts loads its fields into the panel through UpdateSTR_3D,
' and the Validated, SelectedIndexChanged and commit handlers write single fields back to STR3D at
' that same index. IsUpdating silences the wale-end handlers while code sets selections. Only
' after OK does the constructor rebuild the caller's list and regenerate connections and supports.
Imports System.Xml
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_HydraulicStruts
Imports VALRANO.MOD_Struts3D

Public Class FRM_3DStruts

    ''' <summary>
    ''' Working list being edited. Item i of LST_Struts always shows STR3D(i), and every handler
    ''' reaches its strut through LST_Struts.SelectedIndex, so both lists must be changed together.
    ''' </summary>
    Private STR3D As New List(Of Strut3DD)
    ''' <summary>
    ''' True while code sets wale-end selections. The CBX_WS1_N/CBX_WS2_N handlers check it so that
    ''' filling the panel does not rewrite N1/N2.
    ''' </summary>
    Private IsUpdating As Boolean

    ''' <summary>
    ''' Only BTNOk_Click sets this. The constructor reads it after ShowDialog returns to decide
    ''' whether the edits are kept; Cancel leaves it False.
    ''' </summary>
    Public GetValues As Boolean

    ''' <summary>
    ''' Builds the form only to register its controls in the localization XML. This overload never
    ''' shows the dialog.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' The whole edit session runs inside this constructor. nS is the strut to preselect, L is the
    ''' caller's strut list and P3 the project, all late bound. The caller's list is only changed
    ''' after ShowDialog returns with GetValues set.
    ''' </summary>
    Public Sub New(ByRef nS As Object, ByRef L As Object, ByRef P3 As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        Dim s, Si, ShapeS As Integer

        Try
            ' If L is Nothing or has no Count, the -1 fallback makes the dialog behave as if the
            ' list were empty and disables the editing panel below.
            Si = L.Count - 1
        Catch ex As Exception
            Si = -1
        End Try

        ' Held True through the whole population, including the preselection below, so the
        ' selection handlers raised by loading the first strut do not write back node numbers.
        IsUpdating = True

        ' Each catalogue is filled in its own Try, so a missing node array or section list leaves
        ' that one combo empty and the rest of the form still loads.
        Try
            Update_NODES(P3.NODES)
        Catch ex As Exception
        End Try

        Try
            Update_SECLIST(L(nS).StrutSectionType)
        Catch ex As Exception

        End Try

        Try
            UpdateBearingPlateCBX(CBX_EndPlate, MOD_3D_Project.Project3D.BearingPlates)
            UpdateBearingPlateCBX(CBX_StartPlate, MOD_3D_Project.Project3D.BearingPlates)
        Catch ex As Exception

        End Try


        Try
            Update_WaleSegs()
        Catch ex As Exception

        End Try

        ' The dialog edits these fresh Strut3DD objects, not the caller's items. STR3D(s) lines up
        ' with L(s) because both are filled in the same order.
        STR3D.Clear()
        If Si >= 0 Then
            For s = 0 To Si
                STR3D.Add(New Strut3DD(False, MOD_3D_Project.Project3D))
                L(s).CopyTo(STR3D(s), True)
            Next
            LST_Struts.Enabled = True
            GBR_0.Enabled = True
            GRB_1.Enabled = True
            GRB_2.Enabled = True
            BTNdelete.Enabled = True
        Else
            LST_Struts.Enabled = False
            GBR_0.Enabled = False
            GRB_1.Enabled = False
            GRB_2.Enabled = False
            BTNdelete.Enabled = False
        End If

        Try
            'setting focus will AUTOMATICALY trigger the update panel function
            update_str3Dlist(STR3D)
            ' A negative nS leaves nothing selected, so no strut is loaded into the panel until
            ' the user picks one.
            If nS >= 0 Then
                LST_Struts.SelectedIndex = nS
            End If
        Catch ex As Exception

        End Try

        IsUpdating = False

        ' Blocks until BTNOk_Click or BTNCancel_Click hides the form.
        ShowDialog()

        If GetValues Then

            ' L is cleared and refilled with the working Strut3DD objects themselves, for indexes
            ' 0 to Si, where Si is the count read at entry.
            L.Clear()
            If Si >= 0 Then
                For s = 0 To Si
                    Try
                        ' GetUpperBound throws when IsActive is Nothing. The fallback then creates
                        ' a single-element array so that later code always finds at least one
                        ' stage.
                        ShapeS = STR3D(s).IsActive.GetUpperBound(0)
                    Catch ex As Exception
                        ShapeS = 0
                        ReDim Preserve STR3D(s).IsActive(ShapeS)
                    End Try

                    ReDim Preserve STR3D(s).IsActive(ShapeS)
                    ' Length points are repositioned against the current nodes, general info and
                    ' wale segments before the strut is handed back, so node or offset edits take
                    ' effect.
                    STR3D(s).RepositiionLengthPoints(1, P3.NODES, MOD_3D_Project.Project3D.GeneralInfo, P3.WaleSegments, P3)

                    L.Add(STR3D(s))
                Next
            End If
            ' Runs only after the list is rebuilt, so steel connections and model supports are
            ' regenerated from the edited struts.
            MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)
            MOD_3D_Project.Project3D.UpdateSupportsInModel(False)

        End If

    End Sub


    ''' <summary>
    ''' Loads one strut into the panel. Order matters: the section list is rebuilt before SP_Index
    ''' is applied. Setting radio buttons fires their CheckedChanged handlers, which write UseWale
    ''' flags into S and can clear GenMultiple, so GenMultiple is captured on entry and restored
    ''' near the end.
    ''' </summary>
    Private Sub UpdateSTR_3D(ByRef S As Strut3DD, ByRef P3 As Project3D_Deep)

        Dim sRow As Integer
        Dim e As Integer
        Dim TestString As String
        Dim Si As Integer
        Dim TempBool As Boolean = S.GenMultiple

        ' The section combo is refilled for this strut's type first, so the SP_Index selection
        ' below indexes the right catalogue.
        Dim gws As Integer = S.StrutSectionType
        Update_SECLIST(S.StrutSectionType)
        CBX_StrutType.SelectedIndex = gws
        S.StrutSectionType = gws

        Try
            ' An SP_Index outside the refilled catalogue throws, and the first section is shown
            ' instead.
            CBX_SEC.SelectedIndex = S.SP_Index
        Catch ex As Exception
            CBX_SEC.SelectedIndex = 0
        End Try

        TXT_Name.Text = S.Name
        TXT_Coff1.Text = S.OFFset1
        TXT_Coff2.Text = S.OFFset2
        TXT_S.Text = S.S
        CHK_GenMult.Checked = S.GenMultiple

        ' Generating multiples is only offered when both ends sit on wales. If either end is a
        ' general node, the flag is cleared in the strut too.
        If S.UseWaleN1 = False Or S.UseWaleN2 = False Then
            CHK_GenMult.Checked = False
            S.GenMultiple = False
            GRB_Mult.Enabled = False
        End If

        IsUpdating = True

        Try
            ' A WL1_Index of -1 means no wale chosen and is shown as the first segment. Changing
            ' CBX_WS1 raises CBX_WS1_SelectedIndexChanged, which refills CBX_WS1_N with the
            ' segment's two end names.
            CBX_WS1.SelectedIndex = Math.Max(S.WL1_Index, 0)
        Catch ex As Exception
        End Try
        IsUpdating = False

        If S.UseWaleN1 = True Then
            IsUpdating = True
            RB_UseWale1.Checked = True
            RB_GenNode1.Checked = False
            IsUpdating = False
            CBX_WS1_N.Enabled = True
            CBX_WS1.Enabled = True
            TXT_Coff1.Enabled = True
            CBX_GNode1.Enabled = False

            Try
                S.WL1_Index = Math.Max(S.WL1_Index, 0)
                IsUpdating = True
                ' Maps the stored node to an end of the segment. Example: segment N1=4, N2=7 and
                ' strut N1=7 selects entry 1. A node on neither end falls back to entry 0.
                e = S.N1
                If e = P3.WaleSegments(S.WL1_Index).N1 Then
                    CBX_WS1_N.SelectedIndex = 0
                ElseIf e = P3.WaleSegments(S.WL1_Index).N2 Then
                    CBX_WS1_N.SelectedIndex = 1
                Else
                    CBX_WS1_N.SelectedIndex = 0
                End If
                IsUpdating = False
            Catch ex As Exception
                CBX_WS1_N.SelectedIndex = 0
            End Try

        Else
            ' General-node mode: the CBX_GNode1 index equals the node index in the project array,
            ' because Update_NODES adds names in array order.
            RB_GenNode1.Checked = True
            RB_UseWale1.Checked = False
            CBX_WS1_N.Enabled = False
            CBX_WS1.Enabled = False
            TXT_Coff1.Enabled = False
            CBX_GNode1.Enabled = True
            CBX_GNode1.SelectedIndex = S.N1
        End If

        Try
            ' The clamped value is written back into the strut, so a stored -1 becomes 0 once the
            ' strut has been shown.
            S.WL2_Index = Math.Max(S.WL2_Index, 0)
            CBX_WS2.SelectedIndex = Math.Max(S.WL2_Index, 0)
        Catch ex As Exception
        End Try
        If S.UseWaleN2 = True Then

            RB_UseWale2.Checked = True
            RB_GenNode2.Checked = False
            CBX_WS2_N.Enabled = True
            CBX_WS2.Enabled = True
            TXT_Coff2.Enabled = True
            CBX_GNode2.Enabled = False
            ' End 2 refills CBX_WS2_N directly from the segment's node names instead of relying
            ' only on the CBX_WS2 change handler, so the two entries always match WL2_Index.
            CBX_WS2_N.Items.Clear()
            TestString = P3.NODES(P3.WaleSegments(S.WL2_Index).N1).Name
            CBX_WS2_N.Items.Add(TestString)
            TestString = P3.NODES(P3.WaleSegments(S.WL2_Index).N2).Name
            CBX_WS2_N.Items.Add(TestString)
            IsUpdating = True
            Try
                e = S.N2
                If e = P3.WaleSegments(S.WL2_Index).N1 Then
                    CBX_WS2_N.SelectedIndex = 0
                ElseIf e = P3.WaleSegments(S.WL2_Index).N2 Then
                    CBX_WS2_N.SelectedIndex = 1
                Else
                    CBX_WS2_N.SelectedIndex = 0
                End If
            Catch ex As Exception

                CBX_WS2_N.SelectedIndex = 0
            End Try
            IsUpdating = False


        Else

            RB_GenNode2.Checked = True
            RB_UseWale2.Checked = False
            CBX_WS2_N.Enabled = False
            CBX_WS2.Enabled = False
            TXT_Coff2.Enabled = False
            CBX_GNode2.Enabled = True
            CBX_GNode2.SelectedIndex = S.N2

        End If

        If S.UseWaleN1 = True And S.UseWaleN2 = True Then
            GRB_Mult.Enabled = True
        End If

        ' Restores the value read on entry, after the radio handlers may have cleared it, unless
        ' an end is a general node.
        If S.UseWaleN1 = True And S.UseWaleN2 = True Then
            CHK_GenMult.Checked = TempBool
            S.GenMultiple = TempBool
        End If

        CHK_userAct.Checked = S.UserActive


        Try
            CHK_userAct.Checked = S.UserActive
            DGR_ACT.Rows.Clear()
            Try
                ' A strut with no IsActive array gets one stage marked active, so the grid always
                ' shows at least one row.
                Si = S.IsActive.GetUpperBound(0)
            Catch ex As Exception
                Si = 0
                ReDim S.IsActive(0)
                S.IsActive(0) = True
            End Try

            For sRow = 0 To Si
                DGR_ACT.Rows.Add()
                ' The row header shows the stage number, so grid row i maps to IsActive(i).
                DGR_ACT.Rows(sRow).HeaderCell.Value = sRow.ToString
                If S.IsActive(sRow) Then
                    ' Booleans: Mono's checkbox cell ticks no other value (and hands back True/False).
                    DGR_ACT.Item(0, sRow).Value = True
                Else
                    DGR_ACT.Item(0, sRow).Value = False
                End If
            Next

        Catch ex As Exception

        End Try


        '------
        TXT_AngleZ.Text = S.AngleZ
        TXT_AngleXY.Text = S.AngleXY
        CBX_GENERALTYPE.SelectedIndex = S.GENERALTYPE
        ' The splay offset box and TXT_Coff2 both show OFFset2. Get_Strut picks which box to read
        ' back by GENERALTYPE.
        TXT_SPLAY_OFFSET.Text = S.OFFset2
        TXT_Luser.Text = S.Luser
        CHK_UserL.Checked = S.UseCustomL

        ' The plate combos hold "Not selected" at entry 0, so the tag lookup is offset by one, and
        ' a lookup result of -1 lands on "Not selected".
        UpdateSelectedBearingPlateIndexEnd(S, MOD_3D_Project.Project3D.BearingPlates, CBX_EndPlate)
        UpdateSelectedBearingPlateIndexStart(S, MOD_3D_Project.Project3D.BearingPlates, CBX_StartPlate)
        ' The splay target list is rebuilt on every load so it reflects current names and any
        ' added or deleted struts.
        UpdateStrutListForSplay(STR3D, CBX_SPLAY_CONNECT)

        CHK_SPLAY_OffsetFromEnd.Checked = S.OffsetFromEnd
        ' Same +1 offset as the plates: entry 0 is "Not connected", and a lookup of -1 selects it.
        sRow = MOD_Struts3D.Strut3DD.ReturnIndexFromTag(STR3D, S.EndConnectionItemTag)
        CBX_SPLAY_CONNECT.SelectedIndex = sRow + 1

    End Sub

    Private Sub Update_SECLIST(ByVal Typ As Integer)

        UpdateStrutSections(Typ)

    End Sub

    ''' <summary>
    ''' Entry i+1 of the combo names STR3D(i). Entry 0 is the "Not connected" choice.
    ''' </summary>
    Private Sub UpdateStrutListForSplay(ByRef S As List(Of Strut3DD), ByRef c As ComboBox)

        c.Items.Clear()
        c.Items.Add("Not connected")

        For Each ST As Strut3DD In S
            c.Items.Add(ST.Name)
        Next

    End Sub

    ''' <summary>
    ''' Reverse of UpdateStrutListForSplay. Combo entry 0, or no selection, stores the tag "-1",
    ''' which is also the empty marker the plate handlers use.
    ''' </summary>
    Private Sub GetStrutSplayTagBasedOnIndex(ByRef S As List(Of Strut3DD), ByRef c As ComboBox)

        Dim selectedIndex As Integer = LST_Struts.SelectedIndex
        Dim selectedComboBoxIndex As Integer = c.SelectedIndex - 1

        If selectedComboBoxIndex < 0 Then
            STR3D(selectedIndex).EndConnectionItemTag = "-1"
        Else
            STR3D(selectedIndex).EndConnectionItemTag = S(selectedComboBoxIndex).Tag
        End If

    End Sub

    ''' <summary>
    ''' Both wale combos are filled in WaleSegments order, so a combo index is the segment index. If
    ''' reading the segments throws, the wale radio buttons are disabled and only general nodes can
    ''' be chosen.
    ''' </summary>
    Private Sub Update_WaleSegs()

        Dim S As Integer, a As Integer, WSeg As WaleSegment

        Try
            For S = 0 To Project3D.WaleSegments.Count - 1
                WSeg = Project3D.WaleSegments(S)
                CBX_WS1.Items.Add(WSeg.Name)
                CBX_WS2.Items.Add(WSeg.Name)
            Next
        Catch ex As Exception
            RB_UseWale1.Enabled = False
            RB_UseWale2.Enabled = False
        End Try

    End Sub


    ''' <summary>
    ''' Names are added in list order, keeping the LST_Struts/STR3D index alignment that
    ''' BTNNew_Click and BTNdelete_Click also maintain.
    ''' </summary>
    Private Sub update_str3Dlist(ByRef S As List(Of Strut3DD))

        Dim s1 As Integer, a As Integer
        Try
            For s1 = 0 To S.Count - 1
                LST_Struts.Items.Add(S(s1).Name)
            Next
            GBR_0.Enabled = True
            GRB_1.Enabled = True
            GRB_2.Enabled = True
        Catch ex As Exception
            GBR_0.Enabled = False
            GRB_1.Enabled = False
            GRB_2.Enabled = False
        End Try

    End Sub


    ''' <summary>
    ''' Both general-node combos take node names in array order, so combo index equals node index. A
    ''' Nothing array throws and leaves the combos empty.
    ''' </summary>
    Private Sub Update_NODES(ByVal N() As NODE)

        Dim s As Integer

        Try
            For s = 0 To N.GetUpperBound(0)
                CBX_GNode1.Items.Add(N(s).Name)
                CBX_GNode2.Items.Add(N(s).Name)
            Next
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub

    Private Sub CBX_WS1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS1.SelectedIndexChanged
        'fill in set from wale 1
        Dim Ix As Integer
        Dim N1, N2 As Integer, Str As String

        ' If Ix is -1, N1 and N2 stay 0, so the end combo lists node 0 twice.
        Ix = CBX_WS1.SelectedIndex

        Try
            CBX_WS1_N.Items.Clear()
        Catch ex As Exception
            'this is when we reselect during dialog generation
        End Try

        Try
            If Not Ix < 0 Then N1 = Project3D.WaleSegments(Ix).N1

            Str = Project3D.NODES(N1).Name
            CBX_WS1_N.Items.Add(Str)
            If Not Ix < 0 Then N2 = Project3D.WaleSegments(Ix).N2
            Str = Project3D.NODES(N2).Name

            CBX_WS1_N.Items.Add(Str)
            Dim ns As Integer, SEC As Strut3DD, NodA As Integer
            ns = LST_Struts.SelectedIndex
            ' The end that matches the strut's current N1 is selected under IsUpdating, so
            ' CBX_WS1_N_SelectedIndexChanged does not rewrite N1 while only the display is
            ' refreshed. A node on neither end leaves the end combo unselected.
            If Not ns < 0 Then
                IsUpdating = True
                SEC = STR3D(ns)
                NodA = STR3D(ns).N1
                If NodA = N1 Then
                    CBX_WS1_N.SelectedIndex = 0
                ElseIf NodA = N2 Then
                    CBX_WS1_N.SelectedIndex = 1
                End If
                IsUpdating = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Switching end 1 to wale mode. A strut that was on a general node gets its stored wale, or
    ''' the first one, with end 0. The CBX_WS1_N change this raises runs without IsUpdating and
    ''' therefore sets N1 to that segment's first node.
    ''' </summary>
    Private Sub RB_UseWale1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_UseWale1.CheckedChanged

        If RB_UseWale1.Checked Then
            Dim SEC As Integer
            Try
                Dim SC As Integer
                SEC = LST_Struts.SelectedIndex
                If STR3D(SEC).UseWaleN1 = False Then
                    CBX_WS1.SelectedIndex = Math.Max(0, STR3D(SEC).WL1_Index)
                    CBX_WS1_N.SelectedIndex = 0
                End If
                STR3D(SEC).UseWaleN1 = True
            Catch ex As Exception

            End Try


            CBX_WS1.Enabled = True
            CBX_WS1_N.Enabled = True
            TXT_Coff1.Enabled = True
            CBX_GNode1.Enabled = False

            ' Multiple generation needs both ends on wales. Otherwise it is cleared in both the
            ' strut and the checkbox.
            If RB_UseWale1.Checked And RB_UseWale2.Checked Then
                GRB_Mult.Enabled = True
            Else
                GRB_Mult.Enabled = False
                ' SEC is -1 when no strut is selected, and this guard keeps the index valid.
                If SEC >= 0 Then STR3D(SEC).GenMultiple = False
                CHK_GenMult.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switching end 1 to a general node. The stored N1 is shown in CBX_GNode1, and setting that
    ''' selection raises its change handler, which writes N1 back. An N1 the combo cannot show
    ''' resets the strut to node 0.
    ''' </summary>
    Private Sub RB_GenNode1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_GenNode1.CheckedChanged
        Dim SEC As Integer, GN1 As Integer

        If RB_GenNode1.Checked Then

            Try
                SEC = LST_Struts.SelectedIndex
                STR3D(SEC).UseWaleN1 = False
            Catch ex As Exception
            End Try

            Try
                GN1 = STR3D(SEC).N1
                CBX_GNode1.SelectedIndex = GN1
            Catch ex As Exception
                CBX_GNode1.SelectedIndex = 0
                STR3D(SEC).N1 = 0
            End Try

            CBX_WS1.Enabled = False
            CBX_WS1_N.Enabled = False
            TXT_Coff1.Enabled = False
            CBX_GNode1.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Mirror of CBX_WS1_SelectedIndexChanged for end 2: refills the end choices and selects the
    ''' one matching the strut's N2 under IsUpdating.
    ''' </summary>
    Private Sub CBX_WS2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS2.SelectedIndexChanged
        'fill in set from wale 2

        Dim Ix As Int32
        Dim N1, N2 As Integer, Str As String

        Ix = CBX_WS2.SelectedIndex

        Try
            CBX_WS2_N.Items.Clear()
        Catch ex As Exception
            'this is when we reselect during dialog generation
        End Try

        Try
            If Not Ix < 0 Then N1 = Project3D.WaleSegments(Ix).N1
            Str = Project3D.NODES(N1).Name
            CBX_WS2_N.Items.Add(Str)
            If Not Ix < 0 Then N2 = Project3D.WaleSegments(Ix).N2
            Str = Project3D.NODES(N2).Name
            CBX_WS2_N.Items.Add(Str)
            Dim ns As Integer, SEC As Strut3DD, NodA As Integer
            ns = LST_Struts.SelectedIndex
            If Not ns < 0 Then
                IsUpdating = True
                SEC = STR3D(ns)
                NodA = STR3D(ns).N2
                If NodA = N1 Then
                    CBX_WS2_N.SelectedIndex = 0
                ElseIf NodA = N2 Then
                    CBX_WS2_N.SelectedIndex = 1
                End If
                IsUpdating = False

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of RB_UseWale1_CheckedChanged for end 2. A strut leaving general-node mode starts on
    ''' its stored wale, or the first one, at end 0.
    ''' </summary>
    Private Sub RB_UseWale2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_UseWale2.CheckedChanged

        Dim SEC As Integer

        If RB_UseWale2.Checked Then
            Try
                Dim SC As Integer


                SEC = LST_Struts.SelectedIndex
                If STR3D(SEC).UseWaleN2 = False Then
                    CBX_WS2.SelectedIndex = Math.Max(0, STR3D(SEC).WL2_Index)
                    CBX_WS2_N.SelectedIndex = 0
                End If
                STR3D(SEC).UseWaleN2 = True

            Catch ex As Exception

            End Try

            CBX_WS2.Enabled = True
            CBX_WS2_N.Enabled = True
            TXT_Coff2.Enabled = True
            CBX_GNode2.Enabled = False

            If RB_UseWale1.Checked And RB_UseWale2.Checked Then
                GRB_Mult.Enabled = True
            Else
                GRB_Mult.Enabled = False
                STR3D(SEC).GenMultiple = False
                CHK_GenMult.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirror of RB_GenNode1_CheckedChanged for end 2. The stored N2 is shown, or reset to node 0
    ''' if the combo cannot show it.
    ''' </summary>
    Private Sub RB_GenNode2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_GenNode2.CheckedChanged
        Dim SEC As Integer, GN2 As Integer

        If RB_GenNode2.Checked Then

            Try
                SEC = LST_Struts.SelectedIndex
                STR3D(SEC).UseWaleN2 = False
            Catch ex As Exception

            End Try
            Try
                GN2 = STR3D(SEC).N2
                CBX_GNode2.SelectedIndex = GN2
            Catch ex As Exception
                CBX_GNode2.SelectedIndex = 0
                STR3D(SEC).N2 = 0
            End Try

            CBX_WS2.Enabled = False
            CBX_WS2_N.Enabled = False
            TXT_Coff2.Enabled = False
            CBX_GNode2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Loading the selected strut re-enables the editing groups. An invalid index, such as -1 after
    ''' a clear, throws inside the Try and leaves the panel as it was.
    ''' </summary>
    Private Sub LST_Struts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LST_Struts.SelectedIndexChanged
        '=======================================================================
        'setting focus will AUTOMATICALY trigger the update panel function
        '=======================================================================
        Dim s As Integer

        Try
            s = LST_Struts.SelectedIndex
            UpdateSTR_3D(STR3D(s), Project3D)
            GBR_0.Enabled = True
            GRB_1.Enabled = True
            GRB_2.Enabled = True
            BTNdelete.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The general-node combo index is stored directly as node number N1, relying on the
    ''' array-order fill in Update_NODES.
    ''' </summary>
    Private Sub CBX_GNode1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_GNode1.SelectedIndexChanged
        Dim s, s1 As Integer
        Try

            s = LST_Struts.SelectedIndex
            s1 = CBX_GNode1.SelectedIndex
            If s >= 0 And s1 >= 0 Then
                STR3D(s).N1 = s1
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CBX_GNode2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_GNode2.SelectedIndexChanged
        Dim s, s1 As Integer
        Try

            s = LST_Struts.SelectedIndex
            s1 = CBX_GNode2.SelectedIndex
            If s >= 0 And s1 >= 0 Then
                STR3D(s).N2 = s1
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole panel back into S. BTNOk_Click calls it for the selected strut only. The
    ''' other struts rely on the per-control handlers that already stored their fields.
    ''' </summary>
    Private Sub Get_Strut(ByVal S As Strut3DD, ByRef P3 As Project3D_Deep)

        Dim w, n, e, t As Integer
        Dim WI As WaleSegment
        Try
            S.Name = TXT_Name.Text
        Catch ex As Exception
            S.Name = " "
        End Try
        S.StrutSectionType = CBX_StrutType.SelectedIndex
        S.WL1_Index = CBX_WS1.SelectedIndex
        S.WL2_Index = CBX_WS2.SelectedIndex
        If RB_GenNode1.Checked Then
            S.UseWaleN1 = False
            n = CBX_GNode1.SelectedIndex
            n = Math.Max(n, 0)

        Else
            S.UseWaleN1 = True
            ' For a wale end the node number comes from the segment: end entry 1 takes WI.N2 and
            ' anything else WI.N1. Example: segment N1=5, N2=9 with entry 1 gives S.N1=9.
            e = S.WL1_Index
            w = CBX_WS1_N.SelectedIndex
            e = Math.Max(e, 0)
            WI = P3.WaleSegments(e)

            S.N1 = WI.N1
            If w = 1 Then
                S.N1 = WI.N2
            End If

        End If

        If RB_GenNode2.Checked Then
            S.UseWaleN2 = False
            t = CBX_GNode2.SelectedIndex
            t = Math.Max(n, 0)

        Else
            S.UseWaleN2 = True
            e = S.WL2_Index
            e = Math.Max(e, 0)
            WI = P3.WaleSegments(e)

            S.N2 = WI.N1
            w = CBX_WS2_N.SelectedIndex
            If w = 1 Then
                S.N2 = WI.N2
            End If

        End If

        S.OFFset1 = TXT_Coff1.Text
        ' The type stored in S is tested here, before it is replaced from the combo below.
        ' CBX_GENERALTYPE_Value has normally stored the same value already. For a splay (2),
        ' OFFset2 comes from the splay box and the connection tag is recomputed.
        If S.GENERALTYPE = 2 Then
            S.OFFset2 = TXT_SPLAY_OFFSET.Text
            GetStrutSplayTagBasedOnIndex(STR3D, CBX_SPLAY_CONNECT)
        Else
            S.OFFset2 = TXT_Coff2.Text
        End If

        S.GENERALTYPE = CBX_GENERALTYPE.SelectedIndex
        S.GenMultiple = CHK_GenMult.Checked

        S.AngleXY = TXT_AngleXY.Text
        S.AngleZ = TXT_AngleZ.Text
        S.Luser = TXT_Luser.Text
        S.UseCustomL = CHK_UserL.Checked


    End Sub

    ''' <summary>
    ''' Marks the 3D frame as not calculated, stores the panel of the selected strut, and hides the
    ''' form. Hiding returns control from ShowDialog in the constructor, which then commits because
    ''' GetValues is True.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click, BTNOk.Click

        Dim s, Si As Integer
        GetValues = True
        MOD_3D_Project.Project3D.Frame3DisCalculated = False
        '=================================================================================================
        'HERE GET THE VALUES FOR THE CURRENTLY SELECTED STRUT s
        '=================================================================================================
        Try
            Si = STR3D.Count - 1
        Catch ex As Exception
            Si = -1
        End Try

        Try
            s = LST_Struts.SelectedIndex
            Get_Strut(STR3D(s), MOD_3D_Project.Project3D)

        Catch ex As Exception

        End Try


        Me.Hide()

    End Sub

    ''' <summary>
    ''' Hides without setting GetValues, so the constructor drops every change made in STR3D.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click

        Me.Hide()

    End Sub


    ''' <summary>
    ''' Appends a default strut: both ends on general node 0, no wale (index -1), S of 10, and a
    ''' name from its index. Example: with three struts the new one is "3D-Strut 3". Selecting it
    ''' loads it into the panel.
    ''' </summary>
    Private Sub BTNNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNNew.Click

        Dim S As Integer

        Try
            S = LST_Struts.Items.Count - 1
        Catch ex As Exception
            'list has no items
        End Try

        If S < 0 Then
            S = -1
        End If

        S = S + 1

        STR3D.Add(New Strut3DD(True, MOD_3D_Project.Project3D))
        S = STR3D.Count - 1
        STR3D(S).Name = "3D-Strut " + S.ToString
        STR3D(S).OFFset1 = 0
        STR3D(S).SP_Index = 0

        STR3D(S).UseWaleN1 = False
        STR3D(S).UseWaleN2 = False
        STR3D(S).N1 = 0
        STR3D(S).N2 = 0

        STR3D(S).WL1_Index = -1
        STR3D(S).WL2_Index = -1
        STR3D(S).S = 10


        ' S is the new strut's index and is at least 0 here, so the editing groups that a delete
        ' of the last strut disabled are turned back on.
        If S >= 0 Then
            LST_Struts.Enabled = True
            GBR_0.Enabled = True
            GRB_1.Enabled = True
            GRB_2.Enabled = True
            GRB_5.Enabled = True
            GRB_Mult.Enabled = True
            BTNdelete.Enabled = True
        End If

        Try
            LST_Struts.Items.Add(STR3D(S).Name)
            LST_Struts.SelectedIndex = S
        Catch ex As Exception


        End Try

    End Sub


    ''' <summary>
    ''' Removes the selected strut from STR3D and LST_Struts at the same index to keep them aligned.
    ''' Deleting the only strut clears both lists and disables the panel.
    ''' </summary>
    Private Sub BTNdelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNdelete.Click

        Dim S, ns As Integer
        Try
            S = LST_Struts.Items.Count - 1
        Catch ex As Exception
            S = -1
        End Try
        If S >= 0 Then
            ns = LST_Struts.SelectedIndex
            If ns >= 0 Then
                If S = 0 Then
                    STR3D.Clear()
                    LST_Struts.Items.Clear()
                    GBR_0.Enabled = False
                    GRB_1.Enabled = False
                    GRB_2.Enabled = False
                    GRB_5.Enabled = False
                    GRB_Mult.Enabled = False
                    LST_Struts.Enabled = False
                    BTNdelete.Enabled = False
                ElseIf ns = S Then
                    STR3D.RemoveAt(ns)
                    ' Selection moves to the previous item before the list entry is removed, so
                    ' the loader reads a strut that still exists after the removal.
                    LST_Struts.SelectedIndex = S - 1
                    LST_Struts.Items.RemoveAt(ns)
                Else
                    STR3D.RemoveAt(ns)
                    LST_Struts.Items.RemoveAt(ns)


                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty name is stored as a single space. The list entry is rewritten so LST_Struts shows
    ''' the new name at once.
    ''' </summary>
    Private Sub TXT_NameVAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s, Ix, i, i1 As Integer

        Try
            Ix = LST_Struts.SelectedIndex
            Dim Str As String
            If Not TXT_Name.Text = "" Then
                Str = TXT_Name.Text
                STR3D(Ix).Name = Str
            Else
                STR3D(Ix).Name = " "
            End If
            LST_Struts.Items(Ix) = STR3D(Ix).Name
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the wale segment index as selected. It can be -1 when nothing is chosen, and readers
    ''' clamp it to 0.
    ''' </summary>
    Private Sub CBX_WS1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS1.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            'here no need to select first item - because if no walesegment is selected then it is 0
            s1 = CBX_WS1.SelectedIndex
            STR3D(Ix).WL1_Index = s1

        Catch ex As Exception

        End Try
    End Sub

    Private Sub CBX_WS2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS2.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            'here no need to select first item - because if no walesegment is selected then it is 0
            s1 = CBX_WS2.SelectedIndex
            STR3D(Ix).WL2_Index = s1

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the general node number for end 1. A combo with no selection leaves N1 unchanged.
    ''' </summary>
    Private Sub CBX_GenNode1_VAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_GNode1.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            s1 = CBX_GNode1.SelectedIndex
            If Not s1 < 0 Then STR3D(Ix).N1 = s1

        Catch ex As Exception

        End Try

    End Sub

    Private Sub CBX_GenNode2_VAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_GNode2.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            s1 = CBX_GNode2.SelectedIndex
            If Not s1 < 0 Then STR3D(Ix).N2 = s1
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Resolves the chosen end through the CBX_WS1 selection, unlike
    ''' CBX_WS1_N_SelectedIndexChanged, which uses the stored WL1_Index. It is skipped while
    ''' IsUpdating is set.
    ''' </summary>
    Private Sub CBX_WS_Node1VAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS1_N.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, s1, s2, a As Integer, wsNode, N2 As Integer

            Ix = LST_Struts.SelectedIndex
            s1 = CBX_WS1_N.SelectedIndex
            s2 = CBX_WS1.SelectedIndex
            If Not IsUpdating Then
                If s1 >= 0 And s2 >= 0 Then

                    'get WS from CBX_ws1 index
                    If s1 = 0 Then
                        wsNode = Project3D.WaleSegments(s2).N1
                    ElseIf s1 = 1 Then
                        wsNode = Project3D.WaleSegments(s2).N2
                    End If
                    STR3D(Ix).N1 = wsNode

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Mirror of CBX_WS_Node1VAL for end 2, resolving the end through the CBX_WS2 selection.
    ''' </summary>
    Private Sub CBX_WS_Node2VAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS2_N.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, s1, s2, a As Integer, wsNode As Integer

            Ix = LST_Struts.SelectedIndex
            s2 = CBX_WS2.SelectedIndex
            s1 = CBX_WS2_N.SelectedIndex
            If Not IsUpdating Then
                If s1 >= 0 And s2 >= 0 Then

                    'get WS from CBX_ws2 index
                    If s1 = 0 Then
                        wsNode = Project3D.WaleSegments(s2).N1
                    ElseIf s1 = 1 Then
                        wsNode = Project3D.WaleSegments(s2).N2
                    End If
                    STR3D(Ix).N2 = wsNode

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shared by both offset boxes: whichever one validates, both offsets and WL1_Index are stored
    ''' from the current control values.
    ''' </summary>
    Private Sub TXT_CoffVAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Coff1.Validated, TXT_Coff2.Validated

        ErrorProvider1.SetError(sender, "")

        Try
            Dim Ix, s, i, s1, a As Integer
            Ix = LST_Struts.SelectedIndex
            s1 = CBX_WS1.SelectedIndex
            STR3D(Ix).WL1_Index = s1

            STR3D(Ix).OFFset1 = TXT_Coff1.Text
            STR3D(Ix).OFFset2 = TXT_Coff2.Text

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the same OFFset2 field as TXT_Coff2, so the box validated last decides the stored
    ''' value.
    ''' </summary>
    Private Sub TXT_SPLAY_OFFSET_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_SPLAY_OFFSET.Validated
        ErrorProvider1.SetError(sender, "")

        Try
            Dim Ix, s, i, s1, a As Integer
            Ix = LST_Struts.SelectedIndex
            s1 = CBX_WS1.SelectedIndex
            STR3D(Ix).WL1_Index = s1
            STR3D(Ix).OFFset2 = TXT_SPLAY_OFFSET.Text

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any text that cannot be converted to Double throws and cancels, keeping focus in the box so
    ''' the Validated handler never stores it. Example: "12.5" passes, "abc" is refused. The
    ''' implicit conversion follows the current culture.
    ''' </summary>
    Private Sub TXT_CoffVALidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Coff1.Validating, TXT_Coff2.Validating, TXT_SPLAY_OFFSET.Validating

        Try
            Dim s3 As String
            s3 = sender.text
            Dim s4 As Double
            s4 = s3
        Catch ex As Exception
            e.Cancel = True

        End Try
    End Sub

    ''' <summary>
    ''' TXT_Svalidating has already refused non-numeric and negative text before this stores S.
    ''' </summary>
    Private Sub TXT_SVAL(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_S.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            s1 = CBX_WS1.SelectedIndex
            STR3D(Ix).S = TXT_S.Text

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same conversion check, plus negatives are refused. Example: "-1" cancels, while "0" passes.
    ''' </summary>
    Private Sub TXT_Svalidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_S.Validating, TXT_Luser.Validating

        Try
            Dim s3 As String

            s3 = sender.text

            Dim s4 As Double

            s4 = s3

            If s4 < 0 Then Throw New System.Exception("Must be greater than 0")
        Catch ex As Exception

            e.Cancel = True

        End Try
    End Sub

    ''' <summary>
    ''' Stores the user length. Its text was already checked by TXT_Svalidating.
    ''' </summary>
    Private Sub TXT_Luser_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Luser.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            s1 = CBX_WS1.SelectedIndex
            STR3D(Ix).Luser = TXT_Luser.Text

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DGR_ACT_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGR_ACT.Validated
        If DGR_ACT.Enabled Then

            Try
                Dim Ix, i, s3, s4 As Integer
                Ix = LST_Struts.SelectedIndex
                ' The last grid row is left out of the count. Example: 4 rows give IsActive(0..2).
                ' With one row or none, a single-stage array is created.
                s4 = DGR_ACT.Rows.Count - 2
                If s4 >= 0 Then
                    ' ReDim without Preserve resets every stage to False. CBool reads a tick as
                    ' Mono's True or .NET's "1" alike.
                    ReDim STR3D(Ix).IsActive(s4)

                    For i = 0 To s4
                        s3 = If(CBool(DGR_ACT.Item(0, i).Value), 1, 0)
                        DGR_ACT.Rows(i).HeaderCell.Value = i.ToString
                        If s3 = 0 Then
                            STR3D(Ix).IsActive(i) = False
                        ElseIf s3 = 1 Then
                            STR3D(Ix).IsActive(i) = True
                        End If
                    Next
                Else
                    ' This single stage stays False because ReDim without Preserve resets it.
                    ReDim STR3D(Ix).IsActive(0)

                End If


            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stores the user activation flag only when a strut is selected.
    ''' </summary>
    Private Sub CHK_UserAct_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_userAct.Validated
        Try
            Dim S As Integer
            S = LST_Struts.SelectedIndex
            If Not S < 0 Then
                STR3D(S).UserActive = CHK_userAct.Checked
            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' No selection is stored as section 0, matching the first entry of the section list.
    ''' </summary>
    Private Sub CBX_SEC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_SEC.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Str As String, ne As String
        Try
            Dim Ix, s, i, s1, a As Integer

            Ix = LST_Struts.SelectedIndex
            s1 = CBX_SEC.SelectedIndex
            If s1 < 0 Then s1 = 0
            STR3D(Ix).SP_Index = s1

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Maps the chosen end to a node through the strut's stored WL1_Index, with -1 clamped to 0.
    ''' Example: WL1_Index 2, segment nodes 5 and 9, entry 1 gives N1=9. It is skipped while
    ''' IsUpdating so refreshing the display never rewrites N1.
    ''' </summary>
    Private Sub CBX_WS1_N_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_WS1_N.SelectedIndexChanged
        Try

            Dim s As Integer, s1, s2 As Integer, Ix As Integer, ns As Integer
            s = LST_Struts.SelectedIndex
            s2 = CBX_WS1_N.SelectedIndex
            If Not IsUpdating Then
                If s >= 0 And s2 >= 0 Then
                    Ix = Math.Max(STR3D(s).WL1_Index, 0)
                    Select Case s2
                        Case 0
                            ns = Project3D.WaleSegments(Ix).N1
                        Case 1
                            ns = Project3D.WaleSegments(Ix).N2
                        Case Else
                            ns = Project3D.WaleSegments(Ix).N1
                    End Select
                    STR3D(s).N1 = ns
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of CBX_WS1_N_SelectedIndexChanged for end 2, using the stored WL2_Index.
    ''' </summary>
    Private Sub CBX_WS2_N_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_WS2_N.SelectedIndexChanged
        Try
            Dim s As Integer, s1, s2 As Integer, Ix As Integer, ns As Integer
            s = LST_Struts.SelectedIndex
            s2 = CBX_WS2_N.SelectedIndex
            If Not IsUpdating Then
                If s >= 0 And s2 >= 0 Then
                    Ix = Math.Max(STR3D(s).WL2_Index, 0)
                    Select Case s2
                        Case 0
                            ns = Project3D.WaleSegments(Ix).N1
                        Case 1
                            ns = Project3D.WaleSegments(Ix).N2
                        Case Else
                            ns = Project3D.WaleSegments(Ix).N1
                    End Select
                    STR3D(s).N2 = ns

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Also fires when code sets Checked, as in UpdateSTR_3D and the wale radio handlers, so those
    ''' assignments reach GenMultiple.
    ''' </summary>
    Private Sub CHK_GenMult_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_GenMult.CheckedChanged
        Try

            Dim s As Integer, s1, s2 As Integer, Ix As Integer, ns(), WS1N(,) As Integer

            s = LST_Struts.SelectedIndex
            s2 = CBX_WS1_N.SelectedIndex
            STR3D(s).GenMultiple = CHK_GenMult.Checked

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A raker disables the strut group and enables the multiples group. Unchecking only re-enables
    ''' the strut group.
    ''' </summary>
    Private Sub CHK_IsRaker_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_IsRaker.CheckedChanged

        If CHK_IsRaker.Checked Then
            GRB_2.Enabled = False
            GRB_Mult.Enabled = True
        Else
            GRB_2.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Stores AngleZ after TXT_Avalidating has accepted the text. A failed conversion is caught and
    ''' leaves the strut unchanged.
    ''' </summary>
    Private Sub TXT_Azvalidated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_AngleZ.Validated

        ErrorProvider1.SetError(sender, "")
        Try

            Dim AC As Double, sc As Integer

            AC = sender.text
            sc = LST_Struts.SelectedIndex
            STR3D(sc).AngleZ = AC
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stores AngleXY after TXT_Avalidating has accepted the text. A failed conversion is caught
    ''' and leaves the strut unchanged.
    ''' </summary>
    Private Sub TXT_AXYvalidated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_AngleXY.Validated

        ErrorProvider1.SetError(sender, "")

        Try

            Dim AC As Double, sc As Integer

            AC = sender.text
            sc = LST_Struts.SelectedIndex
            STR3D(sc).AngleXY = AC
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The angles only have to convert to Double. Unlike TXT_S and TXT_Luser, negatives are
    ''' accepted.
    ''' </summary>
    Private Sub TXT_Avalidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_AngleXY.Validating, TXT_AngleZ.Validating
        Try
            Dim s3 As String
            s3 = sender.text
            Dim s4 As Double
            s4 = s3
        Catch ex As Exception
            e.Cancel = True

        End Try
    End Sub

    ''' <summary>
    ''' The user length box is editable only while custom length is on.
    ''' </summary>
    Private Sub CHK_UserL_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_UserL.CheckedChanged

        TXT_Luser.Enabled = CHK_UserL.Checked

    End Sub

    ''' <summary>
    ''' Stores the custom-length flag only when a strut is selected.
    ''' </summary>
    Private Sub CHK_UserL_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_UserL.Validated
        Dim s As Integer
        s = LST_Struts.SelectedIndex
        If Not s < 0 Then STR3D(s).UseCustomL = CHK_UserL.Checked
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' Opens the editor for the catalogue that matches the strut type: 0 Struts, 1 HydraulicStruts,
    ''' 2 TimberStrutSections, 3 Slabs. The current index is first clamped to that catalogue's last
    ''' index. Example: 5 sections and index 7 give 4.
    ''' </summary>
    Private Sub BTN_EditSection_Click(sender As System.Object, e As System.EventArgs) Handles BTN_EditSection.Click
        ' Pass values and edit section
        Dim s As Integer, sI As Integer, sC As Integer
        s = CBX_SEC.SelectedIndex

        Select Case CBX_StrutType.SelectedIndex

            Case 1
                s = Math.Min(s, MOD_3D_Project.Project3D.HydraulicStruts.Count - 1)
                Dim rH As New FRM_HydraulicStruts(s)

                ' After a confirmed edit the section list is rebuilt, and the old index is kept if
                ' it is still in range, otherwise the first section is chosen.
                If rH.GetVals Then
                    CBX_SEC.Items.Clear()
                    sC = MOD_3D_Project.Project3D.HydraulicStruts.Count - 1
                    For sI = 0 To sC
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.HydraulicStruts(sI).Name)
                    Next
                    If s <= sC Then
                        CBX_SEC.SelectedIndex = s
                    Else
                        CBX_SEC.SelectedIndex = 0
                    End If
                End If

            Case 3
                s = Math.Min(s, MOD_3D_Project.Project3D.Slabs.GetUpperBound(0))
                Dim F_L As New FRM_Slabs(ModMain.nDesignSection, CBX_SEC.SelectedIndex, False)
                If F_L.getValues Then
                    CBX_SEC.Items.Clear()
                    sC = MOD_3D_Project.Project3D.Slabs.GetUpperBound(0)
                    For sI = 0 To MOD_3D_Project.Project3D.Slabs.GetUpperBound(0)
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.Slabs(sI).Name)
                    Next
                    If s <= sC Then CBX_SEC.SelectedIndex = s Else CBX_SEC.SelectedIndex = 0
                End If

            Case 2

                s = Math.Min(s, MOD_3D_Project.Project3D.TimberStrutSections.Count - 1)

                Dim Retval As Boolean

                Dim Sects As New List(Of Object)
                For Each Tsec As TimberSection In MOD_3D_Project.Project3D.TimberStrutSections
                    Sects.Add(Tsec)
                Next
                ' Timber sections are boxed into an Object list for the shared editor, then copied
                ' back into the project list with PassFromObjectToList once confirmed.
                Dim TM As New FRM_TimberSection(Sects, "Timber struts")
                If TM.GetVals Then

                    If TM.GetVals Then
                        TimberSection.PassFromObjectToList(Sects, MOD_3D_Project.Project3D.TimberStrutSections)
                    End If

                    CBX_SEC.Items.Clear()
                    sC = MOD_3D_Project.Project3D.TimberStrutSections.Count - 1
                    For sI = 0 To MOD_3D_Project.Project3D.TimberStrutSections.Count - 1
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.TimberStrutSections(sI).Name)
                    Next
                    If s <= sC Then
                        CBX_SEC.SelectedIndex = s
                    Else
                        CBX_SEC.SelectedIndex = 0
                    End If
                End If


            Case 0
                Dim origIndex, newIndex As Integer

                s = Math.Min(s, MOD_3D_Project.Project3D.Struts.GetUpperBound(0))

                Dim wS As New FRM_Struts((s))

                If wS.GetValues Then

                    CBX_SEC.Items.Clear()

                    sC = MOD_3D_Project.Project3D.Struts.GetUpperBound(0)
                    For sI = 0 To MOD_3D_Project.Project3D.Struts.GetUpperBound(0)
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.Struts(sI).Name)
                    Next
                    If s <= sC Then
                        CBX_SEC.SelectedIndex = s
                    Else
                        CBX_SEC.SelectedIndex = 0
                    End If

                End If

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Refills the section combo from the catalogue for Typ. Only the hydraulic case preselects its
    ''' first entry. A catalogue that throws while being read leaves the combo partly filled.
    ''' </summary>
    Private Sub UpdateStrutSections(ByRef Typ As Integer)

        Dim s As Integer, sI As Integer
        CBX_SEC.Items.Clear()

        Try

            Select Case Typ

                Case 0
                    s = MOD_3D_Project.Project3D.Struts.GetUpperBound(0)
                    For sI = 0 To s
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.Struts(sI).Name)
                    Next
                Case 1
                    s = MOD_3D_Project.Project3D.HydraulicStruts.Count - 1
                    For sI = 0 To s
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.HydraulicStruts(sI).Name)
                    Next
                    CBX_SEC.SelectedIndex = 0
                Case 2
                    s = MOD_3D_Project.Project3D.TimberStrutSections.Count - 1
                    For sI = 0 To s
                        CBX_SEC.Items.Add(MOD_3D_Project.Project3D.TimberStrutSections(sI).Name)
                    Next

                Case 3
                    Try
                        CBX_SEC.Items.Clear()
                        For sI = 0 To MOD_3D_Project.Project3D.Slabs.GetUpperBound(0)
                            CBX_SEC.Items.Add(MOD_3D_Project.Project3D.Slabs(sI).Name)
                        Next

                    Catch ex As Exception


                    End Try
                Case Else

            End Select

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the hydraulic edit form for the selected strut and the hydraulic section picked in
    ''' CBX_SEC. Only an OK result copies the edited strut back through CopyTo.
    ''' </summary>
    Private Sub BTN_EDIT_HYD_Click(sender As System.Object, e As System.EventArgs) Handles BTN_EDIT_HYD.Click

        Dim cStrutIndex As Integer = LST_Struts.SelectedIndex
        Dim cIsActiveIndex As Integer = LST_Struts.SelectedIndex
        Dim n As String = STR3D(cStrutIndex).Name
        Dim HS As HydraulicStrut
        Dim i As Integer = CBX_SEC.SelectedIndex

        HS = MOD_3D_Project.Project3D.HydraulicStruts(i)

        Dim FrmGen As New FRM_3DStrutEdit(STR3D(cStrutIndex), HS)
        If FrmGen.ShowDialog() = DialogResult.OK Then
            FrmGen.refSTRU3D.CopyTo(STR3D(cStrutIndex), False)
        End If

    End Sub

    ''' <summary>
    ''' VoiceOffForForm is set while the form is up and cleared once it is hidden, which is how both
    ''' OK and Cancel close it.
    ''' </summary>
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles Me.Load
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then
            VoiceOffForForm = False
        End If
    End Sub

    Private Sub BTN_EDIT_PTS_Click(sender As System.Object, e As System.EventArgs) Handles BTN_EDIT_PTS.Click
        Dim LengthPoints As List(Of StrutLengthPoint)

        ' The selected strut's LengthPTS list object is handed to FRM_StrutLengthPoints, so any
        ' edits made to that list reach the strut.
        LengthPoints = STR3D(LST_Struts.SelectedIndex).LengthPTS
        Dim REfStrutPoint As New FRM_StrutLengthPoints(LengthPoints)

    End Sub


    '################################################################################
    'BEARING PLATES
    '################################################################################
    Private Sub UpdateBearingPlateCBX(ByRef C As ComboBox, ByRef B As List(Of BearingPlate))
        ' Entry 0 is "Not selected", and plate i appears at entry i+1 for both start and end
        ' combos.
        C.Items.Clear()
        C.Items.Add("Not selected")

        For B1 As Integer = 0 To B.Count - 1
            C.Items.Add(B(B1).Name)
        Next

    End Sub
    ''' <summary>
    ''' Shows the start plate whose tag the strut holds, shifted by one for the "Not selected"
    ''' entry.
    ''' </summary>
    Private Sub UpdateSelectedBearingPlateIndexStart(ByRef A3 As Strut3DD, ByRef B As List(Of BearingPlate), ByRef C As ComboBox)

        Dim B1 As Integer = BearingPlate.ReturnPlateBasedIndexOnTag(B, A3.AttachedStartPlateTag) + 1
        C.SelectedIndex = B1

    End Sub
    ''' <summary>
    ''' Shows the end plate whose tag the strut holds, shifted by one for the "Not selected" entry.
    ''' </summary>
    Private Sub UpdateSelectedBearingPlateIndexEnd(ByRef A3 As Strut3DD, ByRef B As List(Of BearingPlate), ByRef C As ComboBox)

        Dim B1 As Integer = BearingPlate.ReturnPlateBasedIndexOnTag(B, A3.AttachedEndPlateTag) + 1
        C.SelectedIndex = B1

    End Sub


    Private Sub BTN_EditStartPlate_Click(sender As System.Object, e As System.EventArgs) Handles BTN_EditStartPlate.Click
        Dim B1, B2 As Integer
        B1 = CBX_StartPlate.SelectedIndex
        ' Opens the plate editor only for a real plate, entry 1 or above, which is plate B1 - 1.
        ' Example: entry 3 edits plate 2. A confirmed edit refreshes that entry's name.
        If B1 > 0 Then
            B2 = 0
            Dim BPP As New FRM_BearingPlates(B2, ModMain.nDesignSection, B1 - 1, True)
            If BPP.GetValues Then
                CBX_StartPlate.Items(B1) = Project3D.BearingPlates(B1 - 1).Name
            End If
        End If
    End Sub
    Private Sub CBX_StartPlate_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CBX_StartPlate.SelectedIndexChanged

        Dim S1 As Integer,
            s2 As Integer

        S1 = LST_Struts.SelectedIndex

        ' With no strut selected the choice is ignored.
        If S1 < 0 Then Exit Sub

        s2 = CBX_StartPlate.SelectedIndex - 1

        ' "Not selected" stores the tag "-1". Any other entry stores the TAG of plate index - 1.
        If s2 < 0 Then
            STR3D(S1).AttachedStartPlateTag = "-1"
        Else
            STR3D(S1).AttachedStartPlateTag = MOD_3D_Project.Project3D.BearingPlates(s2).TAG
        End If

    End Sub


    '#########################################################################################
    Private Sub BTN_EditEndPlate_Click(sender As System.Object, e As System.EventArgs) Handles BTN_EditEndPlate.Click

        Dim B1, B2 As Integer
        B1 = CBX_EndPlate.SelectedIndex
        ' Same as the start plate: only a real plate entry opens the editor, and a confirmed edit
        ' refreshes that entry's name.
        If B1 > 0 Then
            B2 = 0
            Dim BPP As New FRM_BearingPlates(B2, ModMain.nDesignSection, B1 - 1, True)
            If BPP.GetValues Then
                CBX_EndPlate.Items(B1) = Project3D.BearingPlates(B1 - 1).Name
            End If
        End If

    End Sub

    Private Sub CBX_EndPlate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_EndPlate.SelectedIndexChanged

        Dim S1 As Integer,
            s2 As Integer

        S1 = LST_Struts.SelectedIndex

        If S1 < 0 Then Exit Sub

        s2 = CBX_EndPlate.SelectedIndex - 1

        ' "Not selected" stores the tag "-1". Any other entry stores the TAG of plate index - 1.
        If s2 < 0 Then
            STR3D(S1).AttachedEndPlateTag = "-1"
        Else
            STR3D(S1).AttachedEndPlateTag = MOD_3D_Project.Project3D.BearingPlates(s2).TAG
        End If

    End Sub


    Private Sub CBX_StrutType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_StrutType.SelectedIndexChanged
        ' Rebuilds the section list for the shown type, with no selection treated as type 0. The
        ' hydraulic edit button is visible only for type 1.
        Update_SECLIST(Math.Max(0, CBX_StrutType.SelectedIndex))

        Dim BtnVis As Boolean
        Select Case CBX_StrutType.SelectedIndex

            Case 1
                BtnVis = True
            Case Else

        End Select

        BTN_EDIT_HYD.Visible = BtnVis

    End Sub

    ''' <summary>
    ''' Stores the type on commit. When the type really changed, the section resets to the first
    ''' entry, because the old index belonged to another catalogue.
    ''' </summary>
    Private Sub CBX_StrutType_Value(sender As System.Object, e As System.EventArgs) Handles CBX_StrutType.Validated, CBX_StrutType.SelectionChangeCommitted
        Dim i As Integer, lngth As Integer
        i = LST_Struts.SelectedIndex
        If i < 0 Then Exit Sub
        lngth = STR3D(i).StrutSectionType
        STR3D(i).StrutSectionType = CBX_StrutType.SelectedIndex
        Update_SECLIST(CBX_StrutType.SelectedIndex)
        If Not STR3D(i).StrutSectionType = lngth Then CBX_SEC.SelectedIndex = 0
    End Sub

    Private Sub CBX_GENERALTYPE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_GENERALTYPE.SelectedIndexChanged
        Dim IsStrut, IsRaker, IsSplay As Boolean
        ' Shows only the group for the chosen general type: 0 strut, 1 raker, 2 splay. Any other
        ' value hides all three.
        Select Case CBX_GENERALTYPE.SelectedIndex
            Case 0
                IsStrut = True
            Case 1
                IsRaker = True
            Case 2
                IsSplay = True
        End Select

        GRB_2.Visible = IsStrut
        GRB_5.Visible = IsRaker
        GRB_SPLAYS.Visible = IsSplay
    End Sub

    ''' <summary>
    ''' Stores GENERALTYPE on commit, which Get_Strut later tests to choose the offset source.
    ''' </summary>
    Private Sub CBX_GENERALTYPE_Value(sender As System.Object, e As System.EventArgs) Handles CBX_GENERALTYPE.Validated, CBX_GENERALTYPE.SelectionChangeCommitted
        Dim i As Integer, lngth As Integer
        i = LST_Struts.SelectedIndex
        lngth = STR3D(i).GENERALTYPE
        STR3D(i).GENERALTYPE = CBX_GENERALTYPE.SelectedIndex
    End Sub

    Private Sub CBX_SPLAY_CONNECT_ValueChanged(sender As Object, e As EventArgs) Handles CBX_SPLAY_CONNECT.SelectionChangeCommitted, CBX_SPLAY_CONNECT.Validated

        Dim cStrutindex = LST_Struts.SelectedIndex
        Dim newIndex = CBX_SPLAY_CONNECT.SelectedIndex

        ' Entries 0 and below mean "Not connected" and store "-1". Otherwise entry k stores
        ' STR3D(k - 1).Tag. Example: entry 2 stores the tag of STR3D(1).
        If newIndex <= 0 Then STR3D(cStrutindex).EndConnectionItemTag = "-1" : Exit Sub
        newIndex -= 1

        Dim tagValue = STR3D(newIndex).Tag

        STR3D(cStrutindex).EndConnectionItemTag = tagValue

    End Sub

    Private Sub CHK_SPLAY_OffsetFromEnd_Click(sender As Object, e As EventArgs) Handles CHK_SPLAY_OffsetFromEnd.Click

        Dim cStrutIndex = LST_Struts.SelectedIndex
        ' With no strut selected the click is ignored.
        If cStrutIndex < 0 Then Exit Sub
        STR3D(cStrutIndex).OffsetFromEnd = CHK_SPLAY_OffsetFromEnd.Checked

    End Sub
End Class
