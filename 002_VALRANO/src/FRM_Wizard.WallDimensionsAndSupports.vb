' Handles the wizard step where the user enters wall dimensions and picks the kind of support.
' AutoDimensionWall fills a wall's width and spacing fields from its beam, sheet or diaphragm
' section sizes, for either unit system. Each text box has a pair of handlers: Validating checks
' the number and cancels the focus change with an ErrorProvider message, and Validated stores the
' value or keeps TXT_D and TXT_Hwall consistent. Changing CBX_Support runs one setup routine per
' support type, which sets up controls, fills CBX_Index and sets a default spacing in TXT_S. The
' handler then sets the final panel visibility from its own flags.
Imports VALRANO.MOD_Walls
Imports VALRANO.ModMain
Imports DeepEx
Imports VALRANO.MOD_TimberJacking
Imports VALRANO.MOD_Tiebacks
Imports DeepWrite
Imports Elegant.Ui
Imports VALRANO.MOD_HydraulicStruts
Imports VALRANO.MOD_StructuralOptimization
Imports VALRANO.MOD_DesignValidation
Imports VALRANO.MOD_3D_Project
Imports VALRANO.Modelling
Imports VALRANO.MOD_StructModeling
Imports VALRANO.MOD_WaleBeams
Imports VALRANO.MOD_SheetPiles
Imports VALRANO.MOD_KingPosts
Imports VALRANO.MOD_CFragPressure
Imports DXFLibrary
Imports CsDXF
Imports VALRANO.MOD_CPT

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Overwrites MyW's W, S, Sact and Spass in place; n picks the layout. Section sizes are
    ''' divided by 12 in unit system 1 and by 100 in system 2, giving the ft and m lengths used
    ''' elsewhere in this form. For case 6 and any unlisted n, MyW is left unchanged.
    ''' </summary>
    Private Sub AutoDimensionWall(ByVal n As Integer, ByRef MyW As MOD_Walls.Wall)
        ' Only values 1 and 2 are handled; any other unit system leaves MyW untouched.
        Dim ush As Integer = Project3D.GeneralInfo.UnitSystem
        If ush = 1 Then
            Select Case n
                Case 0 'For Walers (using HD Channel 24" Tall)

                    ' Width comes from beam depth, e.g. D = 24 gives W = 2.
                    MyW.W = Math.Round(MyW.Beam.D / 12, 2)
                    ' Any S below 1.5 is replaced by 6; an S of 1.5 or more is kept as entered.
                    If MyW.S < 1.5 Then
                        MyW.S = 6
                    End If
                    ' Sact comes from the flange width. Spass is capped by both half of S and
                    ' three times Sact. Example: S = 6 and bf = 4 give Sact = 0.33 and Spass =
                    ' Min(3, 0.99) = 0.99.
                    MyW.Sact = Math.Round(MyW.Beam.bf / 12, 2)
                    MyW.Spass = Math.Min(MyW.S / 2, MyW.Sact * 3)

                Case 1 'Lagging Dimensioning

                    ' W comes from the sheet height, and every spacing is fixed at 1.
                    MyW.W = Math.Round(MyW.Sheet.h / 12, 2)
                    MyW.S = 1
                    MyW.Sact = 1
                    MyW.Spass = 1

                Case 2

                    ' W is the section diagonal plus 3, converted. Example: D = 12 and bf = 5 give
                    ' sqrt(169) = 13, then 16 / 12 = 1.33. S is then 2 * 1.33 - 1 = 1.66.
                    MyW.W = Math.Round(((MyW.Beam.D ^ 2 + MyW.Beam.bf ^ 2) ^ 0.5 + 3) / 12, 2)
                    MyW.S = 2 * MyW.W - 1
                    ' Keeps S at 1 or more: any W below 1 would otherwise give S below 1.
                    MyW.S = Math.Round(Math.Max(MyW.S, 1), 2)
                    MyW.Sact = MyW.S
                    MyW.Spass = MyW.S

                Case 3

                    ' Same diagonal width as case 2, but the spacing equals the width.
                    MyW.W = Math.Round(((MyW.Beam.D ^ 2 + MyW.Beam.bf ^ 2) ^ 0.5 + 3) / 12, 2)
                    MyW.S = MyW.W
                    MyW.Sact = MyW.S
                    MyW.Spass = MyW.W

                Case 4 'Stack layout - HDP Piles

                    ' Reads Diaphragm(0), so the wall needs at least one diaphragm entry. S keeps
                    ' three decimals, not two.
                    MyW.W = Math.Round(MyW.Diaphragm(0).H / 12, 2)
                    MyW.S = Math.Round(MyW.Diaphragm(0).Bf / 12, 3)
                    MyW.Spass = MyW.S
                    MyW.Sact = MyW.S
                Case 5 'Stack layout + Walers

                    MyW.W = Math.Round(MyW.Diaphragm(0).H / 12, 2)
                    ' W becomes the larger of the diaphragm height and the beam diagonal width.
                    MyW.W = Math.Max(MyW.W, Math.Round(((MyW.Beam.D ^ 2 + MyW.Beam.bf ^ 2) ^ 0.5 + 3) / 12, 2))
                    ' Writes the width back in section units so the diaphragm is never shorter
                    ' than W. Example: H = 12, D = 12 and bf = 5 give W = 1.33, and H becomes
                    ' Round(15.96, 1) = 16.
                    MyW.Diaphragm(0).H = Math.Max(Math.Round(MyW.W * 12, 1), MyW.Diaphragm(0).H)

                    MyW.S = MyW.S

                    ' Only an S below 1.5 is replaced, by 3W capped at 5. Example: W = 1.33 gives
                    ' S = 3.99.
                    If MyW.S < 1.5 Then
                        MyW.S = Math.Min(5, Math.Round(3 * MyW.W, 2))
                    End If

                    MyW.Spass = MyW.S
                    MyW.Sact = MyW.S

                Case 7

                    ' Sets only the spacings; W keeps its current value.
                    MyW.S = 1
                    MyW.Sact = 1
                    MyW.Spass = 1

                Case Else
            End Select

        ElseIf ush = 2 Then
            Select Case n
                Case 0 'For Walers (using HD Channel 24" Tall)

                    ' Metric case: divides by 100, with a 0.3 threshold and a default spacing of
                    ' 2.
                    MyW.W = Math.Round(MyW.Beam.D / 100, 2)
                    If MyW.S < 0.3 Then
                        MyW.S = 2
                    End If
                    MyW.Sact = Math.Round(MyW.Beam.bf / 100, 2)
                    MyW.Spass = Math.Min(MyW.S / 2, MyW.Sact * 3)

                Case 1 'Lagging Dimensioning

                    MyW.W = Math.Round(MyW.Sheet.h / 100, 2)
                    MyW.S = 1
                    MyW.Sact = 1
                    MyW.Spass = 1

                Case 2

                    ' Metric form of case 2, adding 10 and not 3. Example: D = 30 and bf = 16 give
                    ' sqrt(1156) = 34, then 44 / 100 = 0.44. S is then 0.88 - 0.25 = 0.63, with a
                    ' floor of 0.3.
                    MyW.W = Math.Round(((MyW.Beam.D ^ 2 + MyW.Beam.bf ^ 2) ^ 0.5 + 10) / 100, 2)
                    MyW.S = 2 * MyW.W - 0.25
                    MyW.S = Math.Round(Math.Max(MyW.S, 0.3), 2)
                    MyW.Sact = MyW.S
                    MyW.Spass = MyW.S

                Case 3

                    ' Metric form of case 3: spacing equals the diagonal width.
                    MyW.W = Math.Round(((MyW.Beam.D ^ 2 + MyW.Beam.bf ^ 2) ^ 0.5 + 10) / 100, 2)
                    MyW.S = Math.Round(MyW.W, 2)
                    MyW.Sact = MyW.S
                    MyW.Spass = MyW.W

                Case 4 'Stack layout - HDP Piles

                    ' Metric form of case 4; needs Diaphragm(0).
                    MyW.W = Math.Round(MyW.Diaphragm(0).H / 100, 2)
                    MyW.S = Math.Round(MyW.Diaphragm(0).Bf / 100, 3)
                    MyW.Spass = MyW.S
                    MyW.Sact = MyW.S
                Case 5 'Stack layout + Walers

                    MyW.W = Math.Round(MyW.Diaphragm(0).H / 100, 2)
                    ' Metric form of case 5: W is the larger of the diaphragm height and the
                    ' diagonal width. The diaphragm height is then raised to at least W * 100.
                    MyW.W = Math.Max(MyW.W, Math.Round(((MyW.Beam.D ^ 2 + MyW.Beam.bf ^ 2) ^ 0.5 + 10) / 100, 2))
                    MyW.Diaphragm(0).H = Math.Max(Math.Round(MyW.W * 100, 1), MyW.Diaphragm(0).H)

                    MyW.S = MyW.S

                    If MyW.S < 0.3 Then
                        ' Only an S below 0.3 is replaced, by 3W capped at 1.5.
                        MyW.S = Math.Min(1.5, Math.Round(3 * MyW.W, 2))
                    End If

                    MyW.Spass = MyW.S
                    MyW.Sact = MyW.S

                Case 7

                    ' Sets only the spacings; W is unchanged.
                    MyW.S = 1
                    MyW.Sact = 1
                    MyW.Spass = 1

                Case Else
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Runs only when TXT_TOP_Validating did not cancel. The Text is turned into a Double by
    ''' late-bound implicit conversion, so that earlier numeric check is what keeps this line from
    ''' failing.
    ''' </summary>
    Private Sub TXT_TOP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Top.Validated
        ErrorProvider1.SetError(sender, "")
        Dim MyVal As Double
        Dim myTxt As String
        myTxt = sender.text
        MyVal = sender.Text

        MyW1.Top = MyVal
    End Sub
    ''' <summary>
    ''' ValidateNumber throws on bad input. Cancelling keeps focus in the box, and the message is
    ''' shown next to it.
    ''' </summary>
    Private Sub TXT_TOP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Top.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the wall length in MyW1.L, then pulls TXT_D down to it when needed. Example: L = 20
    ''' and TXT_D = 25 set TXT_D to 20.
    ''' </summary>
    Private Sub TXT_Hwall_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Hwall.Validated
        ErrorProvider1.SetError(sender, "")
        Dim MyVal As Double
        Dim myTxt As String
        myTxt = sender.text
        Dim MyN As Integer
        MyVal = sender.Text
        MyW1.L = MyVal
        Dim NewD As Double

        NewD = TXT_D.Text

        ' Together with TXT_D_Validated, this keeps the TXT_D value no greater than the TXT_Hwall
        ' value, whichever box is edited.
        If NewD > MyW1.L Then
            TXT_D.Text = MyW1.L

        End If
    End Sub

    ''' <summary>
    ''' The wall length must be a positive number.
    ''' </summary>
    Private Sub TXT_Hwall_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Hwall.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only clears the error mark; the width is not stored here.
    ''' </summary>
    Private Sub TXT_B_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_B.Validated
        ErrorProvider1.SetError(sender, "")
        Dim myTxt As String
        myTxt = sender.text
        Dim MyN As Integer
    End Sub

    ''' <summary>
    ''' After the positive-number check, enforces a minimum width of 4 ft or 1 m. A value equal to
    ''' the minimum passes. Example: B = 3 with unit system 1 shows the warning and cancels.
    ''' </summary>
    Private Sub TXT_B_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_B.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim B As Double = sender.Text
            Dim MinB As Double
            Dim UnitsL As String
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                MinB = 4
                UnitsL = "ft"
            Else
                MinB = 1
                UnitsL = "m"
            End If
            If B < MinB Then
                Dim ms As String
                ms = "The minimum excavation width must be greater than " & CStr(MinB) & " " & UnitsL
                MsgBox(ms, MsgBoxStyle.OkOnly, "DEEP Warning:")
                ' Throwing sends control to the Catch below, so the width check ends the same way
                ' as a bad number: cancel plus an ErrorProvider message.
                Throw New Exception(ms)
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Raises TXT_Hwall when the new TXT_D value is larger. Setting Text does not raise TXT_Hwall's
    ''' validation events, so MyW1.L picks up the new value only when that box is next validated.
    ''' </summary>
    Private Sub TXT_D_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_D.Validated
        ErrorProvider1.SetError(sender, "")
        Dim MyVal As Double
        Dim myTxt As String
        myTxt = sender.text

        MyVal = sender.Text

        Dim WallD As Double

        WallD = TXT_Hwall.Text

        If MyVal > WallD Then
            TXT_Hwall.Text = MyVal
        End If
    End Sub

    ''' <summary>
    ''' The TXT_D value must be a positive number.
    ''' </summary>
    Private Sub TXT_D_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_D.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the strut item (index 1) is selected. It reloads the section list for the
    ''' chosen strut type, disables the angle and K inputs, hides the setback controls and sets a
    ''' default spacing of 20 or 6. Any exception is swallowed, leaving the controls partly updated.
    ''' </summary>
    Private Sub RB_Strut_CheckedChanged()
        Try
            If CBX_Support.SelectedIndex = 1 Then
                PBX_Supports.Image = ImageList_Structures2.Images(2)

                GRB_2.Visible = False
                GRB_StrutOpt.Visible = True

                ' MySPIndex is passed so the earlier section choice is kept when it is still in
                ' range.
                UpdateStrutSections(CBX_StrutType.SelectedIndex, CBX_Index, MySPIndex)
                With TXT_Angle
                    .Enabled = False
                End With
                With TXT_AngleB
                    .Enabled = False
                End With
                With TXT_K
                    .Enabled = False
                End With

                PBX_Tie_Setback.Visible = False
                LAB_Setback.Text = "Bench Setback"
                LAB_Setback.Visible = False
                TXT_Lb.Visible = False
                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    With TXT_S
                        .Text = 20
                    End With
                Else
                    With TXT_S
                        .Text = 6
                    End With
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' IsHYD picks the list: 1 for hydraulic struts, 0 for the Struts array, 2 for timber sections.
    ''' Bound is Count - 1 for the collections and GetUpperBound(0) for the array. The list is
    ''' cleared first, so it always matches the chosen type.
    ''' </summary>
    Private Sub UpdateStrutSections(ByRef IsHYD As Integer, ByRef CBX As System.Windows.Forms.ComboBox, ByRef MySPIndex As Integer)
        CBX.Items.Clear()

        Dim Bound As Integer
        Try
            Select Case IsHYD
                Case 1
                    Bound = Project3D.HydraulicStruts.Count - 1
                    For i = 0 To Bound
                        CBX.Items.Add((Project3D.HydraulicStruts(i).Name))
                    Next
                    CBX.SelectedIndex = 0
                Case 0
                    Bound = Project3D.Struts.GetUpperBound(0)
                    For i = 0 To Bound
                        CBX.Items.Add((Project3D.Struts(i).Name))
                    Next
                Case 2
                    Bound = Project3D.TimberStrutSections.Count - 1
                    For i = 0 To Bound
                        CBX.Items.Add((Project3D.TimberStrutSections(i).Name))
                    Next
                    CBX.SelectedIndex = Math.Max(Project3D.TimberStrutSections.Count - 3, 0)
            End Select

            ' Restores the earlier choice if it is in range, otherwise selects the first item.
            ' Example: Bound = 4 and MySPIndex = 6 select item 0. On an empty list, setting index
            ' 0 throws, and the Catch below swallows it.
            If MySPIndex <= Bound Then

                CBX.SelectedIndex = MySPIndex
            Else
                CBX.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Index 0 sets up tieback input: the tieback group, the setback image and labels, the angle
    ''' boxes, a list of tieback names and a default spacing of 8 or 3. With any other selection, it
    ''' only hides the tieback-only controls.
    ''' </summary>
    Private Sub RB_Tieback_CheckedChanged()
        Try
            If CBX_Support.SelectedIndex = 0 Then
                Dim MyI As Integer

                PBX_Supports.Image = ImageList_Structures2.Images(1)

                GRB_2.Visible = True
                GRB_StrutOpt.Visible = False

                LAB_Lxif.Visible = True
                LAB_Setback.Visible = True
                PBX_Tie_Setback.Visible = True
                LAB_AngleB.Visible = True
                TXT_AngleB.Visible = True
                TXT_Lfix.Visible = True
                TXT_Lb.Visible = True


                LAB_Setback.Text = "Setback Lb"
                LAB_Setback.Visible = True
                CBX_Index.Enabled = True
                TXT_Angle.Enabled = True
                TXT_AngleB.Enabled = True
                TXT_K.Enabled = False
                CHK_RakersToSamePoint.Visible = False

                PBX_Tie_Setback.Image = IMGL_TB_Bench.Images(0)
                PBX_Tie_Setback.Visible = True

                ' The list is rebuilt from Project3D.Tiebacks each time, and the earlier selection
                ' is kept if it is still in range.
                Dim Bound As Integer = Project3D.Tiebacks.GetUpperBound(0)
                CBX_Index.Items.Clear()
                For MyI = 0 To Bound
                    CBX_Index.Items.Add((Project3D.Tiebacks(MyI).Name))
                Next

                If MySPIndex <= Bound Then

                    CBX_Index.SelectedIndex = MySPIndex
                Else
                    CBX_Index.SelectedIndex = 0
                End If

                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    With TXT_S
                        .Text = 8
                    End With
                Else
                    With TXT_S
                        .Text = 3
                    End With
                End If

                ' Runs after the list selection and default spacing have been set.
                EnableDisableTiebackFreeL()

            Else
                LAB_Lxif.Visible = False
                LAB_Setback.Visible = False
                PBX_Tie_Setback.Visible = False
                LAB_AngleB.Visible = False
                TXT_AngleB.Visible = False
                TXT_Lfix.Visible = False
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index 2 sets up rakers. They share the strut section list, show the bench setback image and
    ''' the same-point check box, and allow only the main angle. The default spacing is 15 or 5.
    ''' </summary>
    Private Sub RB_Raker_CheckedChanged()
        Try
            If CBX_Support.SelectedIndex = 2 Then
                PBX_Supports.Image = ImageList_Structures2.Images(3)

                GRB_2.Visible = False
                GRB_StrutOpt.Visible = True

                UpdateStrutSections(CBX_StrutType.SelectedIndex, CBX_Index, MySPIndex)

                PBX_Tie_Setback.Image = IMGL_TB_Bench.Images(1)
                PBX_Tie_Setback.Visible = True
                CBX_Index.Enabled = True
                TXT_Angle.Enabled = True
                TXT_AngleB.Enabled = False
                TXT_K.Enabled = False

                TXT_Lb.Visible = True
                LAB_Setback.Text = "Bench Setback"
                LAB_Setback.Visible = True
                CHK_RakersToSamePoint.Visible = True

                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    With TXT_S
                        .Text = 15
                    End With
                Else
                    With TXT_S
                        .Text = 5
                    End With
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index 3 sets up slabs: CBX_Index lists Project3D.Slabs, every angle and K input is disabled,
    ''' and the spacing is 1 in both unit systems.
    ''' </summary>
    Private Sub RB_Slab_CheckedChanged()
        Try
            If CBX_Support.SelectedIndex = 3 Then
                PBX_Supports.Image = ImageList_Structures2.Images(4)
                GRB_2.Visible = False
                GRB_StrutOpt.Visible = False


                Dim MyI As Integer
                Dim Bound = Project3D.Slabs.GetUpperBound(0)
                CBX_Index.Items.Clear()
                For MyI = 0 To Bound
                    CBX_Index.Items.Add((Project3D.Slabs(MyI).Name))
                Next

                If MySPIndex <= Bound Then

                    CBX_Index.SelectedIndex = MySPIndex
                Else
                    CBX_Index.SelectedIndex = 0
                End If

                CBX_Index.Enabled = True
                TXT_Angle.Enabled = False
                TXT_AngleB.Enabled = False
                TXT_K.Enabled = False

                TXT_Lb.Visible = False
                LAB_Setback.Visible = False
                LAB_Setback.Text = "Bench Setback"
                PBX_Tie_Setback.Visible = False
                CHK_RakersToSamePoint.Visible = False

                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    With TXT_S
                        .Text = 1
                    End With
                Else
                    With TXT_S
                        .Text = 1
                    End With
                End If


            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index 4 sets up fixed supports: CBX_Index is disabled and not refilled, so it keeps whatever
    ''' list it last had.
    ''' </summary>
    Private Sub RB_Fixed_CheckedChanged()
        Try

            If CBX_Support.SelectedIndex = 4 Then
                PBX_Supports.Image = ImageList_Structures2.Images(7)
                GRB_2.Visible = False
                GRB_StrutOpt.Visible = False


                CBX_Index.Enabled = False
                TXT_Angle.Enabled = False
                TXT_AngleB.Enabled = False
                TXT_K.Enabled = False

                TXT_Lb.Visible = False
                LAB_Setback.Text = "Bench Setback"
                LAB_Setback.Visible = False
                PBX_Tie_Setback.Visible = False
                CHK_RakersToSamePoint.Visible = False

                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    With TXT_S
                        .Text = 1
                    End With
                Else
                    With TXT_S
                        .Text = 1
                    End With
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Index 5 sets up springs; TXT_K is the only parameter box left enabled. The inner Try means a
    ''' failure while filling or selecting the list still lets the rest of the control setup run. A
    ''' failure at the first GetUpperBound goes to the outer Catch and skips all of it.
    ''' </summary>
    Private Sub RB_Spring_CheckedChanged()
        Try
            If CBX_Support.SelectedIndex = 5 Then
                Dim MyI As Integer

                PBX_Supports.Image = ImageList_Structures2.Images(8)
                GRB_2.Visible = False
                GRB_StrutOpt.Visible = False

                Dim Bound = Springs.GetUpperBound(0)

                CBX_Index.Items.Clear()

                Try
                    Bound = Springs.GetUpperBound(0)
                    For MyI = 0 To Bound
                        CBX_Index.Items.Add(Springs(MyI).Name)
                    Next

                    If MySPIndex <= Bound Then

                        CBX_Index.SelectedIndex = MySPIndex
                    Else
                        CBX_Index.SelectedIndex = 0
                    End If
                Catch ex As Exception

                End Try

                CHK_RakersToSamePoint.Visible = False
                CBX_Index.Enabled = False
                TXT_Angle.Enabled = False
                TXT_AngleB.Enabled = False
                TXT_K.Enabled = True
                TXT_Lb.Visible = False
                LAB_Setback.Text = "Bench Setback"
                LAB_Setback.Visible = False
                PBX_Tie_Setback.Visible = False

                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    With TXT_S
                        .Text = 1
                    End With
                Else
                    With TXT_S
                        .Text = 1
                    End With
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Has no selected-index check, so it applies every time it is called. Items are labelled with
    ''' their position followed by the name. No item is selected after the refill.
    ''' </summary>
    Private Sub RB_WALER_SUPPORT_CheckedChanged()
        Try
            PBX_Supports.Image = ImageList_Structures2.Images(7)
            CBX_Index.Enabled = True
            TXT_Angle.Enabled = False
            TXT_AngleB.Enabled = False
            TXT_K.Enabled = False

            TXT_Lb.Visible = False
            LAB_Setback.Text = "Bench Setback"
            LAB_Setback.Visible = False
            PBX_Tie_Setback.Visible = False
            CHK_RakersToSamePoint.Visible = False
            GRB_2.Visible = False
            GRB_StrutOpt.Visible = False

            If Project3D.GeneralInfo.UnitSystem = 1 Then
                With TXT_S
                    .Text = 1
                End With
            Else
                With TXT_S
                    .Text = 1
                End With

            End If

            CBX_Index.Items.Clear()
            Dim MyI As Integer

            For MyI = 0 To WaleSupports.Count - 1
                CBX_Index.Items.Add(CStr(MyI) & WaleSupports(MyI).Name)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls the setup routine for the chosen support, then sets the panels from the flags. Unset
    ''' Boolean locals start as False, so any flag a case does not set hides its panel. These lines
    ''' run after the routine, so they decide the final visibility of GRB_2 and GRB_StrutOpt: GRB_2
    ''' shows only for tiebacks, and the strut options only for struts and rakers. With no selection
    ''' (-1), every panel is hidden.
    ''' </summary>
    Private Sub CBX_Supports_CheckedChanged(sender As Object, e As EventArgs) Handles CBX_Support.SelectedIndexChanged
        Dim ItemID As Integer = CBX_Support.SelectedIndex
        Dim EnableLFREE As Boolean, EnableLB As Boolean, EnableSupportInput As Boolean, Enable_GRB2_STR As Boolean, EnableLFIX As Boolean
        EnableLFIX = False
        Select Case ItemID
            Case 0 'Tiebacks
                RB_Tieback_CheckedChanged()
                EnableLFREE = True
                EnableLB = True
                EnableSupportInput = True
                EnableLFIX = True
            Case 1 'Struts
                RB_Strut_CheckedChanged()
                LAB_Lxif.Text = "L"
                EnableSupportInput = True
                EnableLFIX = True
                Enable_GRB2_STR = True
                ' For struts with CHK_UseRight checked, the LFIX panel stays hidden.
                If CHK_UseRight.Checked Then
                    EnableLFIX = False
                End If
            Case 2 'Rakers
                RB_Raker_CheckedChanged()
                EnableLB = True
                EnableSupportInput = True
                Enable_GRB2_STR = True
            Case 3 'Slabs
                RB_Slab_CheckedChanged()
                LAB_Lxif.Text = "L"
                EnableSupportInput = True
            Case 4 'Fixed Beams
                RB_Fixed_CheckedChanged()
            Case 5 'Springs
                RB_Spring_CheckedChanged()
            Case 6 'Walers
                ' Walers show none of the length panels; these flags repeat the False defaults.
                EnableLFREE = False
                EnableLB = False
                EnableSupportInput = False
                EnableLFIX = False
                RB_WALER_SUPPORT_CheckedChanged()
        End Select
        PAN_FREE_L.Visible = EnableLFREE
        PAN_LFIX.Visible = EnableLFIX
        PAN_Tiebacks.Visible = EnableLFREE
        PAN_LB.Visible = EnableLB
        GRB_2.Visible = EnableLFREE
        GRB_StrutOpt.Visible = Enable_GRB2_STR
        BTN_EditSTR.Visible = Enable_GRB2_STR
    End Sub

    ''' <summary>
    ''' Only one of the two inputs is active at a time: the support count when equally spaced is
    ''' checked, otherwise TXT_h.
    ''' </summary>
    Private Sub CHK_EquallySpace_CheckedChanged(sender As Object, e As EventArgs)
        If sender.Checked = True Then
            TXT_Nsupports.Enabled = True
            TXT_h.Enabled = False
        Else
            TXT_Nsupports.Enabled = False
            TXT_h.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Only clears the error mark; the setback value is not stored here.
    ''' </summary>
    Private Sub TXT_LB_Validated(sender As Object, e As EventArgs) Handles TXT_Lb.Validated
        ErrorProvider1.SetError(sender, "")
        Dim myTxt As String
        myTxt = sender.text
    End Sub

End Class
