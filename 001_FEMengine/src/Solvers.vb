' Solves a sparse linear system by handing it to an external executable through text files in the
' results folder. superLU and superLU_SG write the pointer array xa, the index array Cls, the
' value array Vs and the load vector, one value per line, to xa.txt, asup.txt, vS.txt and b.txt.
' They then start an executable from analysisUrl and wait for it to finish. superLUmodified
' rewrites only b.txt before rerunning, so it depends on matrix files left by an earlier call.
' None of these routines reads a solution back, and SuperLUsolve instead forwards the arrays to
' superLUforVB.
Imports System.Runtime.InteropServices
Imports MathNet.Numerics.LinearAlgebra
Module Solvers

    ''' <summary>
    ''' Passes the arrays and counts unchanged to superLUforVB and returns that call's integer
    ''' result; no files or processes are involved.
    ''' </summary>
    Public Function SuperLUsolve(ByRef aSafe As Double(), ByRef rhsSafe As Double(), ByRef asubSafe As Integer(), ByRef xaSafe As Integer(), ByVal nnz As Integer, ByVal n As Integer) As Integer
        Return superLUforVB.SuperLUsolve(aSafe, rhsSafe, asubSafe, xaSafe, nnz, n)
    End Function


    ''' <summary>
    ''' Writes the four input files, then runs DeepFEMvs.exe. Cls and Vs are written only up to NNZ
    ''' entries, so each must hold at least NNZ elements, while xa and loadvector are written in
    ''' full whatever their length.
    ''' </summary>
    Public Sub superLU(ByRef xa() As Integer, ByRef Cls() As Integer, ByRef Vs() As Double, ByRef loadvector() As Double, ByVal NNZ As Integer, ByVal Ndof As Integer, ByVal resultsUrl As String, ByVal analysisUrl As String)

        Dim StartTime As DateTime = Now


        ' The folder named by resultsUrl must already exist; each StreamWriter replaces any
        ' earlier file of the same name.
        Using outputFile As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/xa.txt"))
            For c = 0 To xa.Count - 1
                outputFile.WriteLine(xa(c))
            Next
        End Using
        Using outputFile As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/asup.txt"))
            For c = 0 To NNZ - 1
                outputFile.WriteLine(Cls(c))
            Next
        End Using
        Using outputFile As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/vS.txt"))
            For c = 0 To NNZ - 1
                outputFile.WriteLine(Vs(c))
            Next
        End Using
        Using outputFile As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/b.txt"))
            For c = 0 To loadvector.Count - 1
                outputFile.WriteLine(loadvector(c))
            Next
        End Using

        ' SubTime holds the seconds spent writing files; StartTime is reset so SubTime2 measures
        ' only the solver run.
        Dim SubTime As Double = Now.Subtract(StartTime).TotalSeconds
        StartTime = Now

        'executable call
        Dim startInfo = New ProcessStartInfo()
        startInfo.FileName = analysisUrl + "/DeepFEMvs.exe"

        Dim argum = resultsUrl

        ' Backslashes become forward slashes, and the path is quoted with a trailing slash, so
        ' C:\run\out is passed as "C:/run/out/" and a path containing spaces stays a single
        ' argument.
        Dim fileName = argum.Replace("\", "/")

        Dim File_ename As String = (Chr(34) & fileName & "/" & Chr(34))

        ' The command line is Ndof, NNZ and the folder, in that order and separated by single
        ' spaces.
        startInfo.Arguments = CStr(Ndof) + " " + CStr(NNZ) + " " + File_ename

        ' Files the executable opens by relative path resolve against analysisUrl.
        startInfo.WorkingDirectory = analysisUrl

        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        Dim process = System.Diagnostics.Process.Start(startInfo)

        ' Blocks the caller until the solver exits, so its output is complete when this method
        ' returns; ExitCode is read before Dispose releases the process handle.
        process.WaitForExit()

        Dim intExitCode As Integer = process.ExitCode
        process.Dispose()
        ' A nonzero exit code only shows a message box and throws nothing, so the caller carries
        ' on after a failed solve.
        If intExitCode <> 0 Then
            MsgBox("SuperLU solver crushed. error code: " + CStr(intExitCode))
        End If

        Dim SubTime2 As Double = Now.Subtract(StartTime).TotalSeconds

    End Sub
    ''' <summary>
    ''' Writes the same files and passes the same arguments as superLU, but buffers each file in
    ''' memory first and runs superluexecutable.exe.
    ''' </summary>
    Public Sub superLU_SG(ByRef xa() As Integer, ByRef Cls() As Integer, ByRef Vs() As Double, ByRef loadvector() As Double, ByVal NNZ As Integer, ByVal Ndof As Integer, ByVal resultsUrl As String, ByVal analysisUrl As String)

        Dim StartTime As DateTime = Now


        ' The array is formatted into a MemoryStream through a UTF-8 writer with no byte-order
        ' mark and a 64 KB buffer. Flush must run before WriteTo, or lines still in the writer's
        ' buffer would be missing from the file.
        Using memstream As New System.IO.MemoryStream
            'writes all the text file x array
            Dim sw As New System.IO.StreamWriter(memstream, New System.Text.UTF8Encoding(False), 64 * 1024)
            sw.AutoFlush = False
            For c = 0 To xa.Count - 1
                sw.WriteLine(xa(c))
            Next
            sw.Flush()

            'code that really writes the file, using a 64kB buffer
            Dim writeStream As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/xa.txt"), False, New System.Text.UTF8Encoding(False), 64 * 1024)
            memstream.WriteTo(writeStream.BaseStream)
            writeStream.Close()
        End Using

        Using memstream As New System.IO.MemoryStream
            'writes all the text file asup array
            Dim sw As New System.IO.StreamWriter(memstream, New System.Text.UTF8Encoding(False), 64 * 1024)
            sw.AutoFlush = False
            For c = 0 To NNZ - 1
                sw.WriteLine(Cls(c))
            Next
            sw.Flush()

            'code that really writes the file, using a 64kB buffer
            Dim writeStream2 As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/asup.txt"), False, New System.Text.UTF8Encoding(False), 64 * 1024)
            memstream.WriteTo(writeStream2.BaseStream)
            writeStream2.Close()
        End Using

        Using memstream As New System.IO.MemoryStream
            'writes all the text file Vs array
            Dim sw As New System.IO.StreamWriter(memstream, New System.Text.UTF8Encoding(False), 64 * 1024)
            sw.AutoFlush = False
            For c = 0 To NNZ - 1
                sw.WriteLine(Vs(c))
            Next
            sw.Flush()

            'code that really writes the file, using a 64kB buffer
            Dim writeStream3 As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/vS.txt"), False, New System.Text.UTF8Encoding(False), 64 * 1024)
            memstream.WriteTo(writeStream3.BaseStream)
            writeStream3.Close()
        End Using

        Using memstream As New System.IO.MemoryStream
            'writes all the text file load vector
            Dim sw As New System.IO.StreamWriter(memstream, New System.Text.UTF8Encoding(False), 64 * 1024)
            sw.AutoFlush = False
            For c = 0 To loadvector.Count - 1
                sw.WriteLine(loadvector(c))
            Next
            sw.Flush()

            'code that really writes the file, using a 64kB buffer
            Dim writeStream4 As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/b.txt"), False, New System.Text.UTF8Encoding(False), 64 * 1024)
            memstream.WriteTo(writeStream4.BaseStream)
            writeStream4.Close()
        End Using

        Dim SubTime As Double = Now.Subtract(StartTime).TotalSeconds
        StartTime = Now

        'executable call
        Dim startInfo = New ProcessStartInfo()
        startInfo.FileName = analysisUrl + "/superluexecutable.exe"

        Dim argum = resultsUrl

        Dim fileName = argum.Replace("\", "/")

        Dim File_ename As String = (Chr(34) & fileName & "/" & Chr(34))

        startInfo.Arguments = CStr(Ndof) + " " + CStr(NNZ) + " " + File_ename

        startInfo.WorkingDirectory = analysisUrl

        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        Dim process = System.Diagnostics.Process.Start(startInfo)

        process.WaitForExit()

        Dim intExitCode As Integer = process.ExitCode
        process.Dispose()
        If intExitCode <> 0 Then
            MsgBox("SuperLU solver crushed. error code: " + CStr(intExitCode))
        End If

        Dim SubTime2 As Double = Now.Subtract(StartTime).TotalSeconds

    End Sub
    ''' <summary>
    ''' Rewrites only b.txt and reruns superluexecutable.exe. xa.txt, asup.txt and vS.txt must
    ''' already be in resultsUrl from an earlier call for the same matrix, and NNZ must match them.
    ''' </summary>
    Public Sub superLUmodified(ByRef loadvector() As Double, ByVal Ndof As Integer, ByVal NNZ As Integer, ByVal resultsUrl As String, ByVal analysisUrl As String)


        Using outputFile As New System.IO.StreamWriter(resultsUrl + Convert.ToString("/b.txt"))
            For c = 0 To loadvector.Count - 1
                outputFile.WriteLine(loadvector(c))
            Next
        End Using

        'executable call
        Dim startInfo = New ProcessStartInfo()
        startInfo.FileName = analysisUrl + "/superluexecutable.exe"

        Dim argum = resultsUrl

        Dim fileName = argum.Replace("\", "/")

        Dim File_ename As String = (Chr(34) & fileName & "/" & Chr(34))

        startInfo.Arguments = CStr(Ndof) + " " + CStr(NNZ) + " " + File_ename

        startInfo.WorkingDirectory = analysisUrl

        startInfo.WindowStyle = ProcessWindowStyle.Hidden
        Dim process = System.Diagnostics.Process.Start(startInfo)

        process.WaitForExit()

        Dim intExitCode As Integer = process.ExitCode
        process.Dispose()
        If intExitCode <> 0 Then
            MsgBox("SuperLU solver crushed. error code: " + CStr(intExitCode))
        End If


    End Sub

End Module
