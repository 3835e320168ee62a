''' <summary>
''' Reads a two-line soiltest.txt from a folder. The first line builds one constitutive model, and
''' the second line chooses a test to run with it. The first token of line one selects the model
''' type. An "undrained" keyword at a fixed index decides whether the token after it, or 0, is
''' passed as the last argument. For "triaxial", the model built from line one is handed to
''' SoilTest. Results go to OUTtriaxial.txt in the same folder, so line one must name a known model
''' first.
''' </summary>
Public Class AutoSoiltest
    Dim Mat As constitutiveLawOpt
    Dim SoilTest As SoilTest
    Public Sub New()

    End Sub
    Public Sub readAndRun(ByVal url As String)
        Dim locurl As String = url
        Using inputstream As IO.StreamReader = New IO.StreamReader(locurl & "\soiltest.txt")
        Dim entries As String() = inputstream.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        ' A line with a single token builds no model.
        If entries.GetUpperBound(0) = 0 Then
        Else
            If entries(0) = "VonMisesOpt" Then
                If entries(5) = "undrained" Then
                    Mat = New VonMisesOpt(entries(1), entries(2), entries(3), entries(4), entries(6))
                Else
                    Mat = New VonMisesOpt(entries(1), entries(2), entries(3), entries(4), 0)
                End If
            ElseIf entries(0) = "DruckerPragerOpt" Then
                ' DruckerPragerOpt takes two tokens after the keyword (8 and 9), while the drained
                ' branch passes 0 for both; False is passed in either case.
                If entries(7) = "undrained" Then
                    ' 2*PI*x/360 converts degrees to radians, e.g. 30 becomes about 0.5236.
                    Mat = New DruckerPragerOpt(entries(1), entries(2), entries(3), entries(4), 2 * Math.PI * CDbl(entries(5)) / 360, 2 * Math.PI * CDbl(entries(6)) / 360, entries(8), entries(9), False)
                Else
                    Mat = New DruckerPragerOpt(entries(1), entries(2), entries(3), entries(4), 2 * Math.PI * CDbl(entries(5)) / 360, 2 * Math.PI * CDbl(entries(6)) / 360, 0, 0, False)
                End If
            ElseIf entries(0) = "MohrCoulombOpt" Then
                If entries(7) = "undrained" Then
                    Mat = New MohrCoulombOpt(entries(1), entries(2), entries(3), entries(4), 2 * Math.PI * CDbl(entries(5)) / 360, 2 * Math.PI * CDbl(entries(6)) / 360, entries(8))
                Else
                    Mat = New MohrCoulombOpt(entries(1), entries(2), entries(3), entries(4), 2 * Math.PI * CDbl(entries(5)) / 360, 2 * Math.PI * CDbl(entries(6)) / 360, 0)
                End If
            ElseIf entries(0) = "HardeningOpt" Then
                ' Hardening and exponential models take seven values before the two degree-valued
                ' tokens, so the keyword sits at index 10.
                If entries(10) = "undrained" Then
                    Mat = New hardeningSTEPBYSTEP(entries(1), entries(2), entries(3), entries(4), entries(5), entries(6), entries(7), 2 * Math.PI * CDbl(entries(8)) / 360, 2 * Math.PI * CDbl(entries(9)) / 360, entries(11))
                Else
                    Mat = New hardeningSTEPBYSTEP(entries(1), entries(2), entries(3), entries(4), entries(5), entries(6), entries(7), 2 * Math.PI * CDbl(entries(8)) / 360, 2 * Math.PI * CDbl(entries(9)) / 360, 0)
                End If
            ElseIf entries(0) = "ExponentialOpt" Then
                If entries(10) = "undrained" Then
                    Mat = New FEMengine.ExponentialOpt(entries(1), entries(2), entries(3), entries(4), entries(5), entries(6), entries(7), 2 * Math.PI * CDbl(entries(8)) / 360, 2 * Math.PI * CDbl(entries(9)) / 360, entries(11))
                Else
                    Mat = New FEMengine.ExponentialOpt(entries(1), entries(2), entries(3), entries(4), entries(5), entries(6), entries(7), 2 * Math.PI * CDbl(entries(8)) / 360, 2 * Math.PI * CDbl(entries(9)) / 360, 0)
                End If
            ElseIf entries(0) = "HoekBrown" Then
                ' HoekBrown converts only one token from degrees, so its keyword sits at index 9.
                If entries(9) = "undrained" Then
                    Mat = New HoekBrown(entries(1), entries(2), entries(3), entries(4), entries(5), entries(6), entries(7), 2 * Math.PI * CDbl(entries(8)) / 360, entries(10))
                Else
                    Mat = New HoekBrown(entries(1), entries(2), entries(3), entries(4), entries(5), entries(6), entries(7), 2 * Math.PI * CDbl(entries(8)) / 360, 0)
                End If
            Else
            End If
        End If
        entries = inputstream.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        If entries(0) = "triaxial" Then
            ' Token 2 is negated before being passed. Token 4 then becomes the final axial target
            ' and token 6 the step count.
            SoilTest = New FEMengine.SoilTest(Mat, -CDbl(entries(2)))
            Dim numberofsteps As Integer = entries(6)
            Dim finaleaxial As Double = CDbl(entries(4))
            SoilTest.RunPushover(finaleaxial, numberofsteps, 0, 0)
            Using outstream As System.IO.StreamWriter = New System.IO.StreamWriter(locurl + System.Convert.ToString("/OUTtriaxial.txt"))
                ' Writes one line per imposed step, taking q, ev and e1_e3 at the same index, so
                ' those lists must be at least as long as deaxialImposed.
                For i = 0 To SoilTest.deaxialImposed.Count - 1
                    outstream.WriteLine(SoilTest.deaxialImposed(i) & " " & SoilTest.q(i) & " " & SoilTest.ev(i) & " " & SoilTest.e1_e3(i))
                Next
            End Using
        ElseIf entries(0) = "userTriaxial" Then
            ' userTriaxial only reads through the rest of the file; nothing is run or written.
            Do Until inputstream.EndOfStream
                inputstream.ReadLine()
            Loop
        End If
        End Using

    End Sub

End Class
