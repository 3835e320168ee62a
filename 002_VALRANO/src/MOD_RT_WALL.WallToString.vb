' Builds the text form of one RT_Wall record: fields in a line are joined by DIVS and each line
' ends in CRLF. The first four lines and the x/y point list are always written, and later sections
' are added only when MyVER reaches a threshold. Sections appear in code order, not in threshold
' order, so any reader must use the same sequence and the same version tests. Arrays and lists are
' written as an upper index followed by their items, and -1 marks an empty list or an exception.
Imports System.Math

Partial Module MOD_RT_WALL
    Public Function RT_WallToString(ByRef R As RT_Wall, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation) As String
        RT_WallToString = ""
        RT_WallToString = RT_WallToString + CStr(R.B) + DIVS + CStr(R.H) + DIVS + CStr(R.Th) + DIVS + CStr(R.Tk) + DIVS + CStr(R.Ts) + DIVS + CStr(R.Tt) + DIVS
        RT_WallToString = RT_WallToString + CStr(R.Xh) + DIVS + CStr(R.Xk) + DIVS + CStr(R.Xs) + DIVS + CStr(R.Xt) + DIVS + CStr(R.Yk) + DIVS + CStr(R.Ys) + vbCrLf
        RT_WallToString = RT_WallToString + CStr(R.UseBackSlope) + DIVS + CStr(R.UseFrontSlope) + DIVS + CStr(R.UseKey) + vbCrLf
        RT_WallToString = RT_WallToString + CStr(R.IboTR) + DIVS + CStr(R.iKey1) + DIVS + CStr(R.iKey2) + DIVS + CStr(R.iTopL) + DIVS + CStr(R.iTopR) + vbCrLf
        Try
            ' If R.x is Nothing, GetUpperBound throws and the catch writes -1 in place of the
            ' upper index.
            Dim n As Integer = R.x.GetUpperBound(0)
            RT_WallToString = RT_WallToString + CStr(n) + vbCrLf
            ' Writes n+1 lines, so an upper bound of 4 gives five x/y pairs. The y array is read
            ' by the same index.
            For i As Integer = 0 To n
                RT_WallToString = RT_WallToString + CStr(R.x(i)) + DIVS + CStr(R.y(i)) + vbCrLf
            Next i
        Catch ex As Exception
            RT_WallToString = RT_WallToString + "-1" + vbCrLf
        End Try
        ' Any exception in this block ends it early and appends -1. Lines already added to the
        ' result stay in place.
        If MyVER >= 8.062 Then
            Try
                RT_WallToString = RT_WallToString + CStr(R.UseStem) + DIVS + CStr(R.UseToe) + DIVS + CStr(R.UseHeel) + DIVS + CStr(R.UseDriveAtBackEdge) + DIVS + CStr(R.DrainBackFace) + vbCrLf
                If MyVER >= 8.069 Then
                    RT_WallToString = RT_WallToString + R.REB_Shrink.Name + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_Shrink.D) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_Shrink.Ast) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_ShrinkS) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.nRshrink) + vbCrLf
                End If
                ' As with the point list, the value written is the upper index, not the count.
                Dim n As Integer = R.REB.GetUpperBound(0)
                RT_WallToString = RT_WallToString + CStr(n) + vbCrLf
                For i As Integer = 0 To n
                    RT_WallToString = RT_WallToString + CStr(R.REB_Use(i)) + DIVS
                    RT_WallToString = RT_WallToString + R.REB(i).Name + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB(i).D) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB(i).Ast) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_Ast(i)) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_C(i)) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_N(i)) + DIVS
                    RT_WallToString = RT_WallToString + CStr(R.REB_S(i)) + vbCrLf
                Next i
            Catch ex As Exception
                RT_WallToString = RT_WallToString + "-1" + vbCrLf
            End Try
        End If
        If MyVER >= 8.08 Then
            RT_WallToString = RT_WallToString + CStr(R.ConcMatIndex) + DIVS + CStr(R.ConcSteelIndex) + vbCrLf
        End If
        If MyVER >= 9.051 Then
            RT_WallToString = RT_WallToString + CStr(R.Type) + vbCrLf
        End If
        If MyVER >= 12.73 Then
            Dim bIsGeneral As Boolean
            ' Only GeneralType 1 gives True. Any other value leaves the Boolean at its default of
            ' False. The integer itself is written later, under the 18.14 gate.
            If R.GeneralType = 1 Then
                bIsGeneral = True
            End If
            RT_WallToString = RT_WallToString + CStr(bIsGeneral) + DIVS + CStr(R.WidthH) + DIVS + CStr(R.SpaceH) + DIVS + CStr(R.Sact) + DIVS + CStr(R.Spass) + vbCrLf
        End If
        ' R is passed ByRef, so this default name is stored in the caller's wall as well as being
        ' written out.
        If R.Name = "" Then R.Name = "Gravity wall data"
        ' Unlike the arrays above, the number of user points is written as Count itself, followed
        ' by one X/Y line for each point.
        If MyVER >= 17.27 Then
            RT_WallToString += R.Name + vbCrLf
            RT_WallToString += CStr(R.useUserPTS) & vbCrLf
            RT_WallToString += CStr(R.UserPT.Count) & vbCrLf
            If R.UserPT.Count > 0 Then
                For i As Integer = 0 To R.UserPT.Count - 1
                    RT_WallToString += CStr(R.UserPT(i).X) + DIVS + CStr(R.UserPT(i).Y) + vbCrLf
                Next
            End If
        End If
        ' The gates below are not in ascending order. At version 20.10, the cap block comes first,
        ' then the pile block (18.14), then the quay block (20.08), then the infill block (20.07).
        ' The 20.11 cope block is left out.
        If MyVER >= 20.09 Then
            RT_WallToString += R.UseCap & vbCrLf & R.h1_cap & vbCrLf & R.h2_cap & vbCrLf & R.L1_cap & vbCrLf & R.L2_cap & vbCrLf
        End If
        If MyVER >= 20.11 Then
            RT_WallToString += R.CopeTop & vbCrLf & R.AngleCope & vbCrLf & R.Hcope & vbCrLf
        End If
        If MyVER >= 18.14 Then
            RT_WallToString += CStr(R.GeneralType) & vbCrLf
            RT_WallToString += R.PilesAreFixed & vbCrLf
            RT_WallToString += R.AbutmentWidth & vbCrLf
            ' Count - 1 is written, so three piles give 2 and no piles give -1. Only a non-empty
            ' list adds a blank line, the XML text and a closing DAGGER_SYMBOL line.
            RT_WallToString += CStr(R.Piles.Count - 1) & vbCrLf
            If R.Piles.Count > 0 Then
                RT_WallToString += " " & vbCrLf
                RT_WallToString += R.writePilesXMLString & vbCrLf
                RT_WallToString += DAGGER_SYMBOL + vbCrLf
            End If

        End If
        If MyVER >= 20.08 Then
            RT_WallToString += R.Quay_Nx & vbCrLf
            RT_WallToString += R.Quay_Ny & vbCrLf
            RT_WallToString += R.Quay_TwallExternal & vbCrLf
            RT_WallToString += R.Quay_TwallInternal & vbCrLf
            RT_WallToString += R.Quay_Tceiling & vbCrLf
            RT_WallToString += R.Quay_Tfloor & vbCrLf
        End If
        If MyVER >= 20.07 Then
            ' Uses the same layout as the pile list. An empty zone list writes -1 with no XML
            ' section.
            RT_WallToString += CStr(R.InfillZones.Count - 1) & vbCrLf
            If R.InfillZones.Count > 0 Then
                RT_WallToString += " " & vbCrLf
                RT_WallToString += R.WriteInfillZonesXMLstring() & vbCrLf
                RT_WallToString += DAGGER_SYMBOL + vbCrLf
            End If
        End If
        If MyVER >= 20.16 Then
            ' Blocks are written through the shared SegmentalBlock writer, using the same
            ' count-minus-one and DAGGER_SYMBOL framing as the lists above.
            RT_WallToString += CStr(R.Blocks.Count - 1) & vbCrLf
            If R.Blocks.Count > 0 Then
                RT_WallToString += " " & vbCrLf
                RT_WallToString += SegmentalBlock.WriteSegmentBlockXMLstring(R.Blocks) & vbCrLf
                RT_WallToString += DAGGER_SYMBOL + vbCrLf
            End If
        End If

    End Function

End Module
