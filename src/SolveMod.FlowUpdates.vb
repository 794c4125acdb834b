' Reads sections of a saved run archive back into solver state and runs the flow-update steps of
' the iterative solve. UnarchiveGeneralInfo is chosen by section number and walks each archive
' string with a shared 1-based read cursor. UpdateFlow does one relaxed flow iteration over the
' solver legs and judges convergence. It then calls UpdateDependentFlows when control valves,
' sprays, diversions or controlled pumps exist, pushes leg flows to pipes and reports progress
' through UpdateFormIterate. UpdateClosedLegPressures sets pressures in closed and zero-flow legs
' from neighbouring junctions that can supply them, repeating until a pass changes nothing. The
' routines share module-level leg and junction arrays and use LegDoneStatus as a per-pass done
' flag.
Option Strict Off
Option Explicit On
Imports System.Text
Partial Module SolveMod
#Region "Global Declarations"

#End Region
#Region "Archive Routines"
	''' <summary>
	''' Unpacks one archive section chosen by DataType: 1 is header and iteration totals, 2 is
	''' special valve change strings, 3 is optimization data, 4 is transient junction messages, 6 is
	''' extrapolated-node tags and 7 is run termination state. Any other value, including 5, does
	''' nothing. ArchiveSB carries the comma-separated text for every case except 4, which reads
	''' ArchiveData instead, so that list must be supplied for case 4.
	''' </summary>
	Friend Sub UnarchiveGeneralInfo(ByRef DataType As Integer, ByVal ArchiveSB As StringBuilder, Optional ArchiveData As List(Of Tuple(Of String, Integer)) = Nothing)
		Dim i As Integer
		' idx is a 1-based read cursor that each Get*Data call advances, so fields must be read in
		' exactly the order they were written.
		Dim idx As Integer = 1
		Dim tempsep As Integer = 0 'comma
		Dim ErrorCode As Integer
		Dim TempStr As String
		Dim TSingle As Single
        Dim TempString As String
        Dim TempInt, TempInt2 As Integer
		Dim WarningLevel As Integer
		Dim TempStr1 As String
		Dim RowText As String
		Dim LangGroup As LangGroupEnum

		Select Case DataType
			Case 1 'Read model file general header information
				TempString = ArchiveSB.ToString 'converts string builder to string 
                GetStringData(TempString, idx, tempsep, StartDateAndTime, ErrorCode, True)
                GetSingleData(TempString, idx, tempsep, Exec_Time, ErrorCode)
				'+
				'the setting of warning level was added to provide a means for making this value consistent for model data vs menu options
				GetIntegerData(TempString, idx, tempsep, WarningLevel, ErrorCode)
				' The archived warning level replaces whatever the output form held, so model data
				' and menu options agree after a load.
				FORMOutput.ClearWarningLevel()
				FORMOutput.WarningLevel = WarningLevel
				'-
				GetIntegerData(TempString, idx, tempsep, TotalPIterations, ErrorCode)
                GetIntegerData(TempString, idx, tempsep, TotalTHIterations, ErrorCode)
				GetIntegerData(TempString, idx, tempsep, TotalFlowIterations, ErrorCode)
				GetIntegerData(TempString, idx, tempsep, TotalOptimizationCalls, ErrorCode) 'does not apply at run time

                'If ErrorCode = 0 Then the field existed else the field is not in archive string
                FlowRelaxLoweredVal = -1 'flag indicating that the relax lowered value is not in the archive.  used for backwards compatibility
                GetSingleData(TempString, idx, tempsep, TSingle, ErrorCode)
                ' Only a positive value that was actually read replaces the -1 flag; a zero or
                ' negative archived value is treated as absent too.
                If TSingle > 0 And ErrorCode = 0 Then FlowRelaxLoweredVal = TSingle
                FlowTolLoweredVal = -1 'flag indicating that the tol lowered value is not in the archive.  used for backwards compatibility
                GetSingleData(TempString, idx, tempsep, TSingle, ErrorCode)
                If TSingle > 0 And ErrorCode = 0 Then FlowTolLoweredVal = TSingle

                GetStringData(TempString, idx, tempsep, VersionRunForArchive, ErrorCode, True)
                If ErrorCode <> 0 Then
                    VersionRunForArchive = "" 'for runs with older FathomRTE exe's (pre Feb 2009) this field was not archived
                Else
                    VersionRunForArchive = AddFluidComma(VersionRunForArchive, True)
                End If

            Case 2 'used here to read RestoreTimeValveArchive field
                TempString = ArchiveSB.ToString
                ' The section holds a count followed by that many entries, each an integer length
                ' and then exactly that many raw characters, so an entry's text is cut by length
                ' rather than by separator.
                GetIntegerData(TempString, idx, tempsep, NumSpecialValveChange, ErrorCode)
                If NumSpecialValveChange > 0 Then
                    ' ReDim gives indices 0 to N; entries are stored from 1 and slot 0 stays
                    ' empty.
                    ReDim SpecialValveChange(NumSpecialValveChange)
                    For i = 1 To NumSpecialValveChange
                        GetIntegerData(TempString, idx, tempsep, TempInt2, ErrorCode)
                        ' The substring is taken only when the length is positive and fits in the
                        ' text. For example, idx 5 and length 3 copy characters 5 to 7
                        ' (Substring(4, 3)) and move idx to 9, stepping over the trailing
                        ' separator. Otherwise the entry stays empty and only one character is
                        ' skipped.
                        If TempInt2 > 0 And idx + TempInt2 - 1 <= TempString.Length Then
                            SpecialValveChange(i) = TempString.Substring(idx - 1, TempInt2)
                            idx = idx + TempInt2 + 1
                        Else
                            idx = idx + 1
                        End If
                    Next i
                End If

            Case 3
                ' Optimization data is read only when automated sizing is used somewhere and the
                ' optimize level is above zero; otherwise the section is ignored.
                If IsAutomatedSizingUsedAny() Then
                    TempString = ArchiveSB.ToString
                    If OptimizationData.OptimizeLevel > 0 Then
                        UnarchiveGeneralOptInfo(TempString)
                    End If
                End If

            Case 4
				ErrorCode = 0
                ' Existing time-tagged junction messages are cleared first so the archived set
                ' replaces them.
                Solver3.ClearTransientMessagesByTime()
                For i = 0 To ArchiveData.Count - 1
					' Each entry pairs a message text (Item1) with a junction tag (Item2); empty
					' texts are skipped.
					TempStr = ArchiveData(i).Item1
					If Not String.IsNullOrEmpty(TempStr) Then
						LangGroup = LangGroupEnum.langgroupGENERAL
						' The time comes from the text itself: the localized word for seconds is
						' found and the last space-separated token before it is parsed, so a text
						' ending in "at 12.5 seconds" gives 12.5. Texts without that word get time
						' -9999. Here idx is reused as a 0-based IndexOf result, not as the read
						' cursor.
						TempStr1 = LanguageObj.GetLangString(LangGroup, "seconds", "", "", "", "", "", "")
						idx = TempStr.IndexOf(TempStr1)
						If idx >= 0 Then
							RowText = TempStr.Substring(0, idx).Trim
							Dim stmp() As String
							stmp = RowText.Split(New Char() {" "c})
							RowText = stmp(stmp.GetLength(0) - 1)
							TSingle = CSingle(RowText, False, False)
						Else
							TSingle = -9999
						End If
						' The tag is mapped to a junction index, and the message is attached only
						' when that index is positive.
						TempInt = JctIndexFromTag(CInteger(CStr(ArchiveData(i).Item2), False))
						If TempInt > 0 Then JctObj(TempInt).AddTransientMessage(TempStr, TSingle)
					End If
				Next

			Case 6 'Get the transient nodes that have no data archived for this time instance.  The archive data for these nodes was extrapolated at runtime so there was no prior stored data.
				TempString = ArchiveSB.ToString
				ErrorCode = 0
				' Tags are read one after another until a read fails, which marks the end of the
				' section; an empty section changes nothing.
				While ErrorCode = 0
					GetStringData(TempString, idx, tempsep, TempStr, ErrorCode, True)
					If ErrorCode <> 0 Then Exit While
					TempInt = CInteger(TempStr, False)
					' Only positive tags are mapped to a junction, whose TransientDataExtrapolated
					' flag is then set.
					If TempInt > 0 Then
						TempInt = JctIndexFromTag(TempInt)
						JctObj(TempInt).TransientDataExtrapolated = True
					End If
				End While

            Case 7
                TempString = ArchiveSB.ToString
                ' Fields are read in a fixed order: completion flag, time step at termination,
                ' then time at termination.
                GetIntegerData(TempString, idx, tempsep, RunCompleteFlag, ErrorCode)
                GetIntegerData(TempString, idx, tempsep, RunTerminatedTimeStep, ErrorCode)
				GetSingleData(TempString, idx, tempsep, RunTerminatedTime, ErrorCode)
		End Select

	End Sub
#End Region

#Region "Closed Leg Pressure Routines"
    ''' <summary>
    ''' LegG tracks each leg: -1 means not processed (an open leg, or a closed leg already
    ''' finished), 0 means a candidate with no pressure set yet, and 1 or 2 means pressure was
    ''' already set from that end. Closed, topping and zero-flow summed legs start as candidates. A
    ''' finished leg becomes -1 and then counts as a pressure source for its neighbours, so
    ''' pressures spread along chains of closed legs over repeated passes.
    ''' </summary>
    Private Sub UpdateClosedLegPressures()
        Dim LegG() As Integer
        Dim ClosedLegAfter() As Integer
        Dim Leg, LegG0, JI, IterCode, LegK As Integer
        Dim SideK, LegG_Idx, JBranch As Integer
        Dim PrepareAgain As Integer

        ReDim LegG(NumSolverLegObjs)
        ReDim ClosedLegAfter(NumSolverLegObjs)
        For Leg = 1 To NumSolverLegObjs
            With SolverLegObj(Leg)
                If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                    LegG(Leg) = 0
                ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeTopping Then
                    LegG(Leg) = 0
                ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeSummed And .FlowLeg = 0 Then
                    LegG(Leg) = 0
                Else
                    LegG(Leg) = -1
                End If
                ' LegDoneStatus is reset for every leg so only legs finished in this call end up
                ' marked done.
                .LegDoneStatus = 0
            End With
        Next Leg
        LegG0 = 0
        ' PrepareAgain uses the VB True value -1; any pass that sets a pressure forces another
        ' pass, and the loop stops after a pass with no change.
        PrepareAgain = -1
        While PrepareAgain
            PrepareAgain = 0
            For Leg = 1 To NumSolverLegObjs
                If LegG(Leg) <> -1 Then
                    JBranch = 1
                    Do
                        ' JBranch 1 checks the junction at the leg's first end point, 2 the one at
                        ' its second.
                        LegG_Idx = SolverLegObj(Leg).JctIndexAtEndPoint(JBranch)
                        IterCode = 0
                        SideK = 0
                        ' SideK becomes -1 when this junction can supply a pressure. That is the
                        ' case when it can set leg pressure itself, has solution status 0, is an
                        ' open spray nozzle, or is a divertible mixer at the leg's second end. It
                        ' is also the case when another attached leg is no longer a candidate.
                        If JctCanSetLegPressure(Leg, LegG_Idx) Then
                            SideK = -1
                        ElseIf JctObj(LegG_Idx).SolutionStatus = 0 Then
                            SideK = -1
                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.SprayNozzle AndAlso SprayJctIsOpen(LegG_Idx) Then
                            SideK = -1
                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.DivertibleMixer Then
                            If SolverLegObj(Leg).JctIndexAtEndPoint(2) = LegG_Idx Then SideK = -1
                        Else
                            For JI = 1 To JctObj(LegG_Idx).NumLegsAtJct
                                LegK = JctObj(LegG_Idx).LegsAtJct(JI)
                                If Leg <> LegK Then
                                    If LegG(LegK) = -1 Then
                                        ' At a three-way valve with a special solver condition of
                                        ' 3 or more, a neighbouring leg counts only if the valve
                                        ' passes pressure between the two legs.
                                        If JctObj(LegG_Idx).JctType = JctTypeEnum.ThreeWayValve And JctObj(LegG_Idx).SpecialConditionSolver >= 3 Then
                                            If Solver3.ThreeWayValveCanPassPressure(Leg, LegK, LegG_Idx) Then
                                                SideK = -1
                                                Exit For
                                            End If
                                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.DivertibleMixer Then 'solve case where only one input leg is closed, at divertible mixer
                                            SideK = 0
                                        Else
                                            SideK = -1
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next JI
                        End If
                        ' The checks below can only cancel a source found above, setting SideK
                        ' back to 0 for junctions whose own type or state means they must not fix
                        ' this leg's pressure.
                        If JctObj(LegG_Idx).SpecialConditionSolver = 1 Then
                            'if pressure reference jct (even if closed) has a transfer device then complete iteration using flow set
                            If JctObj(LegG_Idx).JctType = JctTypeEnum.SprayNozzle And JctObj(LegG_Idx).NumberOfPipes > 1 Then
                            ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.StaticPressure Then
                                ' A pressure reference static pressure junction stays a source
                                ' only when it uses its reference pressure; the empty branch above
                                ' keeps multi-pipe spray nozzles as sources, and any other
                                ' reference junction is cleared.
                                If JctObj(LegG_Idx).JFlowKnown.UseReferencePressure Then
                                Else
                                    SideK = 0
                                End If
                            Else
                                SideK = 0
                            End If
                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.ControlValve And Not JctIsPDCV(LegG_Idx) Then
                            'added Not JctIsPDCV because in this case downstream leg may be open but either inline device or upstream communications (priority 2 comms) has closed the PDCV
                            If JctObj(LegG_Idx).ModelStatus = ComponentData.ctrlbasicvalveStatusEnum.valvestatusACTIVECLOSED Then
                            ElseIf JctObj(LegG_Idx).ModelStatus = ComponentData.ctrlbasicvalveStatusEnum.valvestatusACTIVEOPEN Then
                            ElseIf JctObj(LegG_Idx).ModelStatus = ComponentData.ctrlbasicvalveStatusEnum.valvestatusACTIVE Or JctObj(LegG_Idx).ModelStatus = ComponentData.ctrlbasicvalveStatusEnum.valvestatusOPEN Then
                                'this is setup here so that the iterative pressure routines are not used to solve for the control valve pressure but rather use the pressures on the other side of the valve
                                If IsObjClosedByItself(ComponentData.objtypesEnum.objtypeJct, JctObj(LegG_Idx).Number, JctObj(LegG_Idx).JctClosedBy) Then
                                    ' For ACTIVE or OPEN status, a valve closed by itself is not a
                                    ' source; otherwise it stays one only when it fails open or
                                    ' always controls. ACTIVECLOSED and ACTIVEOPEN keep the
                                    ' source, and any other status clears it.
                                    SideK = 0
                                ElseIf JctObj(LegG_Idx).JControlValve.FailureActionInletSolver = ComponentData.valvefailureEnum.valvefailOPEN Or JctObj(LegG_Idx).JControlValve.AlwaysControl Then
                                    'in this case the solver may be controlling the valve open (even though if it was using it's normal sizing routines the valve would be closed)
                                Else
                                    SideK = 0
                                End If
                            Else 'dci related closure and other possible closures not detailed above
                                SideK = 0
                            End If
                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.Pump Then
                            ' A pump supplies pressure only when it runs in pressure solver mode
                            ' or is submerged, and even then not while it is off.
                            If JctObj(LegG_Idx).SpecialConditionSolver <> ComponentData.pumpoperatingEnum.PUMP_PRESSURE_SOLVER And Not IsSubmergedPump(LegG_Idx) Then
                                SideK = 0
                            Else
                                If JctObj(LegG_Idx).ModelStatus = ComponentData.pumpstatusEnum.pumpstatusOFF Then
                                    SideK = 0
                                End If
                            End If
                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.ThreeWayValve Then
                            ' The leg's first pipe is compared when the valve is at the leg's
                            ' first end, and its last pipe when at the second. A leg on the
                            ' valve's second pipe with condition 3 or 1, or on its third pipe with
                            ' condition 4 or 1, gets no pressure from the valve.
                            If JBranch = 1 Then 'jct is controlled from an upstream leg
                                If SolverLegObj(Leg).PipeIndex(1) = JctObj(LegG_Idx).PipeIndex(2) And (JctObj(LegG_Idx).SpecialConditionSolver = 3 Or JctObj(LegG_Idx).SpecialConditionSolver = 1) Then
                                    SideK = 0
                                ElseIf SolverLegObj(Leg).PipeIndex(1) = JctObj(LegG_Idx).PipeIndex(3) And (JctObj(LegG_Idx).SpecialConditionSolver = 4 Or JctObj(LegG_Idx).SpecialConditionSolver = 1) Then
                                    SideK = 0
                                End If
                            Else 'jct is controlled from a downstream leg
                                If SolverLegObj(Leg).LastPipeIndex(False) = JctObj(LegG_Idx).PipeIndex(2) And (JctObj(LegG_Idx).SpecialConditionSolver = 3 Or JctObj(LegG_Idx).SpecialConditionSolver = 1) Then
                                    SideK = 0
                                ElseIf SolverLegObj(Leg).LastPipeIndex(False) = JctObj(LegG_Idx).PipeIndex(3) And (JctObj(LegG_Idx).SpecialConditionSolver = 4 Or JctObj(LegG_Idx).SpecialConditionSolver = 1) Then
                                    SideK = 0
                                End If
                            End If
                        ElseIf JctObj(LegG_Idx).JctType = JctTypeEnum.GrnwaterWell Then
                            ' A groundwater well is a source only under the pumping pressure
                            ' boundary condition.
                            If JctObj(LegG_Idx).SpecialConditionSolver <> ComponentData.wellboundaryEnum.PUMPING_PRESSURE_BC Then
                                SideK = 0
                            End If
                        End If
                        ' SideK (-1 or 0) is combined bitwise with the Boolean, which is -1 when
                        ' True; the end already used for this leg is skipped so it is not set
                        ' twice from the same side.
                        If SideK And (LegG(Leg) <> JBranch) Then
                            If JctObj(LegG_Idx).JctType = JctTypeEnum.DivertibleMixer Then
                                'for divertible mixer only change the upstream jct status if the removal of the closed leg creates the same status in the upstream jct
                                If JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETLEG_PRESSURE_FLOW Then
                                    If SolverLegObj(Leg).JctIndexAtEndPoint(2) = LegG_Idx Then
                                        JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETJCT_PRESSURE_FLOW
                                    Else
                                        JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETPRESSURE_RECOVERY_FLOW
                                    End If
                                ElseIf JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETPRESSURE_RECOVERY_FLOW Then
                                    If SolverLegObj(Leg).JctIndexAtEndPoint(2) = LegG_Idx Then JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETLEG_PRESSURE
                                ElseIf JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETJCT_PRESSURE_FLOW Then
                                    If SolverLegObj(Leg).JctIndexAtEndPoint(1) = LegG_Idx Then JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETLEG_PRESSURE
                                End If
                            Else
                                ' Every other junction type is simply marked as setting leg
                                ' pressure.
                                JctObj(LegG_Idx).SolutionStatus = JctSolutionStatusEnum.SETLEG_PRESSURE
                            End If
                            ' A nonzero IterCode returned here retires the leg below, even if only
                            ' one end has been set.
                            SetLegPressures(Leg, LegG_Idx, JBranch, IterCode)
                            ' If pressure was already set from the other end, this second setting
                            ' finishes the leg. When IterCode was 0 the leg is also marked done
                            ' (LegDoneStatus -1), and IterCode is forced to -1 so the leg is
                            ' retired. On a first setting the end used is remembered in LegG.
                            If LegG(Leg) > 0 Then
                                If Not IterCode Then
                                    LegG0 = LegG0 + 1
                                    ClosedLegAfter(LegG0) = Leg
                                    SolverLegObj(Leg).LegDoneStatus = -1
                                End If
                                IterCode = -1
                            Else
                                LegG(Leg) = JBranch
                            End If
                            PrepareAgain = -1
                        End If
                        ' Retiring the leg makes it a pressure source for neighbouring candidates
                        ' on the next pass.
                        If IterCode Then
                            LegG(Leg) = -1
                            Exit Do
                        End If
                        JBranch += 1
                    Loop While JBranch <= 2
                End If
            Next Leg 'leg
        End While
    End Sub
    ''' <summary>
    ''' Dependent legs take their flow from a partner leg across a pressure-regulating or diverting
    ''' junction. First, dependent, dependent-direct and topping legs get LegDoneStatus 0 and all
    ''' others -1.
    ''' </summary>
    Private Sub UpdateDependentFlows()
        Dim Leg, LegK As Integer
        Dim NumDepLeg As Integer
        Dim RepeatLoop As Boolean
        Dim LegG_Idx As Integer

        'set legdonestatus to dependentdone (1) if leg type is not of type dependent
        NumDepLeg = 0
        For Leg = 1 To NumSolverLegObjs
            With SolverLegObj(Leg)
                Select Case .LegType
                    Case SolverLegObject.legtypeEnum.legtypeDependent, SolverLegObject.legtypeEnum.legtypeDependentDirect, SolverLegObject.legtypeEnum.legtypeTopping
                        .LegDoneStatus = 0
                        ' Assigning True stores -1 under Option Strict Off, so NumDepLeg acts as a
                        ' flag, not a count.
                        NumDepLeg = True
                    Case Else
                        .LegDoneStatus = -1
                End Select
            End With
        Next Leg
        'return if there are no dependent legs
        If Not NumDepLeg Then Exit Sub

        'check to see if any dependent leg is balanced by a pipe in the same direction then by a downstream dependent leg (if a pair dependent legs exist).  if so define the flow leg of the dependent leg pair to the flow leg of the downstream leg
        RepeatLoop = True 'force at least one pass through loop
        ' Passes repeat while any leg was resolved, so chains of dependent legs settle one link
        ' per pass. A leg whose partner never resolves keeps status 0 and its current flow, and
        ' topping legs are not resolved here.
        While RepeatLoop
            RepeatLoop = False 'turn off repeat loop unless another change is made to a dep flow leg
            For Leg = 1 To NumSolverLegObjs
                With SolverLegObj(Leg)
                    If (.LegType = SolverLegObject.legtypeEnum.legtypeDependent Or .LegType = SolverLegObject.legtypeEnum.legtypeDependentDirect) And (.LegDoneStatus = 0) Then
                        ' The partner LegK comes from the first matching junction, checked in this
                        ' order: PRV at the last junction, PSV at the first, discharge-pressure
                        ' controlled pump at the last, suction-pressure controlled pump at the
                        ' first, divertible mixer at the first. The partner is whichever of that
                        ' junction's first two attached legs is not this one; with no match LegK
                        ' is 0.
                        LegG_Idx = .LastJctIndex
                        If JctIsPRV(LegG_Idx) Then
                            LegK = JctObj(.LastJctIndex).LegsAtJct(1)
                            If LegK = Leg Then
                                LegK = JctObj(.LastJctIndex).LegsAtJct(2)
                            End If
                        Else
                            LegG_Idx = .FirstJctIndex
                            If JctIsPSV(LegG_Idx) Then
                                LegK = JctObj(.FirstJctIndex).LegsAtJct(1)
                                If LegK = Leg Then
                                    LegK = JctObj(.FirstJctIndex).LegsAtJct(2)
                                End If
                            Else
                                LegG_Idx = .LastJctIndex
                                If JctIsControlDischargePressurePump(LegG_Idx) Then
                                    LegK = JctObj(.LastJctIndex).LegsAtJct(1)
                                    If LegK = Leg Then
                                        LegK = JctObj(.LastJctIndex).LegsAtJct(2)
                                    End If
                                Else
                                    LegG_Idx = .FirstJctIndex
                                    If JctIsControlSuctionPressurePump(LegG_Idx) Then
                                        LegK = JctObj(.FirstJctIndex).LegsAtJct(1)
                                        If LegK = Leg Then
                                            LegK = JctObj(.FirstJctIndex).LegsAtJct(2)
                                        End If
                                    ElseIf JctObj(.FirstJctIndex).JctType = JctTypeEnum.DivertibleMixer Then
                                        LegK = JctObj(.FirstJctIndex).LegsAtJct(1)
                                        If LegK = Leg Then
                                            LegK = JctObj(.FirstJctIndex).LegsAtJct(2)
                                        End If
                                    Else
                                        LegK = 0
                                    End If
                                End If
                            End If
                        End If

                        If LegK > 0 Then
                            ' A partner counts as final when it is not a plain dependent leg, or
                            ' is one already resolved. For example, dependent leg A ending at a
                            ' PRV whose other leg B is ordinary takes B's flow in the first pass.
                            If SolverLegObj(LegK).LegType <> SolverLegObject.legtypeEnum.legtypeDependent Or (SolverLegObj(LegK).LegType = SolverLegObject.legtypeEnum.legtypeDependent And SolverLegObj(LegK).LegDoneStatus = -1) Then
                                .FlowLeg = SolverLegObj(LegK).FlowLeg
                                .LegDoneStatus = -1
                                RepeatLoop = True
                            End If
                        End If
                    End If
                End With
            Next Leg
        End While
    End Sub
#End Region

#Region "Flow Solve Routines"
    ''' <summary>
    ''' Recomputes, under-relaxes and compares each leg's flow with its previous value.
    ''' FlowConvergenceFlag starts False and stays so on an early exit for a bad flow or a cancel,
    ''' though legs already processed keep their new flows.
    ''' </summary>
    Private Sub UpdateFlow(ByRef FlowConvergenceFlag As Boolean, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True, Optional ByRef ShowFormIterateMessages As Boolean = False, Optional ByRef RunSolverFlag As runsolverEnum = runsolverEnum.runsolverNewRun)
        Dim Leg As Integer
        Dim FlowAbsMax As Single
        Dim FlowRelMax As Single
        Dim MaxFlowLocIndexAbs As Integer
        Dim MaxFlowLocIndexRel As Integer
        ' Snapshot of every leg's flow before this iteration, used as the base for relaxation and
        ' residuals.
        Dim FlowLegOld(NumSolverLegObjs) As Double
        Dim FlowLegNew As Double
        Dim FlowTolOK As Boolean = True
        Dim RelFlowTolOK As Boolean = True
        FlowConvergenceFlag = False

        FlowAbsMax = 0
        For Leg = 1 To NumSolverLegObjs
            'Capture flows for all legs
            SolverLegObj(Leg).LegDoneStatus = 0
            FlowLegOld(Leg) = SolverLegObj(Leg).FlowLeg
        Next Leg
        For Leg = 1 To NumSolverLegObjs
            'Obtain new flow
            With SolverLegObj(Leg)
                If .LegDoneStatus = 0 Then
                    ' CalcFlow_Fathom supplies the unrelaxed flow for the leg; an infinite or NaN
                    ' result stops the iteration with a flow convergence error.
                    CalcFlow_Fathom(Leg, FlowLegNew)
                    '-
                    'this error checking code was added to catch division by 0 problems in FM
                    If Double.IsInfinity(FlowLegNew) Or Double.IsNaN(FlowLegNew) Then
                        SolverError = SolverErrorEnum.FLOWRATE_CONVERGENCE_ERROR
                        Exit Sub
                    End If
                    '+
                    If FlowLegNew <> 0 Then
                        ' This equals (1 - FlowRelax) * old + FlowRelax * new: for FlowRelax 0.5,
                        ' old 10 and new 20 the stored flow is 15. A FlowRelax of 1 takes the new
                        ' value unchanged.
                        .FlowLeg = (1 - FlowRelax) * (FlowLegOld(Leg) - FlowLegNew) + FlowLegNew
                    ElseIf SolverLegObj(Leg).LegType < SolverLegObject.legtypeEnum.legtypeBalance Then 'for singleo and dependent legs set flow to 0
                        .FlowLeg = 0
                    Else
                        .FlowLeg = 0
                    End If
                End If
                ' The absolute and relative tests fail if any single leg exceeds its tolerance.
                ' When the old flow is zero, the relative test compares the absolute change
                ' against RelFlowTolerance.
                If Math.Abs(.FlowLeg - FlowLegOld(Leg)) > AbsFlowTolerance Then FlowTolOK = False
                If Math.Abs(FlowLegOld(Leg)) > 0 Then
                    If Math.Abs((.FlowLeg - FlowLegOld(Leg)) / FlowLegOld(Leg)) > RelFlowTolerance Then RelFlowTolOK = False
                Else
                    If Math.Abs(.FlowLeg - FlowLegOld(Leg)) > RelFlowTolerance Then RelFlowTolOK = False
                End If

                ' The largest changes and their legs are tracked for reporting; >= means a tie
                ' goes to the later leg. FlowRelMax begins at the default 0.
                If Math.Abs(.FlowLeg - FlowLegOld(Leg)) >= FlowAbsMax Then
                    FlowAbsMax = Math.Abs(.FlowLeg - FlowLegOld(Leg))
                    MaxFlowLocIndexAbs = Leg
                End If

                If Math.Abs(FlowLegOld(Leg)) > 0 Then
                    If Math.Abs((.FlowLeg - FlowLegOld(Leg)) / FlowLegOld(Leg)) >= FlowRelMax Then
                        FlowRelMax = Math.Abs((.FlowLeg - FlowLegOld(Leg)) / FlowLegOld(Leg))
                        MaxFlowLocIndexRel = Leg
                    End If
                Else
                    If Math.Abs(.FlowLeg - FlowLegOld(Leg)) >= FlowRelMax Then
                        FlowRelMax = Math.Abs(.FlowLeg - FlowLegOld(Leg))
                        MaxFlowLocIndexRel = Leg
                    End If
                End If
                ' Cancellation is checked after each leg so a long iteration can stop partway.
                If CancelSolver() Then Exit Sub

                'update solution iterate
                UpdateFormIterateTime()
            End With
        Next

        ' The tolerance mode picks which test decides convergence; any other value leaves the flag
        ' False.
        Select Case SolutionData.FlowType
            Case FlowToleranceType.AbsFlowRate
                FlowConvergenceFlag = FlowTolOK
            Case FlowToleranceType.RelFlowRate
                FlowConvergenceFlag = RelFlowTolOK
            Case FlowToleranceType.AbsORRelFlowTypes
                If FlowTolOK Or RelFlowTolOK Then FlowConvergenceFlag = True
            Case FlowToleranceType.AbsANDRelFlowType
                If FlowTolOK And RelFlowTolOK Then FlowConvergenceFlag = True
        End Select

        ' Dependent flows are copied after the convergence test, so the copied values do not count
        ' toward this iteration's residuals.
        If NumberOfComponentTypes(ComponentData.objtypesEnum.objtypeCV) > 0 Or NumberOfComponentTypes(ComponentData.objtypesEnum.objtypeSPRAY) > 0 Or NumberOfComponentTypes(ComponentData.objtypesEnum.objtypeDiversion) > 0 Or Solver3.ControlledPumpsExist() Then UpdateDependentFlows()
        ' Leg flows are copied to the pipes before the static pressure and wse junctions are
        ' refreshed from them.
        TransferLegFlowToPipe(0)

        'update node pressure and temperature for static pressure and wse nodes after new flows are determined
        Call UpdateStaticPressureJcts(True)


        'Adjust garbage elimination factor...if you mod this factor, divide the factor by the ratio of iterations 
        'for which flowiteration=1 to flowiterations=2
        'assume the ratio=0.3 then FactorForAbs = 0.001852/0.3 = 0.0061
        '3/1/2011 REVISED SO RELZEROTOL =0.001 AND FactorForAbs = 0.0061   
        FlowAbsMax = FlowAbsMax * Flow_Tol_Factor_Abs

        ' The absolute maximum is scaled by Flow_Tol_Factor_Abs before it is checked for progress,
        ' shown and stored in history, while convergence above used the unscaled changes.
        CheckFlowSolutionProgress(FlowAbsMax, FlowRelMax, ShowFormIterateMessages)

        If UpdateIterations Then
            With FORMSolutionProgress
                ' Only the flow figures are new. Pressure, thermal and concentration residuals are
                ' read back from the progress form's own text, so they show unchanged.
                Call UpdateFormIterate(TotalPIterations, TotalTHIterations, TotalFlowIterations + FlowIterations, TotalCIterations, CSingle(.TXT_P_Out_Abs.Text, False, False), CSingle(.TXT_TH_Out_Abs.Text, False, False), FlowAbsMax, CSingle(.TXT_Concentration_Out_Abs.Text, False, False), CSingle(.TXT_P_Out_Rel.Text, False, False), CSingle(.TXT_TH_Out_Rel.Text, False, False), FlowRelMax, CSingle(.TXT_Concentration_Out_Rel.Text, False, False))
            End With
            If CancelSolver() = -1 Then
                Exit Sub 'solver cancel
            End If

            ' History is a ring of 10000 entries, so numbering wraps from 10000 back to 1 and
            ' overwrites the oldest. Flow entries carry the previous entry's local pressure and
            ' thermal counts. They name the pipes, not junctions (-1), of the largest residuals,
            ' using the first pipe of the leg with the largest change.
            If SolutionData.KeepHistory = 1 Then
                HistoryNumber = HistoryNumber + 1
                If HistoryNumber > 10000 Then HistoryNumber = 1
                With History(HistoryNumber)
                    .HType = "F"
                    .Flow_Total = TotalFlowIterations + FlowIterations
                    .P_Total = TotalPIterations
                    .TH_Total = TotalTHIterations
                    If HistoryNumber > 1 Then
                        .P_Local = History(HistoryNumber - 1).P_Local
                        .TH_Local = History(HistoryNumber - 1).TH_Local
                    End If
                    .MaxResAbs = FlowAbsMax
                    .MaxResRel = FlowRelMax
                    .MaxJctAbs = -1
                    .MaxJctRel = -1
                    .MaxPipeAbs = PipeObj(SolverLegObj(MaxFlowLocIndexAbs).PipeIndex(1)).Number
                    .MaxPipeRel = PipeObj(SolverLegObj(MaxFlowLocIndexRel).PipeIndex(1)).Number
                End With
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Refreshes the progress form with elapsed time, iteration counts and residuals. Flow figures
    ''' are written only when flow balance is on, and thermal figures only when energy balance is on
    ''' and heat transfer is modeled; pressure figures are always written.
    ''' </summary>
    Friend Sub UpdateFormIterate(ByRef P_Iter As Integer, ByRef TH_Iter As Integer, ByRef Q_Iter As Integer, ByRef C_Iter As Integer, ByVal Max_P_Out_Abs As Single, ByVal Max_TH_Out_Abs As Single, ByVal Max_Q_Out_Abs As Single, ByRef Max_C_Out_Abs As Single, ByVal Max_P_Out_Rel As Single, ByVal Max_TH_Out_Rel As Single, ByVal Max_Q_Out_Rel As Single, ByRef Max_C_Out_Rel As Single)
		Dim DisplayTime As Single

		DisplayTime = Common_Mod.GetElapsedRunTimeSeconds(SolverTimeElapsed)
		' LastDisplayTime records the elapsed seconds at this refresh.
		LastDisplayTime = DisplayTime

		With FORMSolutionProgress
			.TXT_Time.Text = TimeDisplay(DisplayTime, False, False, 1, -1)
			If SolutionData.FlowBalance = True Then
				' Residuals are shown in scientific form with three decimals, so 0.001234 becomes
				' 1.234E-03.
				.TXT_Q_Out_Rel.Text = Format(Max_Q_Out_Rel, "0.000E+00")
				.TXT_Q_Out_Abs.Text = Format(Max_Q_Out_Abs, "0.000E+00")
				.TXT_Q_Iter.Text = ToSTR(Q_Iter)
			End If
			.TXT_P_Out_Rel.Text = Format(Max_P_Out_Rel, "0.000E+00")
			.TXT_P_Out_Abs.Text = Format(Max_P_Out_Abs, "0.000E+00")
			.TXT_P_Iter.Text = ToSTR(P_Iter)
			If SolutionData.EnergyBalance And IsHeatTransferModeled() Then
				.TXT_TH_Out_Rel.Text = Format(Max_TH_Out_Rel, "0.000E+00")
				.TXT_TH_Out_Abs.Text = Format(Max_TH_Out_Abs, "0.000E+00")
				.TXT_TH_Iter.Text = ToSTR(TH_Iter)
			End If
		End With
		' DoEvents lets the form repaint and handle pending input while the solver keeps the
		' thread busy.
		System.Windows.Forms.Application.DoEvents()
	End Sub
End Module
