' Locates a hardware key, first on this machine and then over the network, and answers licensing
' questions from it. The constructor picks the partition and runs the search; the search stores
' the chosen manager in _cbManager and the matching box handle in _cBoxH. Every public check reads
' those two fields and returns False, 0, "" or Nothing when they are empty. Each call opens the
' partition, logs in, does one operation, then logs out and disposes the box. The exception is a
' network seat: lockLicense keeps the opened box in _box until releaseLicense logs it out.
Imports CBIOS4NET
Imports Microsoft.Win32

Public Class ProtectionHelper

    ''' <summary>
    ''' Shared by all instances and only ever cleared, by a successful lockLicense.
    ''' </summary>
    Public Shared firstRun As Boolean = True ' Permite controlar si se carga o recarga los datos de la BBDD

    Private _cbManager As CryptoboxManager
    Private _cBoxH As BoxHandle
    Private _box As Cryptobox
    Private _appName As String

    ''' <summary>
    ''' Anonymous type, so the constructor can only swap in another object with the same single Num
    ''' member; Num is the partition opened on every box.
    ''' </summary>
    Private _partition = New With {.Num = CUShort(102)}
    Private _password As String = "YOUR_DONGLE_PASSWORD"
    ''' <summary>
    ''' Developer ID a box must report in _checkBox before scanBoxes accepts it.
    ''' </summary>
    Private _dvid As Integer = 328384


    ''' <summary>
    ''' _appName is appended to this path, so each assembly keeps its own Server and Port values.
    ''' </summary>
    Private Const _registryString As String = "HKEY_CURRENT_USER\SOFTWARE\MARX Software Security\Application Data\AutoCrypt\Network\"
    ''' <summary>
    ''' SizeInBytes is the stride between module slots in checkModule and Id and Ram select the data
    ''' object in every read.
    ''' </summary>
    Private _do = New With {.Id = CUShort(&H1), .Ram = CBIOS4NET.RAM.RAM_DO_8B, .SizeInBytes = CUInt(&H8)} ' Data object asociado con nuestra aplicación.
    Public Enum Modules
        first
        second
        third
        fourth
        fifth
        sixth
    End Enum

    ''' <summary>
    ''' The registry subkey comes from the passed object's assembly name, or from the assembly of
    ''' this instance's type when none is given. The box search runs here, so the object is ready to
    ''' query once construction returns.
    ''' </summary>
    Public Sub New(Optional o As Object = Nothing)
        If Not IsNothing(o) Then
            _appName = o.GetType().Assembly.GetName().Name()
        Else
            _appName = Me.GetType().Assembly.GetName().Name()
        End If

        If VersionIsQuayWallOnly Then
            _partition = New With {.Num = CUShort(306)}
        End If

        selectBox()
    End Sub
    ''' <summary>
    ''' True only when the search ended on the network path, because searchLocal sets _cbManager
    ''' back to Nothing when no local box matches.
    ''' </summary>
    Public Function isNetworkBox() As Boolean
        If IsNothing(_cbManager) Then Return False
        If (TypeOf _cbManager Is NetworkCBManager) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the licence total from GetAppLicences; it returns 0 for a local box, with no box, or
    ''' when any CBIOSException is caught.
    ''' </summary>
    Public Function maxNetworkSeats() As Byte
        If IsNothing(_cbManager) Then Return 0
        If Not (TypeOf _cbManager Is NetworkCBManager) Then Return 0
        If IsNothing(_cBoxH) Then Return 0

        Dim seats As Byte = 0
        Try
            ' Open the Cryptobox
            Dim box As Cryptobox = _cBoxH.Open(_partition.Num)
            Try
                ' Login
                box.Login(CryptoboxLoginType.LoginAsUser, _password)

                seats = box.GetAppLicences.NetLicences

                ' Logout
                box.Logout()
            Catch B As CBIOSException
                ' Error!
                log(B.Message)
            Finally
                ' Clear resources
                box.Dispose()
            End Try
        Catch E As CBIOSException
            ' Error!
            log(E.Message)
        End Try
        Return seats
    End Function

    ''' <summary>
    ''' Same steps as maxNetworkSeats but reads CheckAppLicences, so it can return a different
    ''' count.
    ''' </summary>
    Public Function freeNetworkSeats() As Byte
        If IsNothing(_cbManager) Then Return 0
        If Not (TypeOf _cbManager Is NetworkCBManager) Then Return 0
        If IsNothing(_cBoxH) Then Return 0

        Dim seats As Byte = 0
        Try
            ' Open the Cryptobox
            Dim box As Cryptobox = _cBoxH.Open(_partition.Num)
            Try
                ' Login
                box.Login(CryptoboxLoginType.LoginAsUser, _password)

                seats = box.CheckAppLicences.NetLicences

                ' Logout
                box.Logout()
            Catch B As CBIOSException
                ' Error!
                log(B.Message)
            Finally
                ' Clear resources
                box.Dispose()
            End Try
        Catch E As CBIOSException
            ' Error!
            log(E.Message)
        End Try
        Return seats
    End Function


    ''' <summary>
    ''' Only tests that the search stored a handle; it does not contact the box again.
    ''' </summary>
    Public Function checkBox() As Boolean ' Protección: 
        If IsNothing(_cBoxH) Then Return False
        Return True
    End Function

    Public Function checkModule(password As Byte(), m As Modules) As Boolean
        If IsNothing(_cBoxH) Then Return False
        Dim offset As UInt32
        ' Maps each enum member to its slot index. Example: third gives 2, and 2 times 8 bytes
        ' gives byte offset 16.
        Select Case m
            Case Modules.first
                offset = 0
            Case Modules.second
                offset = 1
            Case Modules.third
                offset = 2
            Case Modules.fourth
                offset = 3
            Case Modules.fifth
                offset = 4
            Case Modules.sixth
                offset = 5
            Case Else
                Return False
        End Select
        offset = offset * _do.SizeInBytes
        Return checkModuleX(password, offset)
    End Function

    ''' <summary>
    ''' Logs in with the caller's password bytes, not _password. It returns True only if the
    ''' partition connects and the expiration-date object at this offset verifies; a caught
    ''' exception leaves it False.
    ''' </summary>
    Public Function checkModuleX(password As Byte(), offset As UInt32) As Boolean
        If IsNothing(_cBoxH) Then Return False
        Dim value As Boolean = False
        Try
            ' Open the Cryptobox
            Dim box As Object = _cBoxH.Open(_partition.Num)
            ' Create a Partition
            Dim c As New Partition()

            ' The data object has to be added to the partition before Connect so that it is bound
            ' to the opened box.
            Dim err As New CBIOS4NET.DataObjectExpirationDateEx(_do.Id, _do.Ram, offset)
            Try
                c.Add(err)

                ' Connect partition and cryptobox (PartitionStatus.Connected)
                If c.Connect(box) Then
                    ' Login
                    box.Login(CryptoboxLoginType.LoginAsUser, password)
                    If err.Verify(password) Then
                        value = True
                    End If
                    ' Logout
                    box.Logout()
                End If
            Catch B As CBIOSException
                ' Error!
                log(B.Message)
            Finally
                ' Release resources
                c.Clear()
                ' Clear resources
                box.Dispose()
            End Try
        Catch E As CBIOSException
            ' Error!
            log(E.Message)
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no handle or the partition does not connect. Otherwise it
    ''' decodes the first two bytes of the decrypted object as ASCII text.
    ''' </summary>
    Public Function checkDataObject(password As Byte(), offset As UInt32) As String
        If IsNothing(_cBoxH) Then Return checkDataObject
        ' Open the Cryptobox
        Dim box As Object = _cBoxH.Open(_partition.Num)
        ' Create a Partition
        Dim c As New Partition()
        Dim err As New CryptoDataObjectMemory(_do.Id, _do.Ram, offset)
        Try
            c.Add(err)

            ' Connect partition and cryptobox (PartitionStatus.Connected)
            If c.Connect(box) Then
                ' Login
                box.Login(CryptoboxLoginType.LoginAsUser, password)

                Dim bytes() As Byte = err.Get(password)

                checkDataObject = System.Text.Encoding.ASCII.GetString(bytes, 0, 2)

                ' Logout
                box.Logout()
            End If
        Catch B As CBIOSException
            ' Error!
            log(B.Message)
        Finally
            ' Release resources
            c.Clear()
            ' Clear resources
            box.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as checkDataObject, but it reads 16 raw bytes through DataObjectMemory and keeps
    ''' only the first two as ASCII.
    ''' </summary>
    Public Function checkStandardDataObject(password As Byte(), offset As UInt32) As String
        If IsNothing(_cBoxH) Then Return checkStandardDataObject
        ' Open the Cryptobox
        Dim box As Object = _cBoxH.Open(_partition.Num)
        ' Create a Partition
        Dim c As New Partition()
        Dim err As New DataObjectMemory(_do.Id, _do.Ram, offset)
        Try
            c.Add(err)

            ' Connect partition and cryptobox (PartitionStatus.Connected)
            If c.Connect(box) Then
                ' Login
                box.Login(CryptoboxLoginType.LoginAsUser, password)

                Dim bytes() As Byte = err.GetMemory(16)

                checkStandardDataObject = System.Text.Encoding.ASCII.GetString(bytes, 0, 2)

                ' Logout
                box.Logout()
            End If
        Catch B As CBIOSException
            ' Error!
            log(B.Message)
        Finally
            ' Release resources
            c.Clear()
            ' Clear resources
            box.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Formats the box name as eight upper-case hex digits, for example 255 becomes 0x000000FF.
    ''' </summary>
    Public Function boxName() As String ' Número de serie del USB
        If IsNothing(_cBoxH) Then Return ""
        Return String.Format("0x{0}", CType(_cBoxH, CBIOS4NET.BoxInfo).BoxName.ToString("X8"))
    End Function

    ''' <summary>
    ''' Local boxes win; the network is searched only when none matches and PerformNetworkCheck is
    ''' true.
    ''' </summary>
    Private Sub selectBox()
        If searchLocal() Then Exit Sub
        If PerformNetworkCheck Then searchNetwork()
    End Sub

    ''' <summary>
    ''' scanBoxes reads _cbManager, so the manager must be assigned before the scan.
    ''' </summary>
    Private Function searchLocal() As Boolean
        _cbManager = New LocalCBManager()
        If scanBoxes() Then Return True
        _cbManager = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Only for network boxes. On success the opened _box stays in the field so releaseLicense can
    ''' unlock the same seat. On failure both _box and _cBoxH are cleared, so later checks on this
    ''' instance return False.
    ''' </summary>
    Public Function lockLicense() As Boolean
        If IsNothing(_cbManager) Then Return False
        If Not (TypeOf _cbManager Is NetworkCBManager) Then Return False
        If IsNothing(_cBoxH) Then Return False
        Dim ret As Boolean = False
        Try
            _box = _cBoxH.Open(_partition.Num)
            Try
                _box.Login(CryptoboxLoginType.LoginAsUser, _password)

                _box.LockLicence()
                firstRun = False
                ret = True

            Catch B As CBIOSException
                log(B.Message)
            Finally
                _box.Logout()
                If Not ret Then
                    _box = Nothing
                    _cBoxH = Nothing
                End If
            End Try
        Catch E As CBIOSException
            log(E.Message)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Does nothing unless a prior lockLicense left _box set. _box is cleared even when the unlock
    ''' throws, so a second call exits early.
    ''' </summary>
    Public Sub releaseLicense()
        If IsNothing(_cbManager) Then Exit Sub
        If Not (TypeOf _cbManager Is NetworkCBManager) Then Exit Sub
        If IsNothing(_cBoxH) Then Exit Sub
        If IsNothing(_box) Then Exit Sub
        Dim ret As Boolean = False
        Try
            _box.Login(CryptoboxLoginType.LoginAsUser, _password)
            _box.UnlockLicence()
            ret = True
        Catch B As CBIOSException
            log(B.Message)
        Finally
            _box.Logout()
            _box = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds its own NetworkCBManager that disconnects on failure; it does not change the
    ''' _cbManager field. On success scanBoxes has already set _cBoxH.
    ''' </summary>
    Private Function connect(serverName As String, serverPort As String) As Boolean
        Dim _cbManager As New NetworkCBManager()
        Try
            ' UShort.Parse throws FormatException or OverflowException on a bad port, for example
            ' "70000", and only CBIOSException is caught here.
            _cbManager.Connect(serverName, UShort.Parse(serverPort))
            If Not scanBoxes(_cbManager) Then
                _cbManager.Disconnect()
            Else
                Return True
            End If
        Catch B As CBIOSException
            log(B.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Connects the manager the caller passes in, which searchNetwork uses to keep the connection
    ''' in _cbManager.
    ''' </summary>
    Private Function connect(serverName As String, serverPort As String, ByRef cbManager As NetworkCBManager) As Boolean
        Try
            cbManager.Connect(serverName, UShort.Parse(serverPort))
            If Not scanBoxes(cbManager) Then
                cbManager.Disconnect()
            Else
                Return True
            End If
        Catch B As CBIOSException
            log(B.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Both values must be present and non-empty. A read error counts as missing, and the port is
    ''' not read when the server name is empty.
    ''' </summary>
    Private Function searchRegistry(ByRef serverName As String, ByRef serverPort As String) As Boolean
        Dim key As String = ProtectionHelper._registryString + _appName
        Try
            serverName = Registry.GetValue(key, "Server", Nothing)
        Catch ex As Exception
            serverName = Nothing
        End Try
        If String.IsNullOrEmpty(serverName) Then Return False
        Try
            serverPort = Registry.GetValue(key, "Port", Nothing)
        Catch ex As Exception
            serverPort = Nothing
        End Try
        If String.IsNullOrEmpty(serverPort) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Requires _cbManager to already hold a NetworkCBManager, which searchNetwork sets up. It
    ''' waits 2000 in ScanNetwork, then tries servers in order and stops at the first one holding a
    ''' box with the right developer ID.
    ''' </summary>
    Private Function broadcast(ByRef serverName As String, ByRef serverPort As String) As Boolean
        Dim cbManager As NetworkCBManager = CType(_cbManager, NetworkCBManager)

        Dim serversInfo As ServerInfo() = cbManager.ScanNetwork(2000)
        Dim serversInfoItem As ServerInfo
        For Each serversInfoItem In serversInfo
            ' Servers reporting no boxes are skipped without a connection attempt.
            If CInt(serversInfoItem.BoxCount) = 0 Then
                Continue For
            End If
            If connect(serversInfoItem.Name, serversInfoItem.ScanPort.ToString()) Then
                serverName = serversInfoItem.Name
                serverPort = serversInfoItem.ScanPort.ToString()
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds the string one character per serial byte through Chr; it needs a handle, since _cBoxH
    ''' is read without a null check.
    ''' </summary>
    Public Function GetUSBserial() As String
        For Byte_Index As Integer = 0 To _cBoxH.SerialNumber.GetUpperBound(0)
            GetUSBserial &= Chr(_cBoxH.SerialNumber(Byte_Index))
        Next
    End Function
    ''' <summary>
    ''' Fallback order is registry, then broadcast, then a dialog. When TempNetSettings is true, the
    ''' global values only prefill the later steps because flag stays False. Any success is written
    ''' back to the registry, and total failure clears _cbManager so isNetworkBox reports False.
    ''' </summary>
    Private Function searchNetwork() As Boolean
        _cbManager = New NetworkCBManager()
        Dim flag As Boolean = False

        Dim serverName As String = Nothing
        Dim serverPort As String = Nothing

        If TempNetSettings() Then
            serverName = ServerNameGLOBAL
            serverPort = ServerPortGLOBAL
        Else
            If searchRegistry(serverName, serverPort) Then
                flag = connect(serverName, serverPort, _cbManager)
            End If
        End If

        If Not flag Then
            flag = broadcast(serverName, serverPort)
        End If
        If Not flag Then
            ' The dialog opens prefilled with whatever the earlier steps left in serverName and
            ' serverPort.
            flag = promptForServer(serverName, serverPort)
            If flag Then
                flag = connect(serverName, serverPort, _cbManager)
            End If
        End If

        If Not flag Then
            _cbManager = Nothing
        Else
            saveRegistry(serverName, serverPort)
        End If
        Return flag
    End Function

    ''' <summary>
    ''' Accepts the current _cBoxH only if the opened partition reports the expected developer ID.
    ''' The box is disposed before the comparison.
    ''' </summary>
    Private Function _checkBox() As Boolean
        Dim ret As Boolean = False
        Try
            Dim box As Cryptobox = _cBoxH.Open(_partition.Num)
            Dim dvid As Integer = CType(box, CBIOS4NET.BoxInfo).DeveloperID
            box.Dispose()
            If dvid = _dvid Then
                ret = True
            End If
        Catch B As CBIOSException
            log(B.Message)
        End Try
        Return ret
    End Function

    Private Sub log(s As String)
    End Sub

    ''' <summary>
    ''' The caller must set _cbManager first. Each candidate is stored in _cBoxH before _checkBox
    ''' because that method reads the field. A rejected candidate is cleared, so the field is
    ''' Nothing when nothing matches.
    ''' </summary>
    Private Function scanBoxes() As Boolean
        Try
            Dim bList As BoxHandle() = _cbManager.ScanBoxes()
            For Each b As BoxHandle In bList
                _cBoxH = b
                If _checkBox() Then
                    Return True
                End If

                _cBoxH = Nothing
            Next
        Catch B As CBIOSException
            log(B.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same loop as scanBoxes, but ScanBoxes is late-bound on the passed manager.
    ''' </summary>
    Private Function scanBoxes(ByRef cbManagerr As Object) As Boolean
        Try
            Dim bList As BoxHandle() = cbManagerr.ScanBoxes()
            For Each b As BoxHandle In bList
                _cBoxH = b
                If _checkBox() Then
                    Return True
                End If

                _cBoxH = Nothing
            Next
        Catch B As CBIOSException
            log(B.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The form is held as Object, so ServerName and ServerPort are resolved at run time.
    ''' Cancelling leaves the ByRef values untouched and returns False.
    ''' </summary>
    Private Function promptForServer(ByRef serverName As String, ByRef serverPort As String) As Boolean
        Dim frm As Object = New FRM_IP(serverName, serverPort)
        If DialogResult.OK = frm.ShowDialog() Then
            serverName = frm.ServerName
            serverPort = frm.ServerPort
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Write errors are swallowed, so a failed save only means the next start searches again.
    ''' </summary>
    Private Sub saveRegistry(serverName As String, serverPort As String)
        Dim key As String = ProtectionHelper._registryString & _appName
        Try
            Registry.SetValue(key, "Server", serverName)
            Registry.SetValue(key, "Port", serverPort)
        Catch ex As Exception
        End Try
    End Sub

End Class
