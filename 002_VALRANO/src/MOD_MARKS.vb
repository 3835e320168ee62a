' Queries a hardware protection key through a shared ProtectionHelper and turns its answers into
' the program-wide feature flags. Each per-feature function passes the ASCII bytes of demoUPW to
' the helper, together with either a module enum value or a numeric mask. The two
' CheckCurrentUSBstatus overloads call all of these checks. They reject the key when its stored
' version string differs from VerDes, and for a network key they reserve a seat through
' CheckNetLicense. Both then build a readable report through SetLicReportStrings.
Option Strict Off
Option Explicit On

Module MOD_MARKS

    ''' <summary>
    ''' CheckMainVersion creates this on first use. The module checks use it directly, so
    ''' CheckMainVersion has to run before them, as both report functions arrange.
    ''' </summary>
    Public _protectionHelper As ProtectionHelper
    ''' <summary>
    ''' Converted to ASCII bytes on every call and passed to the helper alongside each module, mask
    ''' or data-object query.
    ''' </summary>
    Public demoUPW As String = "YOUR_KEY_PASSWORD"  'unified updating password
    ''' <summary>
    ''' Shown by CheckNetLicense when the first seat reservation finds no free seat.
    ''' </summary>
    Public tempMaxNet As String = "Maximum number of network users has been reached."
    Public ShowActivateDialog As Boolean
    Public VerUBS As String

    ''' <summary>
    ''' Returns False when the helper throws, because the function value is not assigned before the
    ''' catch. The exception text goes to a message box and is not rethrown.
    ''' </summary>
    Public Function CheckMainVersion() As Boolean
        If _protectionHelper Is Nothing Then
            _protectionHelper = New ProtectionHelper(True)
        End If
        Try
            CheckMainVersion = _protectionHelper.checkBox()
        Catch ex As Exception
            MsgBox(ex.ToString, , "USB error")
        End Try
    End Function

    Public Function CheckModule1() As Boolean
        CheckModule1 = _protectionHelper.checkModule(System.Text.Encoding.ASCII.GetBytes(demoUPW), ProtectionHelper.Modules.first)
    End Function

    Public Function CheckModule2() As Boolean
        CheckModule2 = _protectionHelper.checkModule(System.Text.Encoding.ASCII.GetBytes(demoUPW), ProtectionHelper.Modules.second)
    End Function

    Public Function CheckModule3() As Boolean
        CheckModule3 = _protectionHelper.checkModule(System.Text.Encoding.ASCII.GetBytes(demoUPW), ProtectionHelper.Modules.third)
    End Function

    Public Function CheckModule4() As Boolean
        CheckModule4 = _protectionHelper.checkModule(System.Text.Encoding.ASCII.GetBytes(demoUPW), ProtectionHelper.Modules.fourth)
    End Function

    Public Function CheckModule5() As Boolean
        CheckModule5 = _protectionHelper.checkModule(System.Text.Encoding.ASCII.GetBytes(demoUPW), ProtectionHelper.Modules.fifth)
    End Function


    Public Function CheckModuleFEM() As Boolean
        ' Features without an enum member are queried by passing a raw UInt32 mask to checkModuleX
        ' instead of checkModule.
        Dim MaskFEM As UInt32 = 48
        CheckModuleFEM = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), MaskFEM)
    End Function
    Public Function CheckModuleHoloDeepEX() As Boolean
        Dim MaskFEM As UInt32 = 56
        CheckModuleHoloDeepEX = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), MaskFEM)
    End Function
    Public Function CheckModuleCNVERSION() As Boolean
        Dim MaskCN As UInt32 = 64
        CheckModuleCNVERSION = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), MaskCN)
    End Function
    Public Function CheckModuleVersion() As String
        Dim VerUBS As String
        If VerUBS = "" Then
            ' Reads data object 128 from the key as a string. The report functions compare it with
            ' VerDes and treat the key as not found when they differ.
            VerUBS = _protectionHelper.checkStandardDataObject(System.Text.Encoding.ASCII.GetBytes(demoUPW), 128)
        End If
        CheckModuleVersion = VerUBS
    End Function

    Public Function CheckModule6() As Boolean
        CheckModule6 = _protectionHelper.checkModule(System.Text.Encoding.ASCII.GetBytes(demoUPW), ProtectionHelper.Modules.sixth)
    End Function

    Public Function CheckModulePileAbut() As Boolean
        Dim Modmask As UInt32 = 72 '64+8 = abut+holo
        CheckModulePileAbut = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), Modmask)
    End Function

    Public Function CheckModSoilEst() As Boolean
        Dim Modmask As UInt32 = 80
        '16+64 = soil est + holo
        CheckModSoilEst = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), Modmask)
    End Function

    Public Function CheckModQuayWalls() As Boolean
        'quay walls
        Dim Modmask As UInt32 = 88
        '8+16+64=quay
        CheckModQuayWalls = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), Modmask)
    End Function

    Public Function CheckModTunnelSettlements() As Boolean
        Dim Modmask As UInt32 = 96
        'tunn settlements
        CheckModTunnelSettlements = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), Modmask)
    End Function
    Public Function CheckModTunneling() As Boolean
        'tunneling version
        Dim Modmask As UInt32 = 104
        CheckModTunneling = _protectionHelper.checkModuleX(System.Text.Encoding.ASCII.GetBytes(demoUPW), Modmask)
    End Function
    Public Function CheckNetworkVersion() As Boolean
        CheckNetworkVersion = False
        ' The result is also stored in the shared PerformNetworkCheck. The key is only asked about
        ' network mode when that check allows it; otherwise the result stays False.
        PerformNetworkCheck = CheckIfNetworkCheckCanBePerformed()
        If PerformNetworkCheck = True Then
            CheckNetworkVersion = _protectionHelper.isNetworkBox()
        End If
    End Function

    ''' <summary>
    ''' Refreshes every feature flag and returns a text report. Unlike the ByRef overload, it probes
    ''' network mode before the key itself and applies no quay-wall-only override.
    ''' </summary>
    Public Function CheckCurrentUSBstatus() As String
        VersionIsNetwork = CheckNetworkVersion()
        USBkeyFound = CheckMainVersion()
        EnableSlopeItems = CheckModule1()
        EnableCostItems = CheckModule2()
        EnableFrame3Dcalcs = CheckModule3()
        Enable_RT_Wall = CheckModule4()
        Enable_DXF = CheckModule5()
        Enable_BuildingDamage = CheckModule6()
        Enable_FEM = CheckModuleFEM()
        Enable_HOLO = CheckModuleHoloDeepEX()
        IsFixedLanguageCN = CheckModuleCNVERSION()
        Enable_PILE_ABUTMENTS = CheckModulePileAbut()
        Enable_SoilEst = CheckModSoilEst()
        EnableQuayModule = CheckModQuayWalls()
        ' Steel connections have no check of their own and follow module 3.
        EnableSteelConnections = EnableFrame3Dcalcs
        EnableTunnelSettlement = CheckModTunneling()
        EnableMonitoring = CheckModTunnelSettlements()

        VerUBS = CheckModuleVersion()

        ' A version mismatch clears only USBkeyFound. The module flags already set stay as read,
        ' and the seat reservation below is skipped.
        If VerUBS <> VerDes.ToString Then
            USBkeyFound = False
        End If

        Dim nNet As Integer
        ' nNet stays 0 when no reservation happens, so the report then shows zero net licenses.
        If VersionIsNetwork And USBkeyFound Then
            CheckNetLicense(USBkeyFound, nNet)
        End If

        CheckCurrentUSBstatus = "USB Key found and is proper: " & USBkeyFound & vbNewLine
        SetLicReportStrings(CheckCurrentUSBstatus, nNet)
        CheckCurrentUSBstatus = CheckCurrentUSBstatus & "key is network: " & VersionIsNetwork

    End Function

    ''' <summary>
    ''' Performs the same refresh as the overload above. It returns the key status and delivers the
    ''' report through s.
    ''' </summary>
    Public Function CheckCurrentUSBstatus(ByRef s As String) As Boolean

        USBkeyFound = CheckMainVersion()
        EnableSlopeItems = CheckModule1()
        EnableCostItems = CheckModule2()
        EnableFrame3Dcalcs = CheckModule3()
        Enable_RT_Wall = CheckModule4()
        Enable_DXF = CheckModule5()
        Enable_BuildingDamage = CheckModule6()
        Enable_FEM = CheckModuleFEM()
        Enable_HOLO = CheckModuleHoloDeepEX()
        IsFixedLanguageCN = CheckModuleCNVERSION()
        Enable_PILE_ABUTMENTS = CheckModulePileAbut()
        Enable_SoilEst = CheckModSoilEst()
        EnableQuayModule = CheckModQuayWalls()
        EnableSteelConnections = EnableFrame3Dcalcs
        EnableTunnelSettlement = CheckModTunneling()
        EnableMonitoring = CheckModTunnelSettlements()

        ' A quay-wall-only build turns on gravity walls and the quay module whatever the key
        ' reports.
        If VersionIsQuayWallOnly Then
            Enable_RT_Wall = True
            EnableQuayModule = True
        End If

        VersionIsNetwork = CheckNetworkVersion()

        VerUBS = CheckModuleVersion()

        If VerUBS <> VerDes.ToString Then
            USBkeyFound = False
        End If

        Dim nNet As Integer
        If VersionIsNetwork And USBkeyFound Then
            CheckNetLicense(USBkeyFound, nNet)
        End If

        s = "USB Key found and is proper: " & USBkeyFound & vbNewLine
        SetLicReportStrings(s, nNet)
        ' The version line is added only when the key returned a non-empty version string.
        If VerUBS <> "" Then
            s = s & "VR: " & VerUBS
        End If
        s = s & "key is network: " & VersionIsNetwork

        CheckCurrentUSBstatus = USBkeyFound
    End Function

    ''' <summary>
    ''' Appends one line per module flag, then the seat count nn1, to the caller's string through
    ''' ByRef.
    ''' </summary>
    Public Sub SetLicReportStrings(ByRef s As String, ByVal nn1 As Integer)
        s = s & "Module 1, slope stability: " & EnableSlopeItems & vbNewLine
        s = s & "Module 2, cost estimation: " & EnableCostItems & vbNewLine
        s = s & "Module 3, Frame 3D analysis: " & EnableFrame3Dcalcs & vbNewLine
        s = s & "Module 4, Gravity walls: " & Enable_RT_Wall & vbNewLine
        s = s & "Module 5, DXF: " & Enable_DXF & vbNewLine
        s = s & "Module 6, Building Damage: " & Enable_BuildingDamage & vbNewLine
        s = s & "Module 7, Finite Elements:" & Enable_FEM & vbNewLine
        s = s & "Module 8, HoloDeepEX:" & Enable_HOLO & vbNewLine
        s = s & "Module 9, Limited CN version:" & IsFixedLanguageCN & vbNewLine
        s = s & "Module 10, Pile Abutments: " & Enable_PILE_ABUTMENTS & vbNewLine
        s = s & "Module 11, Marine-wall-module: " & EnableQuayModule & vbNewLine
        s = s & "Module 12, Steel-connections: " & EnableSteelConnections & vbNewLine
        s = s & "Net licenses available: " & nn1 & vbNewLine
    End Sub

    ''' <summary>
    ''' Reports remaining seats in nNetMax and clears USBfound when the first reservation finds none
    ''' free.
    ''' </summary>
    Public Sub CheckNetLicense(ByRef USBfound As Boolean, ByRef nNetMax As Integer)
        If USBfound = False Then Exit Sub

        Dim nLeft As Byte = _protectionHelper.freeNetworkSeats()

        ' firstRun is shared on ProtectionHelper, so only the first call locks a seat. Later calls
        ' report the free count as returned, without subtracting one.
        If ProtectionHelper.firstRun = True Then
            _protectionHelper.lockLicense()
            ' One is subtracted for the seat just locked. For example, nLeft 3 gives nNetMax 2,
            ' while nLeft 0 gives -1, which fails the key. Byte minus an Integer literal is
            ' computed as Integer, so 0 - 1 does not wrap.
            nNetMax = nLeft - 1
            If (nNetMax < 0) Then
                USBfound = False
                MsgBox(tempMaxNet, , MyProgName & ":  Warning")
            End If
            ProtectionHelper.firstRun = False
        Else
            nNetMax = nLeft
        End If

    End Sub

End Module
