' Holds the shared key-found and network-check flags. It decides whether the key may be asked
' about network mode, based on a marker file in ParentDirectory or the cloud license mode.
Option Strict Off
Option Explicit On

Module MOD_Parameters
    Public USBkeyFound As Boolean
    Public PerformNetworkCheck As Boolean
    Public Function CheckIfNetworkCheckCanBePerformed() As Boolean
        ' Both extension spellings are tested so the marker is found on case-sensitive file
        ' systems too. File system errors are swallowed and leave the result False.
        Dim FileNameLocNET As String = ParentDirectory & "PerformNetworkCheck.TXT"
        Dim FileNameLoc_NET As String = ParentDirectory & "PerformNetworkCheck.txt"
        CheckIfNetworkCheckCanBePerformed = False
        Try
            If My.Computer.FileSystem.FileExists(FileNameLocNET) Then
                CheckIfNetworkCheckCanBePerformed = True
            End If
            If My.Computer.FileSystem.FileExists(FileNameLoc_NET) Then
                CheckIfNetworkCheckCanBePerformed = True
            End If
        Catch ex As Exception
        End Try
        'overwrite
        If MOD_DeepEXcloud.DXremote.LicenseMode = 2 Then  'network
            ' License mode 2 forces network checking even when no marker file exists.
            CheckIfNetworkCheckCanBePerformed = True
        End If

    End Function

End Module
