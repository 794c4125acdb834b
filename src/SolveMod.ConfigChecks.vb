' Validates the solver's network model before solving and also computes a starting pressure for
' each topping run. ChkConfig first walks every solver leg junction by junction and rejects any
' leg holding more than one internal relief valve. It then calls FindToppingJcts and follows the
' chain of legs away from each topping junction, adding boundary pressure, pump pressure changes
' and elevation head until it reaches a branch or dead end, where it stores the end junction and
' pressure. ChkHeatFlow and the fluid-solids check run last, and every check runs even after an
' earlier one fails. Option Compare Text makes string comparisons in the file case-insensitive.
Option Compare Text
Imports DevExpress.XtraEditors

Partial Module SolveMod
    '---------------------------------------------------------------------------------------
    ' Procedure : ChkConfig
    ' Date      : 06/30/2011
    ' Purpose   : This subroutine checks the configuration to see if all input requirements
    '             are filled. If not, it outputs a diagnostic message to the abnormal exit
    '             file indicating the problems.  This routine must be updated whenever new
    '             features are added to the program so the proper checks can be assured.
    '---------------------------------------------------------------------------------------
    '
    Private Function ChkConfig(Optional ByRef ShowFormIterateMessages As Boolean = False) As Boolean
        ' The result starts True and is only ever cleared, so one failure makes the whole check
        ' fail while later checks still run and report.
        ChkConfig = True

        Dim LegIndex As Integer
        Dim InternalReliefValveCount As Integer
        Dim LastLegIndex As Integer
        Dim CurrentJctIndex As Integer
        Dim CurrentPipeIndex As Integer
        Dim MaxInternalReliefPathCount As Integer = 0
        ' A 1-based list of internal relief valve junction numbers on the current leg; it grows
        ' with ReDim Preserve only when a leg holds more valves than any earlier leg, and each leg
        ' overwrites it from index 1.
        Dim ToppingJct() As Integer
        Dim ToppingElev As Single
        Dim NextElev As Single
        Dim NumPossibleLegs As Integer
        Dim NextLegIndex As Integer 'next leg

        For LegIndex = 1 To NumSolverLegObjs
            ' The count restarts for each leg; the leg's first junction is tested here and each
            ' pipe's far-end junction in the loop below, so every junction on the leg is visited
            ' once, in order.
            InternalReliefValveCount = 0
            CurrentJctIndex = SolverLegObj(LegIndex).FirstJctIndex
            With JctObj(CurrentJctIndex)
                If .JctType = JunctionData.JType.ReliefValve Then
                    If .JReliefValve.ValveType = ReliefValveData.ValveTypeEnum.InternalReliefValve Then
                        InternalReliefValveCount += 1
                        If InternalReliefValveCount > MaxInternalReliefPathCount Then
                            MaxInternalReliefPathCount = InternalReliefValveCount
                            ReDim Preserve ToppingJct(MaxInternalReliefPathCount)
                        End If
                        ToppingJct(InternalReliefValveCount) = .Number
                    End If
                End If
            End With
            ' GetOtherJctIndex turns the junction just visited into the one at the pipe's other
            ' end, so CurrentJctIndex steps along the leg pipe by pipe.
            For PipeIndex As Integer = 1 To SolverLegObj(LegIndex).NumPipes
                'get link
                CurrentPipeIndex = SolverLegObj(LegIndex).PipeIndex(PipeIndex)
                'get my next node
                CurrentJctIndex = PipeObj(CurrentPipeIndex).GetOtherJctIndex(CurrentJctIndex)
                With JctObj(CurrentJctIndex)
                    If .JctType = JunctionData.JType.ReliefValve Then
                        If .JReliefValve.ValveType = ReliefValveData.ValveTypeEnum.InternalReliefValve Then
                            InternalReliefValveCount += 1
                            If InternalReliefValveCount > MaxInternalReliefPathCount Then
                                MaxInternalReliefPathCount = InternalReliefValveCount
                                ReDim Preserve ToppingJct(MaxInternalReliefPathCount)
                            End If
                            ToppingJct(InternalReliefValveCount) = .Number
                        End If
                    End If
                End With
            Next PipeIndex
            If InternalReliefValveCount > 1 Then
                ChkConfig = False
                Dim Mess As String
                Mess = "You cannot have more than one internal relief valve in a flow path." & vbCrLf
                Mess += "The following junctions are in the same flow path." & vbCrLf
                For JctIndex As Integer = 1 To InternalReliefValveCount
                    If JctIndex > 1 Then Mess += ", "
                    ' Adds a line break before the 10th, 20th and later entries; the comma goes in
                    ' first, so a wrapped line ends with ", ". For example, three valves give "J4,
                    ' J9, J12".
                    If JctIndex Mod 10 = 0 Then Mess += vbCrLf
                    Mess = Mess & "J" & CommonStrings.ToSTR(ToppingJct(JctIndex))
                Next JctIndex
                ShowMessage(Mess, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, HelpSource.HelpEnum.NoHelp, MessageBoxDefaultButton.Button1, Nothing)
            End If
        Next LegIndex

        ' NumToppingJcts is cleared before FindToppingJcts runs; the loop below then uses whatever
        ' count and ToppingJctIndex entries it leaves.
        NumToppingJcts = 0
        FindToppingJcts()
        For TJIndex As Integer = 1 To NumToppingJcts
            Dim ToppingPressureTmp As Double = 0
            Dim dP As Double
            CurrentJctIndex = ToppingJctIndex(TJIndex)
            CurrentPipeIndex = JctObj(CurrentJctIndex).PipeIndex(1)
            ' The starting pressure comes from the boundary itself, either a reference-pressure
            ' tank or a known-pressure junction; fixed-flow junctions, tanks without a reference
            ' pressure and other types start from 0.
            If Not JctObj(CurrentJctIndex).SystemCurveIsFixedFlow Then
                If JctObj(CurrentJctIndex).JctType = JunctionData.JType.Tank Then
                    With JctObj(CurrentJctIndex).JTank
                        If .IsReferencePressure Then
                            ToppingPressureTmp = .SurfacePressureSolver
                            ' Corrects the surface pressure for the depth of the pipe connection,
                            ' scaled by the density difference between tank liquid and pipe fluid
                            ' relative to the pipe fluid; when the densities match, the correction
                            ' is 0.
                            ToppingPressureTmp += HToP(CurrentPipeIndex, G, True, False) * .PipeDepthFt(0, CurrentPipeIndex) * (.TankDensity - PipeObj(CurrentPipeIndex).rho) / PipeObj(CurrentPipeIndex).rho
                        End If
                    End With
                ElseIf JctObj(CurrentJctIndex).JctType = JunctionData.JType.PressureKnown Then
                    ToppingPressureTmp = JctObj(CurrentJctIndex).JPresKnown.PressureSolver
                End If
            End If
            'Determine toppine pressure
            LegIndex = JctObj(CurrentJctIndex).LegsAtJct(1)
            ' LastLegIndex holds a junction index: the far end of the current leg. CurrentJctIndex
            ' and LastLegIndex are the near and far junctions as the walk moves leg by leg.
            LastLegIndex = SolverLegObj(LegIndex).GetOtherJctIndex(CurrentJctIndex)
            Do
                ' Each leg reached from the topping junction is marked as a topping leg before its
                ' pressure changes are added.
                SolverLegObj(LegIndex).LegType = SolverLegObject.legtypeEnum.legtypeTopping
                'Add pressure changes for each leg
                'For every leg set all links and junctions to leg number in legtypeTopping array

                'Add pressure drop for pump if in line

                CurrentPipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                'Add pressure change due to pumps in leg
                If SolverLegObj(LegIndex).IsAPumpInLeg Then
                    With SolverLegObj(LegIndex)
                        ' Only the leg's inner junctions are scanned. Pumps that fix flow are
                        ' skipped; every other pump adds its pressure change, computed by the
                        ' turbine routine for turbine or energy-recovery pumps.
                        For JctInLegIndex As Integer = 1 To .NumJcts - 1
                            If JctObj(.JctIndex(JctInLegIndex)).JctType = JunctionData.JType.PumpJct Then
                                If Not JctIsFlowPump(.JctIndex(JctInLegIndex)) Then
                                    If JctObj(.JctIndex(JctInLegIndex)).JPump.PumpCategory = PumpData.PumpCat.TurbineOrEnergyRecovery Then
                                        dP = PumpAsTurbineDP(.JctIndex(JctInLegIndex), 0, -1, False)
                                    Else
                                        dP = PumpDP(.JctIndex(JctInLegIndex), 0, False, False, -1, False, False)
                                    End If
                                    ToppingPressureTmp += dP
                                End If
                            End If
                        Next JctInLegIndex
                    End With
                End If
                ' A tank that is not fixed-flow uses its initial liquid level as its elevation,
                ' and any other junction uses its first elevation entry; the same rule picks the
                ' far junction's elevation below.
                If JctObj(CurrentJctIndex).JctType = JunctionData.JType.Tank And Not JctObj(CurrentJctIndex).SystemCurveIsFixedFlow Then
                    ToppingElev = CSng(JctObj(CurrentJctIndex).JTank.LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial))
                Else
                    ToppingElev = JctObj(CurrentJctIndex).JctElevation(1)
                End If
                If JctObj(LastLegIndex).JctType = JunctionData.JType.Tank And Not JctObj(LastLegIndex).SystemCurveIsFixedFlow Then
                    NextElev = CSng(JctObj(LastLegIndex).JTank.LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial))
                Else
                    NextElev = JctObj(LastLegIndex).JctElevation(1)
                End If
                ' The elevation drop from near to far junction is converted to pressure with the
                ' HToP factor of the leg's first pipe. For example, a near junction at 100 ft and
                ' a far one at 80 ft add 20 times that factor, and a rise subtracts.
                ToppingPressureTmp += (ToppingElev - NextElev) * HToP(CurrentPipeIndex, G, True, False)
                NumPossibleLegs = 0
                For LegAtJctIndex As Integer = 1 To JctObj(LastLegIndex).NumLegsAtJct
                    NextLegIndex = JctObj(LastLegIndex).LegsAtJct(LegAtJctIndex)
                    If SolverLegObj(NextLegIndex).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then NumPossibleLegs += 1
                Next LegAtJctIndex
                ' More than two open legs at the far junction mean a branch, so the walk stops
                ' there and that junction becomes the end point.
                If NumPossibleLegs > 2 Then Exit Do
                NextLegIndex = 0
                For LegAtJctIndex As Integer = 1 To JctObj(LastLegIndex).NumLegsAtJct
                    LegIndex = JctObj(LastLegIndex).LegsAtJct(LegAtJctIndex)
                    ' Skips closed legs and any leg type ordered after closed. It then looks for a
                    ' leg that starts or ends at the far junction and whose other end is not the
                    ' junction just left, so the walk never turns back along the leg it came from.
                    If SolverLegObj(LegIndex).LegType >= SolverLegObject.legtypeEnum.legtypeClosed Then Continue For
                    If SolverLegObj(LegIndex).FirstJctIndex = LastLegIndex Then
                        If SolverLegObj(LegIndex).LastJctIndex <> CurrentJctIndex Then
                            CurrentJctIndex = LastLegIndex
                            LastLegIndex = SolverLegObj(LegIndex).LastJctIndex
                            NextLegIndex = LegIndex
                            Exit For
                        End If
                    ElseIf SolverLegObj(LegIndex).LastJctIndex = LastLegIndex Then
                        If SolverLegObj(LegIndex).FirstJctIndex <> CurrentJctIndex Then
                            CurrentJctIndex = LastLegIndex
                            LastLegIndex = SolverLegObj(LegIndex).FirstJctIndex
                            NextLegIndex = LegIndex
                            Exit For
                        End If
                    End If
                Next LegAtJctIndex
                ' When no such leg is found, NextLegIndex stays 0 and the loop ends with
                ' LastLegIndex at the last junction reached.
                If NextLegIndex > 0 Then LegIndex = NextLegIndex
            Loop Until NextLegIndex = 0
            ' The final far junction is recorded as this topping run's end, and the accumulated
            ' pressure is stored both in the topping table and as that junction's stagnation
            ' output pressure.
            SetToppingJctIndex(TJIndex) = LastLegIndex
            SetToppingPres(TJIndex) = ToppingPressureTmp
            JctObj(LastLegIndex).OutputPressureStag = ToppingPressureTmp
        Next TJIndex

        ' Both checks run even after an earlier failure, so each can report its own problem.
        If Not ChkHeatFlow() Then ChkConfig = False
        If Not Solver3.ChkFluidSolids() Then ChkConfig = False
    End Function

	''' <summary>
	''' Returns False only when heat transfer is modeled, the energy-balance conditions below hold,
	''' and the model has applied heat rates with no convective pipe or convective exchanger;
	''' otherwise it returns True.
	''' </summary>
	Private Function ChkHeatFlow() As Boolean
		ChkHeatFlow = True
		If Not IsHeatTransferModeled() Then Exit Function
		'
		' Check for tank with balance energy in the model if closed loop
		'
		Dim JctIndex As Integer
		' With no topping junctions, the check goes on only when the model holds exactly one tank
		' or known-pressure junction and that junction balances energy. With none, JctIndex stays
		' 0 and True is returned; two or more also return True.
		If NumToppingJcts = 0 Then
			If ComponentData.NumberOfComponentTypes(JunctionData.JType.Tank) + ComponentData.NumberOfComponentTypes(JunctionData.JType.PressureKnown) > 1 Then Return True
			If ComponentData.NumberOfComponentTypes(JunctionData.JType.Tank) + ComponentData.NumberOfComponentTypes(JunctionData.JType.PressureKnown) > 1 Then Return True
			If ComponentData.NumberOfComponentTypes(JunctionData.JType.Tank) = 1 Then
				JctIndex = JctTank(1).JctIndex
			ElseIf ComponentData.NumberOfComponentTypes(JunctionData.JType.PressureKnown) = 1 Then
				JctIndex = JctPressureKnown(1).JctIndex
			End If
			If JctIndex = 0 Then Return True
			If JctObj(JctIndex).SpecificJunctionType.BalanceEnergy = False Then Return True
		Else
			' Any tank or known-pressure topping junction that does not balance energy ends the
			' check with True, so the applied-heat test runs only if all of them balance energy.
			For TopJctIndex As Integer = 1 To NumToppingJcts
				JctIndex = ToppingJctIndex(TopJctIndex)
				If JctObj(JctIndex).JctType = JunctionData.JType.Tank Then
					If JctObj(JctIndex).JTank.BalanceEnergy = False Then Return True
				ElseIf JctObj(JctIndex).JctType = JunctionData.JType.Tank Then
					If JctObj(JctIndex).JTank.BalanceEnergy = 0 Then Return True
				ElseIf JctObj(JctIndex).JctType = JunctionData.JType.PressureKnown Then
					If JctObj(JctIndex).JPresKnown.BalanceEnergy = 0 Then Return True
				End If
			Next TopJctIndex
		End If
		'
		' Check for applied heat rate pipes without compensating heat exchangers or convective pipe
		'
		Dim ConvectivePipeFound As Boolean
		Dim ConvectiveHEXFound As Boolean
		Dim AppliedHeatRateHEXFound As Boolean
		Dim AppliedHeatRatePipeFound As Boolean
		ConvectivePipeFound = False
		ConvectiveHEXFound = False
		AppliedHeatRateHEXFound = False
		AppliedHeatRatePipeFound = False
		' Pipe models sort into convective (convection, its flux and trace variants, and buried
		' pipe) or applied heat (heat flux and fixed heat rate); other models count as neither.
		For PipeIndex As Integer = 1 To MaxPipeIndex
			Select Case PipeObj(PipeIndex).HeatTransferModel
				Case GlobalDeclarations.HT.Convection, GlobalDeclarations.HT.Convection_HeatFlux, GlobalDeclarations.HT.Convection_HeatTrace, GlobalDeclarations.HT.BuriedPipe
					ConvectivePipeFound = True
				Case GlobalDeclarations.HT.HeatFlux, GlobalDeclarations.HT.FixedHeatRate
					AppliedHeatRatePipeFound = True
				Case Else
			End Select
		Next PipeIndex
		'
		For HEXIndex As Integer = 1 To ComponentData.NumberOfComponentTypes(JunctionData.JType.HeatExchanger)
			' Removed heat exchangers are ignored; every other exchanger that is not an
			' applied-heat-rate type counts as convective.
			If JctHeatExch(HEXIndex).SpecialConditionSolver = HeatExchCond.Removed Then Continue For
			If JctHeatExch(HEXIndex).JHeatExch.HexType = HeatExchangerData.HexTypeData.AppliedHeatRate Then
				AppliedHeatRateHEXFound = True
			Else
				ConvectiveHEXFound = True
			End If
		Next HEXIndex
		' The check fails only when applied heat exists and nothing convective does. For example,
		' one fixed-heat-rate pipe plus one buried pipe passes, and a model with no applied heat
		' always passes.
		If ((AppliedHeatRateHEXFound = True Or AppliedHeatRatePipeFound = True) And (ConvectivePipeFound = False And ConvectiveHEXFound = False)) Then
			Dim Mess As String = "Applied heat rates exist for pipe or heat exchangers in the model,"
			Mess += " however, no compensating convective pipes or heat exchangers exist."
			Mess += " In a closed loop model this will cause an unstable system that cannot be solved."
			Mess += " Please modify your model accordingly."
			ShowMessage(Mess, MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing, HelpSource.HelpEnum.NoHelp, MessageBoxDefaultButton.Button1, Nothing)
			ChkHeatFlow = False
		End If
	End Function

End Module
