' Builds the composite system-curve series for a pump-versus-system graph over several pumps
' joined in series or in parallel. It first records working data for each pump and splits the flow
' among the pumps. For each plot point it then sets the pumps to a fixed flow, runs the solver and
' reads junction outputs to get a composite head or pressure: from the first pump in series, or
' averaged over all pumps in parallel. With MisaVo features and a correction requested, it also
' records per-station EGL and piping head differences and returns corrected curves instead. Every
' step appends text to Instruction.CurveExplanation. At the end the pump and control valve
' junctions are restored from snapshots taken before any change, and the solver is rerun so the
' model returns to its earlier state.
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.XtraCharts
Imports FathomReports
Imports DevExpress.Spreadsheet

Partial Module AFTGraphFunctions

#Region "Graph Pump vs System Curve AFT Series Function"


  ''' <summary>
  ''' In uncorrected mode the result holds one "System Curve" series. In corrected mode it holds a
  ''' corrected composite series plus one correction series for each pump flagged ShowCorrection. If
  ''' no point was collected, the list is empty. Exceptions inside the main block are logged and not
  ''' rethrown, so any points gathered before a failure or a cancel still become series, and the
  ''' model restoration at the end still runs.
  ''' </summary>
  Public Function BuildPvSSeries_MultiPump_SystemCurve(Instruction As AFTGraphInstruction_PumpvSystem, ShowCorrected As Boolean) As List(Of AFTSeries)

    Dim Series As New List(Of AFTSeries)
    Dim Msg As String
    Dim Ignore As Boolean
    ' The MisaVo end-of-curve pass can raise this count so that the composite curve reaches the
    ' longest pump curve.
    Dim NumPoints = Instruction.NumberOfPointsPerCurve
    ' Both snapshots are taken before any junction is changed and are copied back at the end of
    ' the method. Moving these calls below the first edit would make that restoration incomplete.
    Dim PumpRestorationPoints As Dictionary(Of Integer, JunctionCommon) = Instruction.CreatePumpRestorationPoints
    Dim ControlValveRestorationPoints As Dictionary(Of Integer, JunctionCommon) = Instruction.CreateControlValveRestorationPoints
    Dim Explanation As String
    Dim Rho As Single
    Dim GetOkFGlobal As Boolean
    Dim ShowOnlyUncorrected As Boolean
    Dim PumpWorkingData As Dictionary(Of Integer, PvS_PumpWorkingData)
    Dim FlowText As String
    Dim WaitMsg As String
    Dim AllFlows As List(Of Single)
    Dim AllPressures As List(Of Single)
    Dim AllCorrectedPressures As List(Of Single)
    Dim FlowsByPump As Dictionary(Of Integer, List(Of Single))
    Dim PressuresByPump As Dictionary(Of Integer, List(Of Single))

    ' ParallelFactor is 1 for parallel and 0 for every other type, which is then treated as
    ' series. The Select Case blocks below branch on this integer rather than on the Boolean.
    Dim ParallelPumps As Boolean = (Instruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.Parallel)
    Dim ParallelFactor As Integer
    If ParallelPumps Then
      ParallelFactor = 1
      FlowText = "Parallel"
    Else
      ParallelFactor = 0
      FlowText = "Series"
    End If

    Instruction.CurveExplanation.Append(vbCr & "Number of " & PumpTypeText & "s in Composite Curve = " & CStr(Instruction.PumpCurveSetByTag.Count))
    Instruction.CurveExplanation.Append(vbCr & PumpTypeText & " Relationship: " & FlowText)
    ' These two flags are always set together and to opposite values. They decide which series are
    ' returned at the end and whether corrected values are collected at each point.
    GetOkFGlobal = True
    ShowOnlyUncorrected = False

    ' Corrected mode is chosen when any pump curve set asks for it or when the ShowCorrected
    ' argument is True, but only while MisaVo features are enabled.
    If GlobalDeclarations.EnableMisaVoFeatures Then
      For Each SeriesSet In Instruction.PumpCurveSetByTag.Values
        If SeriesSet.ShowCorrected Then
          'Adjusted pump head is specified
          GetOkFGlobal = False
          ShowOnlyUncorrected = True
        End If
      Next
      If ShowCorrected Then
        'A general correction (station control point) is specified
        GetOkFGlobal = False
        ShowOnlyUncorrected = True
      End If
    End If

    Instruction.CurveExplanation.Append(vbCr & PumpTypeText & "s included in curve:")
    PumpWorkingData = New Dictionary(Of Integer, PvS_PumpWorkingData)
    ' PumpWorkingData is keyed by pump tag, while PumpIndex holds the junction index used with
    ' JctObj. Station data and ShowCorrection are filled only when MisaVo features are enabled.
    For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
      Dim PumpWorking As New PvS_PumpWorkingData
      With PumpWorking
        .PumpIndex = JctIndexFromTag(PumpTag)
        .EndOfCurve = Instruction.GetPumpData(PumpTag).FlowEndOfCurve
        .PumpAtEndOfCurve = False
        If GlobalDeclarations.EnableMisaVoFeatures Then
          .PumpStationInfo = Instruction.GetPumpStationData(PumpTag)
          .ShowCorrection = Instruction.PumpCurveSetByTag(PumpTag).ShowCorrection
        End If
      End With
      Instruction.CurveExplanation.Append(vbCr & vbTab & GlobalDeclarations.JctObj(PumpWorking.PumpIndex).NumberAndName(True, 1, True))
      PumpWorkingData.Add(PumpTag, PumpWorking)
    Next

    Msg = ""
    AllFlows = New List(Of Single)
    AllPressures = New List(Of Single)
    AllCorrectedPressures = New List(Of Single)
    FlowsByPump = New Dictionary(Of Integer, List(Of Single))
    PressuresByPump = New Dictionary(Of Integer, List(Of Single))

    Try
      ' FlowAccumulate sums the current inlet pipe flows of all pumps. It later serves as the
      ' denominator of the enhanced flow split.
      Dim FlowAccumulate As Single = 0.0
      For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
        Dim InletPipe As Integer
        ' With constant properties the system density is used for every pump. Otherwise density is
        ' taken at the pump's inlet pipe. The Rho left from this loop is reused by the
        ' conversion-factor loop below when properties are constant.
        If ComponentData.SystemData.VariableProperties = 0 Then
          Rho = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
        Else
          InletPipe = Math.Abs(GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).PipeIndex(1))
          Rho = GetRhoAtJct(PumpWorkingData(PumpTag).PumpIndex, InletPipe)
        End If

        '  Establish the total of all pump flows. Conservation of mass means it is same for all downstream pipes.
        PumpWorkingData(PumpTag).HToP = CSng(Rho * ComponentData.SystemData.Gravity * 0.0069444438888889)
        PumpWorkingData(PumpTag).Speed = GetPumpSpeedLocal(PumpWorkingData(PumpTag).PumpIndex, False)
        ' The inlet pipe is the first connected pipe of the pump, with its sign dropped by
        ' Math.Abs before it is used as an index.
        InletPipe = Math.Abs(GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).PipeIndex(1))
        FlowAccumulate += GlobalDeclarations.PipeObj(InletPipe).OutputFlowPipe
      Next

      Msg = "Generation Method Flow Split: "
      'Calculate Total Pump Flow Split Factor And Assign First Calculations Point
      If Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Enhanced Then
        Msg &= "Enhanced (Proportional to Operating Point Flows)"
      Else
        Msg &= "Traditional (Equal)"
      End If
      Instruction.CurveExplanation.Append(vbCr & Msg)
      ' For enhanced parallel curves with inlet flows of 300 and 100, the factors are 300/400 =
      ' 0.75 and 0.25. In every other case the split is equal: three pumps get 1/3 each, even in
      ' series with Enhanced selected.
      For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
        If (Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Enhanced) And (ParallelFactor = 1) Then
          Dim inletPipe = Math.Abs(GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).PipeIndex(1))
          PumpWorkingData(PumpTag).FlowSplitFactor = CSng(GlobalDeclarations.PipeObj(inletPipe).OutputFlowPipe / FlowAccumulate)
        Else
          PumpWorkingData(PumpTag).FlowSplitFactor = CSng(1 / Instruction.PumpCurveSetByTag.Count) 'Default equal splits of flow divided by number of pumps
        End If
      Next


      Msg = "Curves shown as:"
      Msg = Msg & vbCr & vbTab & PressureParameterText(Instruction.PressureType, 0, 0, False) & " in " & Instruction.PressureUnits & " vs."
      Msg = Msg & vbCr & vbTab & FlowParameterText(Instruction.FlowType, 0) & " in " & Instruction.FlowUnits
      Instruction.CurveExplanation.Append(vbCr & Msg)

      Dim SystemMin As Single
      Dim SystemMax As Single

      ' In parallel the requested flow range is divided by the pump count, so SystemFlowInAFT is a
      ' per-pump flow. For example, 0..900 with 3 pumps becomes 0..300, and the flow is multiplied
      ' back by the count when the point is graphed.
      Select Case ParallelFactor
        Case 0
          SystemMin = Instruction.FlowRange.Item2
          SystemMax = Instruction.FlowRange.Item3
        Case 1
          SystemMin = Instruction.FlowRange.Item2 / Instruction.PumpCurveSetByTag.Count
          SystemMax = Instruction.FlowRange.Item3 / Instruction.PumpCurveSetByTag.Count
      End Select
      ' With NumPoints = 11 and a range of 0..500, the interval is 500/10 = 50.
      Dim SystemInterval As Single = (SystemMax - SystemMin) / (NumPoints - 1)
      ' The interval is computed before a zero minimum is replaced, so the whole range shifts up.
      ' Without MisaVo features a 0..500 range with interval 50 runs 50..550. With them it runs
      ' 0.05..500.05, which avoids a fixed flow of exactly zero.
      If SystemMin = 0 Then
        If GlobalDeclarations.EnableMisaVoFeatures = False Then
          SystemMin = SystemInterval
        Else
          SystemMin = SystemMax * 0.0001
        End If
      End If

      ' Get the factor to convert flow to m-dot for each pump to plot this data later
      For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
        If ComponentData.SystemData.VariableProperties <> 0 Then
          Rho = GetRhoAtJct(PumpWorkingData(PumpTag).PumpIndex, Math.Abs(GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).PipeIndex(1)))
        End If
        GetPumpConversionFactors(Instruction, PumpWorkingData(PumpTag), Rho)
      Next

      Instruction.CurveExplanation.Append(vbCr & "Operating point for each pump:")
      ' These operating points are read from the existing output before any pump is switched to a
      ' fixed flow. They show the starting state in the explanation text.
      For Each PumpTag In PumpWorkingData.Keys
        Msg = vbTab & GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).NumberAndName(True, 1, True)
        Dim r As Double 'Depending on type, will hold either pressure or head.
        ' The array is indexed by junction index, so it is sized to MaxJctIndex and read at the
        ' pump's PumpIndex.
        Dim AllOutputs(GlobalDeclarations.MaxJctIndex) As Double
        Select Case Instruction.FlowType
          Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
            GetJctOutputVars(AllOutputs, CInt(GlobalDeclarations.TypeOutputEnum.output_Qj), Instruction.FlowUnits, 0, True, -1, False, 3, True)
          Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
            GetJctOutputVars(AllOutputs, CInt(GlobalDeclarations.TypeOutputEnum.output_Mdotj), Instruction.FlowUnits, 0, True, -1, False, 3, True)
        End Select
        Dim Q = AllOutputs(PumpWorkingData(PumpTag).PumpIndex)
        Msg = Msg & vbTab & FormattedNumber(Q, Q, Q, -1) & " " & Instruction.FlowUnits
        Select Case Instruction.PressureType
          Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
            GetJctOutputVars(AllOutputs, CInt(GlobalDeclarations.TypeOutputEnum.output_HGL), Instruction.PressureUnits, 0, True, -1, False, 3, True)
          Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
            GetJctOutputVars(AllOutputs, CInt(GlobalDeclarations.TypeOutputEnum.output_static_pressure), Instruction.PressureUnits, 0, True, -1, False, 3, True)
        End Select
        ' The pressure value is negated here, matching the sign used when the composite pressure
        ' is accumulated at each plot point.
        r = -AllOutputs(PumpWorkingData(PumpTag).PumpIndex)
        ' Q is reused to show the split factor as a percentage, so a factor of 0.25 prints as 25.
        Q = PumpWorkingData(PumpTag).FlowSplitFactor * 100
        Msg = Msg & vbTab & FormattedNumber(r, r, r, -1) & " " & Instruction.PressureUnits
        Msg = Msg & vbTab & "Percent of total flow = " & FormattedNumber(Q, Q, Q, -1)
        Instruction.CurveExplanation.Append(vbCr & Msg)
      Next
      Instruction.CurveExplanation.AppendLine()

      ' Pump type 1 or 2 is chosen by whether the flow is volumetric or mass, and the design units
      ' follow the graph's flow units. In parallel every pump is set this way. In series only the
      ' first pump in dictionary order is set and its special condition is cleared, while the
      ' other pumps are marked NOT_CONTROLLING so that the first pump alone fixes the flow.
      If ParallelFactor = 1 Then
        'Parallel specified
        For Each PumpTag In PumpWorkingData.Keys
          Dim JPump = GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump
          JPump.PumpType = If(Instruction.FlowType = GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW, 1, 2)
          JPump.DesignFlowHeadUnits = Instruction.FlowUnits
        Next
      Else
        'Series specified
        Dim FirstPump = True
        For Each PumpTag In PumpWorkingData.Keys
          If FirstPump Then
            FirstPump = False
            Dim JPump = GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump
            JPump.PumpType = If(Instruction.FlowType = GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW, 1, 2)
            JPump.DesignFlowHeadUnits = Instruction.FlowUnits
            GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).SpecialCondition = JctSpecialConditionEnum.NO_SPECIAL_CONDITION
          Else
            GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).SpecialCondition = JctSpecialConditionEnum.NOT_CONTROLLING
          End If
        Next
      End If
      Instruction.CurveExplanation.AppendLine()
      Instruction.CurveExplanation.Append(vbCr & "PLOTTING SYSTEM CURVE" & vbCr)
      Instruction.CurveExplanation.Append(vbCr & "Note that all " & PumpTypeText & "s below are set to Fixed Flows at the flow rates reported below.")
      Instruction.CurveExplanation.Append(vbCr & "The resulting Head Rise across each " & PumpTypeText & " at the Fixed Flow is also reported below.")
      Instruction.CurveExplanation.Append(vbCr & "The Head Rise across each " & PumpTypeText & " equals the system curve Head Loss at that flowrate through that pump.")
      Instruction.CurveExplanation.Append(vbCr & "The Head Loss values are averaged together to obtain the system curve ")
      Instruction.CurveExplanation.AppendLine()

      ' A control valve marked as ignored is forced Full Open and NOT_CONTROLLING. Any other
      ' listed valve is set to Never Fail. Both kinds of change are undone by the restoration loop
      ' at the end.
      For Each ControlValveTag In Instruction.IgnoreControlValveByTag.Keys
        Dim ControlValveIndex = JctIndexFromTag(ControlValveTag)
        Dim IgnoreControlValve As Boolean = Instruction.IgnoreControlValveByTag.Item(ControlValveTag)
        If IgnoreControlValve Then
          With GlobalDeclarations.JctObj(ControlValveIndex)
            .JControlValve.ClosedType = ControlValve.ControlValveStateEnum.FULL_OPEN
            .SpecialCondition = JctSpecialConditionEnum.NOT_CONTROLLING
          End With
          Msg = "Control valve " & GlobalDeclarations.JctObj(ControlValveIndex).NumberAndName(True, 1, True)
          Msg = Msg & " treated as not controlling and in Full Open state."
          Instruction.CurveExplanation.Append(vbCr & Msg)
        Else
          GlobalDeclarations.JctObj(ControlValveIndex).JControlValve.ClosedType = ControlValve.ControlValveStateEnum.NEVER_FAIL
          Msg = "Control valve " & GlobalDeclarations.JctObj(ControlValveIndex).NumberAndName(True, 1, True)
          Msg = Msg & " treated as controlling and in Never Fail state (will add pressure if necessary)."
          Instruction.CurveExplanation.Append(vbCr & Msg)
        End If
      Next

      Dim EndOfCompositeCurve As Single = 0.0
      ' Lengthens the run so that the composite curve reaches the farthest pump end of curve. For
      ' example, EndOfCurve 600 with 1 parallel pump, split factor 0.5 and 2 pumps gives
      ' 600*1/(0.5*2) = 600, then (600-50)/50 + 1 = 12 points. Because 12 exceeds NumPoints-1,
      ' NumPoints becomes 12. Pumps with EndOfCurve of zero or less are skipped.
      If (GlobalDeclarations.EnableMisaVoFeatures And ShowOnlyUncorrected) = True Then
        'Find longest shown curve to see how long to make composite curve.
        For Each PumpIndex In PumpWorkingData.Keys
          Dim PumpWorking = PumpWorkingData(PumpIndex)
          If PumpWorking.EndOfCurve > 0 Then
            Dim HeightThisCurve = CInt(((PumpWorking.EndOfCurve * GlobalDeclarations.JctObj(PumpWorking.PumpIndex).JPump.NumberParallelPumps / (PumpWorking.FlowSplitFactor * PumpWorkingData.Count)) - SystemMin) / SystemInterval + 1)
            If HeightThisCurve > NumPoints - 1 Then
              NumPoints = HeightThisCurve
            End If
            If EndOfCompositeCurve < PumpWorking.EndOfCurve Then
              EndOfCompositeCurve = PumpWorking.EndOfCurve
            End If
          End If
        Next
      End If

      WaitMsg = "Please wait. Generating " & PumpTypeText & " curve vs. system curve. " & vbCr
      FormGraphCancel.DisplayStatus(WaitMsg, True)

      ' The station arrays are sized NumFlowPoints+1, so indices 1..NumPoints are valid for
      ' PtCount. The piping data set is seeded with (0,0) so that interpolation has a point at
      ' zero flow.
      If GlobalDeclarations.EnableMisaVoFeatures And ShowOnlyUncorrected Then
        'Setup up corrected data storage
        For Each PumpStation As PumpStationClass In Instruction.PumpStationInfo
          With PumpStation
            .NumFlowPoints = NumPoints
            'For a VSS reader, always setup to record all flow points specified. If abort on error, you'll be able to see where failed.
            ReDim .FlowPoint(.NumFlowPoints)
            ReDim .PipingdH(.NumFlowPoints)
            ReDim .dEGL(.NumFlowPoints)
            ReDim .PumpdH(.NumFlowPoints)
            ReDim .SystemdH(.NumFlowPoints)
            .PumpStationPipingdP = New RawDataSet
            .PumpStationPipingdP.AddXYData(0.0, 0.0, 1, 0, False)
          End With
        Next
      End If

      ' Each point's flow is (PtCount-1)*SystemInterval + SystemMin. With a minimum of 50 and an
      ' interval of 50, point 3 is at 150.
      For PtCount = 1 To NumPoints
        Dim NumberPointsInM = PumpWorkingData.Count
        Dim SystemFlowInAFT = CSng((PtCount - 1) * SystemInterval + SystemMin)
        Select Case ParallelFactor
          Case 0
            'Series - the first pump sets the flow for all pumps
            For Each PumpTag In PumpWorkingData.Keys
              If GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.NumPumps > 1 Then
                GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.DesignFlowHead = SystemFlowInAFT / GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.NumPumps
              Else
                GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.DesignFlowHead = SystemFlowInAFT
              End If
              Exit For
            Next
          Case 1
            'Parallel pumps - need to adjust for combination of pump speed and flow split factors to give correct pump flow at pump.
            For Each PumpTag In PumpWorkingData.Keys
              PumpWorkingData(PumpTag).PumpRunningAtThisFlow = True
              GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.DesignFlowHead = PumpWorkingData(PumpTag).FlowSplitFactor * PumpWorkingData.Count * SystemFlowInAFT / GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.NumberParallelPumps
              'So when you play this game you have: FS * # * SF / Np
              'FS = flow split factor = what % of total flow goes to this pump in the M equation.
              '# = what total flow you want to go through composite system to this pump.
              'SF = pump speed change factor = what must ratio of speeds be to have composite system 100% speed give we want for this pump
              'NP = all these similar pumps in the station = 1 if only one pump in pump station.
              'When SF=1 that means pump is not outside envelope bordered by heads that generate 100% speed and lower limit speed. If pump at particular #, SF is 1.
            Next
        End Select
        Explanation = " " & PumpTypeText & " vs. System Curve, Plot Point # = " & ToSTR(PtCount) & ", Flow = " & ToSTR(SystemFlowInAFT) & " " & Instruction.FlowUnits
        FormGraphCancel.DisplayStatus(WaitMsg & " Point " & ToSTR(PtCount) & " of " & ToSTR(NumPoints) & ", Flow = " & ToSTR(SystemFlowInAFT) & " " & Instruction.FlowUnits & " .", True)
        ' DoEvents lets the cancel button be handled between solver runs. A cancel throws, the
        ' Catch below takes it, and the points collected so far are kept.
        Application.DoEvents()
        If FormGraphCancel.DisplayStatusCancel Then
          Ignore = True
          Throw New Exception("Graph cancelled.")
        End If
        ' RunSolver reports failure through Ignore. The throw ends the point loop, and the
        ' remaining steps then build series from the earlier points and restore the model.
        RunSolver(runsolverEnum.runsolverGraph, Ignore, Explanation)
        If Ignore Then Throw New Exception("Solver Error Occurred")
        If Ignore = False Then
          Dim Flow As Single
          Dim GraphPressure As Single
          Dim GraphCorrectedPressure As Single
          Dim Pressure As Single = 0.0
          Dim CorrectedPressure As Single = 0.0

          ' In series only the first pump's output becomes the composite pressure. In parallel
          ' each pump's value is added to Pressure and averaged after this block.
          Select Case ParallelFactor
            Case 0
              ' j is the pump's junction index, while PumpIndex2 holds the dictionary key (the
              ' pump tag) used for the working data and the per-pump lists.
              Dim j As Integer
              Dim PumpIndex2 As Integer
              For Each key In PumpWorkingData.Keys
                PumpIndex2 = key
                j = PumpWorkingData(PumpIndex2).PumpIndex
                Exit For
              Next
              Dim AllPump1Values(GlobalDeclarations.MaxJctIndex) As Double
              Select Case Instruction.PressureType
                Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                  GetJctOutputVars(AllPump1Values, CInt(GlobalDeclarations.TypeOutputEnum.output_HGL), Instruction.PressureUnits, 0, True, -1, False, 3, True)
                Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                  GetJctOutputVars(AllPump1Values, CInt(GlobalDeclarations.TypeOutputEnum.output_static_pressure), Instruction.PressureUnits, 0, True, -1, False, 3, True)
              End Select
              Pressure -= AllPump1Values(j)
              ' SystemdH is the negated HGL output read without units. dEGL is the outlet EGL
              ' minus the inlet value, which is EGL when the station inlet is this pump and SWL
              ' otherwise. PipingdH is the remainder, SystemdH minus dEGL.
              If GlobalDeclarations.EnableMisaVoFeatures And ShowOnlyUncorrected Then
                GetJctOutputVars(AllPump1Values, CInt(GlobalDeclarations.TypeOutputEnum.output_HGL), "", 0, False, -1, False, 3, True)

                ' The station is looked up by the junction's Number here, while the parallel
                ' branch looks it up by the dictionary key.
                Dim PumpStation As PumpStationClass = Instruction.GetPumpStationData(GlobalDeclarations.JctObj(j).Number)
                ' FlowPoint is the station flow: the per-pump design flow times the number of
                ' similar pumps in the station.
                PumpStation.FlowPoint(PtCount) = CSng(GlobalDeclarations.JctObj(j).JPump.DesignFlowHead * GlobalDeclarations.JctObj(j).JPump.NumberParallelPumps)
                PumpStation.SystemdH(PtCount) = -AllPump1Values(j)

                If PumpStation.InletJctIndex = j Then
                  GetJctOutputVars(AllPump1Values, CInt(GlobalDeclarations.TypeOutputEnum.output_EGL), "", PumpStation.InletJctIndex, False, -1, False, 3, True)
                Else
                  GetJctOutputVars(AllPump1Values, CInt(GlobalDeclarations.TypeOutputEnum.output_SWL), "", PumpStation.InletJctIndex, False, -1, False, 3, True)
                End If
                Dim InletEGL1 = CSng(AllPump1Values(PumpStation.InletJctIndex))
                GetJctOutputVars(AllPump1Values, CInt(GlobalDeclarations.TypeOutputEnum.output_EGL), "", PumpStation.OutletJctIndex, False, -1, False, 3, True)
                PumpStation.dEGL(PtCount) = CSng(AllPump1Values(PumpStation.OutletJctIndex) - InletEGL1)

                PumpStation.PipingdH(PtCount) = PumpStation.SystemdH(PtCount) - PumpStation.dEGL(PtCount)
                ' When the station's inlet and outlet are both this pump, the whole rise is
                ' counted as dEGL and the piping head is set to zero.
                If PumpStation.InletJctIndex = PumpStation.OutletJctIndex And PumpStation.InletJctIndex = j Then
                  PumpStation.dEGL(PtCount) = PumpStation.SystemdH(PtCount)
                  PumpStation.PipingdH(PtCount) = 0
                End If
                'Data indexed by pump INDEX
                CorrectedPressure += PumpStation.dEGL(PtCount) * PumpWorkingData(PumpIndex2).FactorDPFromFeet

                ' Piping head is stored as pressure against mass flow, so that it can later be
                ' interpolated at the pump's end of curve. Dividing by HToP after interpolation
                ' turns it back into head before FactorDPFromFeet converts it to graph units.
                PumpStation.PumpStationPipingdP.AddXYData(PumpStation.FlowPoint(PtCount) * PumpWorkingData(PumpIndex2).FactorFlowToMDot, PumpStation.PipingdH(PtCount) * PumpWorkingData(PumpIndex2).HToP, 1, 0, False)

                If FlowsByPump.ContainsKey(PumpIndex2) = False Then
                  FlowsByPump.Add(PumpIndex2, New List(Of Single))
                  PressuresByPump.Add(PumpIndex2, New List(Of Single))
                End If
                ' A pump with no positive end of curve gets no correction points. Otherwise each
                ' point within both limits is recorded. The first point past the end adds one
                ' point interpolated at EndOfCurve, and PumpAtEndOfCurve prevents any more. For
                ' example, with EndOfCurve 420 and points at 400 and 450, the point at 400 is kept
                ' and a single point at 420 is added.
                If PumpWorkingData(PumpIndex2).EndOfCurve <= 0 Then
                Else
                  If PumpStation.FlowPoint(PtCount) <= (SystemInterval * (NumPoints - 1) * PumpWorkingData.Count + 0.01) And PumpStation.FlowPoint(PtCount) <= PumpWorkingData(PumpIndex2).EndOfCurve Then
                    Flow = PumpStation.FlowPoint(PtCount)
                    GraphPressure = PumpStation.PipingdH(PtCount) * PumpWorkingData(PumpIndex2).FactorDPFromFeet
                    FlowsByPump(PumpIndex2).Add(Flow)
                    PressuresByPump(PumpIndex2).Add(GraphPressure)
                    If SystemFlowInAFT = PumpWorkingData(PumpIndex2).EndOfCurve Then
                      PumpWorkingData(PumpIndex2).PumpAtEndOfCurve = True
                    End If
                  Else
                    If PumpWorkingData(PumpIndex2).PumpAtEndOfCurve = False Then
                      Flow = PumpWorkingData(PumpIndex2).EndOfCurve
                      Dim interpolatedvalue = PumpStation.PumpStationPipingdP.GetInterpolatedValue(PumpWorkingData(PumpIndex2).EndOfCurve * PumpWorkingData(PumpIndex2).FactorFlowToMDot, 1, True, False, 0)
                      GraphPressure = interpolatedvalue * PumpWorkingData(PumpIndex2).FactorDPFromFeet / PumpWorkingData(PumpIndex2).HToP
                      FlowsByPump(PumpIndex2).Add(Flow)
                      PressuresByPump(PumpIndex2).Add(GraphPressure)
                      PumpWorkingData(PumpIndex2).PumpAtEndOfCurve = True
                    End If
                  End If
                End If

                ' The explanation line shows piping and system head in feet and the corrected
                ' value converted with this pump's factor.
                Msg = "  Pump piping dH = " & FormattedNumber(PumpStation.PipingdH(PtCount), PumpStation.PipingdH(PtCount), PumpStation.PipingdH(PtCount), -1) & " feet"
                Msg = Msg & ", System piping dH = " & FormattedNumber(PumpStation.dEGL(PtCount), PumpStation.dEGL(PtCount), PumpStation.dEGL(PtCount), -1) & " feet"
                Dim InterpolatedValueInFeet As Single = PumpStation.dEGL(PtCount) * PumpWorkingData(PumpIndex2).FactorDPFromFeet 'Factor per PUMP to convert foot back to head/pressure.
                Msg = Msg & ",  Corrected Pressure/Head = " & FormattedNumber(InterpolatedValueInFeet, InterpolatedValueInFeet, InterpolatedValueInFeet, -1) & " " & Instruction.PressureUnits
                Instruction.CurveExplanation.Append(vbCr & Msg)
              End If
            Case 1
              For Each key In PumpWorkingData.Keys
                Dim PumpIndex2 As Integer = key
                Dim PumpWorking = PumpWorkingData(PumpIndex2)
                Dim j As Integer = PumpWorking.PumpIndex
                Dim AllPumpValues(GlobalDeclarations.MaxJctIndex) As Double
                Select Case Instruction.PressureType
                  Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                    GetJctOutputVars(AllPumpValues, CInt(GlobalDeclarations.TypeOutputEnum.output_HGL), Instruction.PressureUnits, 0, True, -1, False, 3, True)
                  Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                    GetJctOutputVars(AllPumpValues, CInt(GlobalDeclarations.TypeOutputEnum.output_static_pressure), Instruction.PressureUnits, 0, True, -1, False, 3, True)
                End Select
                ' The reported flow is the station flow: the design flow per pump times
                ' NumberParallelPumps.
                Dim PumpFlow As Single = GlobalDeclarations.JctObj(j).JPump.DesignFlowHead * GlobalDeclarations.JctObj(j).JPump.NumberParallelPumps
                Dim MyPressure As Single = CSng(-AllPumpValues(PumpWorking.PumpIndex))
                Msg = "Pump " & GlobalDeclarations.JctObj(j).NumberAndName(True, 1, True) & ", Flow = " & FormattedNumber(PumpFlow, PumpFlow, PumpFlow, -1) & " " & Instruction.FlowUnits
                Msg = Msg & ", Pressure/Head = " & FormattedNumber(MyPressure, MyPressure, MyPressure, -1) & " " & Instruction.PressureUnits
                Instruction.CurveExplanation.Append(vbCr & Msg)

                Pressure -= AllPumpValues(j)
                ' This block repeats the series corrected calculation for each parallel pump.
                ' CorrectedPressure is summed over the pumps and divided by the pump count after
                ' the loop.
                If GlobalDeclarations.EnableMisaVoFeatures And ShowOnlyUncorrected Then
                  GetJctOutputVars(AllPumpValues, CInt(GlobalDeclarations.TypeOutputEnum.output_HGL), "", 0, False, -1, False, 3, True)

                  Dim PumpStation As PumpStationClass = Instruction.GetPumpStationData(key)
                  PumpStation.FlowPoint(PtCount) = CSng(GlobalDeclarations.JctObj(j).JPump.DesignFlowHead * GlobalDeclarations.JctObj(j).JPump.NumberParallelPumps)
                  PumpStation.SystemdH(PtCount) = -AllPumpValues(j)

                  If PumpStation.InletJctIndex = j Then
                    GetJctOutputVars(AllPumpValues, CInt(GlobalDeclarations.TypeOutputEnum.output_EGL), "", PumpStation.InletJctIndex, False, -1, False, 3, True)
                  Else
                    GetJctOutputVars(AllPumpValues, CInt(GlobalDeclarations.TypeOutputEnum.output_SWL), "", PumpStation.InletJctIndex, False, -1, False, 3, True)
                  End If
                  Dim InletEGL = AllPumpValues(PumpStation.InletJctIndex)
                  GetJctOutputVars(AllPumpValues, CInt(GlobalDeclarations.TypeOutputEnum.output_EGL), "", PumpStation.OutletJctIndex, False, -1, False, 3, True)
                  PumpStation.dEGL(PtCount) = CSng(AllPumpValues(PumpStation.OutletJctIndex) - InletEGL)

                  PumpStation.PipingdH(PtCount) = PumpStation.SystemdH(PtCount) - PumpStation.dEGL(PtCount)
                  If PumpStation.InletJctIndex = PumpStation.OutletJctIndex And PumpStation.InletJctIndex = j Then
                    PumpStation.dEGL(PtCount) = PumpStation.SystemdH(PtCount)
                    PumpStation.PipingdH(PtCount) = 0
                  End If
                  'Data indexed by pump INDEX
                  CorrectedPressure += PumpStation.dEGL(PtCount) * PumpWorking.FactorDPFromFeet

                  PumpStation.PumpStationPipingdP.AddXYData(PumpStation.FlowPoint(PtCount) * PumpWorking.FactorFlowToMDot, PumpStation.PipingdH(PtCount) * PumpWorking.HToP, 1, 0, False)

                  If FlowsByPump.ContainsKey(PumpIndex2) = False Then
                    FlowsByPump.Add(PumpIndex2, New List(Of Single))
                    PressuresByPump.Add(PumpIndex2, New List(Of Single))
                  End If
                  If PumpWorking.EndOfCurve <= 0 Then
                  Else
                    If PumpStation.FlowPoint(PtCount) <= (SystemInterval * (NumPoints - 1) * PumpWorkingData.Count + 0.01) And PumpStation.FlowPoint(PtCount) <= PumpWorking.EndOfCurve Then
                      Flow = PumpStation.FlowPoint(PtCount)
                      GraphPressure = PumpStation.PipingdH(PtCount) * PumpWorking.FactorDPFromFeet
                      FlowsByPump(PumpIndex2).Add(Flow)
                      PressuresByPump(PumpIndex2).Add(GraphPressure)
                      If SystemFlowInAFT = PumpWorking.EndOfCurve Then
                        PumpWorking.PumpAtEndOfCurve = True
                      End If
                    Else
                      If PumpWorking.PumpAtEndOfCurve = False Then
                        Flow = PumpWorking.EndOfCurve
                        Dim interpolatedvalue = PumpStation.PumpStationPipingdP.GetInterpolatedValue(PumpWorking.EndOfCurve * PumpWorking.FactorFlowToMDot, 1, True, False, 0)
                        GraphPressure = interpolatedvalue * PumpWorking.FactorDPFromFeet / PumpWorking.HToP
                        FlowsByPump(PumpIndex2).Add(Flow)
                        PressuresByPump(PumpIndex2).Add(GraphPressure)
                        PumpWorking.PumpAtEndOfCurve = True
                      End If
                    End If
                  End If

                  Msg = "  Pump piping dH = " & FormattedNumber(PumpStation.PipingdH(PtCount), PumpStation.PipingdH(PtCount), PumpStation.PipingdH(PtCount), -1) & " feet"
                  Msg = Msg & ", System piping dH = " & FormattedNumber(PumpStation.dEGL(PtCount), PumpStation.dEGL(PtCount), PumpStation.dEGL(PtCount), -1) & " feet"
                  Dim InterpolatedValueInFeet As Single = PumpStation.dEGL(PtCount) * PumpWorking.FactorDPFromFeet 'Factor per PUMP to convert foot back to head/pressure.
                  Msg = Msg & ",  Corrected Pressure/Head = " & FormattedNumber(InterpolatedValueInFeet, InterpolatedValueInFeet, InterpolatedValueInFeet, -1) & " " & Instruction.PressureUnits
                  Instruction.CurveExplanation.Append(vbCr & Msg)
                End If
              Next
          End Select

          ' In series the first pump's values are graphed at the system flow. In parallel the sums
          ' are averaged and the flow is scaled back up. For example, readings of 100, 110 and 120
          ' give 330/3 = 110 at a per-pump flow of 200*3 = 600.
          Select Case ParallelFactor
            Case 0
              GraphPressure = Pressure
              If ShowOnlyUncorrected Then
                GraphCorrectedPressure = CorrectedPressure
              End If
              Flow = SystemFlowInAFT
              GraphPressure = Pressure
            Case 1
              GraphPressure = Pressure / NumberPointsInM
              If ShowOnlyUncorrected Then
                GraphCorrectedPressure = CorrectedPressure / NumberPointsInM
              End If
              Flow = SystemFlowInAFT * PumpWorkingData.Count 'System flow per pump is divided by number of pumps earlier.
              GraphPressure = Pressure / NumberPointsInM
          End Select
          ' The three lists stay aligned by index: AllCorrectedPressures is filled only in
          ' corrected mode, and in that mode it gets exactly one entry for each entry in AllFlows.
          If PtCount <= NumPoints Then
            AllFlows.Add(Flow)
            AllPressures.Add(GraphPressure)
            If ShowOnlyUncorrected Then
              AllCorrectedPressures.Add(GraphCorrectedPressure)
            End If

            Msg = "Graphed Data Point #" & PtCount & " Composite System Flow = " & FormattedNumber(Flow, Flow, Flow, -1)
            Msg = Msg & vbCr & "Graphed Data Point #" & PtCount & " Composite System Pressure/Head = " & FormattedNumber(GraphPressure, GraphPressure, GraphPressure, -1) & " " & Instruction.PressureUnits
            Instruction.CurveExplanation.Append(vbCr & Msg)
            If ShowOnlyUncorrected Then
              Msg = "  Corrected Data Point #" & PtCount & " Composite System Pressure/Head = " & FormattedNumber(GraphCorrectedPressure, GraphCorrectedPressure, GraphCorrectedPressure, -1) & " " & Instruction.PressureUnits
              Instruction.CurveExplanation.Append(vbCr & Msg)
            End If
            Instruction.CurveExplanation.AppendLine()
          End If
        End If
      Next

    Catch ex As Exception
      ' Cancels, solver errors and any other exceptions are logged and swallowed, so execution
      ' always reaches the series building and the junction restoration below.
      WriteLog(ex)
    End Try

    ' The uncorrected composite series is returned only when no correction was requested.
    If GetOkFGlobal = True And ShowOnlyUncorrected = False Then
      If AllFlows.Count > 0 Then
        Dim serieseasy As New AFTSeries(LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGRAPH_INFO, "System Curve", "", "", "", "", "", ""), AllFlows, AllPressures, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
        Series.Add(serieseasy)
      End If
    End If

    ' In corrected mode the composite series uses the corrected pressures. A correction series is
    ' added for each pump that has collected points and ShowCorrection set. Its label includes the
    ' junction number and, when speed is not 1, the speed as a percentage, so 0.9 shows as "@
    ' 90%".
    If ShowOnlyUncorrected = True Then
      If AllFlows.Count > 0 Then
        Dim serieseasy As New AFTSeries(LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGRAPH_INFO, "System Curve", "", "", "", "", "", ""), AllFlows, AllCorrectedPressures, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
        Series.Add(serieseasy)
        For Each PumpTag In FlowsByPump.Keys
          If PumpWorkingData(PumpTag).ShowCorrection Then
            Dim speed = GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).JPump.Speed
            Dim serieseasy2 As New AFTSeries(PumpTypeText & " Correction " & AddParen("J" & GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).Number.ToString() & If(speed <> 1, " @ " & CStr(speed * 100) & "%", ""), False), FlowsByPump(PumpTag), PressuresByPump(PumpTag), Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
            Series.Add(serieseasy2)
          End If
        Next
      End If
    End If

    FormGraphCancel.DisplayStatus("", True)


    'Put back to original: 
    For Each PumpTag In PumpWorkingData.Keys
      GlobalDeclarations.JctObj(PumpWorkingData(PumpTag).PumpIndex).CopyMeFrom(PumpRestorationPoints(PumpTag), 5)
    Next

    For Each ControlValveTag In Instruction.IgnoreControlValveByTag.Keys
      Dim Cvvalveindex = JctIndexFromTag(ControlValveTag)
      GlobalDeclarations.JctObj(Cvvalveindex).CopyMeFrom(ControlValveRestorationPoints(ControlValveTag), 5)
    Next

    ' After the junctions are restored, the internal junction arrays are rebuilt and the solver
    ' error is cleared. The solver is then rerun on the restored model before the output is
    ' unarchived and re-sorted by tag.
    SetupBasicInternalJctArrays()
    SolverError = SolverErrorEnum.NO_ERRORS

    Explanation = ""
    RunSolver(runsolverEnum.runsolverGraph, Ignore, Explanation)
    ComponentData.ScenarioMgr.UnarchiveOutput(1, False)
    SortOutputByTag()
    Return Series
  End Function

#End Region


End Module
