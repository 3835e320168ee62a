Partial Public Class FRM_DrawPlanNew

    ''' <summary>The last handler that changed the view (kept for tracing).</summary>
    Friend WhatCalledMe As String = ""

    ''' <summary>The monitoring-site filter of the plan: the site view options of MOD_InclinoViewer.</summary>
    Friend ReadOnly Property MyViewFltrs As SensorFilterOptions
        Get
            Return MOD_InclinoViewer.MyOptions
        End Get
    End Property

    ''' <summary>
    ''' Prints the page header at (X, Y) in printer units: program name and page number, the date, and
    ''' the units of length and force of MyI, with a line below (about 140 units high).
    ''' </summary>
    Friend Sub PrintHeader(ByRef MyI As MODprojectInfo.ProjectInformation, ByVal X As Integer, ByVal Y As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByVal PageNumber As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim g As Graphics = ev.Graphics
        Using F1 As New Font("Arial", 12, FontStyle.Bold), F2 As New Font("Arial", 9)
            g.DrawString(MyProgName & " - Project plan", F1, Brushes.Black, X, Y)
            g.DrawString("Page " & PageNumber, F2, Brushes.Black, ev.MarginBounds.Right - 80, Y)
            g.DrawString("Date: " & Date.Now.ToShortDateString, F2, Brushes.Black, X, Y + 30)
            g.DrawString("Units: length " & MyI.UnitL & ", force " & MyI.UnitF & ", stress " & MyI.UnitS, F2, Brushes.Black, X, Y + 50)
            If P3 IsNot Nothing AndAlso P3.DesignSections IsNot Nothing Then
                g.DrawString("Design sections: " & (P3.DesignSections.GetUpperBound(0) + 1), F2, Brushes.Black, X, Y + 70)
            End If
        End Using
        g.DrawLine(Pens.Black, X, Y + 100, ev.MarginBounds.Right, Y + 100)
    End Sub

End Class
