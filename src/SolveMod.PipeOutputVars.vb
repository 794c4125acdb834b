' Fills a caller-supplied Double array with one pipe result per entry for the output parameter
' chosen by OutType, taking each value either from the in-memory pipe objects or from saved
' output, and converting it to the caller's units if asked. The analysis type, Index, TimeStep and
' UseOutputFile are settled first: they fix which time step is wanted, whether the .OUT file is
' the source, and which array positions are filled. A large Select Case then runs one loop per
' parameter. Most loops ask GetPipeIndexOrValueFromOutFile for either a positive index into
' PipeObj or a ready value, then fill TempArray(I) from whichever came back. Many branches pass
' special flags, and values at or below the flag limit, through unscaled so they stay
' recognisable.
Option Strict Off
Option Explicit On
Imports System.Math
Imports NetMatrix
Imports AFT.FathomCOM
Imports AFT.FathomSolveric
Imports FathomDemo.FathomSolverDemoCom
Imports FathomPrecomp
Partial Module SolveMod
#Region "GetPipeOutputVars"
    ''' <summary>
    ''' TimeStep and UseOutputFile are ByVal, so the adjustments made below stay local to this call.
    ''' Units is read but never assigned. In the PipeCost and PipeOriginalCost branches the routine
    ''' also writes display units into OutputData, so a call can change shared state beyond
    ''' TempArray. TempArray is indexed by loop position I, from ArrayStart to ArrayStop, so the
    ''' caller must size it to cover that range.
    ''' </summary>
    Friend Sub GetPipeOutputVars(ByRef TempArray() As Double, ByRef OutType As Integer, Optional ByRef Units As String = "", Optional ByRef Index As Integer = 0, Optional ByRef GetTrueInput As Boolean = False, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False)
        'Fills temp array of results for given output parameter for pipes
        'Accepts Index (not array index) of pipe to fill (-1 for all)
        'Returns converted units if desired or non-converted for internal use (TimeStep is index)
        Dim TempPipeIndex As Integer, TempConvFact As Single, UpNode As Integer, DownNode As Integer
        ' TempPressIn is scratch storage for pressures, temperatures and, in PipeKTotal, a saved K
        ' value. Because it is Single, those values pass through single precision before they are
        ' stored in the Double array. Option Strict Off allows the implicit narrowing from
        ' TempValueDouble.
        Dim TempValueDouble As Double, TempPressIn As Single, TempPressOut As Single, TempPAmb As Single
        Dim TempTemperature As Double
        Dim ArrayStart As Integer, ArrayStop As Integer, I As Integer
        ' FricFactor holds the finished resistance value in the two resistance branches.
        ' TempDouble holds intermediate pressure drops before scaling.
        Dim TempDouble As Double, FricFactor As Double, TempRate As Double
        ' These hold the friction split used by several branches. FricPerFt is friction factor
        ' over diameter (per foot), Kf is the pipe-length K, Kp_eq is the K from GetPipeKFactor,
        ' and F is the K from equivalent length.
        Dim FricPerFt As Single, Kf As Single, Kp_eq As Single, F As Single, FricFactorSingle As Single
        Dim WettedPerim As Single, Cp As Single
        Dim WallTempIn As Double, WallTempOut As Double
        ' ElevationInput is the elevation of the pipe end whose vapor pressure is reported, which
        ' sets the ambient used for gauge output. PipeNumber indexes a junction's per-pipe
        ' elevation. ParamOrder locates the display-order entry whose units get overwritten in the
        ' cost branches.
        Dim ElevationInput As Single, PipeNumber As Integer, ParamOrder As Integer
        Dim oPipe As Pipe_Cls
        Dim HTModel As HT
        ' Set only in the cost branches, from OptimizationData when any automated sizing is in
        ' use, and from CostSettings otherwise.
        Dim CostCategory As optobjCategoryEnum, CostType As optobjCostTypeEnum
        ' Unlike UseOutputFile, UseOutput can be switched on in the transient branch below
        ' whenever a non-negative step results. It is the flag every lookup call receives.
        Dim UseOutput As Boolean = UseOutputFile  'UseOutputFile passes whether to get data from the .OUT file not memory.

        'Check for initial conditions or simulation. No TimeStep Always means get it from memory, but if called directly for a nonsimulation condition, still get data from .OUT file if requested.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            'Steady state has only one time step 0 if in the .OUT file
            If Index = -1 Then
                ' In steady or water-hammer analysis, file data lives only at step 0. So only a
                ' whole-list request (Index = -1) with UseOutputFile True reads step 0. Any
                ' caller-supplied TimeStep is discarded in this mode.
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                ' A single-pipe request, or Index 0, in steady mode always gets TimeStep -1 here,
                ' whatever UseOutputFile says.
                TimeStep = -1
            End If
        Else
            'Only use -1 Time step if UseOutputFile = True and CurrentStep = -1
            If TimeStep = -1 And UseOutput Then
                ' In other analysis types, asking for the file without a step takes the step
                ' currently shown in FORMOutput. For example, TimeStep -1 with UseOutputFile True
                ' and CurrentStep 7 becomes step 7.
                TimeStep = FORMOutput.CurrentStep
            End If
            ' Any step of zero or above forces file reading. This includes a step the caller
            ' passed explicitly with UseOutputFile False, such as TimeStep 3, which sets UseOutput
            ' True.
            If TimeStep >= 0 Then
                UseOutput = True
            End If
        End If
        ' Example ranges: Index 5 fills only position 5; Index -1 fills 1 to
        ' MSPipeOutput.NumItems; Index 0 (or any other non-positive value besides -1) fills 1 to
        ' MaxPipeIndex.
        If Index > 0 Then
            'Get one pipe value only
            ArrayStart = Index
            ArrayStop = Index
        Else
            If Index = -1 Then
                'All pipes have increasing index
                ArrayStart = 1
                ArrayStop = MSPipeOutput.NumItems
            Else
                ArrayStart = 1
                ArrayStop = MaxPipeIndex
            End If
        End If
        If Not ConvertUnits Then
            ' A factor of 1 leaves internal values unscaled. Branches that set TempConvFact only
            ' do so when ConvertUnits is True, so this value survives for unconverted calls.
            TempConvFact = 1
        End If
        ' Each case below handles one OutType. Nearly all follow the same shape: set a conversion
        ' factor once, then for each position compute from PipeObj when the lookup gives a
        ' positive index, or scale the value it returned.
        Select Case OutType
            Case openOutputParameters.PipeVolFlow
                If ConvertUnits Then
                    TempConvFact = Convert_From_CFS(Units)
                End If
                For I = ArrayStart To ArrayStop
                    ' The lookup routine sets TempPipeIndex and TempValueDouble ByRef. The branch
                    ' that follows treats TempPipeIndex > 0 as "compute from memory" and anything
                    ' else as "use TempValueDouble". Both outputs are overwritten on every pass,
                    ' so nothing carries over between pipes.
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Volumetric flow is mass flow over density. For example, 62.4 flow with
                        ' rho 62.4 gives 1.0 before TempConvFact is applied.
                        TempArray(I) = TempConvFact * oPipe.OutputFlowPipe / oPipe.rho
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next I
            Case openOutputParameters.PipeMassFlow
                If ConvertUnits Then
                    ' The three trailing -1 arguments are passed to Convert_from_lbm_s unchanged,
                    ' as they are at every mass-flow conversion here.
                    TempConvFact = Convert_from_lbm_s(Units, -1, -1, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' In-memory mass flow is OutputFlowPipe itself, scaled by the mass-flow
                        ' factor with no density division.
                        TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).OutputFlowPipe
                    Else
                        If OutputData.MultiScenDisplay = 1 AndAlso IsStdNormFlow(Units) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        ElseIf ConvertUnits AndAlso IsStdNormFlow(Units) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempConvFact * TempValueDouble
                        End If
                    End If
                Next I
            Case openOutputParameters.PipeVelocity
                If ConvertUnits Then
                    TempConvFact = Convert_From_FPS(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Velocity is mass flow over (solver-reduced area times density). For
                        ' example, flow 62.4 with area 0.5 and rho 62.4 gives 2.0. Area and
                        ' density must be non-zero here; no check is made.
                        TempArray(I) = TempConvFact * oPipe.OutputFlowPipe / (oPipe.Area(diaChangeEnum.diaSolverReduced) * oPipe.rho)
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipePStaticIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' MaxMinPipePress is called with a selector that differs by branch: 1
                        ' static inlet, 2 static outlet, 3 stagnation inlet, 4 stagnation outlet,
                        ' 5 static max, 6 static min, 7 dynamic inlet, 8 dynamic outlet. The
                        ' remaining flags are False except the gauge flag in the max/min cases.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 1, False, False, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        ' For gauge units, the ambient pressure at pipe end 1 is subtracted
                        ' through ConvertPressure. For absolute units the ambient passed is 0.
                        If Not IsPressAbsolute(Units) Then
                            If TempPipeIndex > 0 Then
                                TempPAmb = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, TempPipeIndex, 1, 0, 0)
                            Else
                                ' File-sourced pressures have no pipe object, so the matching
                                ' ambient comes from the PipePAmbientIn column for the same
                                ' position and step. This call also rewrites TempPipeIndex.
                                GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePAmbientIn, TimeStep, UseOutput, TempPipeIndex, TempPAmb) 'Not a pipe PAmbient results are doubles
                            End If
                        Else
                            TempPAmb = 0
                        End If
                        ' The empty source unit asks ConvertPressure to start from the internal
                        ' pressure unit. TempPAmb carries the gauge offset chosen above.
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, TempPAmb)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePStaticOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Outlet static pressure uses selector 2. Its gauge offset is the ambient
                        ' at end 2, or the PipePAmbientOut column for file values.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 2, False, False, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        If Not IsPressAbsolute(Units) Then
                            If TempPipeIndex > 0 Then
                                TempPAmb = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, TempPipeIndex, 2, 0, 0)
                            Else
                                GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePAmbientOut, TimeStep, UseOutput, TempPipeIndex, TempPAmb) 'Not a pipe PAmbient results are doubles
                            End If
                        Else
                            TempPAmb = 0
                        End If
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, TempPAmb)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePDynamicIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Dynamic pressure gets no ambient lookup. Like the other dynamic and
                        ' ambient branches, it passes -1 as the ambient argument to
                        ' ConvertPressure.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 7, False, False, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePStagIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Stagnation inlet pressure takes its gauge offset from the same end-1
                        ' ambient as static inlet pressure.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 3, False, False, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        If Not IsPressAbsolute(Units) Then
                            If TempPipeIndex > 0 Then
                                TempPAmb = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, TempPipeIndex, 1, 0, 0)
                            Else
                                GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePAmbientIn, TimeStep, UseOutput, TempPipeIndex, TempPAmb) 'Not a pipe PAmbient results are doubles
                            End If
                        Else
                            TempPAmb = 0
                        End If
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, TempPAmb)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePStagOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Stagnation outlet uses selector 4 and the end-2 ambient, matching static
                        ' outlet.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 4, False, False, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        If Not IsPressAbsolute(Units) Then
                            If TempPipeIndex > 0 Then
                                TempPAmb = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, TempPipeIndex, 2, 0, 0)
                            Else
                                GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePAmbientOut, TimeStep, UseOutput, TempPipeIndex, TempPAmb) 'Not a pipe PAmbient results are doubles
                            End If
                        Else
                            TempPAmb = 0
                        End If
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, TempPAmb)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePDynamicOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 8, False, False, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePStaticMax
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The memory value is requested in gauge form (fourth flag True) only when
                        ' Units names a gauge unit. With no units or absolute units it comes back
                        ' in its plain form.
                        If Not CommonStrings.UnitsExist(Units) Then
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 5, False, False, False)
                        ElseIf IsPressAbsolute(Units) Then
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 5, False, False, False)
                        Else
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 5, False, True, False)
                        End If
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        If IsPressAbsolute(Units) Then
                            ' In absolute units only values above the flag limit are converted, so
                            ' a flagged maximum reaches the caller unchanged.
                            If TempPressIn > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                                TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                            Else
                                TempArray(I) = TempPressIn
                            End If
                        ElseIf TempPipeIndex > 0 Then
                            ' The gauge value from memory is already gauge. It is converted from
                            ' psig with a zero ambient, so no second offset is applied.
                            TempArray(I) = ConvertPressure(TempPressIn, "psig", Units, 0)
                        Else
                            ' The file path re-reads the separate gauge-maximum column, forcing
                            ' file reading with True, instead of offsetting the absolute value
                            ' just read.
                            GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePStaticMaxGauge, TimeStep, True, TempPipeIndex, TempValueDouble)
                            TempArray(I) = ConvertPressure(CSng(TempValueDouble), "psig", Units, 0)
                        End If
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePStaticMin
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If Not CommonStrings.UnitsExist(Units) Then
                            ' Minimum static pressure mirrors the maximum branch, using selector 6
                            ' and the PipePStaticMinGauge column for file gauge values.
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 6, False, False, False)
                        ElseIf IsPressAbsolute(Units) Then
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 6, False, False, False)
                        Else
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 6, False, True, False)
                        End If
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        If IsPressAbsolute(Units) Then
                            If TempPressIn > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                                TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                            Else
                                TempArray(I) = TempPressIn
                            End If
                        ElseIf TempPipeIndex > 0 Then
                            TempArray(I) = ConvertPressure(TempPressIn, "psig", Units, 0)
                        Else
                            GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePStaticMinGauge, TimeStep, True, TempPipeIndex, TempValueDouble)
                            TempArray(I) = ConvertPressure(CSng(TempValueDouble), "psig", Units, 0)
                        End If
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePDynamic
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Dynamic pressure comes from DynPressureInPipe_Fathom using the pipe's
                        ' mass flow and index, not from MaxMinPipePress.
                        TempPressIn = DynPressureInPipe_Fathom(PipeObj(TempPipeIndex).OutputFlowPipe, TempPipeIndex)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipeDPTotal
                If ConvertUnits Then
                    ' Pressure drops are differences, so one factor from converting 1 psid covers
                    ' every pipe. No ambient offset applies.
                    TempConvFact = ConvertPressure(1, "psid", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' DP_PipeTotal supplies the full pipe pressure drop, scaled by the psid
                        ' factor.
                        TempDouble = DP_PipeTotal(TempPipeIndex)
                        TempArray(I) = TempConvFact * TempDouble
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDPFrictionPipe
                If ConvertUnits Then
                    ' The friction-related drops take their factor from ConvertPressure with an
                    ' empty source unit, not "psid".
                    TempConvFact = ConvertPressure(1, "", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' FricPerFt is f / D in ft^-1. For example, f = 0.02 and D = 0.5 ft give
                        ' 0.04.
                        FricPerFt = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) / oPipe.IDFeet(diaChangeEnum.diaSolverReduced) 'Ft^-1
                        Kf = FricPerFt * oPipe.LengthTotalFeet  'dimensionless
                        ' The constant passed to GetPipeKFactor is the same in every branch that
                        ' calls it here, so any change must be made at all call sites together.
                        Kp_eq = GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                        ' Equivalent-length losses count as an extra K only when the pipe shows
                        ' equivalent lengths. For example, 0.04 per ft times 50 ft adds F = 2.
                        ' Otherwise F is 0 and only Kp_eq represents fittings.
                        If oPipe.ShowEquivalentLengths Then
                            F = FricPerFt * oPipe.PipeTotalEquivLengthFeet
                        Else
                            F = 0
                        End If
                        ' The guard avoids a division by zero when no loss coefficients exist. In
                        ' that case the reported drop is 0.
                        If Kf + Kp_eq + F > 0 Then
                            ' DP_PipeFriction is split in proportion to K values. With Kf = 4,
                            ' Kp_eq = 2 and F = 2, the pipe share is 4/8. A friction drop of 10
                            ' then reports 5 here and 5 in the minor-loss branch.
                            TempDouble = DP_PipeFriction(TempPipeIndex) * (Kf / (Kf + Kp_eq + F))
                        Else
                            TempDouble = 0
                        End If
                        oPipe = Nothing
                        TempArray(I) = TempConvFact * TempDouble
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDPMinorLoss
                If ConvertUnits Then
                    TempConvFact = ConvertPressure(1, "", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        FricPerFt = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) / oPipe.IDFeet(diaChangeEnum.diaSolverReduced) 'Ft^-1
                        Kf = FricPerFt * oPipe.LengthTotalFeet  'dimensionless
                        Kp_eq = GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                        If oPipe.ShowEquivalentLengths Then
                            F = FricPerFt * oPipe.PipeTotalEquivLengthFeet
                        Else
                            F = 0
                        End If
                        If Kf + Kp_eq + F > 0 Then
                            ' The minor-loss share is the complement of the pipe-friction share,
                            ' so the two branches always sum to DP_PipeFriction for the same pipe.
                            TempDouble = DP_PipeFriction(TempPipeIndex) * ((Kp_eq + F) / (Kf + Kp_eq + F))
                        Else
                            TempDouble = 0
                        End If
                        oPipe = Nothing
                        TempArray(I) = TempConvFact * TempDouble
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDPHydro
                If ConvertUnits Then
                    TempConvFact = ConvertPressure(1, "psid", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Hydrostatic drop comes from DP_PipeHydro and uses the same psid factor
                        ' as the total drop.
                        TempDouble = DP_PipeHydro(TempPipeIndex)
                        TempArray(I) = TempConvFact * TempDouble
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDPStatic
                If ConvertUnits Then
                    TempConvFact = ConvertPressure(1, "psid", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempDouble = DP_PipeTotal(TempPipeIndex)
                        TempArray(I) = TempConvFact * TempDouble
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeFrictionGradientTotal
                If ConvertUnits Then
                    TempConvFact = Convert_From_psiaPerFt(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The gradient is the whole friction drop over total length. For example,
                        ' 10 over 100 ft gives 0.1 per ft before conversion.
                        TempArray(I) = TempConvFact * DP_PipeFriction(TempPipeIndex) / PipeObj(TempPipeIndex).LengthTotalFeet
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next I
            Case openOutputParameters.PipeFrictionGradient
                If ConvertUnits Then
                    TempConvFact = Convert_From_psiaPerFt(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        FricPerFt = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) / oPipe.IDFeet(diaChangeEnum.diaSolverReduced) 'Ft^-1
                        Kf = FricPerFt * oPipe.LengthTotalFeet  'dimensionless
                        Kp_eq = GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                        If oPipe.ShowEquivalentLengths Then
                            F = FricPerFt * oPipe.PipeTotalEquivLengthFeet
                        Else
                            F = 0
                        End If
                        If Kf + Kp_eq + F > 0 Then
                            TempDouble = DP_PipeFriction(TempPipeIndex) * (Kf / (Kf + Kp_eq + F))
                        Else
                            TempDouble = 0
                        End If
                        oPipe = Nothing
                        ' This gradient uses only the pipe-length share of friction, not the whole
                        ' drop. With the 4/8 split above and 100 ft, that is 5/100 = 0.05 per ft.
                        TempArray(I) = TempConvFact * TempDouble / PipeObj(TempPipeIndex).LengthTotalFeet
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeHydroGradient
                If ConvertUnits Then
                    TempConvFact = Convert_From_psiaPerFt(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The hydrostatic gradient divides DP_PipeHydro by total length, using the
                        ' same pressure-per-foot factor as the friction gradients.
                        TempArray(I) = TempConvFact * DP_PipeHydro(TempPipeIndex) / PipeObj(TempPipeIndex).LengthTotalFeet
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeHeadGradient
                If ConvertUnits Then
                    TempConvFact = Convert_From_FtPerFt(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        FricPerFt = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) / oPipe.IDFeet(diaChangeEnum.diaSolverReduced) 'Ft^-1
                        Kf = FricPerFt * oPipe.LengthTotalFeet  'dimensionless
                        Kp_eq = GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                        If oPipe.ShowEquivalentLengths Then
                            F = FricPerFt * oPipe.PipeTotalEquivLengthFeet
                        Else
                            F = 0
                        End If
                        If Kf + Kp_eq + F > 0 Then
                            TempDouble = DP_PipeFriction(TempPipeIndex) * (Kf / (Kf + Kp_eq + F))
                        Else
                            TempDouble = 0
                        End If
                        ' PToH turns the pipe-length friction drop into head before dividing by
                        ' length, giving length per length. This is why the factor comes from
                        ' Convert_From_FtPerFt.
                        TempArray(I) = TempConvFact * (TempDouble * PToH(TempPipeIndex, G)) / oPipe.LengthTotalFeet
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeHGLIn
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 1, False, False, False)
                        ' The head is built only when the pressure is a real value above the flag
                        ' limit. Flagged pressures are returned as they are.
                        If TempPressIn > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            'Compute the head at the upstream node
                            GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                            PipeNumber = PipeObj(TempPipeIndex).Number
                            ' The pressure is made relative to ambient at the upstream junction's
                            ' elevation for this pipe, then turned into head and added to that
                            ' elevation. For example, 10 relative pressure at 2 ft per unit and
                            ' 100 ft elevation gives 120 ft before unit scaling.
                            TempPressIn -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(UpNode).PipeElevationFeet(PipeNumber), 0)
                            TempArray(I) = TempConvFact * (TempPressIn * PToH(TempPipeIndex, G) + JctObj(UpNode).PipeElevationFeet(PipeNumber))
                        Else
                            TempArray(I) = TempPressIn
                        End If
                    Else
                        ' File values are already heads, so only those above the flag limit are
                        ' scaled. Flagged ones pass through unchanged.
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHGLOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 2, False, False, False)
                        If TempPressIn > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            'Compute the head at the downstream node
                            GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                            PipeNumber = PipeObj(TempPipeIndex).Number
                            TempPressIn -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(DownNode).PipeElevationFeet(PipeNumber), 0)
                            ' The outlet head uses the downstream junction's elevation for this
                            ' pipe, both for the ambient offset and as the elevation term.
                            TempArray(I) = TempConvFact * (TempPressIn * PToH(TempPipeIndex, G) + JctObj(DownNode).PipeElevationFeet(PipeNumber))
                        Else
                            TempArray(I) = TempPressIn
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeEGLIn
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The energy grade line follows the same head construction, but starts
                        ' from stagnation pressure (selector 3) instead of static pressure.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 3, False, False, False)
                        If TempPressIn > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            'Compute the head at the upstream node
                            GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                            PipeNumber = PipeObj(TempPipeIndex).Number
                            TempPressIn -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(UpNode).PipeElevationFeet(PipeNumber), 0)
                            TempArray(I) = TempConvFact * (TempPressIn * PToH(TempPipeIndex, G) + JctObj(UpNode).PipeElevationFeet(PipeNumber))
                        Else
                            TempArray(I) = TempPressIn
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeEGLOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Outlet energy grade uses stagnation selector 4 with the downstream
                        ' junction elevation.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 4, False, False, False)
                        If TempPressIn > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            'Compute the head at the downstream node
                            GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                            PipeNumber = PipeObj(TempPipeIndex).Number
                            TempPressIn -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(DownNode).PipeElevationFeet(PipeNumber), 0)
                            TempArray(I) = TempConvFact * (TempPressIn * PToH(TempPipeIndex, G) + JctObj(DownNode).PipeElevationFeet(PipeNumber))
                        Else
                            TempArray(I) = TempPressIn
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHeadLoss
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Head loss is the whole DP_PipeFriction turned into head with PToH, not
                        ' the pipe-length share.
                        TempArray(I) = TempConvFact * DP_PipeFriction(TempPipeIndex) * PToH(TempPipeIndex, G)
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeTempIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' For these two solution statuses the inlet temperature is replaced by the
                        ' NotSolved flag. ConvertTemperature then receives the flag when
                        ' ConvertUnits is True.
                        If PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanOutPresLL Or PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanOutPresLE Then
                            TempPressIn = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                        Else
                            TempPressIn = PipeObj(TempPipeIndex).OutputTemperatureStag(1)
                        End If
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertTemperature(TempPressIn, "", Units)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipeTempOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The outlet temperature is withheld for RetTanOutPresLL and
                        ' RetTanInPresLL. This set differs from the inlet case, which checks
                        ' RetTanOutPresLE instead.
                        If PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanOutPresLL Or PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanInPresLL Then
                            TempPressIn = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                        Else
                            TempPressIn = PipeObj(TempPipeIndex).OutputTemperatureStag(2)
                        End If
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertTemperature(TempPressIn, "", Units)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipeTempAvg
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The average is withheld if any of the three statuses applies. Otherwise
                        ' it is the mean of the end stagnation temperatures; for example 500 and
                        ' 520 give 510.
                        If PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanOutPresLL Or PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanOutPresLE Or PipeObj(TempPipeIndex).SolutionStatus = CommonConstants.RetTanInPresLL Then
                            TempPressIn = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                        Else
                            TempPressIn = 0.5 * (PipeObj(TempPipeIndex).OutputTemperatureStag(1) + PipeObj(TempPipeIndex).OutputTemperatureStag(2))
                        End If
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertTemperature(TempPressIn, "", Units)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipeDeltaT
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        If ConvertUnits Then
                            ' Each end temperature is converted on its own before subtracting, so
                            ' any offset in the temperature conversion cancels. For example, ends
                            ' of 530 and 520 give a difference of 10 in a unit of the same step
                            ' size.
                            TempTemperature = ConvertTemperature(oPipe.OutputTemperatureStag(2), "", Units)
                            TempArray(I) = ConvertTemperature(oPipe.OutputTemperatureStag(1), "", Units) - TempTemperature
                        Else
                            TempArray(I) = oPipe.OutputTemperatureStag(1) - oPipe.OutputTemperatureStag(2)
                        End If
                        oPipe = Nothing
                    Else
                        If ConvertUnits Then
                            ' A file value is already a difference, so it takes the
                            ' delta-temperature factor, not an absolute conversion. The factor is
                            ' assigned per pass and only on this path.
                            TempConvFact = Convert_From_DeltaRankine(Units)
                        End If
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDensity
                If ConvertUnits Then
                    TempConvFact = Convert_From_lbm_ft3(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Density is the pipe's rho scaled by the density factor.
                        TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).rho
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDynViscosity
                If ConvertUnits Then
                    TempConvFact = Convert_From_lbm_p_sec_ft(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Viscosity comes from PipeViscosity for the pipe index, not from a pipe
                        ' property.
                        TempArray(I) = TempConvFact * PipeViscosity(TempPipeIndex)
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeThermalConductivity
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_hr_ft_R(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Fluid thermal properties are reported only when heat transfer is
                        ' modeled. Otherwise the NotAvailable flag goes in, without scaling.
                        If IsHeatTransferModeled() Then
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).FluidThermalConductivity
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        ' File values that are flags are passed through unscaled, so a
                        ' NotAvailable written by the memory path survives a later read from file.
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeSpecificHeat
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_lbm_R(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).FluidSpecificHeat
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeVaporPressure
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Vapor pressure is reported only for fluids with vapor data. Otherwise
                        ' the entry is NotAvailable.
                        If VaporDataExists(PipeObj(TempPipeIndex).FluidIndex) Then
                            TempPressIn = CommonNumbers.Minimum(PipeObj(TempPipeIndex).vp(PipeEndEnum.InputEndIsIndex1),
                                                                PipeObj(TempPipeIndex).vp(PipeEndEnum.OutputEndIsIndex2))
                            ' The lower end vapor pressure is chosen, along with that end's
                            ' elevation for the ambient offset. On a tie the outlet end is used.
                            If PipeObj(TempPipeIndex).vp(PipeEndEnum.InputEndIsIndex1) < PipeObj(TempPipeIndex).vp(PipeEndEnum.OutputEndIsIndex2) Then
                                TempPressIn = PipeObj(TempPipeIndex).vp(PipeEndEnum.InputEndIsIndex1)
                                ElevationInput = PipeObj(TempPipeIndex).PipeElevationFeet(PipeEndEnum.InputEndIsIndex1)
                            Else
                                TempPressIn = PipeObj(TempPipeIndex).vp(PipeEndEnum.OutputEndIsIndex2)
                                ElevationInput = PipeObj(TempPipeIndex).PipeElevationFeet(PipeEndEnum.OutputEndIsIndex2)
                            End If
                            If ConvertUnits Then
                                If Not IsPressAbsolute(Units) Then
                                    ' The gauge offset here is the ambient at the chosen end's
                                    ' elevation, not the ambient indexed by pipe end as in the
                                    ' pressure branches.
                                    TempPAmb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, ElevationInput, 0)
                                Else
                                    TempPAmb = 0
                                End If
                                TempArray(I) = ConvertPressure(TempPressIn, "", Units, TempPAmb)
                            Else
                                TempArray(I) = TempPressIn
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        ' File vapor pressures are converted only when they are above the flag
                        ' limit. Their gauge offset comes from the inlet ambient column, whichever
                        ' end the value came from.
                        If ConvertUnits AndAlso TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            If Not IsPressAbsolute(Units) Then
                                GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipePAmbientIn, TimeStep, UseOutput, TempPipeIndex, TempPAmb) 'Not a pipe PAmbient results are doubles
                            Else
                                TempPAmb = 0
                            End If
                            TempArray(I) = ConvertPressure(CSng(TempValueDouble), "", Units, TempPAmb)
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHeatRate
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_s(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            ' Heat rate is the solver's HeatRateSolver for the pipe, scaled by the
                            ' rate factor.
                            TempRate = oPipe.HeatRateSolver
                            oPipe = Nothing
                            TempArray(I) = TempConvFact * TempRate
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHeatFlux
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_s_ft2(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            ' Heat flux is heat rate over inner surface area, length times wetted
                            ' perimeter. For example, 100 over (100 ft times 2 ft) gives 0.5.
                            TempRate = oPipe.HeatRateSolver / (oPipe.LengthTotalFeet * oPipe.WettedPerimeter(diaChangeEnum.diaSolverReduced)) 'Wetted perimeter based on ID for internal HTC calc
                            oPipe = Nothing
                            TempArray(I) = TempConvFact * TempRate
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeWallTempIn, openOutputParameters.PipeWallTempOut, openOutputParameters.PipeWallTempAvg, openOutputParameters.PipeOuterTempIn, openOutputParameters.PipeOuterTempOut, openOutputParameters.PipeOuterTempAvg
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' How wall and outer temperatures are found depends on
                        ' SystemData.VariableProperties. For 0 or 1 every one of the six outputs
                        ' reports the inlet stagnation fluid temperature. For 2 or 3 the pipe's
                        ' heat transfer model decides. Other values leave TempArray(I) as it was.
                        Select Case SystemData.VariableProperties
                            Case 0, 1
                                Select Case PipeObj(TempPipeIndex).SolutionStatus
                                    ' Whatever the requested end, a pipe in any of these three
                                    ' statuses gets NotSolved in this mode.
                                    Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL, CommonConstants.RetTanOutPresLE
                                        TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                    Case Else
                                        TempTemperature = PipeObj(TempPipeIndex).OutputTemperatureStag(1)
                                        If ConvertUnits Then
                                            TempArray(I) = ConvertTemperature(TempTemperature, "", Units)
                                        Else
                                            TempArray(I) = TempTemperature
                                        End If
                                End Select
                            Case 2, 3
                                oPipe = PipeObj(TempPipeIndex)
                                HTModel = oPipe.HeatTransferModel
                                ' When XTSEnabled is set, every pipe is handled as adiabatic, so
                                ' fluid temperatures stand in for wall and outer temperatures
                                ' whatever model the pipe has.
                                If XTSEnabled Then
                                    HTModel = HT.Adiabatic
                                End If
                                Select Case HTModel
                                    Case HT.Adiabatic, HT.Isothermal
                                        ' For adiabatic and isothermal pipes the wall and outer
                                        ' values match the fluid stagnation temperatures: end 1,
                                        ' end 2, or their mean. The status exclusions are the same
                                        ' ones the fluid-temperature branches use.
                                        If OutType = openOutputParameters.PipeWallTempIn Or OutType = openOutputParameters.PipeOuterTempIn Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanOutPresLE
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    TempTemperature = oPipe.OutputTemperatureStag(1)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeWallTempOut Or OutType = openOutputParameters.PipeOuterTempOut Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    TempTemperature = oPipe.OutputTemperatureStag(2)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeWallTempAvg Or OutType = openOutputParameters.PipeOuterTempAvg Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL, CommonConstants.RetTanOutPresLE
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    TempTemperature = PipeObj(TempPipeIndex).OutputTemperatureStag(1)
                                                    TempTemperature = TempTemperature + PipeObj(TempPipeIndex).OutputTemperatureStag(2)
                                                    TempTemperature = 0.5 * TempTemperature
                                            End Select
                                        End If
                                        If ConvertUnits Then
                                            TempArray(I) = ConvertTemperature(TempTemperature, "", Units)
                                        Else
                                            TempArray(I) = TempTemperature
                                        End If
                                    ' Convective and buried models report the computed wall
                                    ' profile, or GetOuterSurfaceTemp for the outer surface, with
                                    ' the same inlet, outlet and average status exclusions.
                                    Case HT.Convection, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                                        If OutType = openOutputParameters.PipeWallTempIn Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanOutPresLE
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    ' The inlet wall value is section 0 of PipeWallHT's
                                                    ' first row, and the outlet value is section
                                                    ' NumSections. The average is the mean of those two
                                                    ' endpoints, not of every section.
                                                    TempTemperature = oPipe.PipeWallHT(1, 0)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeWallTempOut Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    TempTemperature = oPipe.PipeWallHT(1, oPipe.PipeWallHT.NumSections)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeWallTempAvg Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL, CommonConstants.RetTanOutPresLE
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    WallTempIn = oPipe.PipeWallHT(1, 0)
                                                    WallTempOut = oPipe.PipeWallHT(1, oPipe.PipeWallHT.NumSections)
                                                    TempTemperature = 0.5 * (WallTempIn + WallTempOut)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeOuterTempIn Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanOutPresLE
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    ' The second argument selects the pipe end (1 inlet,
                                                    ' 2 outlet). The outer average is the mean of the
                                                    ' two end results.
                                                    TempTemperature = GetOuterSurfaceTemp(TempPipeIndex, 1, -1)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeOuterTempOut Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    TempTemperature = GetOuterSurfaceTemp(TempPipeIndex, 2, -1)
                                            End Select
                                        ElseIf OutType = openOutputParameters.PipeOuterTempAvg Then
                                            Select Case PipeObj(TempPipeIndex).SolutionStatus
                                                Case CommonConstants.RetTanOutPresLL, CommonConstants.RetTanInPresLL, CommonConstants.RetTanOutPresLE
                                                    TempTemperature = GetSpecialOutputFlags(SpecialOutput.NotSolved, False)
                                                Case Else
                                                    TempTemperature = GetOuterSurfaceTemp(TempPipeIndex, 1, -1)
                                                    TempTemperature = TempTemperature + GetOuterSurfaceTemp(TempPipeIndex, 2, -1)
                                                    TempTemperature = 0.5 * TempTemperature
                                            End Select
                                        End If
                                        ' A negative temperature, including a negative flag from
                                        ' the lines above, is reported as NotAvailable instead of
                                        ' being converted.
                                        If TempTemperature < 0 Then
                                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                                        Else
                                            If ConvertUnits Then
                                                TempArray(I) = ConvertTemperature(TempTemperature, "", Units)
                                            Else
                                                TempArray(I) = TempTemperature
                                            End If
                                        End If
                                    ' Fixed heat-flux and fixed heat-rate models give no wall or
                                    ' outer temperature.
                                    Case HT.HeatFlux, HT.FixedHeatRate
                                        TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                                End Select
                                oPipe = Nothing
                        End Select
                    Else
                        ' File temperatures are converted only above the flag limit, so stored
                        ' flags come back unchanged.
                        If ConvertUnits AndAlso TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = ConvertTemperature(TempValueDouble, "", Units)
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeResistanceFriction
                If ConvertUnits Then
                    TempConvFact = Convert_From_s2_ft5(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Zero flow gives zero resistance, which avoids dividing by the squared
                        ' volumetric flow below.
                        If oPipe.OutputFlowPipe <> 0 Then
                            FricPerFt = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) / oPipe.IDFeet(diaChangeEnum.diaSolverReduced) 'Ft^-1
                            Kf = FricPerFt * oPipe.LengthTotalFeet  'dimensionless
                            Kp_eq = GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                            If oPipe.ShowEquivalentLengths Then
                                F = FricPerFt * oPipe.PipeTotalEquivLengthFeet
                            Else
                                F = 0
                            End If
                            If Kf + Kp_eq + F > 0 Then
                                TempDouble = DP_PipeFriction(TempPipeIndex) * (Kf / (Kf + Kp_eq + F))
                            Else
                                TempDouble = 0
                            End If
                            ' Resistance is head loss over squared volumetric flow, using the
                            ' pipe-length friction share. For example, a 5 head loss at Q = 0.5
                            ' gives 5 / 0.25 = 20. Abs makes the result positive for reverse flow.
                            FricFactor = TempConvFact * Abs(TempDouble * PToH(TempPipeIndex, G) / ((oPipe.OutputFlowPipe / oPipe.rho) ^ 2))
                        Else
                            FricFactor = 0
                        End If
                        oPipe = Nothing
                        TempArray(I) = FricFactor
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeEnthalpyFlowIn, openOutputParameters.PipeEnthalpyFlowOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_s(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            ' The end temperature and average pressure give Cp, which feeds
                            ' Enthalpy. The result times mass flow gives the enthalpy flow at that
                            ' end.
                            If OutType = openOutputParameters.PipeEnthalpyFlowIn Then
                                Cp = CP_Fathom(oPipe.OutputTemperatureStag(1), oPipe.OutputPipePressureAverage(-1), PipeObj(TempPipeIndex).FluidIndex)
                                TempRate = oPipe.OutputFlowPipe * Enthalpy(Cp, oPipe.OutputTemperatureStag(1), oPipe.OutputPipePressureAverage(-1), oPipe.FluidIndex)
                            Else
                                Cp = CP_Fathom(oPipe.OutputTemperatureStag(2), oPipe.OutputPipePressureAverage(-1), PipeObj(TempPipeIndex).FluidIndex)
                                TempRate = oPipe.OutputFlowPipe * Enthalpy(Cp, oPipe.OutputTemperatureStag(2), oPipe.OutputPipePressureAverage(-1), oPipe.FluidIndex)
                            End If
                            TempArray(I) = TempConvFact * TempRate
                            oPipe = Nothing
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHTCInternal
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_hr_ft2_R(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            ' The log-mean of the two end temperatures against ambient is the
                            ' temperature at which the internal coefficient is evaluated.
                            TempTemperature = GetLogMeanTemperature(oPipe.OutputPipeTemperature(1), oPipe.OutputPipeTemperature(2), oPipe.AmbientTemperatureDegR)
                            If oPipe.HeatTransferModel = HT.Convection Or oPipe.HeatTransferModel = HT.Convection_HeatFlux Or oPipe.HeatTransferModel = HT.Convection_HeatTrace Or oPipe.HeatTransferModel = HT.BuriedPipe Then
                                ' Only the convective and buried models produce an internal
                                ' coefficient. Other models report 0, and negative results become
                                ' NotAvailable.
                                TempRate = hc_internal(TempPipeIndex, oPipe.OutputFlowPipe, TempTemperature, oPipe.OutputPipePressureAverage(-1))
                            Else
                                TempRate = 0
                            End If
                            oPipe = Nothing
                            If TempRate >= 0 Then
                                TempArray(I) = TempConvFact * TempRate
                            Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHTCOverall
                If ConvertUnits Then
                    ' On top of the unit factor, converted values are multiplied by 3600 here, so
                    ' a stored 0.01 becomes 36 before the unit factor. Unconverted calls skip this
                    ' scaling.
                    TempConvFact = Convert_From_Btu_p_hr_ft2_R(Units) * 3600.0
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            TempTemperature = GetLogMeanTemperature(oPipe.OutputPipeTemperature(1), oPipe.OutputPipeTemperature(2), oPipe.AmbientTemperatureDegR)
                            ' When the log-mean temperature equals ambient, the overall
                            ' coefficient is reported as NotAvailable.
                            If TempTemperature <> oPipe.AmbientTemperatureDegR Then
                                TempArray(I) = TempConvFact * oPipe.OverallHeatTransferCoefficientSolver
                            Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                            End If
                            oPipe = Nothing
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeHTArea
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet_Squared(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            WettedPerim = oPipe.WettedPerimeter(diaChangeEnum.diaSolverReduced)
                            ' The area is inner surface area, wetted perimeter times length. It is
                            ' scaled by HTAreaRatio when the first thermal resistance layer is
                            ' applied; for example, 2 ft by 100 ft with ratio 1.5 gives 300 ft^2.
                            If oPipe.HTResistance(1).Applied Then
                                TempArray(I) = TempConvFact * WettedPerim * oPipe.LengthTotalFeet * oPipe.HTResistance(1).HTAreaRatio
                            Else
                                TempArray(I) = TempConvFact * WettedPerim * oPipe.LengthTotalFeet
                            End If
                            oPipe = Nothing
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeFrictionFactor
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Zero flow reports a friction factor of 0 instead of evaluating f_factor.
                        If PipeObj(TempPipeIndex).OutputFlowPipe <> 0 Then
                            TempArray(I) = f_factor(TempPipeIndex, PipeObj(TempPipeIndex).OutputFlowPipe, -1, False, -1, True, -1)
                        Else
                            TempArray(I) = 0
                        End If
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeReynolds
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Reynolds number uses the absolute mass flow, so reverse flow gives the
                        ' same value as forward flow.
                        TempArray(I) = Re_Fathom(TempPipeIndex, Abs(PipeObj(TempPipeIndex).OutputFlowPipe), True)
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipePrandtl
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            TempTemperature = GetLogMeanTemperature(oPipe.OutputPipeTemperature(1), oPipe.OutputPipeTemperature(2), oPipe.AmbientTemperatureDegR)
                            If oPipe.HeatTransferModel = HT.Convection Or oPipe.HeatTransferModel = HT.Convection_HeatFlux Or oPipe.HeatTransferModel = HT.Convection_HeatTrace Or oPipe.HeatTransferModel = HT.BuriedPipe Then
                                ' The Prandtl number is evaluated at the log-mean temperature and
                                ' average pressure, only for convective or buried models.
                                ' TempPressIn and TempPressOut are passed in as the final
                                ' arguments.
                                TempArray(I) = Calc_PrandtlNumber_and_ThermalCond(TempPipeIndex, TempTemperature, oPipe.OutputPipePressureAverage(-1), TempPressIn, TempPressOut)
                            Else
                                TempArray(I) = 0
                            End If
                            oPipe = Nothing
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeKFriction
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        If oPipe.OutputFlowPipe <> 0 Then
                            ' The friction K is f times L/D. For example, 0.02 times 100/0.5 gives
                            ' 4.
                            TempArray(I) = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) * (oPipe.LengthTotalFeet / oPipe.IDFeet(diaChangeEnum.diaSolverReduced))
                        Else
                            TempArray(I) = 0
                        End If
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeKMinor
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If PipeObj(TempPipeIndex).OutputFlowPipe <> 0 Then
                            ' The minor K starts from the fitting K and adds f times Le/D only
                            ' when equivalent lengths are shown. For example, 2 plus 0.02 times
                            ' 50/0.5 gives 4.
                            TempArray(I) = GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                            If PipeObj(TempPipeIndex).ShowEquivalentLengths Then
                                TempArray(I) = TempArray(I) + PipeObj(TempPipeIndex).PipeTotalEquivLengthFeet * f_factor(TempPipeIndex, PipeObj(TempPipeIndex).OutputFlowPipe, -1, False, -1, True, -1) / PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
                            End If
                        Else
                            TempArray(I) = 0
                        End If
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeKTotal
                For I = ArrayStart To ArrayStop
                    ' The lookup here asks for the PipeKFriction column, because the file total is
                    ' built below as KFriction plus KMinor.
                    GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipeKFriction, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        If oPipe.OutputFlowPipe <> 0 Then
                            ' The total K in memory is f(L + Le)/D + K, adding equivalent length
                            ' whether or not it is shown. For example, 0.02 times 150/0.5 + 2
                            ' gives 8.
                            TempArray(I) = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1) * ((oPipe.LengthTotalFeet + oPipe.PipeTotalEquivLengthFeet) / oPipe.IDFeet(diaChangeEnum.diaSolverReduced)) + GetPipeKFactor(TempPipeIndex, -1.2201901E+20F)
                        Else
                            TempArray(I) = 0
                        End If
                        oPipe = Nothing
                    Else
                        ' The first file value is saved in TempPressIn because the second lookup
                        ' overwrites TempValueDouble.
                        TempPressIn = TempValueDouble
                        GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipeKMinor, TimeStep, UseOutput, TempPipeIndex, TempValueDouble)
                        TempArray(I) = TempPressIn + TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeLength
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).LengthTotalFeet
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDiameter
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' GetTrueInput selects the diameter as entered rather than the
                        ' solver-reduced diameter used in every other branch.
                        If GetTrueInput Then
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaInput)
                        Else
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
                        End If
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeArea
                ' When Units is empty, area falls back to the first preferred unit in
                ' ParameterData, so converted calls still get a non-zero factor.
                If CommonStrings.UnitsExist(Units) Then
                    If ConvertUnits Then
                        TempConvFact = Convert_From_Feet_Squared(Units)
                    End If
                Else
                    If ConvertUnits Then
                        TempConvFact = Convert_From_Feet_Squared(ParameterData.PreferredUnits(1))
                    End If
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If GetTrueInput Then
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).Area(diaChangeEnum.diaInput)
                        Else
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).Area(diaChangeEnum.diaSolverReduced)
                        End If
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeAmbientTemp
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Ambient temperature is reported only for convective and buried models.
                        ' Other models get NotAvailable.
                        If PipeObj(TempPipeIndex).HeatTransferModel = HT.Convection Or PipeObj(TempPipeIndex).HeatTransferModel = HT.Convection_HeatFlux Or PipeObj(TempPipeIndex).HeatTransferModel = HT.Convection_HeatTrace Or PipeObj(TempPipeIndex).HeatTransferModel = HT.BuriedPipe Then
                            If ConvertUnits Then
                                TempArray(I) = ConvertTemperature(PipeObj(TempPipeIndex).AmbientTemperatureDegR, "", Units)
                            Else
                                TempArray(I) = PipeObj(TempPipeIndex).AmbientTemperatureDegR
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If ConvertUnits AndAlso TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = ConvertTemperature(TempValueDouble, "", Units)
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeCost
                If ConvertUnits Then
                    TempConvFact = 1
                End If
                ' The cost basis follows the optimization objective when automated sizing is used
                ' anywhere. Otherwise it follows the cost settings, and in both cases the first
                ' cost type is taken.
                If IsAutomatedSizingUsedAny() Then
                    CostCategory = OptimizationData.ObjectiveCategory
                    CostType = OptimizationData.ObjectiveCostType(1)
                Else
                    CostCategory = CostSettings.CostDataType
                    CostType = CostSettings.CostType(1)
                End If
                If CostCategory = optobjCategoryEnum.optobjCatEngineering Then
                    If ConvertUnits Then
                        ' Engineering cost categories take their factor from
                        ' GetEngUnitConversionFactor for the chosen cost type.
                        TempConvFact = GetEngUnitConversionFactor(CostType, Units)
                    End If
                ElseIf CostCategory = optobjCategoryEnum.optobjCatMonetary Then
                    ' If Units is not a unit in family 20, values are converted to preferred unit
                    ' 20. This pipe parameter's display units are then overwritten with it, so the
                    ' labels match the numbers. This write happens even when ConvertUnits is
                    ' False.
                    If Not IsUnitsInFamily(20, Units) Then
                        If ConvertUnits Then
                            TempConvFact = Convert_From_USDollars(ParameterData.PreferredUnits(20))
                        End If
                        ParamOrder = GetOutputParameterOrder(objtypesEnum.objtypePipe, openOutputParameters.PipeCost)
                        OutputData.DisplayOrderPipe(ParamOrder).OutputDisplayUnits = ParameterData.PreferredUnits(20)
                    Else
                        If ConvertUnits Then
                            TempConvFact = Convert_From_USDollars(Units)
                        End If
                    End If
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Cost is reported only for pipes with OptimizeFlag of 1 or more, from the
                        ' first entry of CostTypeAmount. Other pipes get NotAvailable.
                        If PipeObj(TempPipeIndex).OptimizeFlag >= 1 Then
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).CostTypeAmount(0)
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeDynamicHead
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Dynamic head is the dynamic pressure turned into head with PToH.
                        TempArray(I) = TempConvFact * DynPressureInPipe_Fathom(PipeObj(TempPipeIndex).OutputFlowPipe, TempPipeIndex) * PToH(TempPipeIndex, G)
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeResidenceTime
                If ConvertUnits Then
                    TempConvFact = Convert_From_seconds(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        If oPipe.OutputFlowPipe <> 0 Then
                            ' Residence time is pipe fluid mass over mass flow. For example, area
                            ' 0.5 times length 100 times rho 62.4 is 3120; at flow 31.2 that gives
                            ' 100. Zero flow reports 0.
                            TempArray(I) = TempConvFact * (oPipe.Area(diaChangeEnum.diaSolverReduced) * oPipe.LengthTotalFeet * oPipe.rho) / Abs(oPipe.OutputFlowPipe)
                        Else
                            TempArray(I) = 0
                        End If
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeEquivLength
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        FricFactorSingle = f_factor(TempPipeIndex, oPipe.OutputFlowPipe, -1, False, -1, True, -1)
                        ' A zero friction factor or zero flow would make the K-to-length
                        ' conversion meaningless, so NotAvailable is stored instead.
                        If FricFactorSingle <> 0 And oPipe.OutputFlowPipe <> 0 Then
                            If oPipe.ShowEquivalentLengths Then
                                TempArray(I) = oPipe.LengthTotalFeet + oPipe.PipeTotalEquivLengthFeet
                            Else
                                ' Without shown equivalent lengths, the fitting K is turned into
                                ' length as K·D/f. For example, 100 + 2 × 0.5 / 0.02 gives 150.
                                TempArray(I) = oPipe.LengthTotalFeet + GetPipeKFactor(TempPipeIndex, -1.2201901E+20F) * oPipe.IDFeet(diaChangeEnum.diaSolverReduced) / FricFactorSingle
                            End If
                            TempArray(I) = TempConvFact * TempArray(I)
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeElevIn
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Inlet elevation is BeginElevFeet. Outlet elevation is the end elevation
                        ' of the last length segment.
                        TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).BeginElevFeet
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeElevOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        TempArray(I) = TempConvFact * oPipe.LengthSegmentEndElevFeet(oPipe.NumLengthSegments)
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDesignFactor
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The three design factors are copied unscaled. The first is read in its
                        ' solver form.
                        TempArray(I) = PipeObj(TempPipeIndex).DesignFactor(diaChangeEnum.diaSolver)
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDesignFactorLosses
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).DesignFactorLosses
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDesignFactorHT
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).DesignFactorHeatTransfer
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeSpecificVolume
                If ConvertUnits Then
                    TempConvFact = Convert_From_ft3_lbm(Units)
                End If
                For I = ArrayStart To ArrayStop
                    ' The lookup asks for the density column, and the specific volume is formed
                    ' here as a reciprocal. For example, rho 62.4 with factor 1 gives about 0.016.
                    GetPipeIndexOrValueFromOutFile(Index, I, openOutputParameters.PipeDensity, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = TempConvFact / PipeObj(TempPipeIndex).rho
                    Else
                        ' A non-positive stored density (which includes flags) yields NotAvailable
                        ' instead of a division.
                        If TempValueDouble > 0 Then
                            TempArray(I) = TempConvFact / TempValueDouble
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    End If
                Next
            Case openOutputParameters.PipeVolAccumulated
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet_Cubed(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    ' Accumulated volume has no meaning in steady analysis. At step 0 it is
                    ' reported as 0. Only later steps compute it.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                    ElseIf TimeStep = 0 Then
                        TempArray(I) = 0
                    ElseIf TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Accumulated volume is accumulated mass over the current density.
                        TempArray(I) = TempConvFact * (oPipe.OutputFlowAccPipe / oPipe.rho)
                        oPipe = Nothing
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeMassAccumulated
                If ConvertUnits Then
                    TempConvFact = Convert_From_lbm(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                    ElseIf TimeStep = 0 Then
                        TempArray(I) = 0
                    ElseIf TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Accumulated mass is OutputFlowAccPipe scaled directly, following the
                        ' same steady and step-0 rules as the volume.
                        TempArray(I) = TempConvFact * oPipe.OutputFlowAccPipe
                        oPipe = Nothing
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeDPFriction
                If ConvertUnits Then
                    TempConvFact = ConvertPressure(1, "", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' This drop is the whole DP_PipeFriction, unlike PipeDPFrictionPipe and
                        ' PipeDPMinorLoss, which split it.
                        TempArray(I) = TempConvFact * DP_PipeFriction(TempPipeIndex)
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeModelStatus
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The status values are copied as numbers with no conversion, so callers
                        ' compare them against the same codes.
                        TempArray(I) = PipeObj(TempPipeIndex).ModelStatus
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeSolutionStatus
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).SolutionStatus
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeSpecialCondition
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).SpecialConditionSolver
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeSubmergenceMinIn
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                        ' Minimum submergence is reported only when the upstream junction is of
                        ' type 2, 3 or 4. It is computed from mass flow, density and reduced
                        ' diameter.
                        Select Case JctObj(UpNode).JctType
                            Case 2, 3, 4
                                TempArray(I) = TempConvFact * SubmergenceMin(PipeObj(TempPipeIndex).OutputFlowPipe, PipeObj(TempPipeIndex).rho, PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaSolverReduced))
                            Case Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End Select
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeSubmergenceMinOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                        Select Case JctObj(DownNode).JctType
                            Case 2, 3, 4
                                TempArray(I) = TempConvFact * SubmergenceMin(PipeObj(TempPipeIndex).OutputFlowPipe, PipeObj(TempPipeIndex).rho, PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaSolverReduced))
                            Case Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End Select
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeDepthIn
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                        Select Case JctObj(UpNode).JctType
                            Case 2
                                ' Depth exists only for a type 2 upstream junction and is read
                                ' from its JTank for this pipe.
                                TempArray(I) = TempConvFact * JctObj(UpNode).JTank.PipeDepthFt(0, TempPipeIndex)
                            Case Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End Select
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeDepthOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                        Select Case JctObj(DownNode).JctType
                            Case 2
                                TempArray(I) = TempConvFact * JctObj(DownNode).JTank.PipeDepthFt(0, TempPipeIndex)
                            Case Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End Select
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeSubmergenceExcessIn
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                        Select Case JctObj(UpNode).JctType
                            Case 2
                                TempPressIn = JctObj(UpNode).JTank.PipeDepthFt(0, TempPipeIndex)
                                TempPressOut = SubmergenceMin(PipeObj(TempPipeIndex).OutputFlowPipe, PipeObj(TempPipeIndex).rho, PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaSolverReduced))
                                ' The excess is tank depth minus the minimum submergence for this
                                ' pipe. For example, depth 10 and minimum 4 give 6. A negative
                                ' result means the depth falls short.
                                TempArray(I) = TempConvFact * (TempPressIn - TempPressOut)
                            Case Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End Select
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeSubmergenceExcessOut
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        GetPipeUpDownJcts(TempPipeIndex, UpNode, DownNode)
                        Select Case JctObj(DownNode).JctType
                            Case 2
                                TempPressIn = JctObj(DownNode).JTank.PipeDepthFt(0, TempPipeIndex)
                                TempPressOut = SubmergenceMin(PipeObj(TempPipeIndex).OutputFlowPipe, PipeObj(TempPipeIndex).rho, PipeObj(TempPipeIndex).IDFeet(diaChangeEnum.diaSolverReduced))
                                TempArray(I) = TempConvFact * (TempPressIn - TempPressOut)
                            Case Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End Select
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeScalingFactor
                If ConvertUnits Then
                    ' The decimal factor is divided by 100 before use.
                    TempConvFact = Convert_From_decimal(Units) / 100
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        TempArray(I) = TempConvFact * oPipe.ScalingFactor(diaChangeEnum.diaSolver)
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeVolume
                If ConvertUnits Then
                    TempConvFact = Convert_From_Feet_Cubed(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Volume is reduced area times total length.
                        TempArray(I) = TempConvFact * oPipe.Area(diaChangeEnum.diaSolverReduced) * oPipe.LengthTotalFeet
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeHedstrom
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The Hedstrom number depends on viscosity model 4 or 8. For
                        ' VariableProperties 0 the system-wide model is read; for 1 each pipe's
                        ' own model is read. Other property modes leave the entry unset.
                        Select Case SystemData.VariableProperties
                            Case 0
                                If SystemData.ViscosityData.ViscosityModel = 4 Then
                                    TempArray(I) = HedstromNumber(TempPipeIndex)
                                ElseIf SystemData.ViscosityData.ViscosityModel = 8 Then
                                    TempArray(I) = HedstromNumberHB(TempPipeIndex)
                                Else
                                    TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                                End If
                            Case 1
                                If PipeObj(TempPipeIndex).ViscosityData.ViscosityModel = 4 Then
                                    TempArray(I) = HedstromNumber(TempPipeIndex)
                                ElseIf PipeObj(TempPipeIndex).ViscosityData.ViscosityModel = 8 Then
                                    TempArray(I) = HedstromNumberHB(TempPipeIndex)
                                Else
                                    TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                                End If
                        End Select
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipePAmbientIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Ambient pressure at pipe end 1 comes from GetPAmbientAt by pipe index.
                        ' It is converted with -1 as the ambient argument.
                        TempPressIn = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, TempPipeIndex, 1, 0, 0)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePAmbientOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempPressIn = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, TempPipeIndex, 2, 0, 0)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    If ConvertUnits Then
                        TempArray(I) = ConvertPressure(TempPressIn, "", Units, -1)
                    Else
                        TempArray(I) = TempPressIn
                    End If
                Next
            Case openOutputParameters.PipePStaticMaxGauge
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' These gauge columns are never unit-converted. The static max/min
                        ' branches read them and convert from psig themselves.
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 5, False, True, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    TempArray(I) = TempPressIn
                Next
            Case openOutputParameters.PipePStaticMinGauge
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempPressIn = MaxMinPipePress(TempPipeIndex, 6, False, True, False)
                    Else
                        TempPressIn = TempValueDouble
                    End If
                    TempArray(I) = TempPressIn
                Next
            Case openOutputParameters.PipeHazenWilliamsC
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' R·Q²/HToP gives the pressure loss from the stored resistance, which
                        ' HazenWilliamsEffective then turns into an effective coefficient for the
                        ' current flow.
                        TempPressIn = oPipe.OutputRPipe * oPipe.OutputFlowPipe ^ 2 / oPipe.HToP
                        TempArray(I) = HazenWilliamsEffective(TempPipeIndex, TempPressIn, oPipe.OutputFlowPipe)
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipePressMinusVapor
                If ConvertUnits Then
                    TempConvFact = ConvertPressure(1, "psid", Units, -1)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        If VaporDataExists(oPipe.FluidIndex) Then
                            ' Each end's margin is static pressure minus that end's vapor
                            ' pressure. The smaller of the two is reported. For example, margins
                            ' of 20 and 12 report 12.
                            TempPressIn = MaxMinPipePress(TempPipeIndex, 1, False, False, False) - oPipe.vp(1)
                            TempPressOut = MaxMinPipePress(TempPipeIndex, 2, False, False, False) - oPipe.vp(2)
                            If TempPressIn < TempPressOut Then
                                TempArray(I) = TempConvFact * TempPressIn
                            Else
                                TempArray(I) = TempConvFact * TempPressOut
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeHTCExternal
                If ConvertUnits Then
                    TempConvFact = Convert_From_Btu_p_hr_ft2_R(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            oPipe = PipeObj(TempPipeIndex)
                            If oPipe.HeatTransferModel = HT.Convection Or oPipe.HeatTransferModel = HT.Convection_HeatFlux Or oPipe.HeatTransferModel = HT.Convection_HeatTrace Or oPipe.HeatTransferModel = HT.BuriedPipe Then
                                ' The external coefficient is the stored average Output_hcExtAvg
                                ' for convective and buried models. For other models it is 0.
                                TempRate = oPipe.Output_hcExtAvg
                            Else
                                TempRate = 0
                            End If
                            oPipe = Nothing
                            If TempRate >= 0 Then
                                TempArray(I) = TempConvFact * TempRate
                            Else
                                TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeOriginalCost
                ' Original cost uses exactly the cost-basis and unit rules of PipeCost, including
                ' the display-unit write, but reports OriginalTotalCost.
                If ConvertUnits Then
                    TempConvFact = 1
                End If
                If IsAutomatedSizingUsedAny() Then
                    CostCategory = OptimizationData.ObjectiveCategory
                    CostType = OptimizationData.ObjectiveCostType(1)
                Else
                    CostCategory = CostSettings.CostDataType
                    CostType = CostSettings.CostType(1)
                End If
                If CostCategory = optobjCategoryEnum.optobjCatEngineering Then
                    If ConvertUnits Then
                        TempConvFact = GetEngUnitConversionFactor(CostType, Units)
                    End If
                ElseIf CostCategory = optobjCategoryEnum.optobjCatMonetary Then
                    If Not IsUnitsInFamily(20, Units) Then
                        If ConvertUnits Then
                            TempConvFact = Convert_From_USDollars(ParameterData.PreferredUnits(20))
                        End If
                        ParamOrder = GetOutputParameterOrder(objtypesEnum.objtypePipe, openOutputParameters.PipeOriginalCost)
                        OutputData.DisplayOrderPipe(ParamOrder).OutputDisplayUnits = ParameterData.PreferredUnits(20)
                    Else
                        If ConvertUnits Then
                            TempConvFact = Convert_From_USDollars(Units)
                        End If
                    End If
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If PipeObj(TempPipeIndex).OptimizeFlag >= 1 Then
                            TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).OriginalTotalCost
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempConvFact * TempValueDouble
                        Else
                            TempArray(I) = TempValueDouble
                        End If
                    End If
                Next
            Case openOutputParameters.PipeResistanceTotal
                If ConvertUnits Then
                    TempConvFact = Convert_From_s2_ft5(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        If oPipe.OutputFlowPipe <> 0 Then
                            ' The total resistance uses the whole DP_PipeFriction, where
                            ' PipeResistanceFriction uses only the pipe-length share. Both are
                            ' divided by the squared volumetric flow.
                            FricFactor = TempConvFact * Abs(DP_PipeFriction(TempPipeIndex) * PToH(TempPipeIndex, G) / ((oPipe.OutputFlowPipe / oPipe.rho) ^ 2))
                        Else
                            FricFactor = 0
                        End If
                        oPipe = Nothing
                        TempArray(I) = FricFactor
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeReCritical
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The critical Reynolds number is computed only for viscosity model 8,
                        ' from the matching Hedstrom number. It follows the same system or
                        ' per-pipe model choice as PipeHedstrom.
                        Select Case SystemData.VariableProperties
                            Case 0
                                If SystemData.ViscosityData.ViscosityModel = 8 Then
                                    TempArray(I) = ReCriticalHerschelBulkley(TempPipeIndex, HedstromNumberHB(TempPipeIndex))
                                Else
                                    TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                                End If
                            Case 1
                                If PipeObj(TempPipeIndex).ViscosityData.ViscosityModel = 8 Then
                                    TempArray(I) = ReCriticalHerschelBulkley(TempPipeIndex, HedstromNumberHB(TempPipeIndex))
                                Else
                                    TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                                End If
                        End Select
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeMass
                If ConvertUnits Then
                    TempConvFact = Convert_From_lbm(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        oPipe = PipeObj(TempPipeIndex)
                        ' Mass is area times length times density, the same product used as the
                        ' numerator of residence time.
                        TempArray(I) = TempConvFact * oPipe.Area(diaChangeEnum.diaSolverReduced) * oPipe.LengthTotalFeet * oPipe.rho
                        oPipe = Nothing
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeLaminarCorrection
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The laminar or non-Newtonian correction value is copied unscaled.
                        TempArray(I) = PipeObj(TempPipeIndex).LaminarOrNonNewtonianCorrectionValue
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeSTPDensity
                If ConvertUnits Then
                    TempConvFact = Convert_From_lbm_ft3(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' Standard and normal densities are stored properties scaled by the
                        ' density factor.
                        TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).OutputSTPDensity
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeNormalDensity
                If ConvertUnits Then
                    TempConvFact = Convert_From_lbm_ft3(Units)
                End If
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = TempConvFact * PipeObj(TempPipeIndex).OutputNormalDensity
                    Else
                        TempArray(I) = TempConvFact * TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeNusseltIntIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The Nusselt, Prandtl, Grashof and Reynolds values below are stored on
                        ' the pipe and copied without unit conversion.
                        TempArray(I) = PipeObj(TempPipeIndex).Nusselt_Int_Inlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeNusseltIntOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Nusselt_Int_Outlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeNusseltExtIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Nusselt_Ext_Inlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeNusseltExtOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Nusselt_Ext_Outlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipePrandtlExtIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Prandtl_Ext_Inlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipePrandtlExtOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Prandtl_Ext_Outlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeGrashofExtIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Grashof_Ext_Inlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeGrashofExtOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Grashof_Ext_Outlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeRayleighExtIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The Rayleigh number is the Grashof number times the Prandtl number,
                        ' formed only when both are above the flag limit. Otherwise NotAvailable
                        ' is stored instead of a product of flags.
                        If PipeObj(TempPipeIndex).Grashof_Ext_Inlet > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) AndAlso PipeObj(TempPipeIndex).Prandtl_Ext_Inlet > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = PipeObj(TempPipeIndex).Grashof_Ext_Inlet * PipeObj(TempPipeIndex).Prandtl_Ext_Inlet
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeRayleighExtOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        If PipeObj(TempPipeIndex).Grashof_Ext_Outlet > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) AndAlso PipeObj(TempPipeIndex).Prandtl_Ext_Outlet > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = PipeObj(TempPipeIndex).Grashof_Ext_Outlet * PipeObj(TempPipeIndex).Prandtl_Ext_Outlet
                        Else
                            TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                        End If
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeReynoldsExtIn
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Reynolds_Ext_Inlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeReynoldsExtOut
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = PipeObj(TempPipeIndex).Reynolds_Ext_Outlet
                    Else
                        TempArray(I) = TempValueDouble
                    End If
                Next
            Case openOutputParameters.PipeDPInlet
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The memory path reads DP_In at loop position I. File values at or below
                        ' the flag limit become 0 instead of being passed through.
                        TempArray(I) = DP_In(I)
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempValueDouble
                        Else
                            TempArray(I) = 0
                        End If
                    End If
                Next
            Case openOutputParameters.PipeDPOutlet
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = DP_Out(I)
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempValueDouble
                        Else
                            TempArray(I) = 0
                        End If
                    End If
                Next
            Case openOutputParameters.PipeKInlet
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        ' The inlet and outlet K values follow the same pattern: the memory value
                        ' is read at position I, and flagged file values become 0.
                        TempArray(I) = KPipe_In(I)
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempValueDouble
                        Else
                            TempArray(I) = 0
                        End If
                    End If
                Next
            Case openOutputParameters.PipeKOutlet
                For I = ArrayStart To ArrayStop
                    GetPipeIndexOrValueFromOutFile(Index, I, OutType, TimeStep, UseOutput, TempPipeIndex, TempValueDouble) 'Get the pipe index or the value to use in TempPipeIndex
                    If TempPipeIndex > 0 Then
                        TempArray(I) = KPipe_Out(I)
                    Else
                        If TempValueDouble > GetSpecialOutputFlags(SpecialOutput.FlagLimit, True) Then
                            TempArray(I) = TempValueDouble
                        Else
                            TempArray(I) = 0
                        End If
                    End If
                Next
            Case Else
                For I = ArrayStart To ArrayStop
                    ' An unrecognised OutType fills every requested position with NotAvailable,
                    ' and no lookups are made.
                    TempArray(I) = GetSpecialOutputFlags(SpecialOutput.NotAvailable, False)
                Next
        End Select
    End Sub
#End Region
End Module
