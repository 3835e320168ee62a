' Checks a design section against licensing modes before analysis, works out the minimum required
' wall sections for the left and right walls, and sends vertical soil stress calculation to the
' right routine. ExamineVersionLimitations counts each rule the section breaks and shows the
' collected messages in a text box and a message box. It returns that count, so any non-zero
' result means the model is not to be analysed. Exdmvrbychkfil sets VersionDemo, which
' ExamineVersionLimitations reads, so it only has an effect if it is called first.
' PerformAutoDesignLEM fills DS.ReqWall and DS.ReqWall_IsDetermined by wall index, with 0 for the
' left wall and 1 for the right wall.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VALRANO.ModGeneral
Imports VALRANO.MOD_SupportClass
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Walls

Imports VALRANO.MOD_SoilCodes

Imports VALRANO.MOD_Piles
Imports VALRANO.MOD_Anchors


Imports VALRANO.MOD_Materials
Imports VALRANO.xmlReadwrite

Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_StageClass

Imports VALRANO.MOD_RT_WALL
Imports VALRANO.MOD_Redesign

Imports VALRANO.MOD_Geofabric


Imports VALRANO.MODXMLReadWriteV2
Imports VALRANO.MOD_3D_Project

Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MODwater
Imports VALRANO.MODsoils
Imports VALRANO.MODprojectInfo
Imports VALRANO.ModBorings
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Checks run in three blocks: gravity-wall-only mode, limited version, then demo version. The
    ''' first two blocks leave as soon as they find anything, so only one block's messages are ever
    ''' shown. The demo block is skipped whenever gravity-wall-only mode is on.
    ''' </summary>
    Public Function ExamineVersionLimitations(ByRef DS As DesignSection, ByRef TXT_Msg As System.Windows.Forms.TextBox, ByRef P3 As Project3D_Deep) As Integer
        Dim i, nwall, N1Er As Integer
        ExamineVersionLimitations = 0
        Dim NZS As String
        ' In gravity-wall-only mode every wall must use the RT wall model and no support may
        ' exist. The loop runs from 0 to the value of GetNumberOfWalls inclusive.
        If Enable_RT_WallOnly Then
            nwall = DS.GetNumberOfWalls
            For i = 0 To nwall
                If Not DS.Staging(i).MyWall.UseRT_Wall Then
                    ExamineVersionLimitations += 1
                    NZS = NZS & "Wall: " & i & ", is not gravity wall. Only gravity wall model is activated." & vbCrLf
                    NZS = NZS & "Model will not be analysed." & vbCrLf
                End If
            Next i
            Try
                ' Count - 1 >= 0 holds for any non-empty collection. If reading Supports throws,
                ' the empty Catch adds nothing to the count.
                If (DS.Supports.Count - 1) >= 0 Then
                    ExamineVersionLimitations += 1
                    NZS = NZS & "Enabling only the gravity wall option does not allow use of supports & piles." & vbCrLf
                End If
            Catch ex As Exception

            End Try
            ' The text box and the message box get the same text. Leaving here skips the limited
            ' and demo checks.
            If ExamineVersionLimitations > 0 Then
                Call Update_TXTbox(TXT_Msg, NZS)
                Beep()
                MsgBox(NZS, , MyProgName & ": ONLY RETAINING WALL IS ENABLED. LICENSE LIMITATIONS.")
                Exit Function
            End If
        End If
        If EnableLimitedVersion Then
            NZS = ""
            ' ExamineLimitedVersion fills NZS by reference and returns True when the section
            ' exceeds the limited version. Here the text goes only to a message box, not to
            ' TXT_Msg.
            Dim limitedVer As Boolean = DS.ExamineLimitedVersion(NZS)
            If limitedVer = True Then
                ExamineVersionLimitations += 1
                MsgBox(NZS, , MyProgName & ":  Limited version")
                Exit Function
            End If
        End If


        If VersionDemo And Not Enable_RT_WallOnly Then
            ' The counter is already zero at this point, because both earlier blocks exit on any
            ' finding.
            ExamineVersionLimitations = 0
            ' The layer count comes from the boring that this section uses in the 3D project, so a
            ' second layer in that boring is enough to fail.
            If P3.Borings(DS.BoringIndex).Nlayers() > 1 Then
                ExamineVersionLimitations += 1

                ' This line assigns rather than appends, so the layer message starts the list and
                ' later checks add to it.
                NZS = "Demo version does not allow more than one soil layer." & vbCrLf
            End If
            Try


                ' Count - 1 > 1 means three or more supports. With three supports, this check and
                ' the later Count > 1 check both fire and give two lines. With two supports, only
                ' the later check fires.
                If (DS.Supports.Count - 1) > 1 Then
                    ExamineVersionLimitations += 1
                    NZS = NZS & "Demo version does not allow more than two supports." & vbCrLf
                End If
            Catch ex As Exception

            End Try

            If DS.Auto_Redesign_Supports = True Then
                ExamineVersionLimitations += 1
                NZS = NZS & "Demo version does not allow automatic support redesign." & vbCrLf
            End If

            If DS.Auto_Redesign_Wall = True Then
                ExamineVersionLimitations += 1
                NZS = NZS & "Demo version does not allow automatic wall redesign." & vbCrLf
            End If
            ' The toe embedment redesign flag is read from the section's DEEP_RED settings, not
            ' from DS itself.
            If DS.DEEP_RED.Use_Toe_FS = True Then
                ExamineVersionLimitations += 1
                NZS = NZS & "Demo version does not allow automatic toe embedment redesign." & vbCrLf
            End If
            Try


                ' If Buildings cannot be read, the exception is swallowed and this check adds
                ' nothing.
                If P3.Buildings.Count > 0 Then
                    ExamineVersionLimitations += 1
                    NZS = NZS & "Demo version does not allow use of 3D buildings" & vbCrLf
                End If
            Catch ex As Exception

            End Try
            Dim Ni As Integer
            Try


                ' Only the staging of wall 0 is scanned for soil code use, over stages 0 to
                ' GetNumberOfStages inclusive.
                Ni = DS.GetNumberOfStages
                For i = 0 To Ni
                    If DS.Staging(0).S(i).SoilCode_Use Then
                        ExamineVersionLimitations += 1
                        NZS = NZS & "Demo version does not allow use of soil code reduction factors." & vbCrLf
                        ' Leaving at the first stage that uses soil codes gives one message, not
                        ' one per stage. Label 13 also lies past the right-wall check, so when
                        ' soil codes are in use the two-wall message is not added.
                        GoTo 13
                    End If
                Next i

                If DS.UseRightWall Then
                    ExamineVersionLimitations += 1
                    NZS = NZS & "Demo version does not allow analysis with two walls." & vbCrLf
                End If
13:
            Catch ex As Exception

            End Try
            If DS.STAT_Use Then
                ExamineVersionLimitations += 1
                NZS = NZS & "Demo version does not allow statistical Monte Carlo Simulation." & vbCrLf
            End If
            Dim NW As Integer = DS.GetNumberOfWalls
            For i = 0 To NW
                ' Each wall whose WallType is 7 adds one to the count and one line to the message.
                Select Case DS.Staging(i).MyWall.WallType
                    Case 7
                        ExamineVersionLimitations += 1
                        NZS = NZS & "Demo version does not allow using gravity-retaining wall." & vbCrLf
                End Select
            Next i
            ' With one support neither condition holds. Any count of two or more adds this line.
            If DS.Supports.Count <> 0 Then
                If DS.Supports.Count() > 1 Then
                    ExamineVersionLimitations += 1
                    NZS = NZS & "Demo version does not more than one supports" & vbCrLf
                End If
            End If
            Dim ext, EXDepth As Double
            ' The depth limit is 15 when UnitSystem is 0 or 1 and 5 for any higher unit system.
            ' The message prints the limit with the unit text from ProjectInfo.UnitL.
            ext = 15
            If DS.ProjectInfo.UnitSystem > 1 Then
                ext = 5
            End If


            EXDepth = 0
            Dim nsi As Integer = DS.GetNumberOfStages()
            For i = 0 To nsi
                ' For each stage of wall 0, depth is the vertical gap between the last point of
                ' the left surface line and the first point of the right surface line, and the
                ' largest gap is kept. Example: left end Y 10 and right start Y 3 give a depth of
                ' 7. That fails when UnitSystem is 2 (limit 5) and passes when it is 1 (limit 15).
                EXDepth = Max(EXDepth, Abs(DS.Staging(0).S(i).SurfaceL(DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)).Y - DS.Staging(0).S(i).SurfaceR(0).Y))

            Next i
            If EXDepth > ext Then
                ExamineVersionLimitations += 1
                NZS = NZS & "Demo version does not allow excavation depth greater than " & Math.Round(ext, 3) & (DS.ProjectInfo.UnitL & vbCrLf)
            End If

            ' The same reporting as the gravity-wall block: text box, beep, then a message box
            ' listing every demo rule broken.
            If ExamineVersionLimitations > 0 Then
                Call Update_TXTbox(TXT_Msg, NZS)
                Beep()
                MsgBox(NZS, , MyProgName & ": DEMO VERSION LIMITATIONS")
                Exit Function
            End If

        Else
        End If
    End Function
    ''' <summary>
    ''' Demo mode turns on when a marker file exists in the TXTdata folder under ParentDirectory.
    ''' This sub never sets the flag to False, so an earlier True stays.
    ''' </summary>
    Public Sub Exdmvrbychkfil()
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\" & "Exdmvrbychkfil.txt") Then
            VersionDemo = True
        End If
    End Sub
    ''' <summary>
    ''' This sub uses the same marker-file rule as the demo check, here for the beta flag.
    ''' </summary>
    Public Sub Exbtvrbychkfil()
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\" & "Exbtvrbychkfil.txt") Then
            VersionBeta = True
        End If
    End Sub
    Public Sub Exextdmvrbychkfil()
        ' The marker file name here is not the sub name plus .txt: it drops the extra "Ex" that
        ' the sub name has.
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\" & "Extdmvrbychkfil.txt") Then
            VersionIsExtendedDEMO = True
        End If
    End Sub
    Public Sub ExCNvrbychkfil()

        ' Existence of the marker file fixes the language flag to True. Nothing here clears it.
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\" & "Excnvrbychkfil.txt") Then
            IsFixedLanguageCN = True
        End If


    End Sub

    ''' <summary>
    ''' For the left wall, and for the right wall when one exists, the current wall section is
    ''' copied into a working template and passed to Redesign_Wall_WithSupports with that wall's
    ''' stages and the shared supports. Its Boolean result goes into DS.ReqWall_IsDetermined, and on
    ''' True the template is copied into DS.ReqWall. Problems go to TXT_Up, TXT_Msg, the scratch
    ''' writer or a message box rather than being rethrown.
    ''' </summary>
    Public Sub PerformAutoDesignLEM(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef DEEP_REDtemp As DEEP_Redesign, ByRef CurrentSoilCodeIndex1 As Integer, ByRef TXT_Msg As System.Windows.Forms.TextBox, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim PI As MODprojectInfo.ProjectInformation

        Dim nsup, i As Integer
        Dim TEMPLSTR2 As String
        Dim tempWallL As Wall
        Dim WallTemplL As Wall
        ' Both branches make the same redesign call. The False branch also posts a progress line
        ' and catches a failure while copying the wall section.
        If DS.Auto_Redesign_Wall = True Then


            ' GetWallSection is outside any Try here, so an exception from it leaves this method.
            tempWallL = DS.GetWallSection(0, P3)
            MOD_Walls.CopyWallSection(tempWallL, WallTemplL, True)
            Try
                PI = DS.ProjectInfo
                ' If the redesign throws, the empty Catch leaves ReqWall_IsDetermined(0) at its
                ' previous value, and the next block acts on that value.
                DS.ReqWall_IsDetermined(0) = Redesign_Wall_WithSupports(DS.Staging(0).MyWall, DS.Staging(0).S, DS.Supports, DEEP_REDtemp, PI, 0, DS, CurrentSoilCodeIndex1, DS.Staging(0).Wres, WallTemplL, P3)

            Catch ex As Exception

            End Try
            Try


                If DS.ReqWall_IsDetermined(0) = True Then
                    ' WallTemplL holds the redesigned section after the call, and it is copied
                    ' into required-wall slot 0.
                    MOD_Walls.CopyWallSection(WallTemplL, DS.ReqWall(0), True)
                Else
                    TEMPLSTR2 = "Warning: Minimum structural required wall properties can not be determined." & vbCrLf

                    Call Update_TXTbox(TXT_Up, TEMPLSTR2)
                    TEMPLSTR2 = "DeepEX failed to find required embedment within project coordinates" & vbCrLf
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG("    " & TEMPLSTR2)
                    End If
                    Call Update_TXTbox(TXT_Msg, TEMPLSTR2)

                End If
            Catch ex As Exception
                ' The message text is looked up through lstr by index, and the full exception goes
                ' to a message box titled with that text.
                nsup = 5273
                TEMPLSTR2 = lstr(nsup) & vbCrLf
                Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                If MyScratch IsNot Nothing Then
                    MyScratch.WriteMSG("    " & TEMPLSTR2)
                End If
                MsgBox(ex.ToString, , TEMPLSTR2)
            End Try
        ElseIf DS.Auto_Redesign_Wall = False Then
            ' Calc_Message is a shared field on ModMain. It is overwritten here and read back for
            ' both the text box and the scratch writer.
            ModMain.Calc_Message = "Determining Minimum Required Wall Properties according to used standards for left wall." & vbCrLf
            Call Update_TXTbox(TXT_Up, Calc_Message)
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(Calc_Message)
            End If
            Try
                Try


                    tempWallL = DS.GetWallSection(0, P3)
                    CopyWallSection(tempWallL, WallTemplL, True)
                Catch ex As Exception
                    i = 5273
                    TEMPLSTR2 = lstr(i) & vbCrLf
                    Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG("    " & TEMPLSTR2)
                    End If
                    MsgBox(ex.ToString, , TEMPLSTR2)
                    ' Label 21 lies past the left-wall redesign and result copy, so a failed
                    ' section copy skips both. The right-wall step still runs afterwards.
                    GoTo 21
                End Try

                PI = DS.ProjectInfo

                ' As in the other branch, a throw here is swallowed, and the stored flag keeps its
                ' earlier value.
                DS.ReqWall_IsDetermined(0) = Redesign_Wall_WithSupports(DS.Staging(0).MyWall, DS.Staging(0).S, DS.Supports, DEEP_REDtemp, PI, 0, DS, CurrentSoilCodeIndex1, DS.Staging(0).Wres, WallTemplL, P3)

            Catch ex As Exception

            End Try
            Try
                Try
                    If DS.ReqWall_IsDetermined(0) = True Then
                        CopyWallSection(WallTemplL, DS.ReqWall(0), True)
                    Else
                        TEMPLSTR2 = "Minimum structural required wall properties can not be determined for left wall." & vbCrLf
                        Call Update_TXTbox(TXT_Up, TEMPLSTR2)
                        If MyScratch IsNot Nothing Then
                            MyScratch.WriteMSG(TEMPLSTR2)
                        End If
                        Call Update_TXTbox(TXT_Msg, TEMPLSTR2)

                    End If
                Catch ex As Exception
                    nsup = 5310
                    TEMPLSTR2 = lstr(nsup) & vbCrLf
                    Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG("    " & TEMPLSTR2)
                    End If
                    MsgBox(ex.ToString, , TEMPLSTR2)

                End Try
            Catch ex As Exception
                nsup = 5310
                TEMPLSTR2 = lstr(nsup) & vbCrLf
                Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                If MyScratch IsNot Nothing Then
                    MyScratch.WriteMSG("    " & TEMPLSTR2)
                End If
                MsgBox(ex.ToString, , TEMPLSTR2)

            End Try
21:
        End If

        ' The right wall uses index 1 and runs only when UseRightWall is set and GetNumberOfWalls
        ' is above zero.
        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
            If DS.Auto_Redesign_Wall = True Then
                ModMain.Calc_Message = "Auto redesign is performed for right wall" & vbCrLf
                Call Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then
                    MyScratch.WriteMSG("    " & Calc_Message)
                End If

                tempWallL = DS.GetWallSection(1, P3)
                ' WallTemplL is reused, overwriting the left template. That is harmless because
                ' the left result was already copied into ReqWall(0).
                CopyWallSection(tempWallL, WallTemplL, True)
                Try

                    PI = DS.ProjectInfo
                    ' A swallowed exception leaves ReqWall_IsDetermined(1) unchanged, and the
                    ' check below uses whatever it held.
                    DS.ReqWall_IsDetermined(1) = Redesign_Wall_WithSupports(DS.Staging(1).MyWall, DS.Staging(1).S, DS.Supports, DEEP_REDtemp, PI, 1, DS, CurrentSoilCodeIndex1, DS.Staging(1).Wres, WallTemplL, P3)

                Catch ex As Exception

                End Try
                Try
                    If DS.ReqWall_IsDetermined(1) = True Then
                        CopyWallSection(WallTemplL, DS.ReqWall(1), True)
                    Else
                        TEMPLSTR2 = "Minimum structural required wall properties can not be determined for right wall." & vbCrLf
                        Call Update_TXTbox(TXT_Up, TEMPLSTR2)
                        If MyScratch IsNot Nothing Then
                            MyScratch.WriteMSG("    " & TEMPLSTR2)
                        End If
                        Call Update_TXTbox(TXT_Msg, TEMPLSTR2)

                    End If
                Catch ex As Exception
                    nsup = 5274
                    TEMPLSTR2 = lstr(nsup) & vbCrLf
                    Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG("    " & TEMPLSTR2)
                    End If
                    MsgBox(ex.ToString, , TEMPLSTR2)

                End Try
            ElseIf DS.Auto_Redesign_Wall = False Then
                Try
                    Try
                        tempWallL = DS.GetWallSection(1, P3)
                        CopyWallSection(tempWallL, WallTemplL, True)
                    Catch ex As Exception
                        nsup = 5274
                        TEMPLSTR2 = lstr(nsup) & vbCrLf
                        Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                        If MyScratch IsNot Nothing Then
                            MyScratch.WriteMSG("    " & TEMPLSTR2)
                        End If
                        MsgBox(ex.ToString, , TEMPLSTR2)

                        ' A failed copy of the right wall section ends the whole method. The
                        ' left-wall work is already done by this point.
                        Exit Sub
                    End Try


                    PI = DS.ProjectInfo
                    Dim tempWindex As Integer = DS.Supports.Count - 1

                    DS.ReqWall_IsDetermined(1) = Redesign_Wall_WithSupports(DS.Staging(1).MyWall, DS.Staging(1).S, DS.Supports, DEEP_REDtemp, PI, 1, DS, CurrentSoilCodeIndex1, DS.Staging(1).Wres, WallTemplL, P3)

                Catch ex As Exception

                End Try

                Try
                    Try
                        If DS.ReqWall_IsDetermined(1) = True Then
                            CopyWallSection(WallTemplL, DS.ReqWall(1), True)
                        Else
                            TEMPLSTR2 = "Minimum structural required Right wall properties can not be determined for right wall." & vbCrLf
                            Call Update_TXTbox(TXT_Up, TEMPLSTR2)
                            If MyScratch IsNot Nothing Then
                                MyScratch.WriteMSG("    " & TEMPLSTR2)
                            End If
                            Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                        End If

                    Catch ex As Exception
                        nsup = 5274
                        TEMPLSTR2 = lstr(nsup) & vbCrLf
                        Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                        If MyScratch IsNot Nothing Then
                            MyScratch.WriteMSG("    " & TEMPLSTR2)
                        End If
                        MsgBox(ex.ToString, , TEMPLSTR2)

                    End Try
                Catch ex As Exception
                    nsup = 5274
                    TEMPLSTR2 = lstr(nsup) & vbCrLf
                    Call Update_TXTbox(TXT_Msg, TEMPLSTR2)
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG("    " & TEMPLSTR2)
                    End If
                    MsgBox(ex.ToString, , TEMPLSTR2)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The routine is chosen from three: the base routine when custom layer lines are off, the
    ''' RT-wall routine for RT walls with two or more layer lines, and otherwise separate left and
    ''' right calculations on borings built at the wall.
    ''' </summary>
    Public Sub Calculate_VerticalStresses_Soil(ByVal MyN As Integer, ByRef MyW As WallInstance, ByRef MyB As Boring, ByRef MyST As Stage, ByRef MyGWT As GroundWater, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef MyXML As MyXML_Result, ByRef MyWres As MOD_WallTemplate.WallResults, ByRef P3 As Project3D_Deep)
        Dim BB_leftside As Boring   'boring at face of wall left side
        Dim BB_rightside As Boring  'boring at face of wall right side

        If Not UseCustomLineMode Then
            ' Only this path uses the supplied boring MyB. The other paths build their own borings
            ' or use the RT wall data.
            Calculate_VerticalStresses_Soil_BASE(MyN, MyWres, MyB, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)
            Exit Sub
        End If


        If MyW.UseRT_Wall Then
            ' LayerLines.Count - 1 > 0 needs at least two layer lines. With fewer, an RT wall
            ' falls through to the side-boring path.
            If DS.LayerLines.Count - 1 > 0 Then
                RT_Wall_RecalSVE_BaseCustomLine(DS.Staging(Windex).RT_Wal, MyWres, MySoils, MyN, MyST, DS, Windex, MyW, P3)
                Exit Sub
            End If
        End If
        Dim TEMPSL As New SurfaceLine
        ' The left boring is built at the wall's X and the right boring at the X of the first
        ' right surface point. Both variables are declared without a value, so they rely on this
        ' call to assign them.
        TEMPSL.GenerateEquivalentBoringAtX(MyN, MyW.X, DS, BB_leftside, MySoils, P3)
        TEMPSL.GenerateEquivalentBoringAtX(MyN, MyST.SurfaceR(0).X, DS, BB_rightside, MySoils, P3)


        ' The left side is computed before the right side. Both use the same stage, soils, water
        ' and result objects.
        Call Calculate_VerticalStresses_SoilLeftSide(MyN, MyWres, BB_leftside, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)

        Call Calculate_VerticalStresses_SoilRightSide(MyN, MyWres, BB_rightside, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)

    End Sub
End Module
