''' <summary>The wizard's Stages grid as a user types in it.</summary>
Public Class WizardStagesGridTests

    ' Job: a support depth typed in the wizard's Stages grid. The wizard opens with the row depth 2,
    ' Hexc 2.5; the grid parses a typed depth into the type of the value the cell holds (under Mono),
    ' so a depth of 1.5 must parse on that row as it does on the others.
    <Fact>
    Public Sub WizardDefaultSupportRowTakesADecimalDepth()
        TestProjects.SandProject()
        Dim Typed As Object = Nothing
        FormTests.OnDialog(Of FRM_Wizard)(Sub(F)
                                              Dim C As DataGridViewCell = F.DGR(0, 0)
                                              Try
                                                  Typed = C.ParseFormattedValue("1.5", C.InheritedStyle, Nothing, Nothing)
                                              Finally
                                                  F.Close()
                                              End Try
                                          End Sub,
                                          Sub()
                                              Dim Wiz As New FRM_Wizard(0)
                                          End Sub)
        Assert.Equal(1.5, CDbl(Typed), 6)
    End Sub

End Class
