' Decides which program modules are licensed and sets the shared Enable flags from one of three
' sources: a remote license server, the CheckCurrentUSBstatus check, or a software activation read
' from a native protection library. CheckSoilSpecial is the entry point and fixes the order in
' which those sources are tried. CheckRemote and LaunchDXremote handle the remote path, and
' CheckEcense reads the activation data through the nested AltPcgi class. AltPcgi finds each
' native function by number at run time and wraps it in a typed delegate. GeneralLicStatus holds
' the text describing which path succeeded, and TempNetSettings loads a server name and port from
' a settings file.
Imports System.Text
Imports System.Runtime.InteropServices
Imports DeepEx

Module MOD_ecense

    ''' <summary>
    ''' Text describing the latest license check. CheckSoilSpecial and CheckSoilSpecialUBonly clear
    ''' it. CheckRemote overwrites it and then appends one line per module.
    ''' </summary>
    Public GeneralLicStatus As String

    ''' <summary>
    ''' Set only by the demo branch of CheckEcense: True while demo days remain, False once they
    ''' have run out. The feature-byte path leaves it unchanged.
    ''' </summary>
    Public GeneralDemoMode As Boolean = False

    ''' <summary>
    ''' Filled by TempNetSettings from the first line of the settings file, kept exactly as read.
    ''' </summary>
    Public ServerNameGLOBAL As String

    ''' <summary>
    ''' Second line of the same settings file, held as text rather than as a number.
    ''' </summary>
    Public ServerPortGLOBAL As String

    ''' <summary>
    ''' When True, CheckSoilSpecial stops after the USB status checks and never calls CheckEcense.
    ''' </summary>
    Public SKipSWCHK As Boolean

    ''' <summary>
    ''' Tries license sources in a fixed order and returns True at the first that succeeds. License
    ''' mode 3 uses the remote path only. Otherwise the USB status check runs, twice if needed, and
    ''' then software activation runs unless SKipSWCHK is set. The Enable flags are set by
    ''' CheckRemote or CheckEcense when those paths run.
    ''' </summary>
    Public Function CheckSoilSpecial() As Boolean
        ' Shared status is reset before any source is tried, so text or a key result from an
        ' earlier check cannot carry over into this one.
        GeneralLicStatus = ""
        USBkeyFound = False
        ' In license mode 3 the remote result is returned even when it is False, so no local
        ' source is tried in that mode.
        If DXremote.LicenseMode = 3 Then 'Then go remote straight
            CheckSoilSpecial = CheckRemote()
            Exit Function
        End If

        ' The function's return value starts as False, so this block always runs. It builds a
        ' fresh ProtectionHelper with demoUPW before the first status check.
        If CheckSoilSpecial = False Then
            _protectionHelper = New ProtectionHelper(demoUPW)
            CheckSoilSpecial = CheckCurrentUSBstatus(GeneralLicStatus)
        End If
        ' A second status call gives the check one more chance when the first one returned False.
        If CheckSoilSpecial = False Then
            CheckSoilSpecial = CheckCurrentUSBstatus(GeneralLicStatus)
        End If

        If SKipSWCHK = False Then
            If CheckSoilSpecial = False Then
                ' Any exception raised on the native call path is swallowed. The result stays
                ' False and the caller sees no license.
                Try
                    CheckSoilSpecial = CheckEcense()
                Catch ex As Exception

                End Try
                ' Only a successful software activation replaces the status text and passes it to
                ' SetLicReportStrings with 0. A failure keeps whatever the USB checks wrote.
                If CheckSoilSpecial = True Then
                    GeneralLicStatus = "Software based activation is on" & vbNewLine
                    SetLicReportStrings(GeneralLicStatus, 0)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Runs the same USB sequence as CheckSoilSpecial without the remote or software paths, so
    ''' LicenseMode and SKipSWCHK have no effect here.
    ''' </summary>
    Public Function CheckSoilSpecialUBonly() As Boolean ' checks only UB and not ecense
        GeneralLicStatus = ""
        USBkeyFound = False
        If CheckSoilSpecialUBonly = False Then
            _protectionHelper = New ProtectionHelper(demoUPW)
            CheckSoilSpecialUBonly = CheckCurrentUSBstatus(GeneralLicStatus)
        End If
        If CheckSoilSpecialUBonly = False Then
            CheckSoilSpecialUBonly = CheckCurrentUSBstatus(GeneralLicStatus)
        End If
    End Function


    ''' <summary>
    ''' Reads the activation struct from the native library and maps it onto the Enable flags. A
    ''' struct with protection method 0 and demo mode active takes the demo branch and returns
    ''' there. Any other struct returns True only when application status is 1, and each flag then
    ''' comes from one feature byte.
    ''' </summary>
    Public Function CheckEcense() As Boolean
        Dim Pcgi As New AltPcgi
        Dim MyInterface As New AltPcgi.PCG_INTERFACE_STRUCT

        ' GetInterfaceData fills the struct, and CheckDemoLimitations then receives the same
        ' struct by reference, so the fields read below are what the second call leaves in it. If
        ' the library cannot be resolved, both calls return -1 and the struct keeps its default
        ' values.
        Dim rc As Integer = AltPcgi.GetInterfaceData(MyInterface)
        Dim RC2 As Integer = AltPcgi.CheckDemoLimitations(MyInterface)
        ' Check if this is a demo mode
        Select Case (MyInterface.PCGI_ProtectionMethod.ToString)
            Case "0"
                ' The UInt32 field is compared numerically with the literal, so a stored value of
                ' 1 selects the demo branch.
                If MyInterface.PCGI_DemoModeActive = "1" Then
                    ' With demo days left, every module flag and GeneralDemoMode are switched on
                    ' and the result is True. IsFixedLanguageCN is not touched by either demo
                    ' branch.
                    If MyInterface.PCGI_DemoDaysLeft > 0 Then
                        CheckEcense = True
                        EnableSlopeItems = True
                        EnableCostItems = True
                        EnableFrame3Dcalcs = True
                        GeneralDemoMode = True
                        Enable_RT_Wall = True
                        Enable_DXF = True
                        Enable_BuildingDamage = True
                        Enable_FEM = True
                        Enable_HOLO = True
                        Enable_PILE_ABUTMENTS = True
                        Enable_SoilEst = True
                        EnableSteelConnections = True
                        EnableQuayModule = True
                        EnableMonitoring = True
                        EnableTunnelSettlement = True
                    Else
                        EnableSlopeItems = False
                        EnableCostItems = False
                        EnableFrame3Dcalcs = False
                        GeneralDemoMode = False
                        Enable_DXF = False
                        Enable_RT_Wall = False
                        Enable_BuildingDamage = False
                        Enable_FEM = False
                        Enable_HOLO = False
                        Enable_PILE_ABUTMENTS = False
                        Enable_SoilEst = False
                        EnableSteelConnections = False
                        EnableQuayModule = False
                        EnableMonitoring = False
                        EnableTunnelSettlement = False
                    End If
                    ' Returning here skips both the feature bytes and the VersionIsQuayWallOnly
                    ' override below.
                    Exit Function
                End If
            Case "1"
            Case Else
        End Select

        ' Status 1 is the only value treated as licensed. The feature bytes are still applied
        ' below when the result is False, so flags can be on while the function reports no
        ' license.
        Select Case (MyInterface.PCGI_ApplicationStatus.ToString)
            Case "1"
                CheckEcense = True
            Case Else
                CheckEcense = False
        End Select

        ' Feature bytes 0 to 14 map to the same indexes that CheckRemote passes to ModuleIsActive,
        ' and byte 15 of the 16-byte array is never read. A byte equal to 1 enables its module and
        ' any other value disables it. For example, bytes 1, 0, 1 give slope on, cost off and 3D
        ' frame on.
        If MyInterface.PCGI_Features(0) = "1" Then
            EnableSlopeItems = True
        Else
            EnableSlopeItems = False
        End If
        If MyInterface.PCGI_Features(1) = "1" Then
            EnableCostItems = True
        Else
            EnableCostItems = False
        End If
        If MyInterface.PCGI_Features(2) = "1" Then
            EnableFrame3Dcalcs = True
        Else
            EnableFrame3Dcalcs = False
        End If


        If MyInterface.PCGI_Features(3) = "1" Then
            Enable_RT_Wall = True
        Else
            Enable_RT_Wall = False
        End If
        If MyInterface.PCGI_Features(4) = "1" Then
            Enable_DXF = True
        Else
            Enable_DXF = False
        End If
        If MyInterface.PCGI_Features(5) = "1" Then
            Enable_BuildingDamage = True
        Else
            Enable_BuildingDamage = False
        End If
        If MyInterface.PCGI_Features(6) = "1" Then
            Enable_FEM = True
        Else
            Enable_FEM = False
        End If
        If MyInterface.PCGI_Features(7) = "1" Then
            Enable_HOLO = True
        Else
            Enable_HOLO = False
        End If

        ' Byte 8 drives the fixed-language flag rather than a calculation module, matching
        ' ModuleIsActive(8) in CheckRemote.
        If MyInterface.PCGI_Features(8) = "1" Then
            IsFixedLanguageCN = True
        Else
            IsFixedLanguageCN = False
        End If
        If MyInterface.PCGI_Features(9) = "1" Then
            Enable_PILE_ABUTMENTS = True
        Else
            Enable_PILE_ABUTMENTS = False
        End If
        If MyInterface.PCGI_Features(10) = "1" Then
            Enable_SoilEst = True
        Else
            Enable_SoilEst = False
        End If
        If MyInterface.PCGI_Features(11) = "1" Then
            EnableQuayModule = True
        Else
            EnableQuayModule = False
        End If
        If MyInterface.PCGI_Features(12) = "1" Then
            EnableSteelConnections = True
        Else
            EnableSteelConnections = False
        End If
        If MyInterface.PCGI_Features(13) = "1" Then
            EnableMonitoring = True
        Else
            EnableMonitoring = False
        End If
        If MyInterface.PCGI_Features(14) = "1" Then
            EnableTunnelSettlement = True
        Else
            EnableTunnelSettlement = False
        End If

        ' This runs after the feature bytes, so a quay-wall-only build gets these two modules
        ' whatever bytes 3 and 11 said. It does not run on the demo path.
        If VersionIsQuayWallOnly = True Then
            Enable_RT_Wall = True
            EnableQuayModule = True
        End If
    End Function

    ''' <summary>
    ''' Looks for NETSETTINGS.txt first in the temporary-files folder under the documents folder,
    ''' then in ParentDirectory. Returns True once a file gives a non-empty server name and port on
    ''' its first two lines.
    ''' </summary>
    Public Function TempNetSettings() As Boolean
        Dim tmpfileName As String
        ' The path is built by plain concatenation, so TemporaryFilesDirectory must end with a
        ' path separator or the file name is joined onto the folder name.
        tmpfileName = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory & "NETSETTINGS.txt"
        TempNetSettings = False
        If My.Computer.FileSystem.FileExists(tmpfileName) Then

            Try
                ' File number 155 is used directly, so no other code may hold that number open
                ' while this runs. A file with fewer than two lines makes LineInput read past the
                ' end and throw, and the Catch leaves the result False.
                FileOpen(155, tmpfileName, OpenMode.Input)
                ServerNameGLOBAL = LineInput(155)
                ServerPortGLOBAL = LineInput(155)
                If ServerNameGLOBAL <> "" And ServerPortGLOBAL <> "" Then
                    TempNetSettings = True
                End If
            Catch ex As Exception

            End Try
            ' Placed outside the Try so the file number is released whether the read succeeded or
            ' failed.
            FileClose(155)

        End If

        ' The fallback file is read only when the first gave no usable pair. The shared name and
        ' port may still hold partial values from the first file until they are overwritten here.
        If TempNetSettings = False Then
            ' ParentDirectory is concatenated directly, so it must end with a path separator.
            tmpfileName = ParentDirectory & "NETSETTINGS.txt"
            If My.Computer.FileSystem.FileExists(tmpfileName) Then

                Try
                    FileOpen(155, tmpfileName, OpenMode.Input)
                    ServerNameGLOBAL = LineInput(155)
                    ServerPortGLOBAL = LineInput(155)
                    If ServerNameGLOBAL <> "" And ServerPortGLOBAL <> "" Then
                        TempNetSettings = True
                    End If
                Catch ex As Exception

                End Try
                FileClose(155)

            End If

        End If

    End Function

    ''' <summary>
    ''' Loads stored remote credentials, asks for them if any are missing, then requests a license
    ''' and copies module states 0 to 14 into the Enable flags. Returns False when the setup dialog
    ''' is cancelled or no license is obtained. In both cases the Enable flags are left as they
    ''' were.
    ''' </summary>
    Public Function CheckRemote() As Boolean
        DXremote.ReadFromFile() 'get local copy
        ' Holding Caps Lock here reopens the setup dialog even when credentials are already
        ' stored, which lets the user change them.
        If My.Computer.Keyboard.CapsLock Then
            LaunchDXremote()
            'caps lock on launches dialog again
        End If
        ' An empty user name, password or activation code on its own is enough to show the dialog.
        If DXremote.UserName = "" Or DXremote.Pass = "" Or DXremote.actCode = "" Then
            'need to setup a local copy
            Dim nfrm As New FRM_RemoteDX(DXremote)
            ' A getVals result of False means the dialog closed without values, and the caller
            ' gets False with no module flags changed.
            If nfrm.getVals = False Then
                'well we tried...
                'now what? do the normal user thing
                'which is to show the normal licencing menu when the main form loads
                'we could insist I think, so lets just insist.
                Return False
            Else
                ' Values are written to the local file only when StoreB is set. Otherwise nothing
                ' is saved.
                If nfrm.StoreB = True Then
                    DXremote.SaveToFile()
                End If
            End If
        End If

        ' This is the step that checks with the server, and all module flags below come from its
        ' result.
        Dim GoodLicense As Boolean = DXremote.GetLicense() 'load a local copy, then check with the server

        If GoodLicense = False Then
            'well, nothing more we can do...
            GeneralLicStatus = "License cannot be obtained"
            Return False
        Else
            GeneralLicStatus = "Remote license obtained"
            ' Indexes 0 to 14 match the feature-byte indexes used by CheckEcense, so each module
            ' keeps the same number on both paths.
            EnableSlopeItems = DXremote.ModuleIsActive(0)
            EnableCostItems = DXremote.ModuleIsActive(1)
            EnableFrame3Dcalcs = DXremote.ModuleIsActive(2)
            Enable_RT_Wall = DXremote.ModuleIsActive(3)
            Enable_DXF = DXremote.ModuleIsActive(4)
            Enable_BuildingDamage = DXremote.ModuleIsActive(5)
            Enable_FEM = DXremote.ModuleIsActive(6)
            Enable_HOLO = DXremote.ModuleIsActive(7)
            IsFixedLanguageCN = DXremote.ModuleIsActive(8)
            Enable_PILE_ABUTMENTS = DXremote.ModuleIsActive(9)
            Enable_SoilEst = DXremote.ModuleIsActive(10)
            EnableQuayModule = DXremote.ModuleIsActive(11)
            EnableSteelConnections = DXremote.ModuleIsActive(12)
            EnableMonitoring = DXremote.ModuleIsActive(13)
            EnableTunnelSettlement = DXremote.ModuleIsActive(14)
            ' Each module adds one line to the status text in the form "Name: IsActiveText", after
            ' the "Remote license obtained" header.
            For Each M As ModuleCondition In DXremote.Modules

                GeneralLicStatus &= vbNewLine & M.Name & ": " & M.IsActiveText
            Next
            Return GoodLicense
        End If


    End Function
    ''' <summary>
    ''' Shows the remote setup dialog and saves the entered values only when the dialog returned
    ''' values and StoreB is set. A cancelled dialog leaves the stored file unchanged.
    ''' </summary>
    Public Sub LaunchDXremote()
        Dim nfrm As New FRM_RemoteDX(DXremote)
        If nfrm.getVals = False Then
            'well we tried...
            Exit Sub
        Else
            If nfrm.StoreB = True Then
                DXremote.SaveToFile()
            End If
        End If
    End Sub

    ' Alternative PCGI (The on available in the DLL suffers from serious bug)
    Public Class AltPcgi


        ' Here we specify the dll that holds the protection functions
        Const INTERFACE_DLL As String = "iDLL64.DLL"

        ''IMPORTANT - source must use proper iDLL "bits" -
        ''also visual studio possibly must be set to 64 BIT

