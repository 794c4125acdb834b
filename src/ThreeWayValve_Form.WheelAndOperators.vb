' Handles mouse-wheel scrolling for the three data grids and removes the Equal To entry from each
' event operator list once another operator is picked. It also opens a help page from a link
' label. The operator handlers do nothing while LoadFlag is set, and each ends by calling
' EventOperatorUndefinedCheck so the warning icons beside both event value boxes follow the
' current selections. Option Compare Text makes the operator name comparison case-insensitive.
Option Compare Text

Partial Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form
    Implements iCommonJunctionForm
    Implements iCommonJunctionTransientform

#Region "DataGrid Management"

    ''' <summary>
    ''' Scrolls five rows per wheel event. A positive Delta moves up only if TopRow is at least 1,
    ''' and a negative Delta moves down only while BottomRow is below Rows. For example, TopRow 10
    ''' scrolled up becomes 5.
    ''' </summary>
    Private Sub GRD_PctOpen_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles GRD_PctOpen.MouseWheel
        With GRD_PctOpen
            If e.Delta > 0 And .TopRow >= 1 Then
                .TopRow -= 5
            ElseIf e.Delta < 0 And .BottomRow < .Rows Then
                .TopRow += 5
            End If
        End With
    End Sub

    ''' <summary>
    ''' Uses the same five-row wheel rule as GRD_PctOpen, for the first transient's grid.
    ''' </summary>
    Private Sub GRD_TransientData_FirstTransient_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles GRD_TransientData_FirstTransient.MouseWheel
        With GRD_TransientData_FirstTransient
            If e.Delta > 0 And .TopRow >= 1 Then
                .TopRow -= 5
            ElseIf e.Delta < 0 And .BottomRow < .Rows Then
                .TopRow += 5
            End If
        End With
    End Sub

    ''' <summary>
    ''' Uses the same five-row wheel rule, for the second transient's grid.
    ''' </summary>
    Private Sub GRD_TransientData_SecondTransient_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles GRD_TransientData_SecondTransient.MouseWheel
        With GRD_TransientData_SecondTransient
            If e.Delta > 0 And .TopRow >= 1 Then
                .TopRow -= 5
            ElseIf e.Delta < 0 And .BottomRow < .Rows Then
                .TopRow += 5
            End If
        End With
    End Sub

#End Region

    Private Sub EventOperatorUndefinedCheck()
        ' Icons are updated only while OPT_ApplyTransient_None is unchecked; otherwise they stay as
        ' they are.
        If OPT_ApplyTransient_None.Checked Then Return
        ' SelectedIndex -1 means no operator is selected, so the value box gets the undefined icon
        ' with the Equal To tooltip.
        If CMB_EventOperator_FirstEvent.SelectedIndex = -1 Then
            ShowControlUndefinedIcon(TXT_EventValue_FirstEvent, ArrowDirection.Right, ToolTip1, "Equal To is no longer available as an Event Condition")
        Else
            HideControlUndefinedIcon(TXT_EventValue_FirstEvent)
        End If

        If CMB_EventOperator_SecondEvent.SelectedIndex = -1 Then
            ShowControlUndefinedIcon(TXT_EventValue_SecondEvent, ArrowDirection.Right, ToolTip1, "Equal To is no longer available as an Event Condition")
        Else
            HideControlUndefinedIcon(TXT_EventValue_SecondEvent)
        End If

    End Sub

    Private Sub CMB_EventOperator_FirstEvent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMB_EventOperator_FirstEvent.SelectedIndexChanged
        ' Skips the clean-up while the form is being filled, so a loaded Equal To selection is
        ' left in place.
        If LoadFlag Then Exit Sub
        ' Equal To is removed only when it is not the current choice and the entry at index 2
        ' matches it by both name and value.
        If CMB_EventOperator_FirstEvent.SelectedIndex <> 2 Then
            'Remove 'Equal To' as an Operator if another one is chosen
            If CMB_EventOperator_FirstEvent.AFTList(2).Name = GetOperatorText(EventOperator.Equal_to_) And CMB_EventOperator_FirstEvent.AFTList(2).Value = EventOperator.Equal_to_ Then
                CMB_EventOperator_FirstEvent.AFTList.Remove(CMB_EventOperator_FirstEvent.AFTList(2))
                ' Removing index 2 shifts every later item down by one, so a selection above 2 is
                ' decremented to stay on the same operator. For example, index 4 becomes 3.
                If CMB_EventOperator_FirstEvent.SelectedIndex > 2 Then
                    CMB_EventOperator_FirstEvent.SelectedIndex -= 1
                End If
            End If
        End If
        EventOperatorUndefinedCheck()
    End Sub

    Private Sub CMB_EventOperator_SecondEvent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMB_EventOperator_SecondEvent.SelectedIndexChanged
        If LoadFlag Then Exit Sub
        ' Applies the same Equal To removal and index shift as the first event's list.
        If CMB_EventOperator_SecondEvent.SelectedIndex <> 2 Then
            'Remove 'Equal To' as an Operator if another one is chosen
            If CMB_EventOperator_SecondEvent.AFTList(2).Name = GetOperatorText(EventOperator.Equal_to_) And CMB_EventOperator_SecondEvent.AFTList(2).Value = EventOperator.Equal_to_ Then
                CMB_EventOperator_SecondEvent.AFTList.Remove(CMB_EventOperator_SecondEvent.AFTList(2))
                If CMB_EventOperator_SecondEvent.SelectedIndex > 2 Then
                    CMB_EventOperator_SecondEvent.SelectedIndex -= 1
                End If
            End If
        End If
        EventOperatorUndefinedCheck()
    End Sub

    Private Sub LBL_LayersInfoHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LBL_LayersInfoHelp.LinkClicked
        HelpSource.AFTHelp(HelpSource.HelpEnum.Layers_SettingsMoved).OpenHelpFile()
    End Sub
End Class
