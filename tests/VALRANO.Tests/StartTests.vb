Imports System.Threading

' The tests share the program's global project and its windows, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's start (ModMain.Main) as a user runs it: the licence check answers "not licensed"
''' through the stand-ins (the cloud service refuses the stored log-in, no key is found), the program
''' goes on as an unlicensed copy, and the main window shows the project plan and its menu.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartRunsTheLicenceCheckAndOpensTheMainWindowUnlicensed()
        ' A stored log-in, so that the cloud check runs without asking for one.
        MOD_DeepEXcloud.DXremote.UserName = "user"
        MOD_DeepEXcloud.DXremote.Pass = "pass"
        MOD_DeepEXcloud.DXremote.actCode = "code"
        MOD_DeepEXcloud.DXremote.SaveToFile(ModMain.ParentDirectory & MOD_DeepEXcloud.DXremote.Fname)

        ' A fresh process starts with an empty global project.
        MOD_3D_Project.Project3D = New MOD_3D_Project.Project3D_Deep
        ModMain.MyMainForm = Nothing
        Dim Failure As Exception = Nothing
        Dim T As New Thread(Sub()
                                Try
                                    ModMain.Main()
                                Catch ex As Exception
                                    Failure = ex
                                End Try
                            End Sub)
        T.SetApartmentState(ApartmentState.STA)
        T.IsBackground = True ' a window left open ends with the test run
        T.Start()
        ' Mono shows the window's handle (IsHandleCreated) before it names the window's thread, and until
        ' then Invoke runs on the calling thread: wait until Invoke goes to the window's thread.
        Dim Deadline As Date = Now.AddSeconds(60)
        While (ModMain.MyMainForm Is Nothing OrElse Not ModMain.MyMainForm.InvokeRequired OrElse Not ModMain.MyMainForm.Visible) And Now < Deadline And Failure Is Nothing
            Thread.Sleep(2000)
            ' The refusal is shown in a message box: the user presses Enter.
            If ModMain.MyMainForm Is Nothing Then Process.Start("xdotool", "key Return").WaitForExit()
        End While
        Assert.Null(Failure)
        Dim Main As FormMainNew = ModMain.MyMainForm
        Assert.True(Main IsNot Nothing AndAlso Main.Visible, "the main window did not show")

        Assert.False(ModMain.Enable_FEM)
        Assert.False(ModMain.Enable_DXF)
        Assert.False(ModMain.EnableTunnelSettlement)
        Assert.False(ModMain.Enable_SoilEst)
        Assert.False(MOD_SteelConnectionInstance.EnableSteelConnections)
        Assert.True(ModMain.VersionDemo)
        Assert.Equal("License cannot be obtained", MOD_ecense.GeneralLicStatus)
        Dim MenuCount As Integer = CInt(Main.Invoke(Function() Main.MenuMain.Items.Count))
        Assert.True(MenuCount >= 5)
        Assert.NotNull(Main.PlanView)
        Assert.Equal(1, MOD_3D_Project.Project3D.DesignSections.Length)

        ' The demo copy refuses the DXF export with the program's own message, and no save dialog opens.
        Dim Export As ToolStripItem = CType(Main.MenuMain.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(I) I.Text.StartsWith("Export section DXF"))
        Main.BeginInvoke(Sub() Export.PerformClick())
        Dim Said As String = Nothing
        For k As Integer = 1 To 50
            Thread.Sleep(200)
            Said = CStr(Main.Invoke(Function()
                                        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                            If F.Visible AndAlso F IsNot Main Then F.Close() : Return F.Text
                                        Next
                                        Return Nothing
                                    End Function))
            If Said IsNot Nothing Then Exit For
        Next
        Assert.Equal(ModMain.MyProgName & ":  Module not activated", Said)
        Thread.Sleep(1000) ' the entry ends before the window closes

        Main.Invoke(Sub() Main.Close())
        Assert.True(T.Join(30000))
        ModMain.VersionDemo = False ' the other tests build their projects as a fresh process's globals hold them
    End Sub

End Class
