' Defines the hydraulic wale data: a location record, a segment record and a component class. The
' component fills its fields from XML nodes and round-trips them as one delimited text line whose
' layout depends on the format version. It also builds a display label and a joint type code for
' its start or end. A surface helper turns a lite terrain model into a full one and interpolates
' the ground elevation at a plan point.
Imports System.Collections.Generic
Imports System.Drawing
Imports CalnotoCadMark2.Dtm.TriangleModel
Imports Microsoft.Win32
Imports VALRANO.MOD_DEFINITIONS
Imports VALRANO.calnotoCad
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_PILE
Imports VALRANO.ModMain
Imports VALRANO.MOD_piano
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports VALRANO.MOD_Triangle
Imports VALRANO.calnotoCad.Dtm
Imports VALRANO.MOD_grid
Imports VALRANO.MOD_mesh3d
Imports VALRANO.MOD_DXFLib
Imports dxfLib = VALRANO.MOD_DXFLib
Imports VALRANO.My.Resources

Partial Module MOD_Wales3D

    Public Structure HYDwaleLocationData
        Dim OptLocateFromEnd As Boolean
        Dim IsOnlyJoint As Boolean
        Dim xStart, Lhyd As Double
    End Structure

    Public Structure HYDwaleSEG
        Dim Type As Integer
        Dim L1, L2 As Double

        Dim NN1 As NODE
        Dim NN2 As NODE
        Dim JointStart_Free As Boolean
        Dim JointEnd_Free As Boolean
    End Structure
    Partial Public Class HYDwaleComponent

        ''' <summary>
        ''' Each child node is matched by local name to one field, and unknown names are skipped. A
        ''' field with no node keeps its current value. Values are assigned from InnerText through
        ''' Visual Basic implicit conversion, so text that cannot convert to the field's type
        ''' throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xnd As Xml.XmlNode In wn
                Select Case xnd.LocalName
                    Case "Type"
                        Type = xnd.InnerText
                    Case "Length"
                        Length = xnd.InnerText
                    Case "LengthOut"
                        LengthOut = xnd.InnerText
                    Case "LengthTrans"
                        LengthTrans = xnd.InnerText
                    Case "isReverse"
                        isReverse = xnd.InnerText
                    Case "useTransition"
                        useTransition = xnd.InnerText
                    Case "rangeMin"
                        rangeMin = xnd.InnerText
                    Case "rangeMax"
                        rangeMax = xnd.InnerText

                    Case "JointEnd_Free"
                        JointEnd_Free = xnd.InnerText
                    Case "JointStart_Free"
                        JointStart_Free = xnd.InnerText
                    Case "JointTypeStart"
                        JointTypeStart = xnd.InnerText
                    Case "JointTypeEnd"
                        JointTypeEnd = xnd.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes the fields in a fixed order, with rangeMax last and followed by vbCrLf instead of
        ''' DIV. The count grows with the version. Below 12.46 it writes 8 values, from 12.46 it
        ''' writes 10, and from 12.48 it writes 12.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String
            Dim txt As String

            txt = Type & DIV
            txt = txt & Length & DIV
            txt = txt & LengthOut & DIV
            txt = txt & LengthTrans & DIV
            txt = txt & isReverse & DIV
            txt = txt & useTransition & DIV
            txt = txt & rangeMin & DIV
            If MyVER >= 12.46 Then
                txt = txt & JointEnd_Free & DIV
                txt = txt & JointStart_Free & DIV
            End If
            If MyVER >= 12.48 Then
                txt = txt & JointTypeStart & DIV
                txt = txt & JointTypeEnd & DIV
            End If
            ' rangeMax is placed last so the record ends at the line break, which FromString reads
            ' up to with vbCr.
            txt = txt & rangeMax & vbCrLf
            Return txt

        End Function

        ''' <summary>
        ''' Must read the fields in the same order and under the same version thresholds that
        ''' ToString uses. Otherwise every later value lands in the wrong field. The position n is
        ''' handed to every GetTextToCharNew call so that each read continues from the last one.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByRef DIV As String, ByRef MyVER As Double)
            Type = GetTextToCharNew(e, n, DIV)
            Length = GetTextToCharNew(e, n, DIV)
            LengthOut = GetTextToCharNew(e, n, DIV)
            LengthTrans = GetTextToCharNew(e, n, DIV)
            isReverse = GetTextToCharNew(e, n, DIV)
            useTransition = GetTextToCharNew(e, n, DIV)
            rangeMin = GetTextToCharNew(e, n, DIV)
            If MyVER >= 12.46 Then
                JointEnd_Free = GetTextToCharNew(e, n, DIV)
                JointStart_Free = GetTextToCharNew(e, n, DIV)
            Else
                ' Records older than 12.46 carry no joint flags, so both default to False.
                JointEnd_Free = False
                JointStart_Free = False
            End If
            If MyVER >= 12.48 Then
                JointTypeStart = GetTextToCharNew(e, n, DIV)
                JointTypeEnd = GetTextToCharNew(e, n, DIV)
            Else
                ' Records older than 12.48 carry no joint types, so both default to 0.
                JointTypeEnd = 0
                JointTypeStart = 0
            End If
            rangeMax = GetTextToCharNew(e, n, vbCr)

        End Sub

        ''' <summary>
        ''' Type 0 gives Main, type 1 gives Hydraulic or Hydraulic Reverse, and type 4 gives Joint.
        ''' Any other type leaves txt unset, so Nothing is returned. Lengths are shown with at most
        ''' two decimals, so a length of 12.5 shows as "Hydraulic (L=12.5)" and a length of 10 shows
        ''' as "(L=10)".
        ''' </summary>
        Public Function getDescription() As String
            Dim txt As String
            Select Case Type
                Case 0
                    txt = String.Format("Main (L={0:0.##})", Length)
                Case 1
                    If isReverse = True Then
                        txt = String.Format("Hydraulic Reverse (L={0:0.##})", Length)
                    Else
                        txt = String.Format("Hydraulic (L={0:0.##})", Length)
                    End If
                Case 4
                    txt = "Joint"

            End Select
            Return txt
        End Function
        ''' <summary>
        ''' verIndex 0 means the start and 1 means the end. Main pieces give 0 at both ends. For
        ''' type 1, the reverse flag decides which end gets 2 and which gets 3 (with transition) or
        ''' 1 (without). For example, a non-reverse piece with a transition gives 2 at the start and
        ''' 3 at the end. Any other verIndex or Type, such as a joint, returns -1.
        ''' </summary>
        Public Function getTypeAtStartEnd(ByVal verIndex As Integer) As Integer
            Dim JointType As Integer = -1
            Select Case verIndex
                Case 0
                    Select Case Type
                        Case 0
                            JointType = 0
                        Case 1
                            If isReverse Then
                                If useTransition Then
                                    JointType = 3
                                Else
                                    JointType = 1
                                End If

                            Else
                                JointType = 2
                            End If
                    End Select
                Case 1 'FINE
                    Select Case Type
                        Case 0
                            JointType = 0
                        Case 1
                            If isReverse Then
                                JointType = 2
                            Else
                                If useTransition Then
                                    JointType = 3
                                Else
                                    JointType = 1
                                End If

                            End If
                    End Select
            End Select
            Return JointType
        End Function
    End Class

    Public Class SurfaceElevationHelper

        ''' <summary>
        ''' Builds a new sDtm and fills it through importFromDTMlite, leaving the caller's reference
        ''' pointing at the same lite model.
        ''' </summary>
        Public Shared Function GetDtmFromDtmLite(ByRef dtml As sDtmLite) As sDtm
            Dim newDtm As New sDtm
            newDtm.importFromDTMlite(dtml)
            Return newDtm
        End Function

        ''' <summary>
        ''' evaluates elevation Z inside a triangle containing a point of known coordinates (pX,pY)
        ''' and sets a flag to TRUE/FALSE if the point is internal to the surface or not
        ''' </summary>
        ''' <param name="pX">point X coordinate</param>
        ''' <param name="pY">point Y coordinate</param>
        ''' <param name="dtm">deposit surface</param>
        ''' <param name="isPointInsideSurface">if TRUE point is inside deposit surface</param>
        ''' <returns>elevation Z of deposit surface at point of coordinate (X,Y)</returns>
        Public Shared Function GetElevationFromDtmAtPoint(ByVal pX As Double, ByVal pY As Double,
                                                   ByRef dtm As sDtm, ByRef isPointInsideSurface As Boolean) As Double
            ' SEARCH IN WHICH TRIANGLE THE POINT IS LOCATED
            Dim t As sDtmVertexL = New sDtmVertexL() With {.x = pX, .y = pY}
            ' The search uses the surface's own VertexSearchRange, and only the first triangle
            ' returned is used for interpolation.
            Dim trianglesInside As List(Of sDtmTriangleL) = dtm.FindTriangleContainingPointInRange(t, True, dtm.VertexSearchRange)
            If trianglesInside.Count > 0 Then
                ' EVALUATE SUBSOIDE ELEVATION IN THE TRIANGLE USING LINEAR INTERPOLATION
                Dim e As Double = dtm.InterpolatePointElevationInTriangle(pX, pY, trianglesInside(0).id)
                isPointInsideSurface = True
                Return e
            Else
                isPointInsideSurface = False
                ' -99999 marks a point outside the surface, so callers should test
                ' isPointInsideSurface rather than use this value as an elevation.
                Return -99999
            End If

        End Function

    End Class

End Module
