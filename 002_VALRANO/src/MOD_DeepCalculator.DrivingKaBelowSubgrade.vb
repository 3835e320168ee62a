Partial Module MOD_DeepCalculator

    Public Sub Drive_Ka_BelowSubgrade(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As WallResults)
        ' DR_Side = -1 LEFT
        ' DR_Side = +1 RIGHT

        Dim I As Integer
        Dim TmpR As Double

        ' Any DR_Side other than -1 takes the right-side branch.
        If (DR_Side = -1) Then
            TmpR = MyW.SpLI(MyW.iExc(MyN)).R(MyN)
            For I = MyW.iExc(MyN) To MyW.Nd
                MyW.SpLI(I).R(MyN) = MyW.SpLI(I).Sa(MyN)
                MyW.SpLJ(I).R(MyN) = MyW.SpLJ(I).Sa(MyN)
            Next ' I
            MyW.SpLI(MyW.iExc(MyN)).R(MyN) = TmpR
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        Else
            TmpR = MyW.SpRI(MyW.iExc(MyN)).R(MyN)
            For I = MyW.iExc(MyN) To MyW.Nd
                MyW.SpRI(I).R(MyN) = MyW.SpRI(I).Sa(MyN)
                MyW.SpRJ(I).R(MyN) = MyW.SpRJ(I).Sa(MyN)
            Next ' I
            MyW.SpRI(MyW.iExc(MyN)).R(MyN) = TmpR
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If
    End Sub

End Module
