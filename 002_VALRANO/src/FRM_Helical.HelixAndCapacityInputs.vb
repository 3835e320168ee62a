' Validation and storage handlers for the helix, capacity, safety factor, bond and installation
' inputs of the tieback currently selected in LST_Tiebacks, whose working copy is
' Htemp(SelectedIndex), with per-plate values at MyPlates(nPlate). Each text box has a Validating
' handler that checks the typed text with ValidatePositiveNumber or ValidateNumber; when that
' check throws, the event is cancelled and the message is shown through ErrorProvider1. Only when
' Validating was not cancelled does the Validated handler run: it clears that error and assigns
' the text to the matching Htemp field through late-bound implicit conversion. Check box and radio
' button clicks copy their Checked state into a flag on the same tieback, then call EnableItems
' with the updated tieback. Every handler reads the shared selection index and nPlate at the time
' it fires, so both must point at the item being shown.
Imports DeepEx

Imports System.Math
Imports System.ComponentModel

Imports Elegant.Ui
Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

#Region "Helix limit axial value"

    ''' <summary>
    ''' One handler serves three boxes, so all three get only the positivity check here. Any
    ''' exception from the check cancels the event, which keeps focus in the box, and puts the
    ''' message beside that box.
    ''' </summary>
    Private Sub TXT_Qshaft_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Qshaft.Validating, TXT_Qs.Validating, TXT_Qut.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Runs only after TXT_Qs passed its Validating check, so the text is known to convert;
    ''' clearing the provider removes any message left by an earlier failed attempt.
    ''' </summary>
    Private Sub TXT_Qs_Validated(sender As Object, e As EventArgs) Handles TXT_Qs.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).MyPlates(nPlate).Qs
        ' Qs is stored on the plate selected by nPlate, not on the tieback itself, so nPlate must
        ' already index the plate whose values are displayed.
        Htemp(ii).MyPlates(nPlate).Qs = sender.Text
    End Sub


    Private Sub TXT_Qut_Validated(sender As Object, e As EventArgs) Handles TXT_Qut.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).QuT ' temporal
        ' Unlike Qs, QuT belongs to the tieback as a whole and is shared by all its plates.
        Htemp(ii).QuT = sender.Text
    End Sub

#End Region

    Private Sub TXT_Dhelix_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Dhelix.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).MyPlates(nPlate).Dh
        Htemp(ii).MyPlates(nPlate).Dh = sender.Text
        ' The old diameter kept in m is compared with the newly stored value, so re-validating an
        ' unchanged diameter exits here without showing the prompt.
        If m = Htemp(ii).MyPlates(nPlate).Dh Then Exit Sub
        Dim W As String
        W = "Helix diameter changed. Would you like to recalculate the shaft area and other properties?"
        If MsgBox(W, MsgBoxStyle.YesNo, "Option: Evaluate property?") = MsgBoxResult.Yes Then
        End If
    End Sub

    Private Sub TXT_Dhelix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Dhelix.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ' Allowed range scales with the tieback's Dp, for example Dp = 10 gives 11 to 2000;
            ' UnitD is passed as the unit label.
            ValidateNumber(sender, 1.1 * Htemp(ii).Dp, 200.0 * Htemp(ii).Dp, Project3D.GeneralInfo.UnitD)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_Pitch_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pitch.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).MyPlates(nPlate).Pitch
        Htemp(ii).MyPlates(nPlate).Pitch = sender.Text
    End Sub

    Private Sub TXT_pitch_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pitch.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ' Upper limit is twice the diameter already stored for this plate, for example Dh = 12
            ' allows 0 to 24. The stored Dh is used, so a new diameter counts only after
            ' TXT_Dhelix has been validated.
            ValidateNumber(sender, 0, 2 * Htemp(ii).MyPlates(nPlate).Dh, Project3D.GeneralInfo.UnitD)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_s_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_S.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).MyPlates(nPlate).S ' Temporal
        ' Spacing S is kept per plate, like Dh and Pitch.
        Htemp(ii).MyPlates(nPlate).S = sender.Text
    End Sub

    Private Sub TXT_s_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_S.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            Dim MinValue As Double
            Dim MaxValue As Double
            ' Default recommended spacing bounds of 2.5 to 10 apply while UnitSystem is 1 or less.
            MaxValue = 10
            MinValue = 2.5
            ' For higher unit systems the bounds start at 0.8 and 4 and are multiplied by the
            ' ratio of the US length factor to the factor of entry UnitSystem - 1, so a ratio r
            ' gives 0.8·r to 4·r.
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                MinValue = 0.8
                MaxValue = 4
                'convert using fractions
                MinValue *= (UnitConvert(eUNIT_SYSTEM.US).L / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).L)
                MaxValue *= (UnitConvert(eUNIT_SYSTEM.US).L / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).L)
            End If
            ' Positivity is checked before the Double conversion below, so invalid text throws
            ' here and never reaches the range prompts.
            ValidatePositiveNumber(sender)
            Dim tempv As Double = sender.text
            Dim mymessage As String

            ' Bounds are only recommendations: the user may keep an out-of-range value. Choosing
            ' Yes replaces the text, and that replaced text is what TXT_s_Validated then stores.
            If MaxValue < tempv Then
                mymessage = "Max recommended helix spacing is " & MaxValue & " " & Project3D.GeneralInfo.UnitL & vbCrLf
                mymessage += "Would you like to use this value?"
                If MsgBox(mymessage, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value") = MsgBoxResult.Yes Then
                    sender.text = MaxValue
                End If
            End If
            ' tempv still holds the typed value after a Max replacement, and a value above the
            ' maximum is also above the minimum, so at most one of the two prompts appears.
            If MinValue > tempv Then
                mymessage = "Min recommended helix spacing is " & MinValue & " " & Project3D.GeneralInfo.UnitL & vbCrLf
                mymessage += "Would you like to use this value?"
                If MsgBox(mymessage, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value") = MsgBoxResult.Yes Then
                    sender.text = MinValue
                End If
            End If
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Ahelix_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Aeffect.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Htemp(ii).MyPlates(nPlate).AhelixEffective = sender.Text
    End Sub

    Private Sub TXT_Ahelix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Aeffect.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_EndOffset_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_InitialOffset.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).InitialOffset
        Htemp(ii).InitialOffset = sender.Text
    End Sub

    Private Sub TXT_EndOffset_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_InitialOffset.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            Dim MinValue As Double
            Dim MaxValue As Double
            ' Recommended end offset is 0.5 to 2 by default, and 0.12 to 0.6 scaled by the same
            ' length ratio as the spacing for higher unit systems.
            MaxValue = 2
            MinValue = 0.5
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                MinValue = 0.12
                MaxValue = 0.6
                'convert using fractions
                MinValue *= (UnitConvert(eUNIT_SYSTEM.US).L / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).L)
                MaxValue *= (UnitConvert(eUNIT_SYSTEM.US).L / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).L)
            End If
            ValidatePositiveNumber(sender)
            Dim tempv As Double = sender.text
            Dim mymessage As String

            If MaxValue < tempv Then
                mymessage = "Max recommended end offset  is " & MaxValue & " " & Project3D.GeneralInfo.UnitL & vbCrLf
                mymessage += "Would you like to use this value?"
                If MsgBox(mymessage, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value") = MsgBoxResult.Yes Then
                    sender.text = MaxValue
                End If
            End If
            ' As with spacing, a No answer leaves the typed value in place and it is still
            ' accepted.
            If MinValue > tempv Then
                mymessage = "Min recommended end offset is " & MinValue & " " & Project3D.GeneralInfo.UnitL & vbCrLf
                mymessage += "Would you like to use this value?"
                If MsgBox(mymessage, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value") = MsgBoxResult.Yes Then
                    sender.text = MinValue
                End If
            End If
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_nHelix_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Nhelix.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).Nhelix
        ' Plate count is stored on the tieback, not on a plate.
        Htemp(ii).Nhelix = sender.Text
    End Sub

    Private Sub TXT_nHelix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Nhelix.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            Dim MinValue As Double
            Dim MaxValue As Double
            MaxValue = 6
            MinValue = 1

            ValidatePositiveNumber(sender)
            ' Converting the text to Integer rounds a fractional entry, so the comparisons below
            ' use the whole count, for example 2.6 becomes 3, while the box keeps the typed text
            ' unless it is replaced.
            Dim tempv As Integer = sender.text
            tempv = Convert.ToInt32(Math.Round(CDec(tempv), 0))
            Dim mymessage As String
            ' Counts above 6 are only discouraged: answering Yes replaces the text with 6, and No
            ' keeps the larger count.
            If MaxValue < tempv Then
                mymessage = "It is strongly recommended not to use more than " & MaxValue & " helix plates." & vbCrLf
                mymessage += "Would you like to use this value?"
                If MsgBox(mymessage, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value") = MsgBoxResult.Yes Then
                    sender.text = MaxValue
                End If
            End If
            ' Below one there is no choice: the box is always reset to 1. This is reached when a
            ' positive entry rounds to zero, for example 0.4 becomes 0 and is replaced with 1.
            If MinValue > tempv Then
                mymessage = "You must use atleast one helix plate"
                MsgBox(mymessage, MsgBoxStyle.OkOnly, "Warning unreasonable value")
                sender.text = MinValue
            End If
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#Region "Geotechnical Safety factor"

    Private Sub TXT_FSgeo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_FSgeotech.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim d As Double = sender.Text
        Try
            ' The safety factor is floored at 1 with Math.Max, and the box is rewritten from the
            ' stored value, so an entry of 0.8 is saved and shown as 1.
            Htemp(ii).MyTB.FSgeo = Math.Max(d, 1)
            TXT_FSgeotech.Text = Htemp(ii).MyTB.FSgeo
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TXT_FSgeo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_FSgeotech.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

    Private Sub RB_Torque_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Method_Torque.Click
        ' Checked converts to Integer as -1 for True and 0 for False; assigning it back to the
        ' flag turns any nonzero value into True.
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Htemp(ii).UseTorqueRatingMethod = otherchecked
        ' EnableItems is called after the flag is written, so it receives the tieback with its new
        ' setting.
        EnableItems(Htemp(ii))
    End Sub

    Private Sub RB_Shaft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Method_Resistance.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        ' Only a checked resistance button (-1) turns the torque method off; a click that leaves
        ' it unchecked changes no flag but still calls EnableItems.
        If otherchecked = -1 Then Htemp(ii).UseTorqueRatingMethod = False
        EnableItems(Htemp(ii))
    End Sub

    Private Sub CHK_IncludeShaft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_IncludeShaftFriction.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        ' The same Checked-to-flag pattern is used by each check box below, each writing one flag
        ' on the tieback or its MyTB and then calling EnableItems.
        Htemp(ii).IncludeShaftFriction = otherchecked
        EnableItems(Htemp(ii))
    End Sub

#Region "Bonds and effective stress"

    Private Sub CHK_UseGeneralBond_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseSoilBonds.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Htemp(ii).UseSoilBonds = otherchecked
        EnableItems(Htemp(ii))
    End Sub


    Private Sub CHK_IsPressured_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Pressure.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        ' IsPressured, UseAdhesionFactors and UseC_mult live on MyTB, while UseSoilBonds and
        ' UseLimitingEffectiveStress sit directly on the tieback.
        Htemp(ii).MyTB.IsPressured = otherchecked
        EnableItems(Htemp(ii))
    End Sub

    Private Sub CHK_UseLimitSVE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseLimitSVE.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Htemp(ii).UseLimitingEffectiveStress = otherchecked
        EnableItems(Htemp(ii))
    End Sub

    Private Sub CHK_UseAdhesionFactors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseAdhesion.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Htemp(ii).MyTB.UseAdhesionFactors = otherchecked
        EnableItems(Htemp(ii))
    End Sub

    Private Sub CHK_Cmult_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Cdens.Click
        Dim otherchecked As Integer = sender.Checked
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Htemp(ii).MyTB.UseC_mult = otherchecked
        EnableItems(Htemp(ii))
    End Sub


#End Region

#Region "Torque based installation"

    Private Sub TXT_TorqueRating_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_TorqueRating.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).TorqueRating
        ' Torque rating and kT are checked only for being positive, with no recommended range.
        Htemp(ii).TorqueRating = sender.Text
    End Sub

    Private Sub TXT_TorqueRating_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_TorqueRating.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_kT_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Kt.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).kT
        Htemp(ii).kT = sender.Text
    End Sub

    Private Sub TXT_kT_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Kt.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

#Region "Installation factors"

    Private Sub TXT_DFRP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_DFRP.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).DFRP
        Htemp(ii).DFRP = sender.Text
    End Sub

    Private Sub TXT_DFRP_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_DFRP.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ' DFRP is treated as a percentage, limited to 0 to 100 with "%" shown as its unit.
            ValidateNumber(sender, 0, 100, "%")
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' DFRC uses the same 0 to 100 percent limit as DFRP.
    ''' </summary>
    Private Sub TXT_DFRC_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_DFRC.Validating
        Try
            Dim ii As Integer = LST_Tiebacks.SelectedIndex
            ValidateNumber(sender, 0, 100, "%")
        Catch ex As Exception
            'canceling event sets focus back to control
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_sve_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_SVElimit.Validated
        ErrorProvider1.SetError(sender, "")
        Dim v As String = sender.text
        'convert value
        Dim ii As Integer = LST_Tiebacks.SelectedIndex
        Dim m As Double = Htemp(ii).LimitSVE
        ' LimitSVE is stored on the tieback and sits alongside the UseLimitingEffectiveStress flag
        ' set by CHK_UseLimitSVE.
        Htemp(ii).LimitSVE = sender.Text
    End Sub
#End Region

End Class
