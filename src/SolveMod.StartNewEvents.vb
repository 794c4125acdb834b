Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.IO
Partial Module SolveMod
#Region "Public Declarations"

#End Region

    ''' <summary>
    ''' Loads temperature and pressure limits from SolutionData into module fields. It starts from
    ''' fixed defaults and replaces each bound the user set with valid units.
    ''' </summary>
    Friend Sub SetupTPLimits()

        With SolutionData

            'set max and min temperatures to default values
            MaxTemperatureLimit = 10000
            MinTemperatureLimit = 0.00001


            ' Without valid units, neither stored temperature limit is used, even when set.
            If (CommonStrings.UnitsExist(.MaxMinTemperatureLimitUnits)) Then

                ' A stored limit of -10000 or less counts as not set and leaves the default in
                ' place. Max and min are checked separately, so one can be set without the other.
                If (.MaxTemperatureLimit > -10000) Then

                    MaxTemperatureLimit = Units_Mod.ConvertTemperature(.MaxTemperatureLimit, .MaxMinTemperatureLimitUnits, "")

                End If

                If (.MinTemperatureLimit > -10000) Then

                    MinTemperatureLimit = Units_Mod.ConvertTemperature(.MinTemperatureLimit, .MaxMinTemperatureLimitUnits, "")

                End If

            End If

            MaxPressureLimit = 100000
            MinPressureLimit = 0.001

            ' The same rules apply to pressure: both limits need valid units, and -10000 or less
            ' means not set.
            If (CommonStrings.UnitsExist(.MaxMinPressureLimitUnits)) Then

                If (.MaxPressureLimit > -10000) Then

                    MaxPressureLimit = Units_Mod.ConvertPressure(.MaxPressureLimit, .MaxMinPressureLimitUnits, "", -1)

                End If

                If (.MinPressureLimit > -10000) Then

                    MinPressureLimit = Units_Mod.ConvertPressure(.MinPressureLimit, .MaxMinPressureLimitUnits, "", -1)

                End If

            End If

            ' Each setup clears this flag, so a value left from an earlier run does not carry
            ' over.
            IgnoreTPLimits = False
        End With

    End Sub
    ''' <summary>
    ''' Moves an existing transient output file aside under the next available transient output name
    ''' and returns that name. The old file is deleted unless KillOldFile is False.
    ''' </summary>
    Friend Function RenameOutFile(ByRef OldOutFileName As String, ByRef OldOutFileNameFullPath As String, Optional ByRef KillOldFile As Boolean = True) As String
        'input file name with extension ==> e.g. testout.gtop
        Dim NewOutFileName As String = OldOutFileName
        Dim OutFileNamePath As String

        ' When no file exists at the full path, nothing is copied or deleted, and the unassigned
        ' path, Nothing, is returned.
        If CommonFiles.FileExists(OldOutFileNameFullPath) Then
            'if file already exists then copy the file to a new file with a unique name and extension and then kill the original  
            OutFileNamePath = Output_Mod.GetAvailableTransientOutputFilename()
            Dim OutFileNameCOPY As String = CommonFiles.BuildFilePath(OutFileNamePath, 7, 0)
            ' The copy comes before the delete, so if FileCopy throws, the original file is left
            ' in place.
            FileSystem.FileCopy(OldOutFileNameFullPath, OutFileNameCOPY)

            If KillOldFile Then FileSystem.Kill(OldOutFileNameFullPath)

        End If
        ' The returned value is the name from GetAvailableTransientOutputFilename, not the full
        ' copy path built from it.
        Return OutFileNamePath

    End Function


    ''' <summary>
    ''' Builds the 1-based list of distinct pure fluids from project fluids FluidIndexStart to
    ''' FluidIndexEnd inclusive. A mixture contributes its components instead of itself. The routine
    ''' then looks up each alias and hands the IR numbers to Chempak.
    ''' </summary>
    Friend Sub ChempakInitialize(ByRef FluidIndexStart As Integer, ByRef FluidIndexEnd As Integer, Optional ByVal StartupFormOverrideNameNumber As Tuple(Of String, Int64) = Nothing)

        'For some reason Chempak only works if the pure fluids are specified first and then the solutions

        Dim iFluid As Integer
        Dim iMix As Integer
        ' The counter restarts at 0 on every call, so the module arrays are rebuilt from slot 1
        ' rather than appended to. Entries from an earlier call are not matched by the duplicate
        ' check.
        Dim UniquePureFluidCount As Integer = 0
        Dim UniqueFluid As Boolean
        Dim j As Integer
        Dim XI As Integer
        Dim TempFluid As Fluid
        For iFluid = FluidIndexStart To FluidIndexEnd
            TempFluid = SystemData.ProjectFluid(iFluid)
            With TempFluid
                If .CPNumFluidsInMixture = 0 Then
                    UniqueFluid = True
                    ' The duplicate check is by name only and, under Option Compare Text, ignores
                    ' case. Two fluids whose names differ only in case are registered once, with
                    ' the IR number of the first one met.
                    For j = UniquePureFluidCount To 1 Step -1
                        If (.FluidName = PureFluidNames(j)) Then
                            UniqueFluid = False
                            Exit For
                        End If
                    Next j

                    If UniqueFluid Then 'add the pure fluids to unique array
                        UniquePureFluidCount += 1
                        ' The arrays are 1-based with slot 0 unused. Array.Resize keeps existing
                        ' entries, so each new unique fluid grows them by exactly one slot.
                        Array.Resize(PureFluidNames, UniquePureFluidCount + 1)
                        Array.Resize(PureFluidIR, UniquePureFluidCount + 1)
                        PureFluidNames(UniquePureFluidCount) = .FluidName
                        PureFluidIR(UniquePureFluidCount) = .CPFluid_IR

                        ' With an override, each new entry takes the override name and number.
                        ' Later uniqueness checks then compare against the override name rather
                        ' than the fluid's own name.
                        If StartupFormOverrideNameNumber IsNot Nothing Then
                            PureFluidNames(UniquePureFluidCount) = StartupFormOverrideNameNumber.Item1
                            PureFluidIR(UniquePureFluidCount) = StartupFormOverrideNameNumber.Item2
                        End If
                    End If

                Else
                    For iMix = 1 To .CPNumFluidsInMixture
                        ' A component counts only with a fraction of zero or more and an IR number
                        ' above zero, so a zero-fraction component is still registered.
                        If .CPMixture(iMix).MixtureFraction >= 0! And .CPMixture(iMix).Fluid_IR > 0 Then
                            UniqueFluid = True
                            For j = UniquePureFluidCount To 1 Step -1
                                If (.CPMixture(iMix).Fluidname = PureFluidNames(j)) Then
                                    UniqueFluid = False
                                    Exit For
                                End If
                            Next j

                            If UniqueFluid Then 'add the pure fluids to unique array
                                UniquePureFluidCount += 1
                                Array.Resize(PureFluidNames, UniquePureFluidCount + 1)
                                Array.Resize(PureFluidIR, UniquePureFluidCount + 1)
                                PureFluidNames(UniquePureFluidCount) = .CPMixture(iMix).Fluidname
                                PureFluidIR(UniquePureFluidCount) = .CPMixture(iMix).Fluid_IR

                                If StartupFormOverrideNameNumber IsNot Nothing Then
                                    PureFluidNames(UniquePureFluidCount) = StartupFormOverrideNameNumber.Item1
                                    PureFluidIR(UniquePureFluidCount) = StartupFormOverrideNameNumber.Item2
                                End If
                            End If
                        End If
                    Next iMix
                End If
            End With
        Next iFluid

        NumberOfPureFluids = UniquePureFluidCount

        ' ReDim without Preserve clears the alias array, so every alias is rebuilt from the
        ' current names and slot 0 stays unset.
        ReDim PureFluidNameAlias(NumberOfPureFluids)
        For XI = 1 To NumberOfPureFluids
            PureFluidNameAlias(XI) = Fluid_Mod.GetFluidAlias(PureFluidNames(XI))
        Next

        ' The library receives the whole IR array, slot 0 included, plus the count. If
        ' FluidIndexStart is above FluidIndexEnd, the count is 0 and the arrays keep whatever an
        ' earlier call left.
        Call Chempak.AFTSetupChempak(PathObj(gtopdbIndex).CurrentPath, PureFluidIR, NumberOfPureFluids)
    End Sub

    ''' <summary>
    ''' Tests event slot NextIndex of a junction against the current solution values. When the
    ''' trigger is met, it records the event flag, start time and last-event time, and logs a
    ''' message. Parameter code 31 is handed to StartNewEventsMulti instead.
    ''' </summary>
    Friend Sub StartNewEvents_Fathom(ByRef JctIndex As Integer, ByVal NextIndex As Integer, ByRef CurrentTime As Single)

        'CurrentEventOperator stores the logical operator (for example, < or > or =) to  be used to compare the parameter 
        ' and the specified value for the event
        'CurrentEventOperator,NextEventOperator are used to compare the parameter and the specified value
        'CurrentEventOperator,NextEventOperator are set to 0 if the comparison is not needed as in the case of timed events
        'CurrentEventOperator,NextEventOperator are set to 1 if comparison ">" is intended between the parameter and the specified value
        'CurrentEventOperator,NextEventOperator are set to 2 if comparison "<" is intended between the parameter and the specified value
        'CurrentEventOperator,NextEventOperator are set to 3 if comparison ">=" is intended between the parameter and the specified value
        'CurrentEventOperator,NextEventOperator are set to 4 if comparison "<=" is intended between the parameter and the specified value
        'CurrentEventOperator,NextEventOperator are set to 6 if comparison "<>" is intended between the parameter and the specified value
        'CurrentEventOperator,NextEventOperator are set to 5 if comparison "=" is intended between the parameter and the specified value

        Dim CurrentEventOperator As Integer
        Dim CurrentParameterValue As Single
        Dim SpecifiedValue As Single
        ' Parameter codes without a Case below leave the operator at -1 and both compared values
        ' at 0 when TestEvent runs.
        CurrentEventOperator = -1

        Dim j As Integer
        Dim TempValue As Single
        Dim TempValue2 As Single
        Dim AmbientPressure As Single
        Dim SectionIndex As Integer
        Dim EventMessage As String
        Dim SectionLocation As Integer

        ' NextIndex arrives ByVal, so this shift to a zero-based event slot stays local. When a
        ' trigger fires, the flag adds the 1 back, so the caller's own index is what gets stored.
        NextIndex -= 1

        With JctObj(JctIndex)

            ' Junctions without events, or with TransientSpecialCondition 1, never start an event
            ' here.
            If Not .JctHasEvents Or .TransientSpecialCondition = 1 Then
                Exit Sub
            End If
            ' Depending on the parameter code, this index names a pipe (SectionIndex) or a
            ' junction (j). Cases 7, 10, 28 and 29 rely on j having been set here, since they do
            ' not set it again.
            SectionIndex = .EventFirstObjectIndex(NextIndex)
            j = .EventFirstObjectIndex(NextIndex)

            SectionLocation = .EventFirstLocation(NextIndex)

            If .EventParameter(NextIndex) <> 31 Then

                Select Case .EventParameter(NextIndex)
                    Case 0       'JCTIME - Current time
                        CurrentParameterValue = CurrentTime
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 23  'JCTimeSinceEvent - Time since last event
                        ' TimeLastEvent is set by this routine whenever an event starts, so this
                        ' measures time since the junction's most recent event.
                        CurrentParameterValue = CurrentTime - .TimeLastEvent
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                        'Changed SP1, SP2 to Pressure, Pressure Summed to return abs pressure. Should return Gauge pressure. Does this affect others?

                    Case 1      'SP1 - Pressure at or leaving object 1
                        CurrentParameterValue = PipeObj(SectionIndex).OutputPressureStatic(SectionLocation)
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 2       'SP2 - Pressure at or entering object 2
                        CurrentParameterValue = PipeObj(SectionIndex).OutputPressureStag(SectionLocation)
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 3       'SPFLOW - Flowrate in a pipe (or current pipe in a valve)
                        CurrentParameterValue = PipeObj(SectionIndex).OutputFlowPipe
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 4       'Volumetric flow rate in a pipe (or current pipe in a valve)
                        CurrentParameterValue = PipeObj(SectionIndex).OutputFlowPipe / PipeObj(SectionIndex).rho
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 22      'SPVELRed - Velocity in a pipe with reducer added
                        CurrentParameterValue = PipeObj(SectionIndex).OutputFlowPipe / PipeObj(SectionIndex).rho / PipeObj(SectionIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 5       'SPG - Elevation Head at or leaving object 1 (pressure head)
                        ' The static pressure read here is turned into head below. For example,
                        ' 24.7 static, 14.7 ambient, HToP 0.5 and elevation 100 give (24.7 - 14.7)
                        ' / 0.5 + 100 = 120.
                        CurrentParameterValue = PipeObj(SectionIndex).OutputPressureStatic(SectionLocation)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable

                        TempValue2 = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(SectionLocation), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)

                        CurrentParameterValue = ((CurrentParameterValue - TempValue2) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(SectionLocation)
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 6       'SPG - Total Head at or entering object 2 (pressure head)
                        CurrentParameterValue = PipeObj(SectionIndex).OutputPressureStag(SectionLocation)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable

                        TempValue2 = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(SectionLocation), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        CurrentParameterValue = ((CurrentParameterValue - TempValue2) / PipeObj(SectionIndex).HToP) +
PipeObj(SectionIndex).PipeElevationFeet(SectionLocation)

                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 7       'SPDWHL - Rotational Speed/Diameter in rev per min/ft (For compressors/turbines)
                        'Changed SPDWHL from speed/diameter (RPM per ft) to speed (RPM)

                        If JctObj(j).JctType = JunctionModel.JctTypeName.PumpCentrifugal Then
                            CurrentParameterValue = JctObj(j).JPump.SpeedSolver
                        Else
                        End If

                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 8       'SV% - Valve % open/percent of stroke for an automatic valve
                        ' Solver used as valve operational condition is a solution variable that is updated every steady iteration
                        j = .EventFirstObjectIndex(NextIndex)

                        If JctObj(j).JctType = JunctionModel.JctTypeName.TransientCheckValve Then
                            CurrentParameterValue = JctObj(j).JCheckValve.ValveState
                        End If
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        ' Valve-state triggers in cases 8, 9 and 10 ignore the configured operator
                        ' and always test for equality with the specified value.
                        CurrentEventOperator = JunctionModel.EventOperatorName.ValueEquals

                    Case 9       'RVP - % open/percent of stroke for a relief valve
                        j = .EventFirstObjectIndex(NextIndex)

                        If JctObj(j).JctType = JunctionModel.JctTypeName.ReliefValve Then
                            CurrentParameterValue = JctObj(j).JReliefValve.ValveState
                        End If
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = JunctionModel.EventOperatorName.ValueEquals

                    Case 10       'CVP - Closure % of Control Valve
                        ' Maps the model status to a TransientState of 0, 1 or 2 and writes it
                        ' back to the valve before comparing. None, Closing and full-closed give
                        ' 0; partial and all-positions give 1; opening and full-open give 2. Any
                        ' other status leaves the stored state unchanged.
                        If JctObj(j).JctType = JunctionModel.JctTypeName.TransientControlValve Then
                            Select Case JctObj(j).ModelStatus
                                Case Objectsize.JctModelStatusEnum.None
                                    JctObj(j).JControlValve.TransientState = 0
                                Case Objectsize.JctModelStatusEnum.Opening, Objectsize.JctModelStatusEnum.CloseOpeningFullOpen
                                    JctObj(j).JControlValve.TransientState = 2
                                Case Objectsize.JctModelStatusEnum.Closing, Objectsize.JctModelStatusEnum.CloseOpeningFullClosed
                                    JctObj(j).JControlValve.TransientState = 0
                                Case Objectsize.JctModelStatusEnum.CloseOpeningPartial, Objectsize.JctModelStatusEnum.CloseOpeningAllPositions
                                    JctObj(j).JControlValve.TransientState = 1
                            End Select
                            CurrentParameterValue = JctObj(j).JControlValve.TransientState
                        End If
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = JunctionModel.EventOperatorName.ValueEquals

                    Case 11       'DSP - Difference in Pressure at variable locations between two objects
                        ' J and j are the same variable, since Visual Basic names are not
                        ' case-sensitive.
                        J = .EventFirstObjectIndex(NextIndex)
                        SectionIndex = JctObj(J).PipeIndex(2)
                        TempValue = PipeObj(SectionIndex).OutputPressureStatic(1)
                        SectionIndex = JctObj(J).PipeIndex(1)
                        TempValue2 = PipeObj(SectionIndex).OutputPressureStatic(2)
                        ' This is location 2 of the junction's pipe 1 minus location 1 of its pipe
                        ' 2. Cases 12 to 14 use the same pair in the same order.
                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 12       'DPt - Difference in Total Pressure between object 2 and 1
                        J = .EventFirstObjectIndex(NextIndex)
                        SectionIndex = JctObj(J).PipeIndex(2)
                        TempValue = PipeObj(SectionIndex).OutputPressureStag(1)
                        SectionIndex = JctObj(J).PipeIndex(1)
                        TempValue2 = PipeObj(SectionIndex).OutputPressureStag(2)
                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 13       'DSG - Difference in Elevation Head between object 2 and 1 (between static points of 1 and 2)
                        J = .EventFirstObjectIndex(NextIndex)
                        SectionIndex = JctObj(J).PipeIndex(2)
                        TempValue = PipeObj(SectionIndex).OutputPressureStatic(1)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(1), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue = ((TempValue - AmbientPressure) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(1)

                        SectionIndex = JctObj(J).PipeIndex(1)
                        TempValue2 = PipeObj(SectionIndex).OutputPressureStatic(2)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(2), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue2 = ((TempValue2 - AmbientPressure) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(2)

                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 14       'DTG - Difference in Total Head between object 2 and 1 (between static points of 1 and 2)
                        J = .EventFirstObjectIndex(NextIndex)
                        SectionIndex = JctObj(J).PipeIndex(2)
                        TempValue = PipeObj(SectionIndex).OutputPressureStag(1)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(1), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue = ((TempValue - AmbientPressure) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(1)

                        SectionIndex = JctObj(J).PipeIndex(1)
                        TempValue2 = PipeObj(SectionIndex).OutputPressureStag(2)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(2), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue2 = ((TempValue2 - AmbientPressure) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(2)

                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 15       'DSPS at variable locations on two objects - location given for both objects.
                        SectionIndex = .EventFirstObjectIndex(NextIndex)

                        ' Any location value other than 1 is read as location 2. Cases 16 to 18
                        ' apply the same rule to both objects.
                        If .EventFirstLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue2 = PipeObj(SectionIndex).OutputPressureStatic(SectionLocation)
                        SectionIndex = .EventSecondObjectIndex(NextIndex)

                        If .EventSecondLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue = PipeObj(SectionIndex).OutputPressureStatic(SectionLocation)
                        ' First object minus second object. Cases 16 to 18 keep this order.
                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 16       'DSPT - Difference in Total Pressure at variable locations between two objects - location given for both objects.
                        SectionIndex = .EventFirstObjectIndex(NextIndex)

                        If .EventFirstLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue2 = PipeObj(SectionIndex).OutputPressureStag(SectionLocation)
                        SectionIndex = .EventSecondObjectIndex(NextIndex)

                        If .EventSecondLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue = PipeObj(SectionIndex).OutputPressureStag(SectionLocation)
                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 17       'DSGS at variable locations between two objects - location given for both objects.
                        SectionIndex = .EventFirstObjectIndex(NextIndex)

                        If .EventFirstLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue2 = PipeObj(SectionIndex).OutputPressureStatic(SectionLocation)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(SectionLocation), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue2 = ((TempValue2 - AmbientPressure) / PipeObj(SectionIndex).HToP) +
PipeObj(SectionIndex).PipeElevationFeet(SectionLocation)

                        SectionIndex = .EventSecondObjectIndex(NextIndex)

                        If .EventSecondLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue = PipeObj(SectionIndex).OutputPressureStatic(SectionLocation)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(SectionLocation), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue = ((TempValue - AmbientPressure) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(SectionLocation)

                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 18       'DTGS at variable locations between two objects - location given for both objects.
                        SectionIndex = .EventFirstObjectIndex(NextIndex)

                        If .EventFirstLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue2 = PipeObj(SectionIndex).OutputPressureStag(SectionLocation)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(SectionLocation), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue2 = ((TempValue2 - AmbientPressure) / PipeObj(SectionIndex).HToP) +
PipeObj(SectionIndex).PipeElevationFeet(SectionLocation)

                        SectionIndex = .EventSecondObjectIndex(NextIndex)

                        If .EventSecondLocation(NextIndex) = 1 Then
                            SectionLocation = 1
                        Else
                            SectionLocation = 2
                        End If

                        TempValue = PipeObj(SectionIndex).OutputPressureStag(SectionLocation)

                        'Distinction made between elevation and Pressure head for Gauge and Stag variable
                        AmbientPressure = SolveMod.GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0.0F, 0.0F, PipeObj(SectionIndex).PipeElevationFeet(SectionLocation), 0)

                        'current pressure (in feet) =
                        '((current pressure(in psia) - pamb (in psia))* ft of head/psi) +  pipe elevation (in feet)
                        TempValue = ((TempValue - AmbientPressure) / PipeObj(SectionIndex).HToP) + PipeObj(SectionIndex).PipeElevationFeet(SectionLocation)

                        CurrentParameterValue = TempValue2 - TempValue
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 19
                        j = .EventFirstObjectIndex(NextIndex)
                        CurrentParameterValue = JctObj(j).JSpray.ExitFlowrate / JctObj(j).rho
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 20
                        j = .EventFirstObjectIndex(NextIndex)
                        CurrentParameterValue = JctObj(j).JTank.LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial)
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 21
                        j = .EventFirstObjectIndex(NextIndex)
                        ' Spherical tanks report liquid elevation; other tanks report liquid
                        ' height.
                        If JctObj(j).JTank.TankType = TankTypeName.Spherical Then
                            CurrentParameterValue = JctObj(j).JTank.LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial)
                        Else
                            CurrentParameterValue = JctObj(j).JTank.LiquidHeightFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial)
                        End If
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 30
                        j = .EventFirstObjectIndex(NextIndex)
                        ' Spherical tanks always give a volume of 0 here.
                        If JctObj(j).JTank.TankType = TankTypeName.Spherical Then
                            CurrentParameterValue = 0.0
                        Else
                            CurrentParameterValue = JctObj(j).JTank.LastLiquidVolumeFt3
                        End If
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 24
                        j = .EventFirstObjectIndex(NextIndex)
                        CurrentParameterValue = JctObj(j).JTank.SurfacePressureSolver
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 25
                        j = .EventFirstObjectIndex(NextIndex)

                        Dim rt(1) As Double
                        Dim TempObjects(1) As Integer
                        TempObjects(1) = j
                        ' The arrays are sized 1 with slot 0 unused. The single junction goes in
                        ' slot 1 and its result comes back in rt(1).
                        Call SolveMod.GetValveSumOutputVars(1, TempObjects, rt, 9, "Decimal", 1, True, -1, False)

                        CurrentParameterValue = rt(1)

                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                    Case 28, 29
                        ' Junction types not listed here leave the parameter at 0.
                        Select Case JctObj(j).JctType
                            Case JunctionModel.JctTypeName.Valve
                                CurrentParameterValue = JctObj(j).JValve.LastCv
                            Case JunctionModel.JctTypeName.TransientControlValve
                                CurrentParameterValue = JctObj(j).JControlValve.LastCv
                            Case JunctionModel.JctTypeName.TransientCheckValve
                                CurrentParameterValue = JctObj(j).JCheckValve.LastCv
                            Case JunctionModel.JctTypeName.ReliefValve
                                CurrentParameterValue = JctObj(j).JReliefValve.LastCv
                        End Select
                        SpecifiedValue = .EventValueSolver(NextIndex)
                        CurrentEventOperator = .EventOperator(NextIndex)

                End Select

                'Calling logical toolkit function TestEvent to see if the parameters become equal to a specified value or vice versa.
                'TestEvent determines if an event exists,based on CurrentEventParameter, CurrentEventOperator and Specified Vlaue(set by the user)
                'If there is no valid event the value is 0 and when there is a valid event the value is 1
                If TestEvent(CurrentParameterValue, SpecifiedValue, CurrentEventOperator) Then
                    ' Storing NextIndex + 1 restores the caller's index, so a trigger on slot 0
                    ' gives flag 1 (first event) and slot 1 gives flag 2 (second event).
                    .TransEventFlag = NextIndex + 1
                    ' TimeLastEvent is updated here, which resets the time-since-event measure
                    ' used by parameter 23.
                    .EventStartTime = CurrentTime - Solver3.GetEventStartTime(JctIndex, NextIndex)
                    .TimeLastEvent = CurrentTime

                    If .TransEventFlag = 1 Then
                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "first event started")
                    ElseIf .TransEventFlag = 2 Then
                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "second event started")
                    End If

                    Call .AddTransientMessage(EventMessage, CurrentTime)

                End If
            Else   'Calling toolkit function StartNewEventsMulti for multi events
                ' StartNewEventsMulti receives the already shifted, zero-based slot.
                If StartNewEventsMulti(JctIndex, NextIndex, .EventOperator(NextIndex), CurrentTime, 0) Then
                    ' This is the same junction as the outer With. The flag and times are set
                    ' exactly as in the single-parameter branch.
                    With JctObj(JctIndex)
                        .TransEventFlag = NextIndex + 1
                        .EventStartTime = CurrentTime - Solver3.GetEventStartTime(JctIndex, NextIndex)
                        .TimeLastEvent = CurrentTime
                        If .TransEventFlag = 1 Then
                            If .JctType <> JunctionModel.JctTypeName.PumpCentrifugal Then
                                EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "first event started")
                            Else
                                ' For centrifugal pumps, the log text follows the transient model.
                                ' Motor keeps the generic wording. RotMomentum and Linear log
                                ' tripped and then restarted. The start-trip-damage, locked and
                                ' friction models log started and then tripped.
                                Select Case .JPump.TransientModel
                                    Case SolveMod.PumpTransientModelEnum.Motor
                                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "first event started")
                                    Case SolveMod.PumpTransientModelEnum.RotMomentum, SolveMod.PumpTransientModelEnum.Linear
                                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "tripped")
                                    Case SolveMod.PumpTransientModelEnum.MotorStartTripDamage, SolveMod.PumpTransientModelEnum.MotorLocked, SolveMod.PumpTransientModelEnum.RotWithFriction
                                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "started")
                                End Select
                            End If
                        ElseIf .TransEventFlag = 2 Then
                            If .JctType <> JunctionModel.JctTypeName.PumpCentrifugal Then
                                EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "second event started")
                            Else
                                Select Case .JPump.TransientModel
                                    Case SolveMod.PumpTransientModelEnum.Motor
                                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "second event started")
                                    Case SolveMod.PumpTransientModelEnum.RotMomentum, SolveMod.PumpTransientModelEnum.Linear
                                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "restarted")
                                    Case SolveMod.PumpTransientModelEnum.MotorStartTripDamage, SolveMod.PumpTransientModelEnum.MotorLocked, SolveMod.PumpTransientModelEnum.RotWithFriction
                                        EventMessage = Solver3.BuildEventMessage(JctIndex, CurrentTime, "tripped")
                                End Select
                            End If
                        End If

                        Call .AddTransientMessage(EventMessage, CurrentTime)
                    End With
                End If

            End If
        End With


    End Sub

End Module
