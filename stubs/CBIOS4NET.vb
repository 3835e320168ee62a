' Stand-in for CBIOS4NET, the hardware licence-key (Cryptobox) SDK: no key is ever found, whatever the settings.
Namespace CBIOS4NET

    ''' <summary>Raised by every call that needs a key; the stand-in has none.</summary>
    Public Class CBIOSException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Enum RAM
        RAM_DO_8B
    End Enum

    Public Enum CryptoboxLoginType
        LoginAsUser
    End Enum

    ''' <summary>Base of the local and network managers; a scan finds no box.</summary>
    Public MustInherit Class CryptoboxManager
        Public Function ScanBoxes() As BoxHandle()
            Return New BoxHandle() {}
        End Function
    End Class

    Public Class LocalCBManager
        Inherits CryptoboxManager
    End Class

    Public Class NetworkCBManager
        Inherits CryptoboxManager

        Public Sub Connect(serverName As String, port As UShort)
            Throw New CBIOSException("No key server found at " & serverName & ":" & port)
        End Sub

        Public Sub Disconnect()
        End Sub

        Public Function ScanNetwork(timeoutMs As Integer) As ServerInfo()
            Return New ServerInfo() {}
        End Function
    End Class

    Public Class ServerInfo
        Public Property Name As String
        Public Property ScanPort As UShort
        Public Property BoxCount As Integer
    End Class

    ''' <summary>Description of a key; no instance is ever handed out.</summary>
    Public MustInherit Class BoxInfo
        Public ReadOnly Property BoxName As UInteger
        Public ReadOnly Property DeveloperID As Integer
    End Class

    Public Class BoxHandle
        Inherits BoxInfo

        Friend Sub New()
        End Sub

        Public ReadOnly Property SerialNumber As Byte() = New Byte() {}

        Public Function Open(partition As UShort) As Cryptobox
            Throw New CBIOSException("No Cryptobox present")
        End Function
    End Class

    Public Class AppLicences
        Public ReadOnly Property NetLicences As Byte
    End Class

    Public Class Cryptobox
        Inherits BoxInfo
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub Login(loginType As CryptoboxLoginType, password As Object)
            Throw New CBIOSException("No Cryptobox present")
        End Sub

        Public Sub Logout()
        End Sub

        Public Function GetAppLicences() As AppLicences
            Throw New CBIOSException("No Cryptobox present")
        End Function

        Public Function CheckAppLicences() As AppLicences
            Throw New CBIOSException("No Cryptobox present")
        End Function

        Public Sub LockLicence()
            Throw New CBIOSException("No Cryptobox present")
        End Sub

        Public Sub UnlockLicence()
            Throw New CBIOSException("No Cryptobox present")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Groups data objects of a key; it never connects, as there is no key.</summary>
    Public Class Partition
        Private ReadOnly items As New List(Of DataObject)

        Public Sub Add(item As DataObject)
            items.Add(item)
        End Sub

        Public Function Connect(box As Object) As Boolean
            Return False
        End Function

        Public Sub Clear()
            items.Clear()
        End Sub
    End Class

    Public MustInherit Class DataObject
        Public ReadOnly Property Id As UShort
        Public ReadOnly Property Ram As RAM
        Public ReadOnly Property Offset As UInteger

        Protected Sub New(id As UShort, ram As RAM, offset As UInteger)
            Me.Id = id
            Me.Ram = ram
            Me.Offset = offset
        End Sub
    End Class

    Public Class DataObjectExpirationDateEx
        Inherits DataObject
        Public Sub New(id As UShort, ram As RAM, offset As UInteger)
            MyBase.New(id, ram, offset)
        End Sub

        Public Function Verify(password As Byte()) As Boolean
            Throw New CBIOSException("Data object not connected to a Cryptobox")
        End Function
    End Class

    Public Class CryptoDataObjectMemory
        Inherits DataObject
        Public Sub New(id As UShort, ram As RAM, offset As UInteger)
            MyBase.New(id, ram, offset)
        End Sub

        Public Function [Get](password As Byte()) As Byte()
            Throw New CBIOSException("Data object not connected to a Cryptobox")
        End Function
    End Class

    Public Class DataObjectMemory
        Inherits DataObject
        Public Sub New(id As UShort, ram As RAM, offset As UInteger)
            MyBase.New(id, ram, offset)
        End Sub

        Public Function GetMemory(count As Integer) As Byte()
            Throw New CBIOSException("Data object not connected to a Cryptobox")
        End Function
    End Class

End Namespace
