' A modal dialog that edits a list of per-stage property records. The constructor works on a clone
' of the caller's list, lists each record by its stage number, fills the stage combo, shows
' itself, and copies the list back only after OK. Picking a list entry loads that record into the
' controls through UpdateFRM. The other handlers write edits back to the record at the list box's
' selected index, so L and LST must keep the same order. Option Strict Off lets handlers convert
' text to numbers implicitly, and bad text throws into the Catch blocks.
Option Strict Off
Option Explicit On

Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_UtilityLines
Public Class FRM_ItemStageProperties

    ''' <summary>
    ''' Set only by OK. The constructor reads it after ShowDialog returns, so Cancel or closing the
    ''' window leaves it False and the caller's list untouched.
    ''' </summary>
    Public getVals As Boolean


    ''' <summary>
    ''' Working copy of the records. Entry n always matches LST item n, because add and delete
    ''' change both at the same index.
    ''' </summary>
    Private L As New List(Of MOD_UtilityLines.ItemStageProperties)
    ''' <summary>
    ''' Stage number given to records created with BTN_ADD, taken from MyN.
    ''' </summary>
    Public CurrentStage As Integer

    ''' <summary>
    ''' Runs the whole edit session. ShowDialog blocks here until the form closes, and o is replaced
    ''' only when getVals was set.
    ''' </summary>
    Public Sub New(ByRef o As Object, ByRef nStages As Object, ByRef MyN As Object)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LAB_Kx.Text = Project3D.GeneralInfo.UnitL & "/sec"
        Me.L = MOD_UtilityLines.ItemStageProperties.CloneList(o)


        ' Falls back to an empty list when the clone is Nothing, so adding and the index-based
        ' handlers still have a list to use.
        If Me.L Is Nothing Then
            Me.L = New List(Of ItemStageProperties)
        End If

        For Each x In Me.L

            Me.LST.Items.Add(x.MyN)

        Next
        ' The range is inclusive, so nStages = 3 adds 0, 1, 2, 3. A negative value adds nothing
        ' and leaves the combo empty.
        If nStages >= 0 Then
            For i As Integer = 0 To nStages
                Me.CBX_Stage.Items.Add(i)
            Next
        End If

        Me.CurrentStage = MyN
        Me.ShowDialog()
        If Me.getVals Then
            ' Hands the caller a clone of the working list rather than L itself.
            o = MOD_UtilityLines.ItemStageProperties.CloneList(Me.L)
        End If

    End Sub

    ''' <summary>
    ''' Only toggles the panel. This also fires when UpdateFRM sets Checked, so it must not write to
    ''' the record.
    ''' </summary>
    Private Sub CHK_UseSoilLoss_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseSoilLoss.CheckedChanged
        Me.PAN_VOL_LOSS.Visible = Me.CHK_UseSoilLoss.Checked

    End Sub

    ''' <summary>
    ''' Click fires on user clicks and not when UpdateFRM sets Checked, so loading a record never
    ''' writes back into it.
    ''' </summary>
    Private Sub CHK_UseSoilLoss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseSoilLoss.Click
        Dim i As Integer = Me.LST.SelectedIndex

        If i < 0 Then Exit Sub

        Me.L(i).UseVolumeLoss = Me.CHK_UseSoilLoss.Checked
    End Sub

    Private Sub LST_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LST.SelectedIndexChanged
        If Me.LST.SelectedIndex >= 0 Then
            Dim i As Integer = Me.LST.SelectedIndex
            UpdateFRM(Me.L(i))
            Me.GRB.Enabled = True
        Else
            Me.GRB.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The parameter is a record, not an index. Both combos show stored value + 1, so a stored -1
    ''' displays as item 0 and a stored 0 as item 1.
    ''' </summary>
    Private Sub UpdateFRM(ByRef i As MOD_UtilityLines.ItemStageProperties)
        Me.CBX_Stage.Text = i.MyN
        Me.CHK_UseSoilLoss.Checked = i.UseVolumeLoss
        Me.TXT_VolLoss.Text = i.VolumeLossPercent
        Me.TXT_PercentActive.Text = i.PercentActive
        Me.CBX_StageActivation.SelectedIndex = i.StageActiveState + 1
        Me.TXT_time.Text = i.TotalConsolidationTime
        Me.CHK_HasConsolidationTime.Checked = i.HasConsolidationTime
        Me.TXT_Permeability.Text = i.Permeability
        Me.CHK_Permeability.Checked = i.HasPermeability
        Me.CBX_DrainageMode.SelectedIndex = i.DrainageMode + 1
        Me.TXT_DrawDownPercent.Text = i.DrainagePercent
    End Sub

    Private Sub TXT_VlossValidated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_VolLoss.Validated
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try
            ' Late-bound read of the text, converted implicitly to Double. Text such as "abc"
            ' throws, and the catch restores the stored value.
            Dim v As Double = sender.text
            Me.L(i).VolumeLossPercent = v
        Catch ex As Exception
            Me.TXT_VolLoss.Text = Me.L(i).VolumeLossPercent

        End Try
    End Sub

    ''' <summary>
    ''' Typing "4" stores MyN = 4 and relabels the list entry. Non-numeric text reverts the combo to
    ''' the stored number.
    ''' </summary>
    Private Sub CBX_StageValidated(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_Stage.Validated
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try
            Dim v As Integer = sender.text
            Me.L(i).MyN = v
            Me.LST.Items(i) = v.ToString
        Catch ex As Exception
            Me.CBX_Stage.Text = Me.L(i).MyN

        End Try
    End Sub

    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        Me.getVals = True
        Me.Close()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Selecting the new last entry raises LST_SelectedIndexChanged, which loads the record into
    ''' the controls and enables GRB.
    ''' </summary>
    Private Sub BTN_ADD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_ADD.Click
        Dim newNode As New MOD_UtilityLines.ItemStageProperties
        newNode.MyN = Me.CurrentStage
        Me.L.Add(newNode)
        Me.LST.Items.Add(newNode.MyN)
        Me.LST.SelectedIndex = Me.L.Count - 1

    End Sub

    ''' <summary>
    ''' Removes from L and LST at the same index to keep them aligned. Deleting index 2 then selects
    ''' 1, and deleting index 0 while records remain selects the new index 0.
    ''' </summary>
    Private Sub BTN_DELETE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_DELETE.Click

        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub

        Me.L.RemoveAt(i)
        Me.LST.Items.RemoveAt(i)
        ' With no records left, the group is disabled so its handlers have nothing to edit. The
        ' controls keep the values last shown.
        If Me.L.Count = 0 Then
            Me.GRB.Enabled = False
        Else
            i = Math.Max(0, i - 1)
            Me.LST.SelectedIndex = i
        End If

    End Sub


    ''' <summary>
    ''' Reads the chosen stage from the combo item's text, not from its index. The items are the
    ''' numbers 0 to nStages.
    ''' </summary>
    Private Sub CBX_Stage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_Stage.SelectedIndexChanged
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim ii As Integer = Me.CBX_Stage.SelectedIndex
        If ii < 0 Then Exit Sub


        Try
            Dim v As Integer = Me.CBX_Stage.Items(ii).ToString
            Me.L(i).MyN = v
            Me.LST.Items(i) = v.ToString
        Catch ex As Exception
            Me.CBX_Stage.Text = Me.L(i).MyN
        End Try

    End Sub

    ''' <summary>
    ''' Only affects visibility. Index 3, which is stored state 2, shows the partial-activation
    ''' panel.
    ''' </summary>
    Private Sub CBX_StageActivation_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_StageActivation.SelectedIndexChanged
        Dim k As Integer = CBX_StageActivation.SelectedIndex

        Select Case k
            Case 3
                Me.PAN_PARTIAL_ACT.Visible = True
            Case Else
                Me.PAN_PARTIAL_ACT.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only for user choices, so the SelectedIndex set in UpdateFRM
    ''' does not write back. Index 0 stores -1 and index 2 stores 1.
    ''' </summary>
    Private Sub CBX_StageActivation_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_StageActivation.SelectionChangeCommitted


        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim ii As Integer = Me.CBX_StageActivation.SelectedIndex
        If ii < 0 Then Exit Sub


        Try
            Dim v As Integer = Me.CBX_StageActivation.SelectedIndex
            v = v - 1
            Me.L(i).StageActiveState = v
        Catch ex As Exception
            ' Math.Max keeps the restored index at 0 or above.
            Me.CBX_StageActivation.SelectedIndex = Math.Max((Me.L(i).StageActiveState + 1), 0)
        End Try

    End Sub

    Private Sub TXT_PercentActValidated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_PercentActive.Validated

        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try
            Dim v As Double = sender.text
            Me.L(i).PercentActive = v
        Catch ex As Exception
            Me.TXT_PercentActive.Text = Me.L(i).PercentActive

        End Try
    End Sub

    Private Sub CHK_HasConsolidationTime_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_HasConsolidationTime.CheckedChanged
        Me.PAN_TIME.Visible = Me.CHK_HasConsolidationTime.Checked
    End Sub

    Private Sub TXT_ConSTime_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_time.Validated
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try
            Dim v As Double = sender.text
            Me.L(i).TotalConsolidationTime = v
        Catch ex As Exception
            Me.TXT_time.Text = Me.L(i).TotalConsolidationTime

        End Try
    End Sub

    ''' <summary>
    ''' Any exception is swallowed, leaving the record as it was.
    ''' </summary>
    Private Sub CHK_HasConsolidationTime_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_HasConsolidationTime.Click
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try

            Me.L(i).HasConsolidationTime = Me.CHK_HasConsolidationTime.Checked

        Catch ex As Exception

        End Try
    End Sub

    Private Sub CHK_Permeability_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_Permeability.CheckedChanged
        Me.PAN_Permeability.Visible = Me.CHK_Permeability.Checked
    End Sub

    Private Sub CHK_Permeability_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_Permeability.Click
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try

            Me.L(i).HasPermeability = Me.CHK_Permeability.Checked

        Catch ex As Exception

        End Try
    End Sub

    Private Sub TXT_Permeability_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_Permeability.Validated
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try
            Dim v As Double = sender.text
            Me.L(i).Permeability = v
        Catch ex As Exception
            Me.TXT_Permeability.Text = Me.L(i).Permeability

        End Try
    End Sub

    ''' <summary>
    ''' k is the stored mode. Only mode 0, which is combo index 1, shows the draw-down panel.
    ''' </summary>
    Private Sub CBX_DrainageMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_DrainageMode.SelectedIndexChanged
        Dim k As Integer = CBX_DrainageMode.SelectedIndex - 1

        Select Case k
            Case 0
                Me.PAN_DRAWDOWNP.Visible = True
            Case Else
                Me.PAN_DRAWDOWNP.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Same offset as stage activation: the stored mode is the index minus 1, so index 0 stores -1.
    ''' </summary>
    Private Sub CBX_DrainageMode_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_DrainageMode.SelectionChangeCommitted

        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim ii As Integer = Me.CBX_DrainageMode.SelectedIndex
        If ii < 0 Then Exit Sub


        Try
            Dim v As Integer = Me.CBX_DrainageMode.SelectedIndex
            v = v - 1
            Me.L(i).DrainageMode = v
        Catch ex As Exception
            Me.CBX_DrainageMode.SelectedIndex = Math.Max((Me.L(i).DrainageMode + 1), 0)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same Validated pattern as the other numeric boxes. Unparsable text reverts to
    ''' the stored DrainagePercent.
    ''' </summary>
    Private Sub TXT_DrawDownPercent_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_DrawDownPercent.Validated
        Dim i As Integer = Me.LST.SelectedIndex
        If i < 0 Then Exit Sub
        Try
            Dim v As Double = sender.text
            Me.L(i).DrainagePercent = v
        Catch ex As Exception
            Me.TXT_DrawDownPercent.Text = Me.L(i).DrainagePercent

        End Try
    End Sub

End Class
