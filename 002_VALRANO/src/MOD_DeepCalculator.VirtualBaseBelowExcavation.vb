' Finds a virtual fixity point below the excavation for stage MyN and returns its node index. It
' scans from the excavation node down for the first node where the net loading wj reaches zero or
' changes sign. DR_Side picks the sign sought: -1 looks for non-positive values and +1 for
' non-negative ones. If no node qualifies, BaseIsFree is set and the index from MyW.Nd() is
' returned instead. When OptRecordXML is set, each outcome is written to the XML result.
Imports System
Imports VALRANO.MODprojectInfo

Partial Module MOD_DeepCalculator

    Public Function Find_VirtualBaseBelowExcavation(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef n As Integer, _
                                              ByRef wi() As Double, ByRef wj() As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, _
                                              ByRef OptRecordXML As Boolean, ByRef BaseIsFree As Boolean, ByRef MyI As ProjectInformation) As Integer

        Dim iBase As Integer, j As Integer
        Dim ELbase As Double

        If OptRecordXML Then MyXML.Add_SimpleText("Establish virtual support below excavation at point where net loading is zero (approximately):")

        If DR_Side = -1 Then
            ' The start index is at least 1 because the loop reads wi(j - 1); the j < n test below
            ' protects the reads at j + 1.
            For j = Math.Max(1, MyW.iExc(MyN)) To n
                If wj(j) <= 0.0# And (j < n) Then
                    ' If wj at j is no larger in magnitude than wi at the node above, the zero
                    ' point is taken at j; otherwise the base moves up to j - 1.
                    If Math.Abs(wj(j)) <= Math.Abs(wi(j - 1)) Then
                        iBase = j
                        ' Continue For keeps scanning instead of returning, so a zero wi just
                        ' below, or wj turning back, delays the base to a lower node.
                        If wi(j + 1) = 0.0# Then Continue For
                        If wj(j + 1) > 0.0# Then Continue For
                        ELbase = MyW.EL(iBase)
                        If OptRecordXML Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(ELbase, 3), MyI.UnitL & " (virtual fixity point)")
                        Find_VirtualBaseBelowExcavation = iBase
                        Exit Function
                    Else
                        ' For example, j = 5 gives iBase = 4; if wi(5) is 0, iBase moves back to
                        ' 5.
                        iBase = Math.Min(j - 1, n)
                        If (iBase < n) Then
                            If wi(iBase + 1) = 0.0# Then iBase = iBase + 1
                        End If
                        ELbase = MyW.EL(iBase)
                        If OptRecordXML Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(ELbase, 3), MyI.UnitL & " (virtual fixity point)")
                        Find_VirtualBaseBelowExcavation = iBase
                        Exit Function
                    End If
                End If
            Next j
        End If

        ' Mirrors the branch above with the sign tests reversed.
        If DR_Side = 1 Then
            For j = Math.Max(1, MyW.iExc(MyN)) To n
                If wj(j) >= 0.0# And (j < n) Then
                    If Math.Abs(wj(j)) <= Math.Abs(wi(j - 1)) Then
                        iBase = j
                        ELbase = MyW.EL(iBase)
                        If wi(j + 1) = 0.0# Then Continue For
                        If wj(j + 1) < 0.0# Then Continue For
                        If OptRecordXML Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(ELbase, 3), MyI.UnitL & " (virtual fixity point)")
                        Find_VirtualBaseBelowExcavation = iBase
                        Exit Function
                    Else
                        iBase = Math.Min(j - 1, n)
                        If (iBase < n) Then
                            If wi(iBase + 1) = 0.0# Then iBase = iBase + 1
                        End If
                        ELbase = MyW.EL(iBase)
                        If OptRecordXML Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(ELbase, 3), MyI.UnitL & " (virtual fixity point)")
                        Find_VirtualBaseBelowExcavation = iBase
                        Exit Function
                    End If
                End If
            Next j
        End If

        ' Reached when DR_Side is neither -1 nor 1, or when no node before n meets the test.
        BaseIsFree = True 'Wall Toe is free to move (Use rigid body displacements)
        iBase = MyW.Nd()

        If OptRecordXML Then MyXML.Add_SimpleText("Virtual fixity point cannot be established, wall toe is free to move.")

        Find_VirtualBaseBelowExcavation = iBase
    End Function

End Module
