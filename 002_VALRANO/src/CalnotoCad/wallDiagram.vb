' Holds a diagram of values against elevation and renders it as drawing blocks. A constructor
' flattens one of three input shapes into a list of diagramElement samples. recalcAll then derives
' the data range, the top and bottom elevations, and a rounded axis range with its step.
' importMinMax and setCommonMinMax widen that range so several diagrams can share one axis, and
' scaleValues rescales values in place; each of these recomputes the axis. renderDiagram maps the
' axis range onto an available width and returns the axis and curve blocks with optional fill,
' arrows and labels.
Namespace CalnotoCad
Friend Class wallDiagram
    ''' <summary>
    ''' One sample at an elevation. When hasSingleValue is False, value and valueDown are two values
    ''' at the same elevation and are drawn as a horizontal jump.
    ''' </summary>
    Friend Class diagramElement
        Friend elevation As Double
        Friend value As Double
        Friend valueDown As Double
        Friend hasSingleValue As Boolean

        ''' <summary>
        ''' For single-value samples valueDown is ignored, so the minimum and maximum come from
        ''' value alone.
        ''' </summary>
        Friend Function getMinValue() As Double
            If hasSingleValue Then
                getMinValue = value
            Else
                getMinValue = Math.Min(value, valueDown)

            End If
        End Function

        Friend Function getMaxValue() As Double
            If hasSingleValue Then
                getMaxValue = value
            Else
                getMaxValue = Math.Max(value, valueDown)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Diagram kind codes. Within this class only DIAGRAM_DEFLECTION is read, both as the step size
    ''' 10 and as a text alignment value.
    ''' </summary>
    Friend Const DIAGRAM_LATERAL = 0
    Friend Const DIAGRAM_VERTICAL_STRESS = 1
    Friend Const DIAGRAM_EFFECTIVE_VERTICAL = 2
    Friend Const DIAGRAM_NET_HORIZONTAL = 3
    Friend Const DIAGRAM_WATER_NET = 4
    Friend Const DIAGRAM_WATER_PRESSURE = 6
    Friend Const DIAGRAM_SURCHARGE = 7
    Friend Const DIAGRAM_MOMENT = 8
    Friend Const DIAGRAM_SHEAR = 9
    Friend Const DIAGRAM_DEFLECTION = 10
    Friend Const DIAGRAM_SEISMIC = 23
    Friend Const DIAGRAM_AXIAL = 28
    Friend Const DIAGRAM_WATER_GRADIENT = 29
    Friend Const DIAGRAM_APPARENT_ENVELOPE = 39

    ''' <summary>
    ''' minValue and maxValue hold the data range, and minScale, maxScale and stepScale hold the
    ''' rounded axis range from calcScaleMinMax. topElevation and bottomElevation come from the
    ''' first and last samples.
    ''' </summary>
    Friend Property valuesList As List(Of diagramElement)
    Friend Property minValue As Double
    Friend Property maxValue As Double
    Friend Property minScale As Integer
    Friend Property maxScale As Integer
    Friend Property stepScale As Integer
    Friend Property topElevation As Double
    Friend Property bottomElevation As Double
    ''' <summary>
    ''' Each constructor builds valuesList from one input shape and then derives the ranges;
    ''' stepScale stays 1 until calcScaleMinMax replaces it.
    ''' </summary>
    Public Sub New(ByRef elevation() As Double, ByRef arr1() As SoilSpring, ByRef arr2() As SoilSpring, StageIndex As Integer, reverseValues As Boolean)
        stepScale = 1
        valuesList = consolidateArrays(elevation, arr1, arr2, StageIndex, reverseValues)
        If valuesList IsNot Nothing Then recalcAll()
    End Sub

    Public Sub New(ByRef elevation() As Double, ByRef arr1(,) As Double, ByRef arr2(,) As Double, StageIndex As Integer, reverseValues As Boolean)
        stepScale = 1
        valuesList = consolidateArrays(elevation, arr1, arr2, StageIndex, reverseValues)
        recalcAll()
    End Sub

    Public Sub New(ByRef elevation() As Double, ByRef arr1() As Double, ByRef arr2() As Double, StageIndex As Integer, reverseValues As Boolean)
        stepScale = 1
        valuesList = consolidateArrays(elevation, arr1, arr2, StageIndex, reverseValues)
        recalcAll()
    End Sub

    Public Sub recalcAll()
        If valuesList Is Nothing Then Exit Sub
        calcMinMax()
        calcScaleMinMax()
    End Sub

    ''' <summary>
    ''' The length of elevation sets the sample count, so arr1 and any non-Nothing arr2 need at
    ''' least that many entries. reverseValues negates every value, and arr2 = Nothing makes every
    ''' sample single-valued.
    ''' </summary>
    Friend Function consolidateArrays(ByRef elevation() As Double, ByRef arr1() As SoilSpring, ByRef arr2() As SoilSpring, StageIndex As Integer, reverseValues As Boolean) As List(Of diagramElement)
        consolidateArrays = New List(Of diagramElement)
        If elevation Is Nothing Then
            consolidateArrays = Nothing
            Exit Function
        End If

        Dim maxIndex As Integer = elevation.Length - 1
        Dim IV As Integer = 1
        If reverseValues Then IV = -1

        Dim ua As Double
        For i = 0 To maxIndex
            Dim newElement As New diagramElement
            newElement.elevation = elevation(i)
            newElement.value = IV * arr1(i).R(StageIndex)
            If arr2 IsNot Nothing Then
                newElement.valueDown = IV * arr2(i).R(StageIndex)
                newElement.hasSingleValue = False
            Else
                newElement.hasSingleValue = True
            End If



            consolidateArrays.Add(newElement)
        Next

    End Function
    ''' <summary>
    ''' Reads column StageIndex of row i. When arr1 is Nothing the result is an empty list, not
    ''' Nothing, so the data range stays at zero and the axis becomes -1 to 1.
    ''' </summary>
    Friend Function consolidateArrays(ByRef elevation() As Double, ByRef arr1(,) As Double, ByRef arr2(,) As Double, StageIndex As Integer, reverseValues As Boolean) As List(Of diagramElement)
        consolidateArrays = New List(Of diagramElement)
        If elevation Is Nothing Then
            consolidateArrays = Nothing
            Exit Function
        End If

        Dim maxIndex As Integer = elevation.Length - 1
        Dim IV As Integer = 1
        If reverseValues Then IV = -1

        Dim ua As Double
        If arr1 IsNot Nothing Then
            For i = 0 To maxIndex
                Dim newElement As New diagramElement
                newElement.elevation = elevation(i)
                newElement.value = IV * arr1(i, StageIndex)
                If arr2 IsNot Nothing Then
                    newElement.valueDown = IV * arr2(i, StageIndex)
                    newElement.hasSingleValue = False
                Else
                    newElement.hasSingleValue = True
                End If



                consolidateArrays.Add(newElement)
            Next
        End If

    End Function
    ''' <summary>
    ''' Plain-array overload that reads one value per elevation directly from arr1(i).
    ''' </summary>
    Friend Function consolidateArrays(ByRef elevation() As Double, ByRef arr1() As Double, ByRef arr2() As Double, StageIndex As Integer, reverseValues As Boolean) As List(Of diagramElement)
        consolidateArrays = New List(Of diagramElement)
        If elevation Is Nothing Then
            consolidateArrays = Nothing
            Exit Function
        End If

        Dim maxIndex As Integer = elevation.Length - 1
        Dim IV As Integer = 1
        If reverseValues Then IV = -1

        Dim ua As Double
        For i = 0 To maxIndex
            Dim newElement As New diagramElement
            newElement.elevation = elevation(i)
            newElement.value = IV * arr1(i)
            If arr2 IsNot Nothing Then
                newElement.valueDown = IV * arr2(i)
                newElement.hasSingleValue = False
            Else
                newElement.hasSingleValue = True
            End If



            consolidateArrays.Add(newElement)
        Next

    End Function
    ''' <summary>
    ''' Scans both values of every sample to find the overall range. topElevation is taken from
    ''' index 0 and bottomElevation from the last index, so the list order decides which end is the
    ''' top. An empty list leaves all four properties unchanged.
    ''' </summary>
    Friend Sub calcMinMax()
        If valuesList Is Nothing Then Exit Sub
        If valuesList.Count > 0 Then
            Dim minVal As Double = valuesList(0).getMinValue
            Dim maxVal As Double = valuesList(0).getMaxValue

            For Each vl In valuesList
                minVal = Math.Min(minVal, vl.getMinValue)
                maxVal = Math.Max(maxVal, vl.getMaxValue)
            Next

            minValue = minVal
            maxValue = maxVal

            topElevation = valuesList(0).elevation
            bottomElevation = valuesList(valuesList.Count - 1).elevation
        End If

    End Sub

    ''' <summary>
    ''' Only widens the range, never narrows it, then recomputes the axis range and step.
    ''' </summary>
    Friend Sub importMinMax(exMin As Double, exMax As Double)
        minValue = Math.Min(minValue, exMin)
        maxValue = Math.Max(maxValue, exMax)
        calcScaleMinMax()
    End Sub

    ''' <summary>
    ''' Gives two diagrams one shared range. This diagram first absorbs the other's range, then
    ''' passes the combined range back. For example, -3..42 and -20..10 both become -20..42, and
    ''' calcScaleMinMax turns that into an axis of -30..50 with step 10.
    ''' </summary>
    Friend Sub setCommonMinMax(ByRef inDiagram As wallDiagram)
        importMinMax(inDiagram.minValue, inDiagram.maxValue)
        inDiagram.importMinMax(minValue, maxValue)
    End Sub

    ''' <summary>
    ''' getRealWidth spans the data range, while getScaleWidth spans the rounded axis range used for
    ''' drawing.
    ''' </summary>
    Friend Function getRealWidth() As Double
        getRealWidth = maxValue - minValue
    End Function

    Friend Function getScaleWidth() As Double
        getScaleWidth = maxScale - minScale
    End Function

    ''' <summary>
    ''' Gives drawing units per value unit by fitting the axis range into availableWidth: a width of
    ''' 100 over an axis of -5..45 gives 2. A zero-width axis falls back to 1.
    ''' </summary>
    Friend Function getScale(availableWidth) As Double
        Dim realWidth = getScaleWidth()
        If realWidth <> 0 Then
            getScale = availableWidth / realWidth
        Else
            getScale = 1
        End If
    End Function

    ''' <summary>
    ''' Tries steps from possStep in order and keeps the first whose axis needs at most 10 steps in
    ''' total, counting outward from 0 so zero is always on the axis. The lower end keeps stepping
    ''' while it is still at or above minValue, so it lands strictly below minValue, or stays at 0
    ''' when minValue is positive; the upper end mirrors this. For data -3..42, step 1 needs 47
    ''' steps, while step 5 needs 1 below and 9 above, giving -5..45. The search stops at step 1000
    ''' even if that needs more than 10 steps. The step count is returned.
    ''' </summary>
    Friend Function calcScaleMinMax() As Integer

        If valuesList Is Nothing Then
            Return 1
        End If

        Dim possStep() As Integer = {1, 5, DIAGRAM_DEFLECTION, 25, 50, 100, 200, 250, 500, 1000, 999999}
        Dim i = 0
        Dim j As Integer
        Dim cnt As Integer = 0
        Do
            cnt = 0
            j = possStep(i)

            Dim s As Integer = 0
            Do While s >= minValue
                s -= j
                cnt += 1
            Loop
            Dim e As Integer = 0
            Do While e <= maxValue
                e += j
                cnt += 1
            Loop
            minScale = s
            maxScale = e
            ' Moves to the next larger step only while the count is too high and the 1000 cap has
            ' not been reached, so i never passes the index of 1000.
            If cnt > 10 AndAlso j <> 1000 Then
                i += 1

            End If
        Loop Until cnt <= 10 Or j = 1000
        stepScale = possStep(i)
        Return cnt
    End Function

    ''' <summary>
    ''' Multiplies both values of every sample in place, leaving elevations untouched, then
    ''' recomputes the data and axis ranges. Any shared range set earlier is replaced by this
    ''' diagram's own range.
    ''' </summary>
    Friend Sub scaleValues(scale As Double)
        For Each vl In valuesList
            vl.value = scale * vl.value
            vl.valueDown = scale * vl.valueDown
        Next

        recalcAll()
    End Sub

    ''' <summary>
    ''' Builds the axis block: a horizontal line five text heights above insPnt, a centred label
    ''' above that line, and a labelled major tick at each step. Tick positions use this object's
    ''' minScale, maxScale and stepScale, so value s lands at insPnt.x + s * horScale.
    ''' </summary>
    Friend Function renderHorizontalScaleAxis(ByRef insPnt As sVertexType, minValue As Integer, maxValue As Integer, stepValue As Integer, horScale As Double, txtHt As Double, axisLabel As String, layerName As String, style As Integer) As sSimpleBlock
        Dim vertDistance As Double = txtHt * 5
        Dim verticalInsPnt As Double = insPnt.y + vertDistance
        Dim AxisInsPnt As New sVertexType(insPnt.x, verticalInsPnt, 0)
        Dim bAxes As New sSimpleBlock(layerName, "ByLayer")

        Dim minX = AxisInsPnt.x + minScale * horScale
        Dim maxX = AxisInsPnt.x + maxScale * horScale
        Dim line0 As New slineType(minX, verticalInsPnt, maxX, verticalInsPnt)
        bAxes.addEntity(line0)

        Dim midP As sVertexType = line0.getMidPoint
        Dim lblText As New sTextType(axisLabel, midP.x, midP.y + 3 * txtHt, CSng(txtHt * 1.2), 0, layerName)
        lblText.alignment = DIAGRAM_DEFLECTION
        bAxes.addEntity(lblText)
        Dim ticLengthLong As Double = txtHt * 2

        Dim cnt = 0
        For s = minScale To maxScale Step stepScale
            Dim x As Double = insPnt.x + s * horScale
            Dim ln1 As New slineType(x, verticalInsPnt, x, verticalInsPnt - ticLengthLong)
            Dim lblScale As New sTextType(s.ToString + " ", x, verticalInsPnt + txtHt * 0.5, CSng(txtHt), 0, layerName)
            lblScale.alignment = DIAGRAM_DEFLECTION
            bAxes.addEntity(ln1)
            bAxes.addEntity(lblScale)
            ' Between major ticks it adds four half-length minor ticks at fifths of a step; none
            ' follow the final tick at maxScale.
            If s <> maxScale Then
                Dim dx As Double = horScale * stepScale / 5
                For subCnt As Double = 1 To 4
                    Dim tic2 As New slineType(x + dx * subCnt, verticalInsPnt, x + dx * subCnt, verticalInsPnt - ticLengthLong / 2)
                    bAxes.addEntity(tic2)
                Next
            End If

            cnt += 1
        Next

        Return bAxes

    End Function

    Friend Function renderDiagram(ByRef insPnt As sVertexType, availableWidth As Double, stageI As Integer, txtHt As Double, layerName As String, flagRenderAxis As Boolean, axisLabel As String, flagRenderArrows As Boolean, flagIsFilled As Boolean, flagRenderNegative As Boolean, flagRenderMinMax As Boolean) As List(Of sSimpleBlock)
        Dim out As New List(Of sSimpleBlock)
        Dim bDiagram As New sSimpleBlock(layerName, "ByLayer")
        Dim horScale As Double = getScale(availableWidth)
        ' Shifts the origin so minScale falls at insPnt.x and the first sample's elevation falls
        ' at insPnt.y. With minScale -5 and horScale 2, value 0 sits 10 units right of insPnt.x,
        ' matching the axis ticks.
        Dim insPntCurve As New sVertexType(insPnt.x - minScale * horScale, insPnt.y - topElevation)
        Dim insPntAxis As New sVertexType(insPnt.x - minScale * horScale, insPnt.y)

        If flagRenderAxis Then
            Dim bAxes As sSimpleBlock = renderHorizontalScaleAxis(insPntAxis, minScale, maxScale, stepScale, horScale, txtHt, axisLabel, "AXES", 0)
            Dim line0 As New slineType(insPntCurve.x, insPntCurve.y + topElevation, insPntCurve.x, insPntCurve.y + bottomElevation)
            bAxes.addEntity(line0)
            out.Add(bAxes)
        End If

        ' flagRenderNegative mirrors the drawn curve and arrows about the zero line, but the
        ' labels still show the unmirrored values.
        Dim flagInvert As Double = 1
        If flagRenderNegative Then flagInvert = -1
        Dim curveup As New sPolylineType

        ' minXup and maxXup start at 0. So minVertex is set only if some value is below zero, and
        ' maxVertex only if some value is above zero; otherwise the matching min or max label is
        ' skipped.
        Dim minXup As Double
        Dim maxXup As Double
        Dim minVertex As sVertexType
        Dim maxVertex As sVertexType
        For Each vl In valuesList
            Dim curVertex As New sVertexType(insPntCurve.x + flagInvert * vl.value * horScale, insPntCurve.y + vl.elevation)
            curveup.addVertex(curVertex)
            If vl.value < minXup Then
                minXup = vl.value
                minVertex = curVertex.clone
            End If
            If vl.value > maxXup Then
                maxXup = vl.value
                maxVertex = curVertex.clone
            End If
            ' A dual sample adds a second vertex at the same elevation and labels both ends,
            ' skipping any label that formats as 0.00. Coincident points add no vertex and no
            ' labels, but valueDown still takes part in the min and max search.
            If Not vl.hasSingleValue Then
                Dim curVertexB As New sVertexType(insPntCurve.x + flagInvert * vl.valueDown * horScale, insPntCurve.y + vl.elevation)
                If Not curVertex.checkCoincidence(curVertexB) Then
                    curveup.addVertex(curVertexB)
                    Dim leftP, rightP As sVertexType
                    Dim leftV, rightV As String
                    If curVertex.x < curVertexB.x Then
                        leftP = curVertex
                        rightP = curVertexB
                        leftV = String.Format("{0:0.00}", vl.value)
                        rightV = String.Format("{0:0.00}", vl.valueDown)
                    Else
                        leftP = curVertexB
                        rightP = curVertex
                        leftV = String.Format("{0:0.00}", vl.valueDown)
                        rightV = String.Format("{0:0.00}", vl.value)
                    End If

                    Dim txtH As Double = txtHt / 2
                    Dim lblText As New sTextType(leftV, leftP.x, leftP.y - txtH / 2, CSng(txtH), 0, "DIMENSIONS") With {.alignment = 11}
                    Dim lblText2 As New sTextType(rightV, rightP.x, rightP.y - txtH / 2, CSng(txtH), 0, "DIMENSIONS")
                    If lblText.text <> "0.00" Then
                        bDiagram.addEntity(lblText)
                    End If
                    If lblText2.text <> "0.00" Then
                        bDiagram.addEntity(lblText2)
                    End If
                End If
                If vl.valueDown < minXup Then
                    minXup = vl.valueDown
                    minVertex = curVertexB.clone
                End If
                If vl.valueDown > maxXup Then
                    maxXup = vl.valueDown
                    maxVertex = curVertexB.clone
                End If
            End If
        Next

        bDiagram.addEntity(curveup)

        If flagIsFilled Then
            ' The fill is the curve closed back along the zero line: after the last sample it adds
            ' the bottom point, then the top point on that line. It has fillAlpha 50, no drawn
            ' boundary, and is not exported to DXF.
            Dim hatch As New sHatchType(curveup) With {.drawBoundary = False, .fillAlpha = 50, .exportToDXF = False}
            hatch.addVertex(New sVertexType(insPntCurve.x, insPntCurve.y + bottomElevation))
            hatch.addVertex(New sVertexType(insPntCurve.x, insPntCurve.y + topElevation))
            bDiagram.addEntity(hatch)

        End If


        If flagRenderArrows Then
            ' Draws about 15 arrows, using a stride of count / 15 rounded by CInt with a minimum
            ' of 1. For 100 samples the stride is 7, giving arrows at indices 0, 7, ..., 98.
            ' Arrows use value only, and a head is added only when the shaft is longer than one
            ' text height.
            Dim arrowNo As Integer = 15
            Dim arPeriod As Integer = CInt(valuesList.Count / arrowNo)
            If arPeriod < 1 Then arPeriod = 1

            Dim endPart As Integer = valuesList.Count - 1

            For i = 0 To endPart Step arPeriod
                Dim endPnt As New sVertexType(insPntCurve.x + flagInvert * valuesList(i).value * horScale, insPntCurve.y + valuesList(i).elevation)
                Dim lineSp As New slineType(endPnt, New sVertexType(insPntCurve.x, insPntCurve.y + valuesList(i).elevation))
                Dim ca As sEntityGeneric = bDiagram.addEntity(lineSp)
                ca.layer = layerName
                If lineSp.length > txtHt Then
                    Dim hatch As sPolylineType = lineSp.getArrowHead(txtHt)
                    bDiagram.addEntity(hatch)
                End If
            Next
        End If

        ' Labels the extreme values found above at their vertices, using half the text height, on
        ' the DIMENSIONS layer.
        If flagRenderMinMax Then

            If minVertex IsNot Nothing Then
                Dim lblMinText As String = String.Format("{0:0.00}", minXup)
                Dim txtH As Double = txtHt / 2
                Dim lblText As New sTextType(lblMinText, minVertex.x, minVertex.y - txtH / 2, CSng(txtH), 0, "DIMENSIONS") With {.alignment = 11}
                bDiagram.addEntity(lblText)
            End If

            If maxVertex IsNot Nothing Then
                Dim lblMaxText As String = String.Format("{0:0.00}", maxXup)
                Dim txtH As Double = txtHt / 2
                Dim lblText As New sTextType(lblMaxText, maxVertex.x, maxVertex.y - txtH / 2, CSng(txtH), 0, "DIMENSIONS")
                bDiagram.addEntity(lblText)
            End If

        End If

        out.Add(bDiagram)


        Return out
    End Function

End Class
End Namespace
