' Computes a moment-based embedment safety factor for one wall stage from net pressure diagrams,
' then searches downward for the embedment depth at which resisting and driving moments balance.
' FS_Toe_MULTI_NETPRESSURES splits one result column's pressures and line loads into driving and
' resisting parts by sign. It passes each set to Mbot_about_iTOE, which sums moments about the
' lowest support, and divides the resisting sum by the driving total. It then repeats those sums
' to successively deeper points to find where the ratio first reaches 1.0. Results come back
' through ByRef arguments and are written to a text echo and, optionally, an XML report.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Returns |Mres/Mdrive| as the stage safety factor, 1000 when the driving moment is zero, or
    ''' -1 if the calculation block throws. It sets Mdrive and Mresist and appends to tempECHO.
    ''' ReqToe gets the embedment below the excavation index iExc(MyN) needed for a ratio of 1, or
    ''' -1 when no depth reaches it; it is left as passed in when the factor is not positive.
    ''' </summary>
    Public Function FS_Toe_MULTI_NETPRESSURES(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass As Double, ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef Mdrive As Double, ByRef Mresist As Double, ByRef MtopDR As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptReportXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

        Dim FSt, M1, M2 As Double
        Dim myReqToe, myReqToe0, myFS0, myFS1, myM0 As Double
        Dim i, iOK As Integer
        FSt = -1
        Dim i0 As Integer = MyW.EL.GetUpperBound(0)
        Dim UB As Integer = i0
        Dim WDi(UB), WDj(UB), Wwi(UB), Wwj(UB), QLd(UB), QLr(UB) As Double
        Dim Jnet As Integer
        ' Jnet is the index at the active wall bottom. Moments for the stage factor are summed
        ' from i_SP down to this point, and the embedment search stops here.
        Jnet = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
        Dim tempM, temp1, temp2, temp3, temp4, temp5, temp6, temp7 As String
        Dim ii1 As Integer

        ' DR_Side decides which sign drives. When it is positive, negative pressures and negative
        ' line loads drive and positive ones resist; otherwise the roles swap. Pressure entries
        ' before i_SP and load entries after Jnet stay zero.
        If (DR_Side > 0) Then
            For i = i_SP To i0
                'total pressures
                wdi(i) = Math.Min(MyW.WI(i, MyN), 0)
                wdj(i) = Math.Min(MyW.WJ(i, MyN), 0)
                wwi(i) = Math.Max(MyW.WI(i, MyN), 0)
                wwj(i) = Math.Max(MyW.WJ(i, MyN), 0)
            Next i
            For i = 0 To Jnet
                'QL net distributed load
                QLd(i) = MATH.Max(QL(i), 0)
                QLr(i) = MATH.Min(QL(i), 0)
            Next i
            'Summation of moments at lowest support / anchor (FS about rotation point or toe)
            M1 = Mbot_about_iTOE(i_SP, Jnet, MyW, QLr, wdi, wdj, 0, +1, myWinst)
            ' Both sums are taken as magnitudes, so the sign returned by Mbot_about_iTOE does not
            ' matter here.
            M1 = Math.Abs(M1)
            M2 = Mbot_about_iTOE(i_SP, Jnet, MyW, QLd, wwi, wwj, 0, -1, myWinst)
            M2 = Math.Abs(M2)
        Else
            For i = i_SP To i0
                'total pressures
                wdi(i) = Math.Max(MyW.WI(i, MyN), 0)
                wdj(i) = Math.Max(MyW.WJ(i, MyN), 0)
                wwi(i) = Math.Min(MyW.WI(i, MyN), 0)
                wwj(i) = Math.Min(MyW.WJ(i, MyN), 0)
            Next i
            For i = 0 To Jnet
                'QL net distributed load
                QLd(i) = MATH.Max(QL(i), 0)
                QLr(i) = MATH.Min(QL(i), 0)
            Next i
            'Summation of moments at lowest support / anchor (FS about rotation point or toe)
            M1 = Mbot_about_iTOE(i_SP, Jnet, MyW, QLd, wdi, wdj, 0, -1, myWinst)
            M1 = Math.Abs(M1)
            M2 = Mbot_about_iTOE(i_SP, Jnet, MyW, QLr, wwi, wwj, 0, +1, myWinst)
            M2 = Math.Abs(M2)
        End If

        Try
            'with summation of moments 
            'Driving moment about top anchor = M1
            'Resisting moment about top anchor = M2
            Mdrive = M1 + MtopDR
            ' MtopDR, the moment from above the pivot, is added to the driving side only for this
            ' overall factor. The depth search below uses only the moments under the pivot.
            Mresist = M2
            tempECHO = tempECHO & MySpaceS & "* Calculate wall embedment safety factor based on Driving / Resisting moments from net loading diagram" & vbCrLf
            tempECHO = tempECHO & MySpaceS & "* Moments summarized about point (lowest support) at Elevation ELtop = " & Math.Round(MyW.EL(i_SP), 3) & MyI.UnitL & vbCrLf
            tempECHO = tempECHO & MySpaceS & "*                                       to bottom Elevation ELbottom = " & Math.Round(MyW.EL(Jnet), 3) & MyI.UnitL & vbCrLf
            tempECHO = tempECHO & MySpaceS & "*                            Driving moment below pivot point Mdrive = " & Math.Round(M1, 3) & MyI.UnitM & vbCrLf
            tempECHO = tempECHO & MySpaceS & "*                      Resisting moment about pivot point Mresisting = " & Math.Round(M2, 3) & MyI.UnitM & vbCrLf

            If OptReportXML Then
                With MyXML
                    tempM = "Calculate wall embedment safety factor based on driving and resisting moments about pivot point El. " & Math.Round(MyW.EL(i_SP), 3) & MyI.UnitL : .Add_SimpleText(tempM)
                    tempM = "Moments examined to base elevation of EL" : temp1 = "bottom" : temp2 = Math.Round(MyW.EL(Jnet), 3) : .Add_SimpleEqual(tempM, temp1, temp2, MyI.UnitL)
                    temp2 = "M" : temp1 = "dr" : tempM = Math.Round(M1, MyI.RoundM) : temp3 = MyI.UnitM & " (driving moment below pivot point)" : .Add_SimpleEqual(temp2, temp1, tempM, temp3)
                    temp3 = "M" : tempM = "res" : temp1 = Math.Round(M2, MyI.RoundM) : temp2 = MyI.UnitM & " (resisting moment below pivot point)" : .Add_SimpleEqual(temp3, tempM, temp1, temp2)
                    temp2 = "M" : temp1 = "dr.top" : tempM = Math.Round(MtopDR, MyI.RoundM) : temp3 = MyI.UnitM & "(moment above pivot point)" : .Add_SimpleEqual(temp2, temp1, tempM, temp3)
                    temp3 = "M" : tempM = "drive" : temp1 = "M" : temp2 = "dr" : temp4 = "M" : temp5 = "dr.top" : temp6 = Math.Round(Mdrive, MyI.RoundM) : temp7 = MyI.UnitM & " (total driving moment)" : .Add_TwoParameterAdd(temp3, tempM, temp1, temp2, temp4, temp5, temp6, temp7)
                End With
            End If

            ' The test is on Mdrive, the total driving moment that the ratio divides by.
            ' Example: M2=300, M1=150, MtopDR=50 gives Mdrive=200 and FS=1.5.
            If Mdrive <> 0 Then
                FSt = Math.Abs(M2 / Mdrive)
                tempECHO = tempECHO & MySpaceS & "*    Moment based wall embedment safety factor FSrot.net = Mres/Mdr = " & Math.Round(FSt, 3) & vbCrLf
                If OptReportXML Then
                    With MyXML
                        temp7 = "FS" : temp6 = "rot.net" : temp5 = "M" : temp4 = "res" : temp2 = "M" : temp1 = "drive" : tempM = Math.Round(FSt, 3) : temp3 = " (rotational safety factor)" : .Add_TwoParameterFraction(temp7, temp6, temp5, temp4, temp2, temp1, tempM, temp3)
                    End With
                End If
            ElseIf Mdrive = 0 And M2 <> 0 Then
                ' A zero driving moment gets the large value 1000 in both remaining branches, so
                ' such a stage does not become critical; only the report text differs.
                FSt = 1000
                tempECHO = tempECHO & MySpaceS & "*    Driving moment is zero set safety factor to 1000 so that this stage does not become critical." & vbCrLf
                If OptReportXML Then
                    With MyXML
                        tempM = "Set FS" : temp1 = "rot.net" : temp2 = "1000" : temp3 = " since driving moment is zero" : .Add_SimpleEqual(tempM, temp1, temp2, temp3)
                    End With
                End If
            Else
                FSt = 1000
                tempECHO = tempECHO & MySpaceS & "*    Driving moment is zero and resisting moment is zero. Safety factor cannot be calculated." & vbCrLf
                If OptReportXML Then
                    With MyXML
                        tempM = "Set FS" : temp1 = "rot.net" : temp2 = "1000" : temp3 = " since driving and resisting moments are zero." : .Add_SimpleEqual(tempM, temp1, temp2, temp3)
                    End With
                End If
            End If
        Catch ex As Exception

        End Try

        ' The search runs only for a positive factor. A factor of 0 (no resisting moment), or the
        ' -1 left when the block above threw, leaves ReqToe as passed in.
        If FSt > 0 Then
            ii1 = MyW.iExc(MyN)
            ' Walks downward from the excavation index, recomputing both moments with the same
            ' sign split but ending at iOK instead of Jnet. When iOK is not below i_SP, the
            ' summation range is empty, both moments are zero and the ratio of 1000 ends the
            ' search at once.
            For iOK = ii1 To Jnet
                If (DR_Side = -1) Then
                    M1 = Mbot_about_iTOE(i_SP, iOK, MyW, QLd, wdi, wdj, 0, -1, myWinst)
                    M1 = Math.Abs(M1)
                    M2 = Mbot_about_iTOE(i_SP, iOK, MyW, QLr, wwi, wwj, 0, +1, myWinst)
                    M2 = Math.Abs(M2)
                Else
                    M1 = Mbot_about_iTOE(i_SP, iOK, MyW, QLr, wdi, wdj, 0, +1, myWinst)
                    M1 = Math.Abs(M1)
                    M2 = Mbot_about_iTOE(i_SP, iOK, MyW, QLd, wwi, wwj, 0, -1, myWinst)
                    M2 = Math.Abs(M2)
                End If
                Try
                    ' Ratio of resisting to driving moment at this trial depth; a zero driving
                    ' moment again gives 1000.
                    If M1 <> 0 Then
                        myFS1 = M2 / M1
                    ElseIf M1 = 0 And M2 <> 0 Then
                        myFS1 = 1000
                    Else
                        myFS1 = 1000
                    End If
                Catch ex As Exception

                End Try

                If myFS1 >= 1 Then
                    ' Embedment is measured down from the excavation elevation; for example,
                    ' EL(iExc)=5 and EL(iOK)=1 give ReqToe=4.
                    ReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(iOK)
                    If (myFS0 <> 0) And (iOK > 0) Then
                        'interpolate to get more accurate EL result between iOK and iOK-1
                        myReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(iOK - 1)
                        ' myM0 and myFS0 hold the resisting and driving moments from the previous
                        ' failing depth, so this is the previous ratio. It goes to
                        ' Find_VALinBetweenX with target 1.0, the previous embedment and the
                        ' current ratio and embedment, and ReqToe takes the returned value.
                        myReqToe0 = myM0 / myFS0
                        ReqToe = Mod_Math.Find_VALinBetweenX(1.0, myReqToe0, myReqToe, myFS1, ReqToe)
                    End If

                    tempECHO = tempECHO & MySpaceS & "* Required wall embedment for FSrotation determined iteratively, at Elevation.FS1 = " & Math.Round(MyW.EL(iOK), 3) & MyI.UnitL & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*   Where Moment.res = " & Math.Round(M2, 3) & MyI.UnitM & ">= Moment.drive = " & Math.Round(M1, 3) & MyI.UnitM & vbCrLf

                    If OptReportXML Then
                        With MyXML
                            temp3 = "EL" : tempM = "FS.rot=1.0" : temp1 = Math.Round(MyW.EL(iOK), 3) : temp2 = MyI.UnitL & " (determined by iteration), with:" : .Add_SimpleEqual(temp3, tempM, temp1, temp2)
                            temp2 = "M" : temp1 = "dr.FS1" : tempM = Math.Round(M1, MyI.RoundM) : temp3 = MyI.UnitM & " (driving moment below pivot point)" : .Add_SimpleEqual(temp2, temp1, tempM, temp3)
                            temp3 = "M" : tempM = "res.FS1" : temp1 = Math.Round(M2, MyI.RoundM) : temp2 = MyI.UnitM & " (resisting moment below pivot point)" : .Add_SimpleEqual(temp3, tempM, temp1, temp2)
                            temp2 = "L" : temp1 = "toe.FSrot=1.0" : tempM = Math.Round(ReqToe, 3) : temp3 = MyI.UnitL & " (approximate required wall embedment for FSrotation=1.0)" : .Add_SimpleEqual(temp2, temp1, tempM, temp3)
                        End With
                    End If

                    Return FSt
                Else
                    ' A failing depth stores its moments for interpolation at the next depth.
                    ' myFS0 stays zero until then, so the first depth tried is never interpolated.
                    myM0 = M2
                    myFS0 = M1
                End If
            Next iOK

            ' Reached only when no depth down to Jnet gives a ratio of at least 1. Only the XML
            ' report records this, not the text echo.
            ReqToe = -1
            If OptReportXML Then
                With MyXML
                    tempM = "Required wall embedment for FSrotation=1 not found." : .Add_SimpleText(tempM)
                End With
            End If
        End If

        FS_Toe_MULTI_NETPRESSURES = (FSt)
    End Function

    ''' <summary>
    ''' Sums the moments of a piecewise-linear pressure diagram plus point loads from index iSP down
    ''' to i0 and returns the negated sum. Lever arms are measured from EL(iSP), so the moments are
    ''' taken about that point. Mtop seeds the sum, and if i0 is not greater than iSP the loop is
    ''' empty and -Mtop is returned.
    ''' </summary>
    Public Function Mbot_about_iTOE(ByVal iSP As Integer, ByVal i0 As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer, ByRef MyWi As MOD_WallTemplate.WallInstance) As Double

        'taking moments about the bottom of the wall Toe
        Dim i, j As Integer
        Dim Mbot, Didiff, Djdiff As Double
        'For submerged calc the refloading (wrj) has been negated
        Dim iSide As Integer = -1
        j = wi.GetUpperBound(0)
        'sum all moments from Top of IW (iSP) down to the bottom of theIcal
        If MyWi.WallIsInclined = True Then
            Mbot = Mtop
            'convert values from elevations to inclined dimensions
            Dim MySIN As Double
            ' Vertical elevation differences are divided by the value of
            ' ReturnWallInclinedCosSine(MyWi) to give lengths along the inclined wall. The same
            ' moment terms as the vertical branch are then applied.
            MySIN = 1 / ReturnWallInclinedCosSine(MyWi)
            For i = iSP To i0 - 1
                Didiff = MySIN * (MyW.EL(iSP) - MyW.EL(i))
                Djdiff = MySIN * (MyW.EL(i) - MyW.EL(i + 1))
                'distance of pressure points on inclined wall (Calculated earlier)
                'convert Elevations to distance along wall
                'horizontal forces Q
                Mbot += wj(i) * Djdiff * (Didiff + Djdiff / 2) + (wi(i + 1) - wj(i)) * Djdiff / 2 * (Didiff + 2 * Djdiff / 3)
                'horizontal distributed surcharge forces Q
                Mbot = Mbot + QL(i) * Didiff
            Next i
        Else
            Mbot = Mtop
            'For wall not inclined diminsions of x and y are equivalent to height b and length a respectively
            'The inclined plane distance formula can be used
            For i = iSP To i0 - 1
                ' Didiff is the lever arm from the pivot to the top of segment i, and Djdiff is
                ' the segment length.
                Didiff = (MyW.EL(iSP) - MyW.EL(i))
                ' Each segment is a trapezoid from wj(i) at its top to wi(i+1) at its bottom: a
                ' rectangle acting at its midpoint plus a triangle of the difference acting two
                ' thirds down. With EL(iSP)=10, EL(i)=8, EL(i+1)=6, wj(i)=5 and wi(i+1)=9,
                ' Didiff=2 and Djdiff=2, giving 30 + 13.33 = 43.33. QL(i)=3 adds 3·2=6 as a point
                ' force at EL(i).
                Djdiff = (MyW.EL(i) - MyW.EL(i + 1))
                'Center of gravity for lateral pressures
                '// trapazoidal pressure (wi to wj) taken about the middle middle of the inactive wall
                Mbot += wj(i) * Djdiff * (Didiff + Djdiff / 2) + (wi(i + 1) - wj(i)) * Djdiff / 2 * (Didiff + 2 * Djdiff / 3)
                '/ Center of gravity for q load
                Mbot = Mbot + QL(i) * Didiff
            Next i
        End If
        ' The sum is negated on return; both callers in this module take the absolute value.
        Return (-Mbot)
    End Function

End Module
