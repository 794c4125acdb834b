Option Compare Text
Option Strict Off
Option Explicit On

Imports DevExpress.Utils

Imports System.IO
Imports System.ComponentModel.Design
Imports System.Math

Partial Module SolveMod

    '**********************************************************************************************
    '   UpdateThermalLinkHex
    '**********************************************************************************************
    Friend Sub UpdateThermalLinkHex(Optional ByRef JctIndex As Integer = 0)

        'This subroutine will update the second fluid flow rate and temperature 
        'in heat exchangers that are thermally linked to other heat exchangers. The link 
        'is specified in the Heat exchanger spec dialogue.

        Dim JctHeatExNum As Integer
        Dim UpstreamPipeNum, DownstreamPipeNum As Integer
        Dim UpstreamPipeEnd, DownstreamPipeEnd As Integer
        Dim AvgStatTemp As Double
        Dim AvgStatPress As Double
        Dim JctIndices() As Integer
        Dim StartJct, EndJct, NumJcts As Integer

        ' A thermal link pairs two heat exchangers, so with one or none there is nothing to
        ' update.
        If ComponentData.NumberOfComponentTypes(CompNum.HEATEXCHANGERCOMPONENT) <= 1 Then Exit Sub 'There are no heat exchangers

        If JctIndex > 0 Then 'A particular heat exchanger was specified
            ' A specified junction that is not a heat exchanger is ignored.
            If JctObj(JctIndex).JctType <> CompNum.HEATEXCHANGERCOMPONENT Then Exit Sub
        End If

        'Gather all of the heat exchangers for optimization in JctIndices().
        '  or, if a particular heat exchanger was specified, we already know
        '  its location
        If JctIndex > 0 Then
            StartJct = 1
            EndJct = StartJct
            ' ReDim gives upper bound EndJct, and the list is used from index 1, so element 0 is
            ' unused.
            ReDim JctIndices(EndJct)
            JctIndices(1) = JctIndex
        Else
            StartJct = 1
            EndJct = ComponentData.NumberOfComponentTypes(CompNum.HEATEXCHANGERCOMPONENT)
            ReDim JctIndices(EndJct)
            ' The list holds junction indices, taken from each heat exchanger's parent junction.
            For JctHeatExNum = 1 To ComponentData.NumberOfComponentTypes(CompNum.HEATEXCHANGERCOMPONENT)
                'Find the next heat exchanger
                JctIndices(JctHeatExNum) = JctHeatExch(JctHeatExNum).JHeatExch.ParentJctIndex
            Next
        End If

        'Loop for each heat exchanger that will be iterated for optimization
        For NumJcts = StartJct To EndJct

            'Select the next heat exchanger
            JctHeatExNum = JctIndices(NumJcts)

            'Ensure the heat exchanger is linked
            With JctObj(JctHeatExNum).JHeatExch
                ' Only linked heat exchangers that are not suppressed (SpecialCondition 0) are
                ' updated.
                If .LinkThermalToHexNumber > 0 And JctObj(JctHeatExNum).SpecialCondition = 0 Then
                    'Set the index for the linked component
                    If .LinkThermalToHexIndex <= 0 Then
                        ' The linked junction index is looked up from its tag once and then kept.
                        ' A lookup that returns 0 or less is skipped by the check below.
                        .LinkThermalToHexIndex = JctIndexFromTag(.LinkThermalToHexNumber)
                    End If

                    'Ensure the other component is not suppressed
                    If .LinkThermalToHexIndex > 0 AndAlso _
                            JctObj(.LinkThermalToHexIndex).SpecialCondition = 0 Then

                        'Get pipe/junction index for both the upstream (cool) and downstream (hot) fluid
                        UpstreamPipeNum = JctObj(.LinkThermalToHexIndex).PipeIndex(1)
                        ' The second fluid of this heat exchanger is taken from the linked heat
                        ' exchanger's pipes: PipeIndex(1) upstream and PipeIndex(2) downstream.
                        DownstreamPipeNum = JctObj(.LinkThermalToHexIndex).PipeIndex(2)

                        'Get the pipe endpoint at the upstream (shared) junction for both the upstream (cool) and 
                        'downstream (hot) fluid
                        UpstreamPipeEnd = FindPipeEndpoint(UpstreamPipeNum, .LinkThermalToHexIndex)
                        ' Each endpoint is the pipe end at the linked junction, so values are read
                        ' where the pipes touch that heat exchanger.
                        DownstreamPipeEnd = FindPipeEndpoint(DownstreamPipeNum, .LinkThermalToHexIndex)

                        'Update the second fluid flow rate and temperature
                        .SecondFlowRateSolver = CSng(PipeObj(UpstreamPipeNum).OutputFlowPipe)
                        .SecondInletTempSolver = CSng(PipeObj(UpstreamPipeNum).OutputTemperatureStag(UpstreamPipeEnd))

                        ' Specific heat is evaluated at the mean of the inlet and outlet static
                        ' states. For example, 300 and 340 give 320.
                        AvgStatTemp = Avg_D(PipeObj(UpstreamPipeNum).OutputTemperatureStatic(UpstreamPipeEnd), _
                            PipeObj(DownstreamPipeNum).OutputTemperatureStatic(DownstreamPipeEnd))

                        AvgStatPress = Avg_D(PipeObj(UpstreamPipeNum).OutputPressureStatic(UpstreamPipeEnd), _
                            PipeObj(DownstreamPipeNum).OutputPressureStatic(DownstreamPipeEnd))

                        ' Fluid properties come from the upstream pipe's fluid.
                        .SecondSpecificHeatSolver = CP_Fathom(CSng(AvgStatTemp), CSng(AvgStatPress), _
                            (PipeObj(UpstreamPipeNum).FluidIndex))
                        ' Capacity rate is flow times specific heat. For example, 2 × 4.18 gives
                        ' 8.36.
                        .HexCSecond = .SecondFlowRateSolver * .SecondSpecificHeatSolver
                        .HexInletTemp = .SecondInletTempSolver

                    End If
                End If
            End With
        Next

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns False and sets SolverError to MULTIFLUID_ERROR when any message was raised. Messages
    ''' go to a dialog, or to the batch log in batch mode.
    ''' </summary>
    Private Function AssignMultiFluidIndices(Optional ByRef ShowFormIterateMessages As Boolean = False) As Boolean
        'Returns FALSE if any issues are encountered

        Dim PipeLegNum, ColNum As Integer
        Dim i, j, NumMSG As Integer
        Dim FluidName(1) As String
        Dim NumGroupFluids As Integer
        Dim dlg As General_Info_Form
        Dim cMsg As String
        Dim ProjectFluidIndex As Integer
        Dim Fld As Fluid

        ' The dialog is always created but is shown only when NumMSG > 0.
        dlg = New General_Info_Form

        'Initialize
        AssignMultiFluidIndices = True
        NumMSG = 0

        'Fluid indices for the two basic cases here
        '   Case 1: Single fluid (no property tables).
        '   Case 2: Multifluid, using fluid groups.

        'Case 1: handled here
        If (ComponentData.SystemData.VariableProperties <> VariablePropertiesEnum.TABLES) Then
            ' A settling slurry with fixed properties keeps its own fluid index. Only an unset
            ' index of 0 defaults to fluid 1.
            If (IsSettlingSlurryMode() And ComponentData.SystemData.VariableProperties = VariablePropertiesEnum.FIXED) Then
                For PipeLegNum = 1 To MaxPipeIndex
                    With PipeObj(PipeLegNum)
                        If .FluidIndex = 0 Then .FluidIndex = 1
                        .FluidGroup = 0
                    End With
                Next
            Else
                For PipeLegNum = 1 To MaxPipeIndex
                    With PipeObj(PipeLegNum)
                        ' With fixed properties, only pipes using the specific viscosity model
                        ' keep their own fluid index. All other pipes are forced to fluid 1.
                        If (.ViscosityData.adh = ThermalLiquidIndices.VDT_SPECIFIC_VISCOSITY_MODEL And ComponentData.SystemData.VariableProperties = VariablePropertiesEnum.FIXED) Then
                            If .FluidIndex = 0 Then .FluidIndex = 1
                        Else
                            .FluidIndex = 1
                        End If
                        .FluidGroup = 0
                    End With
                Next
            End If

            ' Without property tables, junctions and legs always use fluid 1 and no group.
            For ColNum = 1 To MaxJctIndex
                With JctObj(ColNum)
                    .FluidIndex = 1
                    .FluidGroup = 0
                    .FluidPipeIndex = 0
                End With
            Next

            For j = 1 To NumSolverLegObjs
                With SolverLegObj(j)
                    .FluidIndex = 1
                    .FluidGroup = 0
                    .FluidPipeIndex = 0
                End With
            Next

        Else
            'Case 2: fluid groups

            If ShowFormIterateMessages Then Call AddMessageToIterateForm("Setting up fluid groups...")

            'Ensure all legs are reset
            For PipeLegNum = 1 To MaxPipeIndex
                ' Every pipe, junction and leg is reset to group 0 first, because group 0 means
                ' "not yet claimed" below. A group left from an earlier pass would be reported as
                ' a pipe sitting in two groups.
                With PipeObj(PipeLegNum)
                    .FluidIndex = 0
                    .FluidGroup = 0
                End With
            Next

            'Ensure all junctions are reset
            For ColNum = 1 To MaxJctIndex
                With JctObj(ColNum)
                    .FluidIndex = 0
                    .FluidGroup = 0
                    .FluidPipeIndex = 0
                End With
            Next

            For j = 1 To NumSolverLegObjs
                With SolverLegObj(j)
                    .FluidIndex = 0
                    .FluidGroup = 0
                    .FluidPipeIndex = 0
                End With
            Next


            'Some shortcuts
            Dim NumGroups As Integer = ComponentData.WkspGroups.NumGroups

            'Loop through fluid groups and insure that all of the components in a group are specified 
            '   for the same fluid.  When a fluid group error is encountered, the fluid index for the 
            '   entire group will be found to be 0.
            For i = 1 To NumGroups

                'Point to the next fluid group
                With ComponentData.WkspGroups(i)

                    'Group must be applied and set to use a fluid model
                    If .FluidType > 0 And .Apply Then
                        'Find the project fluid index for this group's fluid
                        ProjectFluidIndex = FindProjectFluidIndex(ComponentData.SystemData, .Fluidname, .FluidType, 0)

                        'Loop for every pipe/junction in that group
                        For j = 1 To .NumPipes
                            'Get the next component within this group
                            PipeLegNum = .PipeIndex(j)

                            'Make sure a valid component index was returned
                            If PipeLegNum = 0 Then Continue For

                            'Only proceed if the fluid index has not been set
                            If PipeObj(PipeLegNum).FluidGroup = 0 Then
                                'Assign the group index and assigned fluid
                                PipeObj(PipeLegNum).FluidGroup = i
                                ' The pipe is claimed by this group even when ProjectFluidIndex is
                                ' 0. That way a missing fluid is reported once, as a missing
                                ' fluid, and not again as a duplicate group.
                                PipeObj(PipeLegNum).FluidIndex = ProjectFluidIndex

                                'Error handling if the pipe does not use a fluid anymore
                                If PipeObj(PipeLegNum).FluidIndex = 0 Then
                                    'Update the number of messages
                                    NumMSG += 1

                                    'Create an error message on the form
                                    cMsg = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe xxxx in Group yyyy uses fluid 'zzzz' which no longer exists as a fluid in this model.", PipeObj(PipeLegNum).NumberAndName(False), .GroupName, .Fluidname)

                                    dlg.LST_Info.AddStringArrayToListBox(cMsg)
                                End If

                            Else
                                'This would indicate an issue where a component was defined in more 
                                '   than one fluid group
                                NumMSG += 1

                                'Create an error message on the form
                                cMsg = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe xxxx is in Groups yyyy and zzzz. Can only be in one fluid group.", PipeObj(PipeLegNum).NumberAndName(False), .GroupName, ComponentData.WkspGroups(PipeObj(PipeLegNum).FluidGroup).GroupName)

                                ' FluidGroup still holds the first group that claimed this pipe.
                                ' The message therefore names the current group and that earlier
                                ' group.
                                dlg.LST_Info.AddStringArrayToListBox(cMsg)
                            End If
                        Next 'Every pipe in this group
                    End If 'This is an applied fluid group

                End With
            Next

            'Error message when no components were ever assigned to a group
            If (NumMSG = 0) Then
                'Loop for every pipe in the model
                For PipeLegNum = 1 To MaxPipeIndex
                    ' Runs only when the group pass found no errors. This check and every later
                    ' stage depend on each pipe already holding a valid group.
                    With PipeObj(PipeLegNum)
                        If .FluidGroup = 0 Then
                            'Pipe leg object was not assigned to any group.
                            'Update the number of messages
                            NumMSG += 1

                            'Create an error message on the form
                            cMsg = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe xxxx was not assigned to any fluid group.", PipeObj(PipeLegNum).NumberAndName(False))

                            dlg.LST_Info.AddStringArrayToListBox(cMsg)
                        End If
                    End With
                Next
            End If

            'Initialize the fluid groups for all of the legs
            '----------------------------------------------------------------------------
            If (NumMSG = 0) Then
                'Loop for every pipe in the model
                For PipeLegNum = 1 To MaxPipeIndex
                    With PipeObj(PipeLegNum)
                        ' The first pipe met in each leg sets the leg's fluid and group.
                        ' FluidPipeIndex keeps that pipe so a later conflict can name both pipes.
                        j = .PipeInWhichLeg
                        ' Legs are compared by group, not by fluid, so two different groups in one
                        ' flow sequence are an error even when both groups use the same fluid.
                        If (SolverLegObj(j).FluidGroup = 0) Then
                            'First instance of a new group
                            SolverLegObj(j).FluidIndex = .FluidIndex
                            SolverLegObj(j).FluidGroup = .FluidGroup
                            SolverLegObj(j).FluidPipeIndex = PipeLegNum
                        ElseIf (SolverLegObj(j).FluidGroup = .FluidGroup) Then
                            'Multiple instances of a group but all in the same leg - so all use the same fluid.
                        Else
                            'Multiple instances of a group in different legs - error
                            NumMSG += 1

                            'Add the header for an error message on the form
                            cMsg = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "The following two pipes are in the same flow sequence but are assigned different fluids:")

                            dlg.LST_Info.AddStringArrayToListBox(cMsg)
                            cMsg = "   " & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe xxxx, Fluid Group yyyy.", .NumberAndName(False), ComponentData.WkspGroups(.FluidGroup).GroupName)

                            dlg.LST_Info.AddStringArrayToListBox(cMsg)
                            cMsg = "   " & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe xxxx, Fluid Group yyyy.", PipeObj(SolverLegObj(j).FluidPipeIndex).NumberAndName(False), ComponentData.WkspGroups(PipeObj(SolverLegObj(j).FluidPipeIndex).FluidGroup).GroupName)

                            dlg.LST_Info.AddStringArrayToListBox(cMsg)
                        End If
                    End With
                Next
            End If

            'Verify the fluid groups for all of the junctions
            '----------------------------------------------------------------------------
            If (NumMSG = 0) Then
                For j = 1 To NumSolverLegObjs
                    With SolverLegObj(j)
                        ' JctIndex is zero-based (0 to NumJcts-1) while PipeIndex starts at 1.
                        ' Junction 0 is matched with pipe 1, and junction i with pipe i when that
                        ' pipe touches it, or else with the leg's last pipe.
                        For i = 0 To .NumJcts - 1
                            ColNum = .JctIndex(i)
                            If (ColNum = 0) Then Continue For
                            ' The first leg to reach a junction claims it. A later leg of the same
                            ' group is allowed, and a leg of any other group is an error.
                            If (JctObj(ColNum).FluidGroup = 0) Then
                                JctObj(ColNum).FluidIndex = .FluidIndex
                                JctObj(ColNum).FluidGroup = .FluidGroup
                                If (i = 0) Then
                                    JctObj(ColNum).FluidPipeIndex = .PipeIndex(1)
                                ElseIf (FindPipeEndpoint(.PipeIndex(i), ColNum) > 0) Then
                                    JctObj(ColNum).FluidPipeIndex = .PipeIndex(i)
                                Else
                                    JctObj(ColNum).FluidPipeIndex = .LastPipeIndex(False)
                                End If
                            ElseIf (JctObj(ColNum).FluidGroup = .FluidGroup) Then
                                'Multiple instances of a group in the same leg allowed
                            Else
                                NumMSG += 1
                                'Multiple instances of a group in different legs is an error

                                'Add the header for an error message on the form
                                cMsg = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Junction xxxx is connected to the following two pipes from different fluid groups:", JctObj(ColNum).NumberAndName(False))

                                dlg.LST_Info.AddStringArrayToListBox(cMsg)

                                'Identify the first pipe involved in this error and display it
                                PipeLegNum = JctObj(ColNum).FluidPipeIndex
                                cMsg = "   " & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe xxxx, Fluid Group yyyy.", PipeObj(PipeLegNum).NumberAndName(False), _
                                    ComponentData.WkspGroups(PipeObj(PipeLegNum).FluidGroup).GroupName)

                                dlg.LST_Info.AddStringArrayToListBox(cMsg)

                                'Identify the second pipe involved in this error and display it
                                If (i = 0) Then
                                    PipeLegNum = .PipeIndex(1)
                                ElseIf (FindPipeEndpoint(.PipeIndex(i), ColNum) > 0) Then
                                    PipeLegNum = .PipeIndex(i)
                                Else
                                    PipeLegNum = .LastPipeIndex(False)
                                End If
                                cMsg = "   " & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe xxxx, Fluid Group yyyy.", PipeObj(PipeLegNum).NumberAndName(False), ComponentData.WkspGroups(PipeObj(PipeLegNum).FluidGroup).GroupName)

                                dlg.LST_Info.AddStringArrayToListBox(cMsg)
                            End If
                        Next
                    End With
                Next
            End If

            'Enforce the ability to use only one Chempak fluid model
            '----------------------------------------------------------------------------
            If (NumMSG = 0) Then
                'Initialize
                NumGroupFluids = 0

                'Loop for every leg in the model
                For j = 1 To NumSolverLegObjs

                    'Convenience variable
                    Fld = ComponentData.SystemData.ProjectFluid(SolverLegObj(j).FluidIndex)

                    'Only process Chempak fluid models
                    Select Case Fld.FluidType
                        Case GlobalFluidType.CHEMPAK, GlobalFluidType.CHEMPAK_MIX
                            'Update the number of groups
                            Call Incr(NumGroupFluids)
                            ' FluidName starts with upper bound 1, is used from index 1, and grows
                            ' by one for each leg with a Chempak fluid.
                            ReDim Preserve FluidName(NumGroupFluids)

                            'Create a name for the fluid [or fluid mixture]
                            If (Fld.FluidName <> Fld.FluidNameAlias And _
                                Not String.IsNullOrEmpty(Fld.FluidNameAlias)) Then
                                ' The alias is added only when it is non-empty and differs from
                                ' the name, so the same fluid always gives the same text and
                                ' duplicates can match.
                                FluidName(NumGroupFluids) = Fld.FluidName & " " & AddParen(Fld.FluidNameAlias)
                            Else
                                FluidName(NumGroupFluids) = Fld.FluidName
                            End If
                    End Select
                Next

                'Remove duplicate fluid names from FluidName()
                If (NumGroupFluids > 1) Then Call RemDupsInStrArray(FluidName, NumGroupFluids, False)

                'Error handler
                If (NumGroupFluids >= 2) Then
                    ' Two or more names left after removing duplicates means more than one Chempak
                    ' fluid or mixture, which is not allowed.
                    NumMSG += 1
                    cMsg = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Can only use one Chempak fluid or Chempak fluid mixture, and this model uses the xxxx listed below:", ToSTR(NumGroupFluids))

                    'Create an error message on the form
                    With dlg
                        .LST_Info.AddStringArrayToListBox(cMsg)
                        For i = 1 To NumGroupFluids
                            .LST_Info.AddStringArrayToListBox("   " & FluidName(i))
                        Next
                    End With
                End If
            End If
        End If

        'Handle any errors or warnings here
        '-----------------------------------------------------------------------------
        If NumMSG > 0 Then
            'Tell the user to fix the problem
            SolverError = SolverErrorEnum.MULTIFLUID_ERROR
            AssignMultiFluidIndices = False

            'Populate dialog
            dlg.Text = "Fluid Group Errors"
            dlg.LBL_Header.Text = "Errors in fluid groups for multifluid heat transfer:"

            'Display Dialog
            If Not GlobalDeclarations.BatchMode Then
                ' The cursor is reset so the modal dialog is not shown under a busy cursor.
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                dlg.ShowData(0, 0)
                dlg.ShowDialog()
            Else
                ' In batch mode no one can close a dialog, so the messages are printed to the
                ' batch log and BatchFileError is set.
                dlg.PrintFormToBatchLog()
                BatchFileError = True
            End If
        End If

        dlg.Dispose()

        Exit Function

    End Function

    '**********************************************************************************************
    '   UpdatePumpData
    '**********************************************************************************************
    Private Sub UpdatePumpData(ByRef ForceUpdate As Boolean)

        'Update the pump initialization manager
        'Check the data for each pump statement in table form.  For each
        'pump in table form, find the pump data from the table.  If any
        'of the data in the pump table has changed, then re-initialize that
        'pump's data.


        Dim dTPump As Integer
        Dim NumTablePumps As Integer

        NumTablePumps = ComponentData.NumberOfComponentTypes(CompNum.PUMPCOMPONENT)
        For dTPump = 1 To NumTablePumps

            'Initialize the solver variables for this junction's associated pump
            With JctPump(dTPump).JPump
                ' ForceUpdate is passed to every pump. The loop covers all pump components,
                ' numbered from 1.
                .InitializeSolverVariables(ForceUpdate)
            End With
        Next

    End Sub 'UpdatePumpData

    Private Sub CheckGSCResults()

        Dim m As Integer
        Dim AnyGoalsNotMetFlag As Boolean
        Dim SolVarTag As String

        Try

            ' Without use access, GSCWarning is left as it was.
            If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Exit Sub

            ' Cleared first so a warning from an earlier run is not carried into this result.
            FORMOutput.GSCWarning = False

            'Flag in case any goals were not met
            AnyGoalsNotMetFlag = False


            With GSCManager
                For m = 1 To .NumGoals
                    With .GoalObj(m)
                        If .Apply Then
                            ' The loop does not stop at the first unmet goal, so CheckGoalResult
                            ' is called for every applied goal.
                            If Not .CheckGoalResult(SolVarTag) Then
                                If Not AnyGoalsNotMetFlag Then
                                    AnyGoalsNotMetFlag = True
                                End If
                            End If
                        End If
                    End With
                Next
            End With

            If AnyGoalsNotMetFlag = True Then
                FORMOutput.GSCWarning = True
                Dim argMsgInsertStr = New List(Of String)
                argMsgInsertStr.Add("F2")
                MessageManager.addMessage(MessageMgr.messageTypeEnum.RecSolutionTolerancesOrGSCParamsBeAdjusted, argMsgInsertStr)
            End If

        Catch ex As Exception
            ' Exceptions are logged and not rethrown. If one occurs before the flag is handled,
            ' GSCWarning stays False.
            WriteLog(ex)
        End Try

    End Sub

    Private Sub dbgPrintCurrentOutput()
        ' Writes saved values of output variables to a file
        ' to determine what changed.  "results.dat" is written to
        ' the output directory.
        ' This routine doesn't do any detection of whether it's
        ' the first execution, or append.


        Dim PipeLegNum, JunctionNum, LegNum As Integer
        Dim filename As String
        Dim fnum As Integer

        ' Nothing is written in EXE_Mode.
        If (EXE_Mode = True) Then Exit Sub

        filename = BuildFilePath("results.dat", ALL_Dir)
        fnum = FreeFile()
        ' OpenMode.Output replaces any existing results.dat, so each call keeps only the latest
        ' values.
        FileOpen(fnum, filename, OpenMode.Output)

        'Loop for every leg in the model
        For LegNum = 1 To NumSolverLegObjs
            With SolverLegObj(LegNum)
                PrintLine(fnum, ToSTR(.FlowLeg))
                PrintLine(fnum, ToSTR(.PumpDPArray))
                PrintLine(fnum, ToSTR(.LegDP_Hydro))
                PrintLine(fnum, ToSTR(.AddedTYPressureInLeg))
            End With
        Next

        For PipeLegNum = 1 To MaxPipeIndex
            With PipeObj(PipeLegNum)
                PrintLine(fnum, ToSTR(.OutputFlowPipe))
                PrintLine(fnum, ToSTR(.OutputPressureStag(1)))
                PrintLine(fnum, ToSTR(.OutputPressureStag(2)))
                PrintLine(fnum, ToSTR(.OutputTemperatureStag(1)))
                PrintLine(fnum, ToSTR(.OutputTemperatureStag(2)))
                PrintLine(fnum, ToSTR(.rho))
                PrintLine(fnum, ToSTR(.mu))
                PrintLine(fnum, ToSTR(.vp(1)))
                PrintLine(fnum, ToSTR(.vp(2)))
                PrintLine(fnum, ToSTR(.OutputRPipe))
            End With
        Next

        For JunctionNum = 1 To MaxJctIndex
            With JctObj(JunctionNum)
                PrintLine(fnum, ToSTR(.OutputPressureStag))
                PrintLine(fnum, ToSTR(.OutputTemperatureStag))
                PrintLine(fnum, ToSTR(.rho))
            End With
        Next
        FileClose(fnum)
    End Sub

End Module
