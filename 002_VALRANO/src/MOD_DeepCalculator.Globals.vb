Partial Module MOD_DeepCalculator

    ''' <summary>When set, CalculateALLnew skips the automatic design/redesign of walls and supports.</summary>
    Public SkipRedesignRoutines As Boolean = False

    ''' <summary>Fixed code mode: the design approach and its factors come from the project code and cannot be edited in the wizard.</summary>
    Public UseCodeMode As Boolean = False

    ''' <summary>The basic sheet-pile-wall edition: the wizard and the code cases offer only its reduced set.</summary>
    Public IsBasicSPW As Boolean = False

    ''' <summary>The actual expenses entered for the project, in the order they were incurred.</summary>
    Public Expenses As New List(Of Double)

    ''' <summary>The running total of Expenses (entry i = sum of expenses 0 to i), rebuilt after each calculation.</summary>
    Public ExpenseTrack As New List(Of Double)

    ''' <summary>Rebuilds Track as the running total of E.</summary>
    Public Sub GenerateExpenseTracking(ByRef Track As List(Of Double), ByRef E As List(Of Double))
        If Track Is Nothing Then Track = New List(Of Double)
        Track.Clear()
        If E Is Nothing Then Exit Sub
        Dim Total As Double = 0
        For Each x As Double In E
            Total += x
            Track.Add(Total)
        Next
    End Sub

End Module
