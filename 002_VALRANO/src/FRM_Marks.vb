''' <summary>
''' A modal dialog that checks the USB key and protection state and reports results in a status box
''' and message boxes. Both constructors create the protection helper, fill the status text, then
''' call ShowDialog themselves, so creating the form blocks until the user closes it. The ByRef
''' constructor seeds VALM from CheckSoilSpecialUBonly, lets the check buttons overwrite it while
''' the dialog is open, and returns the final value to the caller. Most handlers also store their
''' results in shared flags such as USBkeyFound or EnableSlopeItems, so a button press changes them
''' beyond this form.
''' </summary>
Public Class FRM_Marks
    Public VALM As Boolean
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _protectionHelper = New ProtectionHelper(demoUPW)
        ' The status is filled before ShowDialog so it is already visible when the dialog opens.
        TXT_Status.Text = CheckCurrentUSBstatus()
        Me.ShowDialog()
    End Sub
    ''' <summary>
    ''' Because the flag is ByRef, the caller's variable holds the latest VALM after the dialog
    ''' closes.
    ''' </summary>
    Public Sub New(ByRef IsTestB As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _protectionHelper = New ProtectionHelper(demoUPW)
        TXT_Status.Text = CheckCurrentUSBstatus()
        ' The caller's flag gets a value here, before the dialog opens.
        IsTestB = CheckSoilSpecialUBonly()
        VALM = IsTestB
        Me.ShowDialog()
        ' ShowDialog has returned by now, so this copies back any VALM set by BTN_CheckALL or the
        ' license status button.
        IsTestB = VALM
    End Sub
    Private Sub BTN_Check_MainLicense_Click(sender As Object, e As EventArgs) Handles BTN_Check_MainLicense.Click
        USBkeyFound = CheckMainVersion()
        Dim NDE As String
        ' NDE is assigned only when a key is found, and only the found branch below reads it.
        If (USBkeyFound) Then NDE = _protectionHelper.GetUSBserial()
        If (USBkeyFound) Then MsgBox("USB Key found with serial:" + NDE) Else MsgBox("USB key does not match software")
    End Sub

    Private Sub BTN_CheckALL_Click(sender As Object, e As EventArgs) Handles BTN_CheckALL.Click
        TXT_Status.Text = CheckCurrentUSBstatus()
        VALM = CheckSoilSpecialUBonly()
    End Sub

    Private Sub BTN_CheckModule1_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule1.Click
        Dim Module1name As String = "Slope stability module 1"
        EnableSlopeItems = CheckModule1()
        If (EnableSlopeItems) Then MsgBox(Module1name + " is active") Else MsgBox(Module1name + " is not active")
    End Sub

    Private Sub BTN_CheckModule2_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule2.Click
        Dim Module1name As String = "Cost estimation module 2"
        EnableCostItems = CheckModule2()
        If (EnableCostItems) Then MsgBox(Module1name + " is active") Else MsgBox(Module1name + " is not active")
    End Sub

    Private Sub BTN_CheckModule_3_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule_3.Click
        Dim Module1name As String = "Frame analysis module 3"
        EnableFrame3Dcalcs = CheckModule3()
        If (EnableFrame3Dcalcs) Then MsgBox(Module1name + " is active") Else MsgBox(Module1name + " is not active")
    End Sub

    Private Sub BTN_CheckModule4_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule4.Click
        Dim Module1name As String = "Gravity wall module 4"
        Enable_RT_Wall = CheckModule4()
        If (Enable_RT_Wall) Then MsgBox(Module1name + " is active") Else MsgBox(Module1name + " is not active")
    End Sub

    Private Sub BTN_CheckModule5_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule5.Click
        Dim Module1name As String = "DXF module"
        Enable_DXF = CheckModule5()
        If (Enable_DXF) Then MsgBox(Module1name + " is active") Else MsgBox(Module1name + " is not active")
    End Sub

    Private Sub BTN_CheckModule6_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule6.Click
        Dim Module1name As String = "Building Damage Assessment"
        Enable_BuildingDamage = CheckModule6()
        If (Enable_BuildingDamage) Then MsgBox(Module1name + " is active") Else MsgBox(Module1name + " is not active")
    End Sub

    Private Sub BTN_CheckNetworkUSB_Click(sender As Object, e As EventArgs) Handles BTN_CheckNetworkUSB.Click
        VersionIsNetwork = CheckNetworkVersion()
        If (VersionIsNetwork) Then MsgBox("Network key found with maximum users") Else MsgBox("USB key is not a network version")
    End Sub

    Private Sub BTN_PCGUARD_Click(sender As Object, e As EventArgs) Handles BTN_PCGUARD.Click
        Dim FRMACT As New FRM_ActivatePC_Guard
        ' VALlicensed is read right after construction, so it reflects whatever the other form's
        ' constructor left in it.
        Dim NN As Boolean = FRMACT.VALlicensed
        Dim NMS As String = "Program is not licensed (PCGC)"
        If NN Then NMS = "Program is licensed (PCGC)"
        MsgBox(NMS, , "License check")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BTN_Check_License_Status.Click
        ' CheckSoilSpecial runs before GeneralLicStatus is read, so the status box shows that
        ' value as it stands after this call.
        Dim Val As Boolean = CheckSoilSpecial()
        TXT_Status.Text = GeneralLicStatus
        VALM = CheckSoilSpecialUBonly()
    End Sub

    Private Sub BTN_CheckVer_Click(sender As Object, e As EventArgs) Handles BTN_CheckVer.Click
        Dim ver As String = CheckModuleVersion()
        ' An empty version string is treated as a failed check.
        If (ver <> "") Then
            MsgBox(ver.ToString)
        Else
            MsgBox("Not working")
        End If

    End Sub
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The flag stays set from load until the form is hidden, which happens when ShowDialog
        ' ends.
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then
            VoiceOffForForm = False
        End If
    End Sub

End Class