#Region " Definitions "
        ' Alternative interfaces use enumerations to communicate with PCG4 Interface
        Private Delegate Function GetAltFunctionAddress(ByVal functionID As Integer) As IntPtr

        ' Here we define the ENUM list of functions available in PCG4 Interface
        Enum FunctionID As Integer
            ''' <summary>
            ''' These numbers are what the native resolver receives to pick a function, so each must
            ''' keep exactly this value. GetAlternateInterfaceFunction passes them as plain
            ''' integers.
            ''' </summary>
            GetInterfaceData = 1
            UpdateCustomCounters = 2
            UnlockApplication = 3
            RemoveLicense = 4
            TransferLicense = 5
            ExtendLicense = 6
            CheckDemoLimitations = 7
            CheckLimitedLicense = 8
            FreeAppInstance = 9
            CountActiveInstances = 10
            CountActiveNetworkSeats = 11
            SetLicenseValidityPeriod = 12
            SetSerialNumber = 13
            InvalidateSerialNumber = 14
            LoadActivationFile = 15
            CheckForUsbDrive = 16
        End Enum
        ' Return code informs about the status of the function being called
        Enum ReturnCodes As Integer
            ''' <summary>
            ''' Codes returned by the native functions, which ReturnMessage turns into text. The
            ''' wrappers below add their own -1 when a function cannot be resolved, and that value
            ''' is outside this list.
            ''' </summary>
            PCGI_STATUS_OK = 0
            ''' <summary>
            ''' Returned when PCGI_Size does not match the layout the library expects, which is why
            ''' every struct wrapper sets PCGI_Size before calling.
            ''' </summary>
            PCGI_ERROR_WRONG_STRUCTURE_SIZE = 1
            PCGI_ERROR_INVALID_ACTIVATION_CODE = 2
            PCGI_ERROR_ALREADY_UNLOCKED = 3
            PCGI_SUCCESS_APPLICATION_UNLOCKED = 4
            PCGI_SUCCESS_DEMO_EXTENDED = 5
            PCGI_ERROR_DEMO_CANT_BE_EXTENDED = 6
            PCGI_UNKNOWN_ERROR = 7
            PCGI_ERROR_LICENSE_CANT_BE_REMOVED = 8
            PCGI_ERROR_APPLICATION_IS_LOCKED = 9
            PCGI_ERROR_TRANSFER_IMPOSSIBLE = 10
            PCGI_ERROR_LICENSE_EXTENSION_ERROR = 11
            PCGI_ERROR_LIMITED_LICENSE_DISABLED = 12
            PCGI_ERROR_LICENSE_EXTENSION_DISABLED = 13
            PCGI_ERROR_INVALID_EXTENSION_PERIOD = 14
            PCGI_ERROR_EVALUATION_PERIOD_EXPIRED = 15
            PCGI_ERROR_LICENSE_EXPIRED = 16
            PCGI_ERROR_DEMO_MODE_DISABLED = 17
            PCGI_ERROR_LICENSE_UPDATE_DISABLED = 18
            PCGI_ERROR_INVALID_VALIDITY_PERIOD = 19
            PCGI_ERROR_SERIAL_NUMBERS_DISABLED = 20
            PCGI_ERROR_INVALID_SERIAL_NUMBER = 21
            PCGI_ERROR_ACTIVATION_FILE_DISABLED = 22
            PCGI_ERROR_ACTIVATION_FILE_ERROR = 23
            PCGI_ERROR_WRONG_PROTECTION_METHOD = 24
            PCGI_ERROR_USB_DRIVE_MISSING = 25
        End Enum

        ''' <summary>
        ''' Byte-packed sequential layout keeps the managed struct aligned field for field with the
        ''' native one. Reordering, resizing or adding a field changes Marshal.SizeOf and breaks
        ''' every call that passes the struct.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=1)>
        Structure PCG_INTERFACE_STRUCT
            ''' <summary>
            ''' Stamped by the wrappers with Marshal.SizeOf of the whole struct before each call.
            ''' </summary>
            Public PCGI_Size As UInt32
            ''' <summary>
            ''' ByValTStr fields are fixed-length character buffers held inside the struct, not
            ''' pointers, and their SizeConst values add up to part of the total size.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=44)> Public PCGI_ApplicationName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=52)> Public PCGI_UserName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=104)> Public PCGI_UserAddress As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=104)> Public PCGI_UserCompany As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=52)> Public PCGI_UserCustomInfo1 As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=52)> Public PCGI_UserCustomInfo2 As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=52)> Public PCGI_UserCustomInfo3 As String
            Public PCGI_ProtectionMethod As UInt32
            Public PCGI_SiteCode As UInt32
            Public PCGI_MachineID01 As UInt16
            Public PCGI_MachineID02 As UInt16
            Public PCGI_MachineID03 As UInt16
            Public PCGI_MachineID04 As UInt16
            Public PCGI_NextSiteCode As UInt32
            Public PCGI_NextMachineID01 As UInt16
            Public PCGI_NextMachineID02 As UInt16
            Public PCGI_NextMachineID03 As UInt16
            Public PCGI_NextMachineID04 As UInt16
            Public PCGI_ApplicationStatus As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=200)> Public PCGI_ActivationCode As String
            Public PCGI_SerialNumbersEnabled As UInt32
            Public PCGI_SerialNumberSet As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=24)> Public PCGI_SerialNumber As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=16)> Public PCGI_SerialNumberFeatures As String
            ''' <summary>
            ''' Sixteen single-byte flags. CheckEcense reads indexes 0 to 14.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16, arraysubtype:=UnmanagedType.U1)> Public PCGI_Features() As Byte
            ''' <summary>
            ''' Ten UInt32 counters, which UpdateCustomCounters sends to the library together with
            ''' the rest of the struct.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10, arraysubtype:=UnmanagedType.U4)> Public PCGI_Counters() As UInt32
            Public PCGI_DemoModeActive As UInt32
            Public PCGI_DemoDaysLeft As UInt32
            Public PCGI_DemoUsesLeft As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_DemoFixedStartDate As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_DemoFixedExpDate As String
            Public PCGI_LimitedLicenseActive As UInt32
            Public PCGI_LimitedLicenseDaysLeft As UInt32
            Public PCGI_LimitedLicenseUsesLeft As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_LimLicFixedStartDate As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_LimLicFixedExpDate As String
            Public PCGI_MaxAppInstances As UInt32
            Public PCGI_MaxNetworkSeats As UInt32
            Public PCGI_NetCfgFileLoaded As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_NetCfgStartDate As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_NetCfgExpDate As String
            Public PCGI_UpdateID As UInt32
            Public PCGI_UpdatesPolicyDays As UInt32
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_UpdatesPolicyStart As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=12)> Public PCGI_UpdatesPolicyEnd As String
            Public PCGI_DemoTimer As UInt32
            Public PCGI_DemoTimerLimit As UInt32
            Public PCGI_LicenseTransfers As UInt32
            ''' <summary>
            ''' Trailing reserved block. Its length counts toward the size reported in PCGI_Size.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=356)> Public PCGI_Reserved As String
        End Structure
#End Region

#Region "Alternative PCG Helper DLL calls"
        '-----------------------------------------------------------------------------
        ' Alternative PCGI Helper Dll calls
        '-----------------------------------------------------------------------------
        ' Here we define NECCECARY declarations that will handle PCGI Calls via windows API
        <DllImport("kernel32.dll", EntryPoint:="GetModuleHandle", CharSet:=CharSet.Ansi)>
        Private Shared Function GetModuleHandle(ByVal lpModuleName As String) As IntPtr
        End Function

        ''' <summary>
        ''' A Declare statement marshals the String procedure name as ANSI by default, which is the
        ''' form the Win32 export lookup takes.
        ''' </summary>
        Private Declare Function GetProcAddress Lib "kernel32.dll" _
        (ByVal mhandle As IntPtr, ByVal procedureName As String) As IntPtr

        ' Function to get a DELEGATE from the interface by supplying a functionID and function type 
        Private Shared Function GetAlternateInterfaceFunction(ByVal functionID As Integer, ByVal fType As Type) As [Delegate]

            'API call to obtain a handle for the libary
            Dim moduleHandle As IntPtr = GetModuleHandle(INTERFACE_DLL)
            ' GetModuleHandle only finds a DLL already loaded in this process and does not load
            ' it. If nothing has loaded the library yet, every wrapper returns its failure value.
            If moduleHandle = CType(0, IntPtr) Then
                ' Handle was not obtained
                Return Nothing
            End If

            ' API call to obtain alternate function address
            Dim getAddressFunction As IntPtr = GetProcAddress(moduleHandle, "I10")
            ' The resolver export is looked up by name, and without it no numbered function can be
            ' reached.
            If getAddressFunction = CType(0, IntPtr) Then
                Return Nothing                     ' Address was not obtained
            End If

            ' Delegate that will return function addresses for enumerated functions
            Dim GetFunctionAddress As GetAltFunctionAddress
            ' The resolver pointer is turned into a delegate that takes a function ID and returns
            ' that function's address.
            GetFunctionAddress =
                CType(Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(
                      getAddressFunction, GetType(AltPcgi.GetAltFunctionAddress)),
                      AltPcgi.GetAltFunctionAddress)

            ' Here we get the function address via delegate
            Dim faddress As IntPtr = GetFunctionAddress(functionID)
            ' An ID the library does not recognise gives a zero address, and the caller receives
            ' Nothing.
            If faddress = CType(0, IntPtr) Then
                Return Nothing
            End If

            ' Create a general delegate that will return our address in the function type
            Dim result As [Delegate]
            ' fType must be a delegate type whose signature and calling convention match the
            ' native function, and the caller casts the result back to that type.
            result = CType(Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(
                          faddress, fType), [Delegate])
            Return result
        End Function
#End Region

#Region "Complete Interfaces"
#Region "Interface Declarations"
        ' Here we declare the delegate for each of the alternative interfaces used with PCG4

        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_GetInterfaceData(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_UpdateCustomCounters(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_UnlockApplication(ByVal ActivationCode As String) As Integer
        ''' <summary>
        ''' RemovalCode is passed by reference so the library can write the removal code into the
        ''' caller's variable.
        ''' </summary>
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_RemoveLicense(ByRef RemovalCode As UInt32) As Integer
        ''' <summary>
        ''' A StringBuilder marshalled as LPStr gives the native side a writable ANSI buffer whose
        ''' size is the builder's capacity.
        ''' </summary>
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_TransferLicense(ByVal SiteCode As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal NewActivationCode As StringBuilder) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_ExtendLicense(ByVal ActivationCode As String) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_CheckDemoLimitations(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_CheckLimitedLicense(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_FreeAppInstance() As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_CountActiveInstances() As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_CountActiveNetworkSeats() As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_SetLicenseValidityPeriod(ByVal Period As Integer) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_SetSerialNumber(ByVal SerialNumber As String) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_InvalidateSerialNumber() As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_LoadActivationFile(ByVal ActivationFile As String) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall, charset:=CharSet.Ansi)>
        Private Delegate Function Alt_CheckForUsbDrive() As Integer
#End Region

#Region "Interface - subs"
        ' Here we have an actual interface code that will handle the passing the 2 enumeration
        '    1. functionID and
        '    2. passed struct 
        ' Get Interface data function

        Public Shared Function GetInterfaceData(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
            ' The size is set before the call so the library can check the layout against its own.
            pis.PCGI_Size = CType(System.Runtime.InteropServices.Marshal.SizeOf(pis), UInt32)
            Dim AltGetInterfaceData As Alt_GetInterfaceData = CType(GetAlternateInterfaceFunction(FunctionID.GetInterfaceData, GetType(AltPcgi.Alt_GetInterfaceData)), AltPcgi.Alt_GetInterfaceData)
            ' -1 means the function could not be resolved, which keeps it apart from the library's
            ' own codes 0 to 25.
            If AltGetInterfaceData Is Nothing Then Return -1

            ' pis is passed by reference, so whatever the library writes comes back in the
            ' caller's struct.
            Return AltGetInterfaceData(pis)
        End Function

        Public Shared Function UpdateCustomCounters(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
            ' The struct, including PCGI_Counters, goes to the library with the same size stamp as
            ' GetInterfaceData.
            pis.PCGI_Size = CType(System.Runtime.InteropServices.Marshal.SizeOf(pis), UInt32)
            Dim AltUpdateCustomCounters As Alt_UpdateCustomCounters = CType(GetAlternateInterfaceFunction(FunctionID.UpdateCustomCounters, GetType(AltPcgi.Alt_UpdateCustomCounters)), AltPcgi.Alt_UpdateCustomCounters)
            If AltUpdateCustomCounters Is Nothing Then Return -1

            Return AltUpdateCustomCounters(pis)
        End Function

        ''' <summary>
        ''' The activation code is passed as an ANSI string. Codes 2, 3 and 4 report an invalid
        ''' code, an already unlocked application and a successful unlock.
        ''' </summary>
        Public Shared Function UnlockApplication(ByVal ActivationCode As String) As Integer
            Dim AltUnlockApplication As Alt_UnlockApplication = CType(GetAlternateInterfaceFunction(FunctionID.UnlockApplication, GetType(AltPcgi.Alt_UnlockApplication)), AltPcgi.Alt_UnlockApplication)
            If AltUnlockApplication Is Nothing Then Return -1

            Return AltUnlockApplication(ActivationCode)
        End Function

        ''' <summary>
        ''' Returns the removal code as eight uppercase hex digits only when the library returns 0.
        ''' For example, a code of 255 becomes "000000FF". Any failure, including an unresolved
        ''' function, gives an empty string.
        ''' </summary>
        Public Shared Function RemoveLicense() As String
            Dim rmCode As UInt32 = 0
            Dim AltRemoveLicense As Alt_RemoveLicense = CType(GetAlternateInterfaceFunction(FunctionID.RemoveLicense, GetType(AltPcgi.Alt_RemoveLicense)), AltPcgi.Alt_RemoveLicense)
            If AltRemoveLicense Is Nothing Then Return ""

            Select Case AltRemoveLicense(rmCode)
                Case 0
                    Return rmCode.ToString("X8")
                Case Else
                    Return ""
            End Select

        End Function

        Public Shared Function TransferLicense(ByVal SiteCode As UInt32, ByRef NewActivationCode As String) As Integer
            ' The 200-character capacity matches the PCGI_ActivationCode field size and is the
            ' largest code the library can write back.
            Dim newLic As New StringBuilder(200)
            Dim AltTransferLicense As Alt_TransferLicense = CType(GetAlternateInterfaceFunction(FunctionID.TransferLicense, GetType(AltPcgi.Alt_TransferLicense)), AltPcgi.Alt_TransferLicense)
            If AltTransferLicense Is Nothing Then Return -1

            Dim rc As Integer = AltTransferLicense(SiteCode, newLic)
            ' NewActivationCode changes only on success. On any other code the caller's value is
            ' kept.
            If rc = 0 Then NewActivationCode = newLic.ToString
            Return rc
        End Function

        Public Shared Function ExtendLicense(ByVal ActivationCode As String) As Integer
            Dim AltExtendLicense As Alt_ExtendLicense = CType(GetAlternateInterfaceFunction(FunctionID.ExtendLicense, GetType(AltPcgi.Alt_ExtendLicense)), AltPcgi.Alt_ExtendLicense)
            If AltExtendLicense Is Nothing Then Return -1

            Return AltExtendLicense(ActivationCode)
        End Function

        ''' <summary>
        ''' Like GetInterfaceData, this can rewrite the struct passed in, and CheckEcense reads the
        ''' struct after this call.
        ''' </summary>
        Public Shared Function CheckDemoLimitations(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
            pis.PCGI_Size = CType(System.Runtime.InteropServices.Marshal.SizeOf(pis), UInt32)
            Dim AltCheckDemoLimitations As Alt_CheckDemoLimitations = CType(GetAlternateInterfaceFunction(FunctionID.CheckDemoLimitations, GetType(AltPcgi.Alt_CheckDemoLimitations)), AltPcgi.Alt_CheckDemoLimitations)
            If AltCheckDemoLimitations Is Nothing Then Return -1

            Return AltCheckDemoLimitations(pis)
        End Function

        ''' <summary>
        ''' Same size-stamp and by-reference pattern as the other struct wrappers.
        ''' </summary>
        Public Shared Function CheckLimitedLicense(ByRef pis As PCG_INTERFACE_STRUCT) As Integer
            pis.PCGI_Size = CType(System.Runtime.InteropServices.Marshal.SizeOf(pis), UInt32)
            Dim AltCheckLimitedLicense As Alt_CheckLimitedLicense = CType(GetAlternateInterfaceFunction(FunctionID.CheckLimitedLicense, GetType(AltPcgi.Alt_CheckLimitedLicense)), AltPcgi.Alt_CheckLimitedLicense)
            If AltCheckLimitedLicense Is Nothing Then Return -1

            Return AltCheckLimitedLicense(pis)
        End Function

        ''' <summary>
        ''' Takes no arguments. -1 still means unresolved, and any other value comes straight from
        ''' the library.
        ''' </summary>
        Public Shared Function FreeAppInstance() As Integer
            Dim AltFreeAppInstance As Alt_FreeAppInstance = CType(GetAlternateInterfaceFunction(FunctionID.FreeAppInstance, GetType(AltPcgi.Alt_FreeAppInstance)), AltPcgi.Alt_FreeAppInstance)
            If AltFreeAppInstance Is Nothing Then Return -1

            Return AltFreeAppInstance()
        End Function

        Public Shared Function CountActiveInstances() As Integer
            Dim AltCountActiveInstances As Alt_CountActiveInstances = CType(GetAlternateInterfaceFunction(FunctionID.CountActiveInstances, GetType(AltPcgi.Alt_CountActiveInstances)), AltPcgi.Alt_CountActiveInstances)
            If AltCountActiveInstances Is Nothing Then Return -1

            Return AltCountActiveInstances()
        End Function

        Public Shared Function CountActiveNetworkSeats() As Integer
            Dim AltCountActiveNetworkSeats As Alt_CountActiveNetworkSeats = CType(GetAlternateInterfaceFunction(FunctionID.CountActiveNetworkSeats, GetType(AltPcgi.Alt_CountActiveNetworkSeats)), AltPcgi.Alt_CountActiveNetworkSeats)
            If AltCountActiveNetworkSeats Is Nothing Then Return -1

            Return AltCountActiveNetworkSeats()
        End Function

        ''' <summary>
        ''' Code 19 reports a period the library rejects.
        ''' </summary>
        Public Shared Function SetLicenseValidityPeriod(ByVal Period As Integer) As Integer
            Dim AltSetLicenseValidityPeriod As Alt_SetLicenseValidityPeriod = CType(GetAlternateInterfaceFunction(FunctionID.SetLicenseValidityPeriod, GetType(AltPcgi.Alt_SetLicenseValidityPeriod)), AltPcgi.Alt_SetLicenseValidityPeriod)
            If AltSetLicenseValidityPeriod Is Nothing Then Return -1

            Return AltSetLicenseValidityPeriod(Period)
        End Function

        Public Shared Function SetSerialNumber(ByVal SerialNumber As String) As Integer
            Dim AltSetSerialNumber As Alt_SetSerialNumber = CType(GetAlternateInterfaceFunction(FunctionID.SetSerialNumber, GetType(AltPcgi.Alt_SetSerialNumber)), AltPcgi.Alt_SetSerialNumber)
            If AltSetSerialNumber Is Nothing Then Return -1

            Return AltSetSerialNumber(SerialNumber)
        End Function

        ''' <summary>
        ''' Takes no arguments and returns the library's code unchanged, or -1 if unresolved.
        ''' </summary>
        Public Shared Function InvalidateSerialNumber() As Integer
            Dim AltInvalidateSerialNumber As Alt_InvalidateSerialNumber = CType(GetAlternateInterfaceFunction(FunctionID.InvalidateSerialNumber, GetType(AltPcgi.Alt_InvalidateSerialNumber)), AltPcgi.Alt_InvalidateSerialNumber)
            If AltInvalidateSerialNumber Is Nothing Then Return -1

            Return AltInvalidateSerialNumber()
        End Function

        Public Shared Function LoadActivationFile(ByVal ActivationFile As String) As Integer
            Dim AltLoadActivationFile As Alt_LoadActivationFile = CType(GetAlternateInterfaceFunction(FunctionID.LoadActivationFile, GetType(AltPcgi.Alt_LoadActivationFile)), AltPcgi.Alt_LoadActivationFile)
            If AltLoadActivationFile Is Nothing Then Return -1

            Return AltLoadActivationFile(ActivationFile)
        End Function

        ''' <summary>
        ''' Code 25 reports that the required drive is not attached.
        ''' </summary>
        Public Shared Function CheckForUsbDrive() As Integer
            Dim AltCheckForUsbDrive As Alt_CheckForUsbDrive = CType(GetAlternateInterfaceFunction(FunctionID.CheckForUsbDrive, GetType(AltPcgi.Alt_CheckForUsbDrive)), AltPcgi.Alt_CheckForUsbDrive)
            If AltCheckForUsbDrive Is Nothing Then Return -1

            Return AltCheckForUsbDrive()
        End Function
#End Region
#End Region
#Region "Helper for return codes "
        ''' <summary>
        ''' Maps the 26 codes from 0 to 25 to text. Any other value, such as the wrappers' -1,
        ''' matches no case and returns Nothing. The argument is passed by reference but is never
        ''' changed.
        ''' </summary>
        Public Shared Function ReturnMessage(ByRef MyReturnCode As Integer) As String
            Select Case (MyReturnCode)
                Case 0
                    ReturnMessage = "Ok"
                Case 1
                    ReturnMessage = "Wrong structure size"
                Case 2
                    ReturnMessage = "invalid activation code "
                Case 3
                    ReturnMessage = "application is already unlocked"
                Case 4
                    ReturnMessage = "application successfully unlocked"
                Case 5
                    ReturnMessage = "demo period successfully extended"
                Case 6
                    ReturnMessage = "demo period can't be extended for this application"
                Case 7
                    ReturnMessage = "unknown error"
                Case 8
                    ReturnMessage = "license can't be removed"
                Case 9
                    ReturnMessage = "application is still in locked state"
                Case 10
                    ReturnMessage = "license can't be transferred error"
                Case 11
                    ReturnMessage = "license can't be extended"
                Case 12
                    ReturnMessage = "limited license is disabled via activation code"
                Case 13
                    ReturnMessage = "license extension feature is disabled"
                Case 14
                    ReturnMessage = "extension period is not valid (0-9999)"
                Case 15
                    ReturnMessage = "evaluation period has expired"
                Case 16
                    ReturnMessage = "license has expired"
                Case 17
                    ReturnMessage = "demo mode disabled"
                Case 18
                    ReturnMessage = "license update is disabled"
                Case 19
                    ReturnMessage = "invalid license validity period"
                Case 20
                    ReturnMessage = "serial numbers feature is disabled"
                Case 21
                    ReturnMessage = "invalid serial number"
                Case 22
                    ReturnMessage = "activation file feature is disabled"
                Case 23
                    ReturnMessage = "unable to find, load or process activation file"
                Case 24
                    ReturnMessage = "wrong protection method"
                Case 25
                    ReturnMessage = "USB protection: USB drive is not attached to computer"
            End Select
        End Function
#End Region
    End Class

End Module
