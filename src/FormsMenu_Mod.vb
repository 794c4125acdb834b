''' <summary>
''' What the main window's menu items call to open the smaller dialogs: the AEX pump datasheet
''' transfer, the model checklist, the API object map, the NFPA group, the pump suggestions and the
''' user options.
''' </summary>
Friend Module FormsMenu_Mod

    ''' <summary>Tools > AEX Pump Datasheet > Import: reads a datasheet into a pump junction (modeless).</summary>
    Friend Sub MNU_ToolsAEXImport()
        If Not ModelHasPump() Then Exit Sub
        Dim Frm As New TransferAEX_Form
        Frm.Owner = FORMMDI
        Frm.ShowImportPump()
    End Sub

    ''' <summary>Tools > AEX Pump Datasheet > Export: writes a pump's rated results into a datasheet (modeless).</summary>
    Friend Sub MNU_ToolsAEXExport()
        If Not ModelHasPump() Then Exit Sub
        Dim Frm As New TransferAEX_Form
        Frm.Owner = FORMMDI
        Frm.ShowExportPump()
    End Sub

    ''' <summary>The AEX transfer works on a pump junction: says so when the model has none.</summary>
    Private Function ModelHasPump() As Boolean
        For i As Integer = 1 To MaxJctIndex
            If JctObj(i).JctType = jcttypePump Then Return True
        Next
        ShowMessage("The model has no pump junction. Add a pump to transfer AEX pump datasheet data.", MessageBoxButtons.OK, MessageBoxIcon.Information, FORMMDI)
        Return False
    End Function

    ''' <summary>
    ''' View > Checklist: the model checklist. FromRun True shows it as the run does when items are
    ''' still open (with the note that the model cannot run yet).
    ''' </summary>
    Friend Sub MNU_ViewChecklist(Optional ByVal FromRun As Boolean = False)
        Using Frm As New Checklist_Form
            Frm.FormUsage = If(FromRun, Checklist_Form.FormUsageEnum.formusageFromRun, Checklist_Form.FormUsageEnum.formusageNormal)
            Frm.ShowDialog(FORMMDI)
        End Using
    End Sub

    ''' <summary>Tools > Map API Objects: the model's pipes and junctions beside their external names.</summary>
    Friend Sub MNU_ToolsMapAPIObjects()
        Using Frm As New APIMapping_Form
            Frm.ShowDialog(FORMMDI)
        End Using
    End Sub

    ''' <summary>Tools > Select NFPA Group: the general group the NFPA report follows (OutputData.NFPAGroupName).</summary>
    Friend Sub MNU_ToolsSelectNFPAGroup()
        Using Frm As New NFPAGroupSelect_Form
            Frm.ShowDialog(FORMMDI)
        End Using
    End Sub

    ''' <summary>Tools > Pump Suggestion: library pumps through a pump junction's operating point (refused without a pump or results).</summary>
    Friend Sub MNU_ToolsPumpSuggestion()
        Using Frm As New PumpSuggestForm
            If Frm.LoadPumps() Then Frm.ShowDialog(FORMMDI)
        End Using
    End Sub

    ''' <summary>Options > User Options: the options dialog on its NFPA page.</summary>
    Friend Sub MNU_OptionsUserOptions()
        My.Forms.UserOptions_Form.ShowOptions(FORMMDI)
    End Sub

End Module
