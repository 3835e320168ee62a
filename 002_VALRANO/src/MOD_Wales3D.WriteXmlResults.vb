' Writes the results held by a wale segment's MyWaler into an open XmlWriter as one element whose
' name the caller picks and whose ID attribute is the caller's ID. The element holds, in order,
' the x, y and l arrays, a fixed block of summary values, and then one WalerBeamStageResults child
' for each entry of RES. Arrays are delegated to MOD_XML.WriteDoubleArrayToXM and the nested MyXML
' data to MOD_XmlResults.MyXML_Result.WriteXMLArray. The caller owns the writer and must have it
' at a point where an element may start; every start written here is closed before return.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports VALRANO.CLASS_RIDGECURVE
Imports VALRANO.MOD_Principale
Imports VALRANO.MOD_ThreeDdocks

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' GENNAME defaults to "WalerResults", so callers that need several result blocks under one
        ''' parent can rename the outer element. Numeric fields are passed where WriteElementString
        ''' expects strings, so the code relies on implicit conversion to text.
        ''' </summary>
        Public Sub WriteXMLresults(ByRef wn As System.Xml.XmlWriter, ByVal ID As String, Optional ByRef GENNAME As String = "WalerResults")
            ' This start is matched by the final WriteEndElement. An exception part way through
            ' leaves it open, and the writer's output would then not be well formed.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            ' A Nothing array produces no element at all rather than an empty one, so a reader has
            ' to treat a missing x, y or l as absent. Here the item name matches the array name,
            ' while the stage arrays below use "array".
            If Me.MyWaler.x IsNot Nothing Then
                MOD_XML.WriteDoubleArrayToXM(wn, "x", Me.MyWaler.x, "x")
            End If
            If Me.MyWaler.y IsNot Nothing Then
                MOD_XML.WriteDoubleArrayToXM(wn, "y", Me.MyWaler.y, "y")
            End If
            If Me.MyWaler.l IsNot Nothing Then
                MOD_XML.WriteDoubleArrayToXM(wn, "l", Me.MyWaler.l, "l")
            End If
            ' The summary values are written unconditionally and in a fixed order, whatever state
            ' RES is in.
            wn.WriteElementString("iSTRmax", Me.MyWaler.iSTRmax)
            wn.WriteElementString("MMax", Me.MyWaler.MMax)
            wn.WriteElementString("Pmax", Me.MyWaler.Pmax)
            wn.WriteElementString("QLmax", Me.MyWaler.QLmax)
            wn.WriteElementString("StressCheckMax", Me.MyWaler.StressCheckMax)
            wn.WriteElementString("StressCheckMaxM", Me.MyWaler.StressCheckMaxM)
            wn.WriteElementString("StressCheckMaxV", Me.MyWaler.StressCheckMaxV)
            wn.WriteElementString("Vmax", Me.MyWaler.Vmax)
            wn.WriteElementString("Wmax", Me.MyWaler.Wmax)
            If Me.MyWaler.RES IsNot Nothing Then
                ' A zero-length array has an upper bound of -1. Both Nothing and empty therefore
                ' write no stage children, and the outer element ends right after the summary
                ' block.
                If Me.MyWaler.RES.GetUpperBound(0) >= 0 Then
                    ' The counter starts at -1 and is raised before each use, so the stage IDs
                    ' follow array order from zero. For example, three stages are written with ID
                    ' 0, 1 and 2.
                    Dim j As Integer = -1
                    For Each res_j As WalerBeamStageResults In Me.MyWaler.RES
                        j += 1
                        ' Each stage gets its own element, closed before the next pass of the
                        ' loop, so stages never nest inside one another.
                        wn.WriteStartElement("WalerBeamStageResults")
                        wn.WriteAttributeString("ID", j)
                        wn.WriteElementString("DYmax", res_j.DYmax)
                        wn.WriteElementString("ImaxDY", res_j.ImaxDY)
                        wn.WriteElementString("ImaxM", res_j.ImaxM)
                        wn.WriteElementString("ImaxV", res_j.ImaxV)
                        wn.WriteElementString("iSTRmaxM", res_j.iSTRmaxM)
                        wn.WriteElementString("iSTRmaxV", res_j.iSTRmaxV)
                        wn.WriteElementString("Mmax", res_j.Mmax)
                        wn.WriteElementString("Vmax", res_j.Vmax)
                        wn.WriteElementString("StressCheckMax", res_j.StressCheckMax)
                        wn.WriteElementString("StressCheckMaxM", res_j.StressCheckMaxM)
                        wn.WriteElementString("StressCheckMaxV", res_j.StressCheckMaxV)
                        wn.WriteElementString("QLmax", res_j.QLmax)
                        wn.WriteElementString("Vmax", res_j.Vmax)
                        ' Each per-stage array is written only when it is not Nothing. A stage can
                        ' therefore carry any subset of these array elements, and a reader cannot
                        ' count on a fixed set of children.
                        If res_j.DYI IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "DYI", res_j.DYI, "array")
                        End If
                        If res_j.DYJ IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "DYJ", res_j.DYJ, "array")
                        End If
                        If res_j.FS IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "FS", res_j.FS, "array")
                        End If
                        If res_j.Lub IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "Lub", res_j.Lub, "array")
                        End If
                        If res_j.Lux IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "Lux", res_j.Lux, "array")
                        End If
                        If res_j.Luy IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "Luy", res_j.Luy, "array")
                        End If
                        If res_j.MI IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "MI", res_j.MI, "array")
                        End If
                        If res_j.MJ IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "MJ", res_j.MJ, "array")
                        End If
                        If res_j.McapL IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "McapL", res_j.McapL, "array")
                        End If
                        If res_j.McapR IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "McapR", res_j.McapR, "array")
                        End If
                        If res_j.VcapL IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "VcapL", res_j.VcapL, "array")
                        End If
                        If res_j.VcapR IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "VcapR", res_j.VcapR, "array")
                        End If
                        If res_j.PI IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "PI", res_j.PI, "array")
                        End If
                        If res_j.PJ IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "PJ", res_j.PJ, "array")
                        End If
                        If res_j.VI IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "VI", res_j.VI, "array")
                        End If
                        If res_j.VJ IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "VJ", res_j.VJ, "array")
                        End If
                        If res_j.QL IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "QL", res_j.QL, "array")
                        End If
                        If res_j.wi IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "wi", res_j.wi, "array")
                        End If
                        If res_j.wj IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "wj", res_j.wj, "array")
                        End If
                        If res_j.StressCheck IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "StressCheck", res_j.StressCheck, "array")
                        End If
                        If res_j.StressCheckM IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "StressCheckM", res_j.StressCheckM, "array")
                        End If
                        If res_j.StressCheckV IsNot Nothing Then
                            MOD_XML.WriteDoubleArrayToXM(wn, "StressCheckV", res_j.StressCheckV, "array")
                        End If
                        ' MyXML goes through a separate writer using "Array" and "MyXML" as names.
                        ' Its layout depends on that writer, not on WriteDoubleArrayToXM.
                        If res_j.MyXML IsNot Nothing Then
                            MOD_XmlResults.MyXML_Result.WriteXMLArray(wn, res_j.MyXML, "Array", "MyXML")
                        End If
                        ' Closes the current WalerBeamStageResults element, so the next stage
                        ' starts as a sibling.
                        wn.WriteEndElement()
                    Next
                End If
            End If
            ' Closes the outer GENNAME element. This leaves the writer at the caller's level,
            ' ready for a sibling or for the parent's end.
            wn.WriteEndElement()
        End Sub


    End Class

End Module
