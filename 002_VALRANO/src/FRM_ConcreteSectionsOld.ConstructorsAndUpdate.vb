' Implements the constructors and form-filling helpers of a concrete section editor dialog for
' beams and columns. Each editing constructor copies its source sections into the working arrays
' MyC1 and DetailSec. It fills the lists through UpdateMaterials1, UpdateYieldStrengths and
' UpdateShapeLists before UpdateMyWaleForm selects items in them. It then blocks on ShowDialog.
' Only when GetVals is True afterwards is the selected section read back with GetForm and every
' working section copied to its source. MyRCsolver.GeneralMode decides which reinforcement panels
' and tabs stay visible, and El_Type, isBeam and nWgeneral record the element kind for the rest of
' the form.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Math
Imports VALRANO.MOD_Methods
Imports VALRANO.ModMain
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_ArbitraryReinf

Partial Public Class FRM_ConcreteSectionsOld
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Initializes and localizes the form, then passes it with the given XML document and element
    ''' to AddControlFormToXml; no sections are loaded and no dialog is shown.
    ''' </summary>
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)

    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' Edits the shared beam (nW = 0) or column (nW = 1) sections in a modal dialog;
    ''' selected_Section_index is ByRef, so the caller receives the list selection after a confirmed
    ''' close.
    ''' </summary>
    Sub New(ByRef nW As Integer, ByRef selected_Section_index As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        ' The combo boxes must be filled here, before UpdateMyWaleForm sets their SelectedIndex
        ' from the section's material indexes.
        UpdateMaterials1()

        UpdateYieldStrengths(GeneralInfo)
        UpdateShapeLists()

        LocalInfo = New ProjectInformation
        CurrentConcreteCode = DesignSections(0).ConcCodeIndex

        ' In GeneralMode 0 the user rebar controls and the reinforcement tab are removed for every
        ' section, and later UseUserRebars is forced False on each working copy.
        If MyRCsolver.GeneralMode = 0 Then
            GRB_UserRebars.Visible = False
            TabControl1.TabPages.Remove(TabReinforcement)
            GroupBox3.Text = lstr(444) ' "Ωπλισμός για την ροπή λυγισμού"
        End If

        CBX_ShowReinforcement.SelectedIndex = 0

        nWgeneral = nW


        Select Case nW

            Case 0 ' Δοκός

                isBeam = True

                ' Works on copies in MyC1, so cancelling the dialog leaves Sections_Beams
                ' untouched.
                Dim SecCount = Sections_Beams.GetUpperBound(0)
                ReDim MyC1(SecCount)
                For i = 0 To SecCount
                    MyC1(i) = New ConcreteSection(0)
                    CopySections(Sections_Beams(i), MyC1(i))
                    If MyRCsolver.GeneralMode = 0 Then
                        MyC1(i).UseUserRebars = False
                    End If
                Next i
                El_Type = 0

                For i = 0 To SecCount
                    LST_ConcreteSections.Items.Add(Sections_Beams(i).Name)
                Next
                Panel_Rebars_Bot.Visible = True


            Case 1 ' Στύλος

                Dim SecCount = Sections_Columns.GetUpperBound(0)
                ReDim MyC1(SecCount)
                For i = 0 To SecCount
                    MyC1(i) = New ConcreteSection(1)
                    CopySections(Sections_Columns(i), MyC1(i))
                    If MyRCsolver.GeneralMode = 0 Then
                        MyC1(i).UseUserRebars = False
                    End If

                Next i
                El_Type = 1

                For i = 0 To SecCount
                    LST_ConcreteSections.Items.Add(Sections_Columns(i).Name)
                Next
                Panel_Rebars_Bot.Visible = False

        End Select

        ' Builds one detailed section per working section; the first and last get R = 2 and the
        ' rest R = 1, e.g. four sections give 2, 1, 1, 2, and a single section gets 2.
        ReDim DetailSec(MyC1.GetUpperBound(0))
        For i = 0 To MyC1.GetUpperBound(0)
            DetailSec(i) = New ConcreteDetailedSection
            Dim R = 0
            If i = 0 Or i = MyC1.GetUpperBound(0) Then
                R = 2
            Else
                R = 1
            End If
            DetailSec(i).SetFromConcreteSection(MyC1(i), 0,
                                                True, False, True, R, isBeam, MyRCsolver.GeneralMode)
        Next i



        UpdateMyWaleForm(MyC1(selected_Section_index))
        UpdateMyUnits(GeneralInfo)
        LST_ConcreteSections.SelectedIndex = selected_Section_index


        If MyRCsolver.GeneralMode = 1 Then
            Panel_Long_Reinf_Properties.Visible = True
            Panel_Long_Reinf_PropertiesBot.Visible = True
        Else
            Panel_Long_Reinf_Properties.Visible = False
            Panel_Long_Reinf_PropertiesBot.Visible = False
        End If

        ' Blocks until the form closes; everything below runs only after the user has finished
        ' editing.
        ShowDialog()


        If GetVals = True Then
            ' Max guards against SelectedIndex -1 when nothing is selected, falling back to the
            ' first section.
            GetForm(MyC1(Max(LST_ConcreteSections.SelectedIndex, 0)))
            Select Case nW
                Case 0 ' if  beam
                    Dim len_n = MyC1.GetUpperBound(0)
                    ' ReDim Preserve resizes the shared array to the working count, dropping
                    ' trailing entries if sections were removed and leaving new slots Nothing,
                    ' which the loop then fills.
                    ReDim Preserve Sections_Beams(len_n)
                    For i = 0 To len_n
                        If Sections_Beams(i) Is Nothing Then
                            Sections_Beams(i) = New ConcreteSection(El_Type)
                        End If
                        CopySections(MyC1(i), Sections_Beams(i))
                    Next i
                Case 1 ' if  column
                    Dim len_n = MyC1.GetUpperBound(0)
                    ReDim Preserve Sections_Columns(len_n)
                    For i = 0 To len_n
                        If Sections_Columns(i) Is Nothing Then
                            Sections_Columns(i) = New ConcreteSection(El_Type)
                        End If

                        ' For columns the bottom bar set is made equal to the top bar set before
                        ' the stirrup-leg check and the copy back.
                        MyC1(i).RSbot(0) = MyC1(i).RStop(0)
                        Check_Number_of_stirrup_legs(MyC1(i))

                        CopySections(MyC1(i), Sections_Columns(i))
                    Next i
            End Select

            selected_Section_index = LST_ConcreteSections.SelectedIndex

            Dim myRESULT As New MyXML_Result
            ' Re-runs the analysis for all items with the edited sections, using the concrete code
            ' of the first design section.
            Call MyRCsolver.AnalyzeConcreteElementsForAllItems(False, False, myRESULT,
                                                            ConcreteCodes(DesignSections(0).ConcCodeIndex), Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo)


        End If


    End Sub

    ''' <summary>
    ''' Edits a caller-supplied section array instead of the shared lists; SEC and ValuesHaveChanged
    ''' are ByRef, so the caller gets the resized array and the change flag.
    ''' </summary>
    Sub New(ByRef myTYPE As Integer, ByRef selected_Section_index As Integer, ByRef SEC() As Object,
            ByRef AllowAddDeleteB As Boolean, ByRef ValuesHaveChanged As Boolean)


        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        UpdateMaterials1()
        UpdateYieldStrengths(GeneralInfo)
        UpdateShapeLists()
        LocalInfo = New ProjectInformation
        CBX_ShowReinforcement.SelectedIndex = 0
        ' Name and the GroupBox2 controls are locked, so only the section properties can change in
        ' this mode.
        GroupBox2.Enabled = False
        TXT_Name.Enabled = False

        nWgeneral = myTYPE

        Select Case myTYPE

            Case 0 ' Beam
                isBeam = True
                El_Type = 0
                Panel_Rebars_Bot.Visible = True

            Case 1 ' Column
                El_Type = 1
                Panel_Rebars_Bot.Visible = False

        End Select

        Dim len_SEC_COUNT = SEC.GetUpperBound(0)
        ReDim MyC1(len_SEC_COUNT)


        'It does not make a difference to which of the arrays we pass here the variable "SEC"
        For i = 0 To len_SEC_COUNT
            MyC1(i) = New ConcreteSection(0)
            CopySections(SEC(i), MyC1(i))
        Next i

        For i = 0 To len_SEC_COUNT
            LST_ConcreteSections.Items.Add(SEC(i).Name)
        Next i


        ReDim DetailSec(MyC1.GetUpperBound(0))
        For i = 0 To MyC1.GetUpperBound(0)
            DetailSec(i) = New ConcreteDetailedSection
            Dim R = 0
            If i = 0 Or i = MyC1.GetUpperBound(0) Then
                R = 2
            Else
                R = 1
            End If
            DetailSec(i).SetFromConcreteSection(MyC1(i), 0, True, False, True, R, isBeam, MyRCsolver.GeneralMode)
        Next i

        ' Without add/delete rights the New and Delete buttons are hidden and the type dropdown is
        ' locked, keeping the section count fixed.
        If AllowAddDeleteB = False Then
            RBTN_Delete1.Visible = False
            RBTN_New1.Visible = False
            DRP_Type.Enabled = False
        End If


        UpdateMyWaleForm(MyC1(selected_Section_index))
        Panel_Long_Reinf_Properties.Visible = True
        Panel_Long_Reinf_PropertiesBot.Visible = True

        UpdateMyUnits(GeneralInfo)
        LST_ConcreteSections.SelectedIndex = selected_Section_index



        ShowDialog()

        If GetVals = True Then
            GetForm(MyC1(Max(LST_ConcreteSections.SelectedIndex, 0)))

            Dim len_n = MyC1.GetUpperBound(0)
            ' Because SEC is ByRef, the caller's variable ends up holding the resized array.
            ReDim Preserve SEC(len_n)
            For i = 0 To len_n
                If SEC(i) Is Nothing Then
                    SEC(i) = New ConcreteSection(El_Type)
                End If
                CopySections(MyC1(i), SEC(i))
            Next i
            ' Set only on a confirmed close; on cancel the caller's flag keeps whatever value it
            ' had.
            ValuesHaveChanged = True
        End If


    End Sub

    ''' <summary>
    ''' Edits beams (nW = 0) or the NonHelicalSections column list (nW = 1) with a fresh solver
    ''' fixed to GeneralMode 1, so the full longitudinal reinforcement panels are always shown.
    ''' </summary>
    Sub New(ByRef nW As Integer, ByRef selected_Section_index As Integer, ByRef PileConfig As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' Replaces the shared solver before UpdateShapeLists reads its RebarStandard.
        MyRCsolver = New RCsolver()
        MyRCsolver.GeneralMode = 1

        UpdateMaterials1()

        UpdateYieldStrengths(GeneralInfo)
        UpdateShapeLists()

        LocalInfo = New ProjectInformation

        CBX_ShowReinforcement.SelectedIndex = 0

        nWgeneral = nW

        Select Case nW

            Case 0 ' Δοκός

                Dim SecCount = Sections_Beams.GetUpperBound(0)
                ReDim MyC1(SecCount)
                For i = 0 To SecCount
                    MyC1(i) = New ConcreteSection(0)
                    CopySections(Sections_Beams(i), MyC1(i))
                    If MyRCsolver.GeneralMode = 0 Then
                        MyC1(i).UseUserRebars = False
                    End If
                Next i
                El_Type = 0

                For i = 0 To SecCount
                    LST_ConcreteSections.Items.Add(Sections_Beams(i).Name)
                Next
                Panel_Rebars_Bot.Visible = True


            Case 1 ' Στύλος

                ' The column count comes from the NonHelicalSections list, and each entry's
                ' ConcreteSection is copied into the working array.
                Dim SecCount = NonHelicalSections.Count - 1
                ReDim MyC1(SecCount)
                For i = 0 To SecCount
                    MyC1(i) = New ConcreteSection(1)
                    CopySections(NonHelicalSections(i).getConcreteSection, MyC1(i))
                Next i
                El_Type = 1

                For i = 0 To SecCount
                    LST_ConcreteSections.Items.Add(NonHelicalSections(i).getConcreteSection.Name)
                Next
                Panel_Rebars_Bot.Visible = False

        End Select

        ReDim DetailSec(MyC1.GetUpperBound(0))
        For i = 0 To MyC1.GetUpperBound(0)
            DetailSec(i) = New ConcreteDetailedSection
            ' Every detailed section here gets R = 0 and mode 1, unlike the other constructors.
            Dim R = 0
            DetailSec(i).SetFromConcreteSection(MyC1(i), 0,
                                                True, False, True, R, isBeam, 1)
        Next i


        UpdateMyWaleForm(MyC1(selected_Section_index))

        UpdateMyUnits(GeneralInfo)
        LST_ConcreteSections.SelectedIndex = selected_Section_index

        Panel_Long_Reinf_Properties.Visible = True
        Panel_Long_Reinf_PropertiesBot.Visible = True

        ShowDialog()


        If GetVals = True Then
            GetForm(MyC1(Max(LST_ConcreteSections.SelectedIndex, 0)))
            Select Case nW

                Case 0 ' if  beam
                    Dim len_n = MyC1.GetUpperBound(0)
                    ReDim Preserve Sections_Beams(len_n)
                    For i = 0 To len_n
                        If Sections_Beams(i) Is Nothing Then
                            Sections_Beams(i) = New ConcreteSection(El_Type)
                        End If
                        CopySections(MyC1(i), Sections_Beams(i))
                    Next i

                Case 1 ' if  column


                    Dim len_n = MyC1.GetUpperBound(0)

                    ' The column list is rebuilt from scratch, so its order and count follow the
                    ' working array.
                    NonHelicalSections.Clear()

                    For i = 0 To len_n
                        MyC1(i).SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
                        ' Only the bar type R and count N of the first bottom set are taken from
                        ' the top set; the other bottom-set values stay as edited.
                        MyC1(i).RSbot(0).R = MyC1(i).RStop(0).R
                        MyC1(i).RSbot(0).N = MyC1(i).RStop(0).N

                        ' Material strengths are refreshed from the project before the casing
                        ' reset and stirrup check, then each section is converted back into a list
                        ' entry.
                        MyC1(i).ResetBasedOnExternalCasing(True)
                        Check_Number_of_stirrup_legs(MyC1(i))

                        NonHelicalSections.Add(addConcreteSectiontoNonhelical(MyC1(i)))

                    Next i

            End Select

            selected_Section_index = LST_ConcreteSections.SelectedIndex


        End If


    End Sub

    ''' <summary>
    ''' Fills unit labels from the unit system; the length, cover and area units are then
    ''' overwritten from GeneralInfo.UnitD, e.g. "cm" gives "cm" and "cm2", so only the inertia and
    ''' stress labels still depend on MyI.UnitSystem.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)
        Dim myUL, myUS, mydimL, myDimS, my2dimS, myDimF, myDimC, my2DimL, myDim3L As String
        If MyI.UnitSystem = eUNIT_SYSTEM.US Then
            myUL = "ft"
            myUS = "in^4"
            mydimL = "in^3"
            myDimS = "in^2"
            myDimF = "ksi"
            myDimC = "ksi"
            my2dimS = "plf"
            my2DimL = "in2/ft"
            myDim3L = "in4/ft"

        End If
        If MyI.UnitSystem = eUNIT_SYSTEM.SI Then
            myUL = "m"
            myUS = "cm4"
            mydimL = "cm3"
            myDimS = "cm2"
            myDimF = "MPa"
            myDimC = "MPa"
            Dim myDim3PerL As String = "cm3/m"
            my2dimS = "kN/m"
            my2DimL = "cm2/m"
            myDim3L = "cm4/m"
            myDimC = "mm"
        End If


        ' These overrides win over the US and SI branches above; if the unit system is neither,
        ' myUS and myDimF stay unassigned.
        myUL = GeneralInfo.UnitD
        myDimC = GeneralInfo.UnitD
        myDimS = GeneralInfo.UnitD & "2"


        LAB_A2.Text = myDimS

        LAB_H.Text = myUL
        LAB_B.Text = myUL
        LAB_Beff.Text = myUL
        LAB_tf.Text = myUL
        LAB_C_b_1.Text = myDimC
        LAB_C_b_2.Text = myDimC

        LAB_R.Text = myUL
        LAB_D22.Text = myUL
        LAB_D23.Text = myUL
        LAB_C.Text = myDimC


        Label71.Text = myUS
        LAB_Fc1.Text = myDimF
        LAB_Fc2.Text = myDimF

    End Sub

    ''' <summary>
    ''' Replaces the strength choices with fixed preset values only for SI; other unit systems keep
    ''' the designer's items.
    ''' </summary>
    Private Sub UpdateYieldStrengths(ByRef MyI As ProjectInformation)

        If MyI.UnitSystem = eUNIT_SYSTEM.SI Then
            CBX_Fc.Items.Clear()
            CBX_Fc.Items.Add(20)
            CBX_Fc.Items.Add(25)
            CBX_Fc.Items.Add(30)
            CBX_Fc.Items.Add(35)
            CBX_Fc.Items.Add(40)
            CBX_Fc.Items.Add(45)
            CBX_Fc.Items.Add(50)


            CBX_fyRebar.Items.Clear()
            CBX_fyRebar.Items.Add(220)
            CBX_fyRebar.Items.Add(400)
            CBX_fyRebar.Items.Add(500)
        End If


    End Sub

    ''' <summary>
    ''' Each list is loaded in its own Try, so a failure in one leaves the others filled; exceptions
    ''' are silently discarded.
    ''' </summary>
    Private Sub UpdateMaterials1()
        Try
            MOD_Materials.UpdateMaterialList(CBX_ConcMat, Project3D.Concrete)

        Catch ex As Exception

        End Try

        Try
            MOD_Materials.UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel)

        Catch ex As Exception

        End Try

        ' GFRP names are appended without clearing the list first.
        Try
            For Each m As GFRP_Material In GFRP_Materials
                CBX_GFRP.Items.Add(m.Name)
            Next

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Rebar combos are filled from the solver's current rebar standard, so MyRCsolver must exist
    ''' and be configured beforehand.
    ''' </summary>
    Private Sub UpdateShapeLists()

        Call UploadARebarCBX(CBX_Rbot, Rebars, MyRCsolver.RebarStandard, 0)
        Call UploadARebarCBX(CBX_Rtop, Rebars, MyRCsolver.RebarStandard, 0)
        Call UploadARebarCBX(CBX_Rv, Rebars, MyRCsolver.RebarStandard, 0)

        CBX_N_of_stirrup_legs.Items.Clear()
        ' Index 0 corresponds to 2 stirrup legs, index 1 to 3 and index 2 to 4.
        CBX_N_of_stirrup_legs.Items.Add(2)
        CBX_N_of_stirrup_legs.Items.Add(3)
        CBX_N_of_stirrup_legs.Items.Add(4)
    End Sub

    ''' <summary>
    ''' Copies one section into the controls; SelectedIndex values come straight from the section's
    ''' stored indexes and must be valid for the already-filled lists.
    ''' </summary>
    Private Sub UpdateMyWaleForm(ByVal W1 As ConcreteSection)

        TXT_Name.Text = W1.Name

        UpdateSectionImageOptions(W1)


        CBX_Fc.SelectedIndex = W1.ConcMatIndex
        CBX_fyRebar.SelectedIndex = W1.RebarMatIndex


        TXT_Bf.Text = W1.Bf
        TXT_Bw.Text = W1.Tw
        TXT_tf.Text = W1.Tf

        TXT_D.Text = W1.H
        TXT_Afix.Text = W1.A
        ' Top and general cover show the first top bar set's cover; bottom cover shows the first bottom bar set's cover.
        TXT_C.Text = W1.RStop(0).C

        TXT_Ctop.Text = W1.RStop(0).C
        TXT_Cbot.Text = W1.RSbot(0).C

        '' Column Reinfrocement
        TXT_R.Text = W1.H

        ''''''''''''''''''''''''''''''''''''
        DRP_Type.Tag = W1.Type

        Dim theta As Double
        ' Theta is stored in degrees and converted to radians; the label shows cot theta to three
        ' decimals, e.g. 45 gives "= 1". A Theta of 0 yields an infinite value rather than an
        ' exception.
        theta = W1.Theta * PI / 180


        Lbl_cot_theta.Text = "= " & Round(1 / Math.Tan(theta), 3)

        ' The Try blocks tolerate sections with no bar sets or no rebar object; an empty name is
        ' shown as a single space.
        Try
            TXT_NRbot.Text = W1.RSbot(0).N
            TXT_NRtop.Text = W1.RStop(0).N

        Catch ex As Exception
        End Try
        Try

            If W1.RStop(0).R.Name <> "" Then
                CBX_Rtop.Text = W1.RStop(0).R.Name
            Else
                CBX_Rtop.Text = " "

            End If
        Catch ex As Exception
        End Try

        Try

            If W1.RSbot(0).R.Name <> "" Then
                CBX_Rbot.Text = W1.RSbot(0).R.Name
            Else
                CBX_Rbot.Text = " "
            End If
        Catch ex As Exception
        End Try

        Try

            If W1.Rv.Name <> " " Then
                CBX_Rv.Text = W1.Rv.Name
            Else
                CBX_Rv.Text = " "
            End If
        Catch ex As Exception
        End Try


        TXT_RV_sV.Text = W1.Sv
        TXT_RV_sH.Text = W1.Sh

        TXT_Theta.Text = W1.Theta
        TXT_Alpha.Text = W1.Alpha


        ' Overwrites the text chosen through SelectedIndex above with the actual strength of the
        ' project material at that index, when it exists.
        Try
            CBX_Fc.Text = Project3D.Concrete(W1.ConcMatIndex).Fc

        Catch ex As Exception

        End Try


        Try
            CBX_fyRebar.Text = Project3D.RebarSteel(W1.RebarMatIndex).Fb

        Catch ex As Exception

        End Try

        CBX_ConcMat.SelectedIndex = W1.ConcMatIndex
        CBX_RebarMat.SelectedIndex = W1.RebarMatIndex

        CHK_UseCustomReinforcement.Checked = W1.UseUserRebars


        ' The reinforcement tab follows the section's flag, so switching sections can add or
        ' remove it.
        If W1.UseUserRebars = True Then

            If TabControl1.TabPages.Contains(TabReinforcement) = False Then
                TabControl1.TabPages.Add(TabReinforcement)
            End If
        Else

            If TabControl1.TabPages.Contains(TabReinforcement) = True Then
                TabControl1.TabPages.Remove(TabReinforcement)
            End If
        End If


        CHK_UseGFRP.Checked = W1.UseGFRP

        CBX_GFRP.SelectedIndex = W1.GFRPmatIndex

        Call ShowOrHideShearBarNumbers(W1)


        Call UpdateUserGrid(W1, DGV_User)
    End Sub

End Class
