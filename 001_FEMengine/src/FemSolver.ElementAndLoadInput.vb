' Reads plain-text element and load definitions into the solver. input2DElements splits each line
' on spaces and tabs, picks an element type from the first token, builds that element and hands it
' to addElement. Most node and material references in the file are 1-based and are shifted to
' 0-based indices into Nodes and materials, so those collections must be filled before this runs.
' input2DLoads gathers every non-blank line of a load file into one new LoadPattern and registers
' it through addLoadPattern only after the whole file is read.
Imports FEMengine.MathFunctions
Imports FEMengine.Algebra
Imports FEMengine.sparseSolvers
Imports FEMengine.sparseMatrix
Imports FEMengine.FemMesher
Imports FEMengine.FEMvertex

Partial Public Class FemSolver

    ''' <summary>
    ''' String tokens go straight into constructor arguments, and VB's implicit conversion turns
    ''' them into numbers or booleans, so a malformed token throws and stops reading the rest of the
    ''' file.
    ''' </summary>
    Public Sub input2DElements(ByVal urlElements As String)
        Dim urlnodes = urlElements
        Using Reader1 As New System.IO.StreamReader(urlnodes)
        While Reader1.EndOfStream = False
            ' A blank line splits to an empty array and is skipped.
            Dim line As String() = Reader1.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If line.Length = 0 Then Continue While
            ' A Triangle line adds no element and also gets no unknown-element warning.
            If line(0) = "Triangle" Then

            ElseIf line(0) = "TriangleQuad" Then
                ' Unlike the other types, the six node tokens are passed as they stand rather than
                ' looked up in Nodes; the material index is 1-based and a copy of that material is
                ' taken.
                addElement(New triangleQuadratic(line(1), line(2), line(3), line(4), line(5), line(6), materials(line(7) - 1).CopyMat, line(8), line(9)))
            ElseIf line(0) = "Beam2D" Then
                addElement(New beam2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), line(5)))
            ElseIf line(0) = "Truss2D" Then
                ' Exactly five tokens (upper bound 4) pass False as the last argument; any longer
                ' line passes token 5 instead.
                If line.GetUpperBound(0) = 4 Then
                    addElement(New truss2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), False))
                Else
                    'with self weight
                    addElement(New truss2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), line(5)))
                End If

            ElseIf line(0) = "Cable2D" Then
                ' Six tokens (upper bound 5) supply the third property; any other length passes 0.
                If UBound(line) = 5 Then
                    addElement(New cable2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), line(5)))
                Else
                    'E A 
                    addElement(New cable2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), 0))
                End If

            ElseIf line(0) = "InterfaceSpring2D" Then
                'InterfaceSpring kn ks
                addElement(New interfaceSpring2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4)))
            ElseIf line(0) = "GroundforceHinge2D" Then
                'GroundforceHinge2D node1 node2 t enforcedoftn
                addElement(New groundforceHinge2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4)))

            ElseIf line(0) = "ElastoplasticSpring2D" Then
                ' One plastic flag per spring component, with a pair of values per component in
                ' plresval.
                Dim isEP(2) As Boolean
                Dim plresval(2, 1) As Double
                isEP(0) = line(5)
                isEP(1) = line(6)
                isEP(2) = line(7)
                Dim pos As Integer = 8

                ' Value pairs are packed: only flagged components consume tokens, in order. With
                ' flags False, True, True, tokens 8-9 fill component 1 and tokens 10-11 fill
                ' component 2, while component 0 keeps zeros.
                For i = 0 To 2
                    If isEP(i) = True Then
                        plresval(i, 0) = line(pos)
                        plresval(i, 1) = line(pos + 1)
                        pos += 2
                    End If
                Next
                addElement(New Spring1DOF(Nodes(line(1) - 1), line(2), line(3), line(4), isEP, plresval))

            ElseIf line(0) = "ZeroThickInterface" Then
                addElement(New zerothickInterface(Nodes(line(1) - 1), Nodes(line(2) - 1), Nodes(line(3) - 1), Nodes(line(4) - 1), Nodes(line(5) - 1), Nodes(line(6) - 1), New InterfaceFrictionLawOpt(line(7), line(8), line(9), line(10), line(11), False)))

            ElseIf line(0) = "ZeroThickPermeability" Then
                addElement(New permeabilityInterface2D(Nodes(line(1) - 1), Nodes(line(2) - 1), Nodes(line(3) - 1), Nodes(line(4) - 1), line(5), line(6)))
            ElseIf line(0) = "ZeroThickPermeabilityFixed" Then
                ' Tokens 3 and 4 go to the constructor as values, not as node lookups.
                addElement(New permeabilityInterface2D(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), line(5), line(6)))

            ElseIf line(0) = "NodeToNodeSpring" Then
                'nodeId nodeid kx ks  
                If line.GetUpperBound(0) = 4 Then
                    ' Five tokens give a lumped-mass value of 0.
                    addElement(New NodeToNodeSpring(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), 0))
                Else
                    'with lumped mass
                    addElement(New NodeToNodeSpring(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), line(5)))
                End If
           
            ElseIf line(0) = "NodeToNodeSpringRot" Then
                'nodeId nodeid kx ku
                addElement(New NodeToNodeSpringRot(Nodes(line(1) - 1), Nodes(line(2) - 1), line(3), line(4), line(5)))

            ElseIf line(0) = "multilinearspring2D" Then
                'modeled as axialspring

                Dim numPoints As Integer = (line.GetUpperBound(0) - 2) / 2
                ' The line holds keyword, node, one value, then n forces and n displacements, so
                ' the upper bound is 2n+2. For example, nine tokens give upper bound 8, so
                ' numPoints is 3, forces come from tokens 3-5 and displacements from tokens 6-8.
                Dim disp(numPoints - 1) As Double
                Dim forces(numPoints - 1) As Double

                For i = 3 To numPoints + 2
                    forces(i - 3) = line(i)
                Next
                For i = numPoints + 3 To 2 * numPoints + 2
                    disp(i - numPoints - 3) = line(i)
                Next

                addElement(New multilinearSpring2D(Nodes(line(1) - 1), line(2), forces, disp))

            Else
                ' The line is skipped and reading continues.
                ConsoleWarning("Unknown Element.Element entry Ignored..")
            End If
        End While
        End Using

    End Sub

    Public Sub input2DLoads(ByVal urlLoads As String)
        ' One pattern collects all loads in the file.
        Dim currpattern As New LoadPattern
        Dim urlnodes = urlLoads
        Using Reader1 As New System.IO.StreamReader(urlnodes)
        While Reader1.EndOfStream = False
            Dim line As String() = Reader1.ReadLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If line.Length = 0 Then Continue While
            ' Four tokens give three load components; any other length uses only tokens 1 and 2,
            ' so a line with fewer than three tokens throws. The node token is passed without the
            ' 1-based shift.
            If UBound(line) = 3 Then
                Dim val1, val2, val3 As Double
                val1 = line(1)
                val2 = line(2)
                val3 = line(3)
                currpattern.nodeloads.add(New NodeLoad(line(0), {val1, val2, val3}))

            Else
                Dim val1, val2 As Double
                val1 = line(1)
                val2 = line(2)
                currpattern.nodeloads.add(New NodeLoad(line(0), {val1, val2}))

            End If
        End While
        End Using
        ' Registered even when the file held no loads.
        addLoadPattern(currpattern)
    End Sub
End Class
