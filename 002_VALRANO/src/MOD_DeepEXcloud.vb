Imports System.IO


Module MOD_DeepEXcloud
    ''' <summary>
    ''' Module-wide instance whose constructor already builds the module list and product code, so
    ''' it can be used for GetLicense or ReadFromFile straight away.
    ''' </summary>
    Public DXremote As New DXremoteCheck
    ''' <summary>
    ''' Pairs a feature name with whether the last successful GetLicense enabled it.
    ''' </summary>
    Public Class ModuleCondition
        Public Name As String
        Public IsActive As Boolean
        Function IsActiveText() As String
            If IsActive = True Then Return "active"
            Return "disabled"
        End Function
    End Class

    Public Class DXremoteCheck
        ''' <summary>
        ''' Shared across instances and joined directly to Fname with no separator added, so it must
        ''' end with a path separator for the file to land inside the directory.
        ''' </summary>
        Public Shared GeneralDirectory As String
        Public Fname As String = "Remote.TXT"
        ''' <summary>
        ''' Defaults to the cloud mode, value 3, among the four mode constants below.
        ''' </summary>
        Public LicenseMode As Integer = LicenseMode_DeepEXcloud
        Public Const LicenseMode_PCguard As Integer = 0
        Public Const LicenseMode_USB As Integer = 1
        Public Const LicenseMode_NetworkUSB As Integer = 2
        Public Const LicenseMode_DeepEXcloud As Integer = 3

        Public CheckAtIntervals As Boolean
        ''' <summary>
        ''' 10 * 60.0 evaluates to the Double 600.0 and is stored as the Integer 600, which is ten
        ''' minutes.
        ''' </summary>
        Public IntervalSeconds As Integer = 10 * 60.0
        Public dcloud As New DeepExCloud.CloudServiceWrapper
        'user name
        Public UserName As String
        'Password
        Public Pass As String
        'Activation Code
        Public actCode As String

        Public OrderDate As DateTime
        Public TimeStamp As DateTime
        Public ProductCodeToMatch As String

        Public Modules As New List(Of ModuleCondition)

        Public IsNetWork As Integer

        Public DaysLeft As Integer
        ''' <summary>
        ''' Compared with DaysLeft in GetLicense: with the default 30, a DaysLeft of 29 triggers the
        ''' warning and a DaysLeft of 30 does not.
        ''' </summary>
        Public DaysWarning As Integer = 30

        Public SkipInitialSetting As Boolean = False
        Sub New()
            SetMods()

        End Sub
        ''' <summary>
        ''' Sends the stored credentials, decrypts the reply and splits it on the pipe character. A
        ''' reply whose first field is OK must carry a timestamp, an order date, a product code and
        ''' a comma-separated module list. Fields 5 and 6 optionally give the network flag and the
        ''' days left. The function returns True only when the product code matches
        ''' ProductCodeToMatch.
        ''' </summary>
        Function GetLicense() As Boolean
            Dim MyResponse = dcloud.Connect(UserName, Pass, actCode)
            MyResponse = dcloud.aes.DecryptString(MyResponse)
            Dim Resps As String() = MyResponse.Split("|")
            If Resps(0).ToUpper = "OK" Then
                ' Checked before fields 1 to 4 are read, so a short OK reply fails without an
                ' index error.
                If Resps.Length < 5 Then Return False
                ' When parsing fails, TryParse sets the field to DateTime.MinValue instead of
                ' throwing.
                DateTime.TryParse(Resps(1), TimeStamp)
                DateTime.TryParse(Resps(2), OrderDate)
                Dim ProductCode As String = Resps(3)
                If ProductCode <> ProductCodeToMatch Then Return False

                Dim lastrow As Integer = Resps.GetUpperBound(0)
                ' If field 5 or 6 is missing or not numeric, the exception is swallowed and
                ' DaysLeft keeps its earlier value. On a fresh instance that value is 0, which is
                ' below the default DaysWarning, so the warning is still raised.
                Try
                    IsNetWork = CInt(Resps(5))
                    DaysLeft = CInt(Resps(6))
                Catch ex As Exception

                End Try

                ' Names must match ModuleCondition.Name exactly, including case and spaces. For
                ' example, "FEM,DXF" enables only those two modules, and unknown names are
                ' ignored.
                Dim modz As String() = Resps(4).Split(",")
                Dim modenables As New List(Of String)
                If modz IsNot Nothing Then
                    For M As Integer = 0 To modz.Length - 1
                        modenables.Add(modz(M))
                    Next
                End If
                ' Clearing first makes the result reflect only this reply, so a module enabled by
                ' an earlier check is switched off if it is now absent.
                Call DeactAll()
                For Each m In Modules
                    If modenables.Contains(m.Name) Then
                        m.IsActive = True
                    End If
                Next
                If DaysLeft < DaysWarning Then
                    Call ModMain.LaunchDwarn(DaysLeft)

                End If
                Return True
            Else
                ' On a non-OK reply the third field is shown as the error text. If the reply has
                ' fewer than three fields, the index error is swallowed and no message appears.
                Try
                    MsgBox(Resps(2), vbOKOnly, MyProgName & ": License Error")
                Catch ex As Exception

                End Try
                Return False
            End If
        End Function
        Public Sub DeactAll()
            For Each m In Modules
                m.IsActive = False
            Next
        End Sub
        ''' <summary>
        ''' The list order fixes the indices used by ModuleIsActive, so inserting a name shifts the
        ''' index of every later entry.
        ''' </summary>
        Public Sub SetMods()
            ProductCodeToMatch = "DeepEX2022NET"
            If ModMain.VersionIsQuayWallOnly Then
                ProductCodeToMatch = "QuayWalls2022"
            End If
            ' Clearing first means repeated calls rebuild the list instead of duplicating it, and
            ' every entry starts inactive.
            Modules.Clear()
            Dim s As New List(Of String)
            s.Add("Slope")
            s.Add("Cost")
            s.Add("Frame")
            s.Add("GravityWalls")
            s.Add("DXF")
            s.Add("BuildingDamage")
            s.Add("FEM")
            s.Add("HoloDeepEX")
            s.Add("CN Language")
            s.Add("Pile Abutments")
            s.Add("SoilEstimation")
            s.Add("Quay Walls")
            s.Add("Steel Connections")
            s.Add("Monitoring")
            s.Add("Tunnel settlement")

            For Each v In s
                Modules.Add(New ModuleCondition With {.Name = v})
            Next
        End Sub

        Sub SaveToFile()
            SaveToFile(GeneralDirectory & Fname)
        End Sub
        ''' <summary>
        ''' Writes three encrypted lines in the order user name, password, activation code. An empty
        ''' value is stored as an encrypted single space so that ReadFromFile always finds three
        ''' lines, and WriteLine wraps each value in quotes.
        ''' </summary>
        Sub SaveToFile(ByRef MyFile As String)
            Try
                ' File number 181 is shared with ReadFromFile, so closing it first releases any
                ' handle left open. The error raised when nothing is open is ignored.
                FileClose(181)
            Catch ex As Exception

            End Try
            Try
                'set write file to record login
                FileOpen(181, MyFile, OpenMode.Output)
                If UserName <> "" Then
                    WriteLine(181, dcloud.aes.EncryptToString(UserName))
                Else
                    WriteLine(181, dcloud.aes.EncryptToString(" "))
                End If
                If Pass <> "" Then
                    WriteLine(181, dcloud.aes.EncryptToString(Pass))
                Else
                    WriteLine(181, dcloud.aes.EncryptToString(" "))
                End If
                If actCode <> "" Then
                    WriteLine(181, dcloud.aes.EncryptToString(actCode))
                Else
                    WriteLine(181, dcloud.aes.EncryptToString(" "))
                End If
                FileClose(181)
            Catch ex As Exception
                FileClose(181)
            End Try
        End Sub
        Sub ReadFromFile()
            If My.Computer.FileSystem.FileExists(GeneralDirectory & DXremote.Fname) Then
                Call ReadFromFile(GeneralDirectory & Fname)
            End If
        End Sub
        ''' <summary>
        ''' Reads the lines in the order SaveToFile wrote them and strips the quotes WriteLine
        ''' added.
        ''' </summary>
        Sub ReadFromFile(ByRef MyFile As String)
            Try
                FileClose(181)
            Catch ex As Exception

            End Try
            Try
                FileOpen(181, MyFile, OpenMode.Input)
                ' All three lines are read before any field is assigned, so a file with fewer than
                ' three lines throws here and leaves every credential unchanged.
                Dim v As String = LineInput(181)
                Dim b As String = LineInput(181)
                Dim c As String = LineInput(181)
                v = v.Replace("""", "")
                ' A line equal to a single space leaves its field unchanged; any other line
                ' replaces the field with its decrypted text.
                If v <> " " Then UserName = dcloud.aes.DecryptString(v)
                b = b.Replace("""", "")
                If b <> " " Then Pass = dcloud.aes.DecryptString(b)
                c = c.Replace("""", "")
                If c <> " " Then actCode = dcloud.aes.DecryptString(c)
                FileClose(181)
            Catch ex As Exception
                FileClose(181)
            End Try
        End Sub
        ''' <summary>
        ''' The index follows the SetMods order, so 0 is Slope and 14 is Tunnel settlement. An index
        ''' past the end, such as 15, returns False instead of throwing.
        ''' </summary>
        Function ModuleIsActive(ByRef Indx As Integer) As Boolean
            If Indx > Modules.Count - 1 Then Return False
            Return Modules(Indx).IsActive
        End Function

    End Class

End Module
