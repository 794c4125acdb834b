' Fills TempArray with one value per tank summary row for a chosen output parameter, taken either
' from the in-memory tank data of JctObj or from a transient output file at a time step.
' GetTankSumOutputVars first settles TimeStep and whether to read a file, from the analysis type
' and its flags. It then picks the row range from Index and, for each row, calls
' GetTankSumJctIndexOrValueFromOutFile to get back a junction number and a value read from the
' file. A positive junction number makes the row use that junction's tank data; otherwise the
' returned value is used. Results are scaled or converted to Units unless ConvertUnits is False,
' and rows with no value get the flag from GetSpecialOutputFlags(3, False).
Option Strict Off
Option Explicit On
Partial Module SolveMod
    ''' <summary>
    ''' Resolves one valve summary row to either a junction index (JctIndex &gt; 0) or a value
    ''' already read (TransValue, with JctIndex left at 0 or -1). Index = -1 selects the
    ''' multi-scenario table MSValveSumOutput; any other Index uses RowValveIndex.
    ''' </summary>
    Private Sub GetValveSumJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowValveIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Integer, ByRef TransValue As Double)

        Dim TransFileIndex As Integer
        Dim ValveNumber As Integer
        Dim TransFileObjectNumber As Integer
        Dim TempObjType As TransObjTypeEnum

        ' In multi-scenario mode the row already carries its file object index and which scenario
        ' output file to use, so no tag lookup is needed later.
        If Index = -1 Then
            JctIndex = Math.Abs(MSValveSumOutput(OutputRow))
            TransFileIndex = MSValveSumOutput.ObjTypeIndex(OutputRow)
            ValveNumber = MSOutputTransFileIndex(MSValveSumOutput.MSOutScenIndex(OutputRow))
        Else
            ' The sign of the RowValveIndex entry carries through to the object number used to
            ' find the valve in the file. For example, an entry of -4 gives JctIndex 4 and the
            ' negated Number of JctObj(4).
            If RowValveIndex(OutputRow) > 0 Then
                JctIndex = RowValveIndex(OutputRow)
                TransFileObjectNumber = 1 * JctObj(JctIndex).Number
            Else
                JctIndex = Math.Abs(RowValveIndex(OutputRow))
                TransFileObjectNumber = -1 * JctObj(JctIndex).Number
            End If
        End If
        ' A zero JctIndex means the row names no valve, so the flag value is returned at the end.
        If JctIndex > 0 Then
            If GetDataFromTransientFile Then
                ' Outside multi-scenario mode the file is chosen here. The current scenario's own
                ' output file is used if it is open. Otherwise the main TransOutFile is used, and
                ' if that is closed as well, ValveNumber becomes -1.
                If Index >= 0 Then
                    ValveNumber = GetCurrentScenarioTransOutFileIndex()
                    If ValveNumber > 0 Then
                        If MSOutputTransFile(ValveNumber).FileIsOpen Then
                            TempObjType = TransObjTypeEnum.TransObjTypeValve
                            TransFileIndex = GetTransFileIndexFromTag(ValveNumber, TempObjType, TransFileObjectNumber, 0)
                        Else
                            ' A closed scenario file falls back to the main TransOutFile below.
                            ValveNumber = 0
                        End If
                    End If
                    If ValveNumber = 0 Then
                        If TransOutFile.FileIsOpen Then
                            TempObjType = TransObjTypeEnum.TransObjTypeValve
                            TransFileIndex = GetTransFileIndexFromTag(0, TempObjType, TransFileObjectNumber, 0)
                        Else
                            ValveNumber = -1
                        End If
                    End If
                End If
                ' ValveNumber now selects the source: 0 means TransOutFile, a positive value means
                ' a scenario file, and -1 means no open file, which gives the flag value.
                If ValveNumber = 0 Then
                    TransValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeValve, TransFileIndex, OutType, 0, TimeStep, "None", True, 0)
                ElseIf ValveNumber > 0 Then
                    TransValue = MSOutputTransFile(ValveNumber).GetSingleValue(TransObjTypeEnum.TransObjTypeValve, TransFileIndex, OutType, 0, TimeStep, "None", True, 0)
                Else
                    TransValue = GetSpecialOutputFlags(3, False)
                End If
                ' Clearing JctIndex tells the caller to use TransValue instead of reading the
                ' junction object.
                JctIndex = 0
            Else
                TransValue = 0.0#
                If Index = -1 Then
                    ' Multi-scenario rows are mapped to the junction index of that object in the
                    ' current scenario.
                    JctIndex = Math.Abs(MSValveSumOutput.CurrentScenarioObjIndex(OutputRow))
                    If ValveSumOutputParams(OutType).TextOnlyOutput Then
                        ' Text-only parameters cannot be read from another scenario's objects, so
                        ' JctIndex = -1 makes the caller take TransValue, which is 0, for that
                        ' row.
                        If MSValveSumOutput.ScenIndex(OutputRow) <> ScenarioMgr.CurrentNumber Then JctIndex = -1
                    End If
                End If
            End If
        Else
            TransValue = GetSpecialOutputFlags(3, False)
            JctIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Index &gt; 0 fills only the row with that number, Index = -1 fills every multi-scenario row,
    ''' and any other Index fills rows 1 to NumDataObjs. Only the entries in that range of TempArray
    ''' are written. TimeStep and ConvertUnits are read and may be changed here.
    ''' </summary>
    Friend Sub GetTankSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowTankIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False)

        Dim G() As Double
        Dim StartPos As Integer
        Dim StopPos As Integer
        Dim Factor As Single
        Dim TankIndex As Integer
        Dim TransValue As Double
        Dim JunctionNumber As Integer
        Dim GetOutputFromTransientFile As Boolean

        GetOutputFromTransientFile = UseOutputFile

        ' For steady and waterhammer analyses, a file is only read at step 0, and only for
        ' multi-scenario output with UseOutputFile set. Every other case forces TimeStep to -1,
        ' which means no step.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Index = -1 Then 'MSI
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                TimeStep = -1
            End If
        Else
            ' Any other analysis type defaults to the step currently shown in FORMOutput when a
            ' file is wanted. Any step of 0 or more switches to reading the transient file, even
            ' when UseOutputFile is False.
            If TimeStep = -1 And UseOutputFile Then TimeStep = FORMOutput.CurrentStep
            If TimeStep >= 0 Then GetOutputFromTransientFile = True
        End If

        If Index > 0 Then 'Landscape output
            StartPos = Index
            StopPos = Index
        ElseIf Index = -1 Then
            ' For example, with 5 items in MSTankSumOutput, rows 1 to 5 are filled.
            StartPos = 1
            StopPos = MSTankSumOutput.NumItems
        Else
            StartPos = 1
            StopPos = NumDataObjs
        End If

        'see if we need to convert from internal units (feet, Ft^3, lbm)
        If Not ConvertUnits Then Factor = 1.0!

        Select Case OutType

            Case OutputUnknownParamEnum.OutputTankStageFt
                If ConvertUnits Then Factor = Convert_From_Feet(Units)

                ' The loops in every branch below share one pattern. A positive JunctionNumber
                ' reads the live tank. Otherwise a file value above the GetSpecialOutputFlags(0,
                ' True) threshold is scaled, and anything else is copied as read.
                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)

                    If JunctionNumber > 0 Then

                        ' Infinite tanks have no stage value here, so they get the flag value.
                        If JctObj(JunctionNumber).JTank.TankType = TankTypeEnum.InfiniteTank Then
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        Else
                            TempArray(TankIndex) = Factor * JctObj(JunctionNumber).JTank.LiquidHeightFt(LiqLevelEnum.LiqLevelInitial)
                        End If

                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            ' Values at or below the threshold are copied as read, so they are
                            ' never multiplied by Factor.
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex

            Case OutputUnknownParamEnum.OutputTankElev_Ft  ' Elev

                If ConvertUnits Then Factor = Convert_From_Feet(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then
                        TempArray(TankIndex) = Factor * JctObj(JunctionNumber).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex

            ' Pressure does not use Factor. ConvertPressure works from psia to Units.
            Case OutputUnknownParamEnum.OutputTankDispPressHGL

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then
                        ' The live branch reads the surface pressure of the tank itself, not a
                        ' pressure derived from the junction.
                        TempArray(TankIndex) = JctObj(JunctionNumber).JTank.SurfacePressureSolver 'stored in psia
                        If ConvertUnits Then TempArray(TankIndex) = ConvertPressure(TempArray(TankIndex), "psia", Units, -1)
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = TransValue
                            If ConvertUnits Then TempArray(TankIndex) = ConvertPressure(TempArray(TankIndex), "psia", Units, -1)
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex

            ' Temperature also does not use Factor. ConvertTemperature is given an empty source
            ' unit.
            Case OutputUnknownParamEnum.OutputJctTemperature

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then
                        TempArray(TankIndex) = JctObj(JunctionNumber).JTank.TemperatureSolver 'stored in deg F
                        If ConvertUnits Then TempArray(TankIndex) = ConvertTemperature(TempArray(TankIndex), "", Units)
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = TransValue
                            If ConvertUnits Then TempArray(TankIndex) = ConvertTemperature(TempArray(TankIndex), "", Units)
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex

            Case OutputUnknownParamEnum.OutputTankGasVolFt3

                If ConvertUnits Then Factor = Convert_From_Feet_Cubed(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then

                        ' Gas volume exists only for closed tanks, and every other tank type is
                        ' flagged.
                        If JctObj(JunctionNumber).JTank.TankType <> TankTypeEnum.ClosedTank Then
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        Else
                            TempArray(TankIndex) = Factor * JctObj(JunctionNumber).JTank.LastGasVolumeFt3
                        End If

                    Else

                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If

                    End If

                Next TankIndex
            Case OutputUnknownParamEnum.OutputTankLiqVolFt3

                If ConvertUnits Then Factor = Convert_From_Feet_Cubed(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then
                        ' Infinite tanks are flagged. Every other tank type reports its last
                        ' liquid volume.
                        If JctObj(JunctionNumber).JTank.TankType = TankTypeEnum.InfiniteTank Then
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        Else
                            TempArray(TankIndex) = Factor * JctObj(JunctionNumber).JTank.LastLiquidVolumeFt3
                        End If
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex
            Case OutputUnknownParamEnum.OutputTankLiqMass

                If ConvertUnits Then Factor = Convert_From_lbm(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then

                        If JctObj(JunctionNumber).JTank.TankType = TankTypeEnum.InfiniteTank Then
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        Else
                            With JctObj(JunctionNumber).JTank
                                ' Liquid mass is computed as last liquid volume times TankDensity,
                                ' then scaled.
                                TempArray(TankIndex) = Factor * .LastLiquidVolumeFt3 * .TankDensity
                            End With
                        End If

                    Else

                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If

                Next TankIndex

            Case OutputUnknownParamEnum.OutputTankGasMass

                If ConvertUnits Then Factor = Convert_From_lbm(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then

                        If JctObj(JunctionNumber).JTank.TankType = TankTypeEnum.InfiniteTank Then
                            ' Both branches give the flag value, so live data never gives a gas
                            ' mass. Only values read from a file can appear for this output.
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        Else
                            ' No tank keeps its gas mass, so the row is not available either.
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        End If

                    Else

                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex
            Case OutputUnknownParamEnum.OutputTankQinAV  'Avg flow

                If ConvertUnits Then Factor = Convert_From_CFS(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then
                        ' The flow imbalance is negated and reported as inflow. For example, an
                        ' imbalance of -2 gives 2 × Factor.
                        TempArray(TankIndex) = -Factor * FlowImbalance(JunctionNumber, 0, False)
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex

            Case OutputUnknownParamEnum.OutputTankMdotIn  'Mdot avg

                If ConvertUnits Then Factor = Convert_from_lbm_s(Units, -1, -1, -1)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    If JunctionNumber > 0 Then
                        ' This works like the volumetric case but uses mass imbalance, selected by
                        ' the second argument of 1.
                        TempArray(TankIndex) = -Factor * FlowImbalance(JunctionNumber, 1, False)
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then

                            ' In multi-scenario display, a row from another scenario shown in
                            ' standard or normal flow units is flagged rather than scaled.
                            If ComponentData.OutputData.MultiScenDisplay = 1 Then 'MSI
                                If MSOutputScenarioIndex(MSTankSumOutput.MSOutScenIndex(TankIndex)) <> ScenarioMgr.CurrentNumber Then
                                    If IsStdNormFlow(Units) Then
                                        TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                                    Else
                                        TempArray(TankIndex) = Factor * TransValue
                                    End If
                                Else
                                    TempArray(TankIndex) = Factor * TransValue
                                End If
                            Else
                                TempArray(TankIndex) = Factor * TransValue
                            End If
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If
                Next TankIndex
            Case OutputUnknownParamEnum.OutputTankVtotal  'Vtotal

                If ConvertUnits Then Factor = Convert_From_Feet_Cubed(Units)

                ' G, indexed by junction, is filled only for a live (not file) transient analysis
                ' of this type, at a step other than 0 and with Index ≥ 0. In every other case G
                ' stays Nothing.
                If Not GetOutputFromTransientFile And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And TimeStep <> 0 And Index >= 0 Then
                    ReDim G(MaxJctIndex)
                    GetJctOutputVars(G, 56, "", Index, False, -1, False, 3, True)
                End If

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    ' Steady analyses always flag this output. A transient at step 0 always
                    ' reports 0.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(TankIndex) = 0.0#
                        Else
                            If JunctionNumber > 0 Then
                                ' When G was never filled, for example in multi-scenario mode,
                                ' live rows get the flag value.
                                If G Is Nothing Then
                                    TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                                ElseIf G(JunctionNumber) > GetSpecialOutputFlags(0, True) Then
                                    TempArray(TankIndex) = Factor * G(JunctionNumber)
                                End If
                            Else
                                If TransValue > GetSpecialOutputFlags(0, True) Then
                                    TempArray(TankIndex) = Factor * TransValue
                                Else
                                    TempArray(TankIndex) = TransValue
                                End If
                            End If
                        End If
                    End If
                Next TankIndex
            Case OutputUnknownParamEnum.OutputTankMtotal  'Mtotal

                If ConvertUnits Then Factor = Convert_From_lbm(Units)

                ' Mtotal is filled the same way as Vtotal, with G built from the junction output
                ' selected by 55 instead of 56.
                If Not GetOutputFromTransientFile And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And TimeStep <> 0 And Index >= 0 Then
                    ReDim G(MaxJctIndex)
                    GetJctOutputVars(G, 55, "", Index, False, -1, False, 3, True)
                End If

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)
                    ' As with Vtotal, a steady analysis flags the row, step 0 gives 0, and later
                    ' steps read G or the file value.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(TankIndex) = 0.0#
                        Else
                            If JunctionNumber > 0 Then
                                If G Is Nothing Then
                                    TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                                ElseIf G(JunctionNumber) > GetSpecialOutputFlags(0, True) Then
                                    TempArray(TankIndex) = Factor * G(JunctionNumber)
                                End If
                            Else
                                If TransValue > GetSpecialOutputFlags(0, True) Then
                                    TempArray(TankIndex) = Factor * TransValue
                                Else
                                    TempArray(TankIndex) = TransValue
                                End If
                            End If
                        End If
                    End If
                Next TankIndex
            Case OutputUnknownParamEnum.OutputTankVgas

                If ConvertUnits Then Factor = Convert_From_Feet_Cubed(Units)

                For TankIndex = StartPos To StopPos

                    GetTankSumJctIndexOrValueFromOutFile(Index, TankIndex, RowTankIndex, OutType, TimeStep, GetOutputFromTransientFile, JunctionNumber, TransValue)

                    If JunctionNumber > 0 Then
                        ' Only closed tanks have a gas volume, so every other tank type is
                        ' flagged.
                        If JctObj(JunctionNumber).JTank.TankType <> TankTypeEnum.ClosedTank Then
                            TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                        Else
                            ' Tanks with known heat and volume report TransientVolume. Every other
                            ' thermodynamic type reports InitialTankVolumeSolver.
                            If JctObj(JunctionNumber).JTank.FiniteTankThermodynamics = Tank.FiniteTankThermodynamicType.KnownHeatAndVolume Then
                                TempArray(TankIndex) = Factor * JctObj(JunctionNumber).JTank.TransientVolume
                            Else
                                TempArray(TankIndex) = Factor * JctObj(JunctionNumber).JTank.InitialTankVolumeSolver
                            End If
                        End If
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(TankIndex) = Factor * TransValue
                        Else
                            TempArray(TankIndex) = TransValue
                        End If
                    End If

                Next TankIndex

            ' Any output type not handled above fills every row in range with the flag value.
            Case Else
                For TankIndex = StartPos To StopPos
                    TempArray(TankIndex) = GetSpecialOutputFlags(3, False)
                Next TankIndex
        End Select


    End Sub

End Module
