''' <summary>
''' The model's component data: the count of each component type and the scenarios.
''' </summary>
Friend Module ComponentData

    ''' <summary>How many junctions of each junction type code (1-29) the model holds; the output object kinds above (objtypesEnum) are never counted and read 0.</summary>
    Friend NumberOfComponentTypes(objtypesEnum.objtypeValveTransient) As Integer

    Friend ScenarioMgr As New ScenarioManager

    Friend SystemData As New SystemDataStruct
    Friend SolutionData As New SolutionData_Cls
    Friend ParameterData As New ParameterData_Cls
    Friend OutputData As New OutputData_Cls
    Friend TransientControl As New TransientControl_Cls
    Friend GeneralPref As New GeneralPref_Cls
    ''' <summary>The workspace groups (general groups carry a fluid, see FluidGroup_Form).</summary>
    Friend WkspGroups As New GroupManager

    ' The junctions of one type, 1 to NumberOfComponentTypes(code): the same objects as in JctObj.
    Friend JctTank() As JunctionCommon = {}
    Friend JctJetPump() As JunctionCommon = {}
    Friend JctControlValve() As JunctionCommon = {}
    Friend JctReliefValve() As JunctionCommon = {}
    Friend JctHeatExch() As JunctionCommon = {}

    ''' <summary>The junction type codes (JunctionCommon.JctType).</summary>
    Friend Enum jcttypeEnum
        jcttypeBranch = 1
        jcttypeTank = 2
        jcttypeReservoir = 3            ' the assigned-flow junction: FindKnownFlowInLeg gives its flow to the leg it ends
        jcttypeElbow = 6
        jcttypeTeeWye = 7
        jcttypeFCV = 9
        jcttypeHxer = 15
        jcttypeSpray = 16
        jcttypePump = 17
        jcttypeJetPump = 18
        jcttypeReliefValve = 21
        jcttypeWeir = 28
        jcttypeDiffuserSimple = 0
        jcttypeVent = 0
        jcttypeMovingLeg = 3
        jcttypeValveEnterOnlyWye = 7
        jcttypeWye = 7
    End Enum

    ''' <summary>The junction type codes, as the component classes name them.</summary>
    Friend Enum ComponentTypeENUM
        compTypeTANK = 2
        CTypeTank = 2
        CTypePump = 17
    End Enum

    ''' <summary>SystemData.VariableProperties: 0 constant properties, 1 variable, 2 and 3 with heat transfer.</summary>
    Friend Enum VariablePropertyFlag
        vpNone = 0
    End Enum

    ''' <summary>TransientControl.DifferenceMethod: 1 iterates each time step until finite tanks converge.</summary>
    Friend Enum CalcMethodEnum
        calcMethodSlow = 1
    End Enum

    ''' <summary>The name of a junction type, by its code.</summary>
    Friend Function JunctionTypeText(ByVal JctType As Integer) As String
        Select Case JctType
            Case 1 : Return "Branch"
            Case 2 : Return "Reservoir"
            Case 3 : Return "Assigned Flow"
            Case 4 : Return "Assigned Pressure"
            Case 6 : Return "Elbow"
            Case 7 : Return "Tee/Wye"
            Case 8 : Return "Valve"
            Case 9 : Return "Control Valve"
            Case 10 : Return "Check Valve"
            Case 12 : Return "Orifice"
            Case 15 : Return "Heat Exchanger"
            Case 16 : Return "Spray Discharge"
            Case 17 : Return "Pump"
            Case 18 : Return "Jet Pump"
            Case 19 : Return "Volume Balance"
            Case 21 : Return "Relief Valve"
            Case 27 : Return "Three-Way Valve"
            Case 28 : Return "Weir"
            Case Else : Return "Junction"
        End Select
    End Function

    ''' <summary>True when the transient module is on, so transient inputs and checks are offered.</summary>
    Friend Function ShowTransientFeatures() As Boolean
        Return XTSEnabled
    End Function

    ''' <summary>True when cost data is shown in full: with an automated sizing module.</summary>
    Friend Function ShowFullCostInfo() As Boolean
        Return IsAutomatedSizingUsedAny()
    End Function

    ''' <summary>
    ''' Counts the junctions of each type code into NumberOfComponentTypes and rebuilds the
    ''' per-type lists (JctTank(), JctPump(), …) from JctObj(1 to MaxJctIndex).
    ''' </summary>
    Friend Sub SetComponentTypeLists()
        Array.Clear(NumberOfComponentTypes, 0, NumberOfComponentTypes.Length)
        For i As Integer = 1 To MaxJctIndex
            Dim Code As Integer = JctObj(i).JctType
            If Code >= 0 And Code <= NumberOfComponentTypes.GetUpperBound(0) Then NumberOfComponentTypes(Code) += 1
        Next
        JctTank = JunctionsOfType(2)
        JctPressureKnown = JunctionsOfType(4)
        JctControlValve = JunctionsOfType(9)
        JctHeatExch = JunctionsOfType(15)
        JctPump = JunctionsOfType(17)
        JctJetPump = JunctionsOfType(18)
        JctReliefValve = JunctionsOfType(21)
        JctVolBal = JunctionsOfType(19)
    End Sub

    ''' <summary>The junctions of one type code, as a 1-based array (slot 0 empty).</summary>
    Private Function JunctionsOfType(ByVal Code As Integer) As JunctionCommon()
        Dim List As New List(Of JunctionCommon) From {Nothing}
        For i As Integer = 1 To MaxJctIndex
            If JctObj(i).JctType = Code Then List.Add(JctObj(i))
        Next
        Return List.ToArray()
    End Function

    ''' <summary>
    ''' The open databases, 1-based: DatabaseObj(0) stands for the global data and a fluid's
    ''' DBSourceNum picks the database it was loaded from.
    ''' </summary>
    Friend DatabaseObj(0) As Database_Cls

    ''' <summary>The solids library, 1 to NumSolidsObjs (Fluid.ResetSolidObj copies one into a fluid).</summary>
    Friend SolidsObj(0) As Solid
    Friend NumSolidsObjs As Integer

    ''' <summary>The junction type code (1 to 29) whose type name is Name; 0 when Name is no type name.</summary>
    Friend Function GetJctTypeFromName(ByVal Name As String) As Integer
        For JctType As Integer = 1 To 29
            If String.Equals(JunctionTypeText(JctType), Trim(Name), StringComparison.OrdinalIgnoreCase) Then Return JctType
        Next
        Return 0
    End Function

    ''' <summary>Loss model of a valve's Cv/Kv data (LossType): the common loss type codes, 7 for Kv.</summary>
    Friend Enum lossTypeEnum
        CvLoss = 0
        KvLoss = 7
    End Enum

    ''' <summary>How a cost is shown (cost report UnitStyle): 0 as a plain number; other styles scale it.</summary>
    Friend Enum unitstyleEnum
        unitstyleNumeric = 0
    End Enum

    ''' <summary>
    ''' True when the model has pipes and junctions and every one is defined as far as the
    ''' connections go: each pipe has a length, a diameter and a junction at both ends, and each
    ''' junction has at least one pipe.
    ''' </summary>
    Friend Function AutoDefineAll() As Boolean
        Dim i As Integer
        If MaxPipeIndex < 1 Or MaxJctIndex < 1 Then Return False
        For i = 1 To MaxPipeIndex
            With PipeObj(i)
                If .Length <= 0 Or .Diameter <= 0 Then Return False
                If .UpstreamJctIndex < 1 Or .DownstreamJctIndex < 1 Then Return False
            End With
        Next i
        For i = 1 To MaxJctIndex
            If JctObj(i).NumberOfPipes < 1 Then Return False
        Next i
        Return True
    End Function


    ''' <summary>The custom components, 1 to NumCustomJcts (index 0 unused).</summary>
    Friend CustomJctObj() As CustomJct = {Nothing}
    Friend NumCustomJcts As Integer

    ''' <summary>Index in CustomJctObj of the component named Name (case-insensitive); 0 when there is none.</summary>
    Friend Function GetCustomCompIndex(ByVal Name As String) As Integer
        If EmptyString(Name) Then Return 0
        For i As Integer = 1 To NumCustomJcts
            If CustomJctObj(i) IsNot Nothing AndAlso String.Equals(CustomJctObj(i).CustomName.Trim, Name.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Saves junction JctObj(JctIndex) as the custom component Name of library DBCol: a new entry
    ''' (ReplaceIndex 0) or in place of entry ReplaceIndex. The raw data sets of the model that the
    ''' junction's record names go with it. CustomIndex returns the entry's index.
    ''' </summary>
    Friend Sub AddCustomCompData(ByVal DBCol As Integer, ByVal JctIndex As Integer, ByVal Name As String, ByVal ReplaceIndex As Integer, ByRef CustomIndex As Integer)
        Dim Comp As New CustomJct
        With Comp
            .JctType = JctObj(JctIndex).JctType
            .CustomName = Name
            .DBSourceNum = DBCol
            .JctData = JctObj(JctIndex).BuildData(True)
            Dim Slot As Integer = 0
            For k As Integer = 1 To RawDataManager.NumDataSets
                If RawDataManager(k).RefKey.Length > 0 AndAlso Array.IndexOf(.JctData.Split(","c), RawDataManager(k).RefKey) >= 0 Then
                    Slot += 1
                    .SetRawData(Slot, RawDataManager(k))
                End If
            Next
        End With
        If ReplaceIndex >= 1 And ReplaceIndex <= NumCustomJcts Then
            CustomIndex = ReplaceIndex
        Else
            NumCustomJcts += 1
            ReDim Preserve CustomJctObj(NumCustomJcts)
            CustomIndex = NumCustomJcts
        End If
        CustomJctObj(CustomIndex) = Comp
    End Sub

    ''' <summary>
    ''' Gives the junctions JctIndexes(1 to NumJcts) the data of custom component CustomIndex: each
    ''' takes the component's record; with KeepConnections it keeps its own number, name, elevation
    ''' and pipes. Each junction then names the component (CustomName), unless CustomIsTemporary
    ''' (an entry about to be removed again), when the caller sets the names.
    ''' </summary>
    Friend Sub UpdateCustomJcts(ByVal CustomIndex As Integer, ByVal NumJcts As Integer, ByVal JctIndexes() As Integer,
                                ByVal CustomIsTemporary As Boolean, ByVal KeepConnections As Boolean)
        If CustomIndex < 1 Or CustomIndex > NumCustomJcts Then Exit Sub
        Dim Comp As CustomJct = CustomJctObj(CustomIndex)
        For j As Integer = 1 To NumJcts
            Dim Jct As JunctionCommon = JctObj(JctIndexes(j))
            Dim Number As Integer = Jct.Number, Name As String = Jct.Name
            Dim Elevation As Single = Jct.Elevation, ElevationUnits As String = Jct.ElevationUnits
            Dim NumPipes As Integer = Jct.NumberOfPipes
            Dim Pipes(NumPipes) As Integer
            For k As Integer = 1 To NumPipes
                Pipes(k) = Jct.PipeNumber(k)
            Next
            Dim ErrFlag As Integer
            Jct.JctIndex = JctIndexes(j)
            Jct.ParseData(Comp.JctData, ErrFlag, True)
            If KeepConnections Then
                Jct.Number = Number
                Jct.Name = Name
                Jct.Elevation = Elevation
                Jct.ElevationUnits = ElevationUnits
                Jct.NumberOfPipes = NumPipes
                For k As Integer = 1 To NumPipes
                    Jct.PipeNumber(k) = Pipes(k)
                Next
            End If
            If Not CustomIsTemporary Then Jct.CustomName = Comp.CustomName
            For k As Integer = 1 To Comp.NumRawDataSets
                If Comp.IsThereRawData(k) Then SetRawData(Comp.GetRawData(k), 1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keeps DataSet among the model's raw data sets under its name (RefKey); Mode 1 adds it or
    ''' replaces the set of that name.
    ''' </summary>
    Friend Sub SetRawData(ByVal DataSet As RawDataSet, ByVal Mode As Integer)
        If DataSet Is Nothing OrElse EmptyString(DataSet.RefKey) Then Exit Sub
        RawDataManager.AddDataSet(DataSet.RefKey, DataSet)
    End Sub

    ''' <summary>
    ''' Lists the libraries custom components can go into, each entry standing for its number: the
    ''' model's own component library (1). Category (junction kind) and EditableOnly do not narrow
    ''' it, as it is the one library and it can be edited.
    ''' </summary>
    Friend Sub LoadUserEngDBCombo(ByVal Combo As AFTComboBox, ByVal Category As Integer, ByVal EditableOnly As Boolean)
        Combo.BindStart()
        Combo.AFTListAdd("Model Component Library", 1)
        Combo.BindEnd()
    End Sub

    ''' <summary>
    ''' Makes JctObj(JctIndex) a new junction of type JctType named Name (0 is the scratch junction
    ''' the dialogs copy through; it is a temporary object); NewIndex returns JctIndex. With
    ''' RefreshWorkspace the workspace list is filled again.
    ''' </summary>
    Friend Sub CreateJctObject(ByVal Name As String, ByVal JctIndex As Integer, ByVal JctType As Integer, ByVal RefreshWorkspace As Boolean, ByRef NewIndex As Integer)
        If JctIndex > JctObj.GetUpperBound(0) Then ReDim Preserve JctObj(JctIndex)
        JctObj(JctIndex) = New JunctionCommon With {.Name = Name, .ThisIsATempObj = (JctIndex = 0)}
        JctObj(JctIndex).JctIndex = JctIndex
        JctObj(JctIndex).InitializeJctType(JctType)
        NewIndex = JctIndex
        If RefreshWorkspace And FORMWorkspace IsNot Nothing Then FORMWorkspace.FillObjectList()
    End Sub

    ''' <summary>
    ''' Empties junction JctIndex: a fresh junction object takes its place (the scratch junction 0,
    ''' or any junction with KeepSlot), else it is taken out of JctObj and the later ones move down.
    ''' RemovedIndex returns JctIndex. With RefreshWorkspace the workspace list is filled again.
    ''' </summary>
    Friend Sub DestroyJctObject(ByVal JctIndex As Integer, ByVal RefreshWorkspace As Boolean, ByRef RemovedIndex As Integer, ByVal KeepSlot As Boolean)
        If JctIndex < 0 Or JctIndex > JctObj.GetUpperBound(0) Then Exit Sub
        If KeepSlot Or JctIndex = 0 Then
            JctObj(JctIndex) = New JunctionCommon With {.ThisIsATempObj = (JctIndex = 0)}
            JctObj(JctIndex).JctIndex = JctIndex
        Else
            For i As Integer = JctIndex To MaxJctIndex - 1
                JctObj(i) = JctObj(i + 1)
                JctObj(i).JctIndex = i
            Next
            If MaxJctIndex >= JctIndex Then MaxJctIndex -= 1
            ReDim Preserve JctObj(Math.Max(MaxJctIndex, 0))
        End If
        RemovedIndex = JctIndex
        If RefreshWorkspace And FORMWorkspace IsNot Nothing Then FORMWorkspace.FillObjectList()
    End Sub

    ''' <summary>The design alert sets that pipes and junctions refer to.</summary>
    Friend DesignAlertMgr As New DesignAlertManager
    ''' <summary>The raw data sets (curves, tables) that junctions name by file name.</summary>
    Friend RawDataManager As New RawDataMgr
    ''' <summary>The distinct pipe kinds of the cost report (made by the cost set-up).</summary>
    Friend UniquePipeSet As New UniquePipeManager

    ''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
    Friend Enum FTypeEnum
        elemtypeValve = 8
        elemtypeControlValve = 9
        elemtypeCheckValve = 10
        elemtypeHeatExchanger = 15
        elemtypePump = 17
        elemtypeReliefValve = 21
        elemtypeThreeWayValve = 27
    End Enum

    ''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
    Friend Enum JunctionComponentEnum
        compDeadEnd = 0
        compHeaderBegin = 0
        compHeaderEnd = 0
        compSidewallRiserConstantElevation = 0
        compTakeOff = 0
        compSingleBranch = 1
        compReferencePressure = 4
        compControlValve = 9
        compCheckValve = 10
    End Enum

    ''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
    Friend Enum iComponentTypes
        iPump = 17
    End Enum

    ''' <summary>
    ''' Kinds of model objects and output tables (pipes, junctions, summaries, transient tables:
    ''' 30 and up), and junction kinds named by their type code (tank 2, control valve 9, spray 16,
    ''' pump 17, diversion/three-way valve 27), so that NumberOfComponentTypes takes them.
    ''' </summary>
    Friend Enum objtypesEnum
        objtypeReservoir = 2
        objtypeTank = 2
        objtypeCV = 9
        objtypeSPRAY = 16
        objtypePump = 17
        objtypeDiversion = 27
        objtypePipe = 30
        objtypeJct = 31
        objtypeJunction = 31
        objtypeBoth = 32
        objtypeAddLoss = 33
        objtypeCOMMENT = 34
        objtypeCalibDifferenceOutput = 35
        objtypeCostReport = 36
        objtypeDemand = 37
        objtypeForceSet = 38
        objtypeForceSummary = 39
        objtypeHexSummary = 40
        objtypeHexTransient = 41
        objtypeJctTransient = 42
        objtypePipeHTOutput = 43
        objtypePipeInternal = 44
        objtypePipeJctAnnotation = 45
        objtypePipeOptOutput = 46
        objtypePipeRangeSet = 47
        objtypePipeTransient = 48
        objtypePumpSummary = 49
        objtypePumpTransient = 50
        objtypeSlurryOutput = 51
        objtypeSlurryTransOutput = 52
        objtypeSlurryTransient = 53
        objtypeSummaryTables = 54
        objtypeSurgeAnalysis = 55
        objtypeTableLookup = 56
        objtypeTankSummary = 57
        objtypeTankTransient = 58
        objtypeValveSummary = 59
        objtypeValveTransient = 60
    End Enum

    ''' <summary>Fittings' K method (SystemData.ATKFMethod): 0 not chosen yet (the first run picks the improved one), 1 the original, 2 the improved method.</summary>
    Friend Enum ATKFMethodEnum
        atkfUndefined = 0
        atkfOriginal = 1
        atkfImproved = 2
    End Enum

    ''' <summary>ParameterData.PressureType: 0 pressures entered and shown as heads, 1 as pressures.</summary>
    Friend Enum PressureTypes
        PressurePSF = 0
        PressurePSI = 1
        TYPE_HGL = 0
        TYPE_PRESSURE = 1
    End Enum

    ''' <summary>
    ''' Pipe pressure codes. As MaxMinPipePress ranges: p1/p2 the static pressure at the inlet
    ''' and outlet, pPMAX/pPMIN the highest and lowest along the pipe. As pipe output parameter IDs
    ''' (openOutputParameters): pP1 the inlet HGL, pP1a the inlet stagnation pressure, pDP the
    ''' total pressure drop.
    ''' </summary>
    Friend Enum PipeParamNum
        p1 = 1
        p2 = 2
        pPMAX = 5
        pPMIN = 6
        pP1a = 11
        pDP = 22
        pP1 = 27
    End Enum

    ''' <summary>One column of a results table: the parameter's ID, the grid column it went to (0 none) and its units.</summary>
    Friend Structure OutputDisplayStruct
        Friend ParamID As Integer
        Friend GridColumn As Integer
        Friend OutputDisplayUnits As String
    End Structure

    ' The output parameter tables, 1-based (element 0 unused): steady and transient pipe and
    ' junction tables, sized pipes, the pump/valve/heat exchanger/tank summaries and their
    ' transient twins, the cost report, pipe heat transfer, slurry, and the workspace labels.
    Friend PipeOutputParams() As OutputParameter = {}
    Friend JctOutputParams() As OutputParameter = {}
    Friend PipeTransOutputParams() As OutputParameter = {}
    Friend JctTransOutputParams() As OutputParameter = {}
    Friend PipeOptOutputParams() As OutputParameter = {}
    Friend PumpSumOutputParams() As OutputParameter = {}
    Friend PumpTransSumOutputParams() As OutputParameter = {}
    Friend ValveSumOutputParams() As OutputParameter = {}
    Friend ValveTransSumOutputParams() As OutputParameter = {}
    Friend HexSumOutputParams() As OutputParameter = {}
    Friend HexTransSumOutputParams() As OutputParameter = {}
    Friend TankSumOutputParams() As OutputParameter = {}
    Friend TankTransSumOutputParams() As OutputParameter = {}
    Friend CostReportOutputParams() As OutputParameter = {}
    Friend PipeHTOutputParams() As OutputParameter = {}
    Friend SlurryOutputParams() As OutputParameter = {}
    Friend SlurryTransOutputParams() As OutputParameter = {}
    Friend PipeSpecialParams() As OutputParameter = {}
    Friend JctSpecialParams() As OutputParameter = {}
    ''' <summary>Force set summary and pipe internal tables: named by the lookups, never built (empty).</summary>
    Friend ForceSumOutputParams() As OutputParameter = {}
    Friend PipeInternalParams() As OutputParameter = {}

    ''' <summary>A junction delta: a difference of one junction parameter (DeltaType, a junction output ID) between two junctions, in JctDeltaUnits. UpJct and DownJct are junction numbers, positive for the inlet side and negative for the outlet.</summary>
    Friend Structure JctDeltaStruct
        Friend DeltaType As Integer
        Friend JctDeltaUnits As String
        Friend UpJct As Integer
        Friend DownJct As Integer
    End Structure

    ''' <summary>The junction deltas of the Junction Deltas table, 1 to NumJctDeltas.</summary>
    Friend JctDeltas() As JctDeltaStruct = {}
    Friend NumJctDeltas As Integer

    ''' <summary>The assigned pressure junctions (type 4), 1 to NumberOfComponentTypes(4): the same objects as in JctObj.</summary>
    Friend JctPressureKnown() As JunctionCommon = {}

    ''' <summary>
    ''' Loss models (LossType) of the loss-type junctions by what FindKFactor does with them: 0 Cv,
    ''' 1 K and 7 Kv, each the constant K that SetJctLossData puts in JctConstant(j, 0); 2 a K
    ''' summed from flow-dependent terms; 3, 5 and 8 a curve of the loss against flow (as
    ''' SetupJctVarLoss sets their constants up, Case 3, 5, 8); 4 the heat exchanger tube model.
    ''' </summary>
    Friend Enum kLossTypeEnum
        Constant = 0
        VaporHead = 0
        linear4 = 1
        FlowCurve = 3
        Linear = 5
        CurveFit = 8
        varkSumma = 2
        HeatExchanger = 4
        density = 7
        densityVar = 6
    End Enum

    ''' <summary>The flow variable of a loss curve (FlowType): 0 volumetric flow, 1 mass flow, 2 velocity, 3 Reynolds number.</summary>
    Friend Enum flowconditionEnum
        Q = 0
        MDOT = 1
        VEL = 2
        RE = 3
    End Enum

    ''' <summary>
    ''' Relief valve kinds (ReliefValve.ValveType) by their pipes: 0 one inlet and one outlet
    ''' (in-line); the two-inlet kinds are relief valves this program does not have.
    ''' </summary>
    Friend Enum valveConfigEnum
        valve1Inlet1Outlet = 0
        valve2Inlets1Outlet = 3
        valve2Inlets2Outlets = 4
    End Enum

    ''' <summary>Relief valve kinds (ReliefValve.ValveType) this program does not have: vacuum breakers and burst disks.</summary>
    Friend Enum reliefvalveType
        vacuumbreaker = 5
        bursterdisk = 6
    End Enum

    ''' <summary>Darby three-K data of a valve (Valve.Darby3KLossType): 0 the three K values entered by the user.</summary>
    Friend Enum valvesys3kTypeEnum
        userinput = 0
    End Enum

    ''' <summary>Darby three-K data of a bend (Elbow.Darby3KLossType): 0 the three K values entered by the user.</summary>
    Friend Enum bend3kTypeEnum
        userinput = 0
    End Enum

    ''' <summary>Special condition of a flow control valve whose flow is fixed at the set point, a state this program does not have.</summary>
    Friend Enum specialconditionEnum
        MdotSet = -1
    End Enum

    ''' <summary>Tee/wye kinds (TeeWye.TYType): 0 a sharp tee, 1 a wye, 2 a tee with rounded edges, 3 a tee with an area change.</summary>
    Friend Enum tyjType
        tyjStraightPortion = 0
        tyjWye = 1
        tyjStraightEdges = 2
        tyjAreaChange = 3
    End Enum

    ''' <summary>
    ''' The junction output parameters (JctOutputParams IDs) GetJctInputVars fills from the
    ''' junction data: 37 type, 39 pipes connected, 40 name, 41 status, 68 whether the laminar or
    ''' non-Newtonian correction was applied; 42 and 44 the sizing name and linking, which have no
    ''' row in the table.
    ''' </summary>
    Friend Enum InputVarsENUM
        R_InputJctDefIndex = 37
        R_InputLineType = 39
        R_InputJctName = 40
        R_InputStatus = 41
        R_InputOptLevelCustomName = 42
        R_InputJctOptimizationLinking = 44
        R_InputExcessHeadLoss = 68
    End Enum

    ''' <summary>SystemData.VariableProperties as the multi-fluid code names it: 3 heat transfer with several fluids.</summary>
    Friend Enum PropertyType
        TPMultiFluid = 3
    End Enum

    ''' <summary>Workspace preferences the output tables use.</summary>
    Friend WorkspacePref As New WorkspacePreferences

    ''' <summary>The pipe cost database's fixed texts.</summary>
    Friend NotInheritable Class PipeCostDatabase

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The heading of global multiplier Multiplier (globalmultEnum, from 1); with Short the
        ''' name alone, else followed by " Multiplier". An unknown number gives "".
        ''' </summary>
        Friend Shared Function GetGlobalMultiplierHeader(ByVal Multiplier As Integer, ByVal [Short] As Boolean) As String
            Dim Name As String
            Select Case Multiplier
                Case globalmultEnum.globalmultPipeMaterial
                    Name = "Pipe Material"
                Case globalmultEnum.globalmultPipeInstallation
                    Name = "Pipe Installation"
                Case globalmultEnum.globalmultPipeMaintenance
                    Name = "Pipe Maintenance"
                Case globalmultEnum.globalmultComponentMaterial
                    Name = "Component Material"
                Case globalmultEnum.globalmultComponentInstallation
                    Name = "Component Installation"
                Case globalmultEnum.globalmultComponentMaintenance
                    Name = "Component Maintenance"
                Case Else
                    Return ""
            End Select
            If [Short] Then Return Name
            Return Name & " Multiplier"
        End Function

    End Class

    ''' <summary>The volume balance junctions (type 19), 1 to NumberOfComponentTypes(19): the same objects as in JctObj.</summary>
    Friend JctVolBal() As JunctionCommon = {}

    ''' <summary>True when SetupSystemData chose the improved ATKF method because the model left it undefined.</summary>
    Friend ATKFMethodUndefined As Boolean

    ''' <summary>Reads the added fitting losses of a pipe (Pipe_Cls.PipeLossString).</summary>
    Friend AddLossMgr As New AddLossManager

    ''' <summary>
    ''' Pipe ModelStatus codes of the leg status walk. 0 is jctstatusFlowing; the others follow
    ''' the junction states (0-10) and are kept by the walk.
    ''' </summary>
    Friend Enum CalcPipeStatusEnum
        pipecalcOK = 0
        pipecalcSolidMixtureFlow = 12
        pipecalcMomentumError = 13
    End Enum

    ''' <summary>Junction ModelStatus codes of the leg status walk (0 flowing; 11-14 beyond jctstatusEnum).</summary>
    Friend Enum CalcJctStatusEnum
        jctcalcOK = 0
        jctcalcClosedByController = 11
        jctcalcSolidMixtureFlow = 12
        jctcalcAlreadyStopped = 14
    End Enum

    ''' <summary>ModelStatus of a control valve, as jctstatusEnum: 0 controlling, 1 closed, 2 open, 5 held fully open.</summary>
    Friend Enum ctrlbasicvalveStatusEnum
        valvestatusACTIVE = 0
        valvestatusACTIVECLOSED = 1
        valvestatusOPEN = 2
        valvestatusACTIVEOPEN = 5
    End Enum

    ''' <summary>
    ''' Pump states: as a ModelStatus, 1 (jctstatusClosed) the pump is off; as a control state
    ''' (Pump_Mod.PumpCtrlState), up to PumpRunning (3) the pump runs on its curve.
    ''' </summary>
    Friend Enum pumpstatusEnum
        pumpstatusON = 0
        pumpstatusOFF = 1
        PumpRunning = 3
    End Enum

    ''' <summary>SpecialConditionSolver 9: the pump is solved for its pressure (0-7 are the other special conditions).</summary>
    Friend Enum pumpoperatingEnum
        PUMP_NORMAL = 0
        PUMP_PRESSURE_SOLVER = 9
    End Enum

    ''' <summary>SpecialConditionSolver 10: a well pumped at a given pressure.</summary>
    Friend Enum wellboundaryEnum
        NO_BC = 0
        PUMPING_PRESSURE_BC = 10
    End Enum

    ''' <summary>ControlValve.FailureActionInletSolver, as ControlValve.ControlValveStateEnum: 0 never fails, 1 fails open, 2 fails closed.</summary>
    Friend Enum valvefailureEnum
        valvefailNONE = 0
        valvefailOPEN = 1
        valvefailCLOSED = 2
    End Enum

    ''' <summary>ControlValve.ValveType 0 (cvTypeEnum.PRV): the two-way valve of the valve data.</summary>
    Friend Enum ValveTypeData
        valvedataTwoWay = 0
    End Enum

    ''' <summary>SystemData.KCorrectForNonnewtonianMethod: 0 none, 1 from the pipe friction, 2 ATKF.</summary>
    Friend Enum kcorrectTypeEnum
        kcorrectNone = 0
        kcorrectPipeFriction = 1
        kcorrectATKF = 2
    End Enum

    ''' <summary>Junction type codes by name (JunctionCommon.JctType).</summary>
    Friend Enum junctionTypeEnum
        junctionTypeTank = 2
        junctionTypePDCV = 9
    End Enum

    ''' <summary>The kinds of output data window (the Tag of its tab page).</summary>
    Friend Enum FormModeEnum
        outformtypeSlurryData = 1
        outformtypeSlurryTransData = 2
    End Enum

End Module

''' <summary>Workspace preferences (ComponentData.WorkspacePref).</summary>
Friend Class WorkspacePreferences

    ''' <summary>The mark put before the number of a closed pipe in the output.</summary>
    Friend ClosedPipeSymbol As Char = "#"c
    ''' <summary>The mark put before the number of a closed junction in the output.</summary>
    Friend ClosedJctSymbol As Char = "#"c
    ''' <summary>Size in pixels of the junction icons on the workspace.</summary>
    Friend JunctionIconSize As Integer = 32

End Class

''' <summary>One added fitting loss of a pipe and its kinds.</summary>
Friend Class FittingLossItem

    ''' <summary>The kind of an added loss: 0 none, 1 a fitting of the loss library, 2 a loss given by the user.</summary>
    Friend Enum addlossCatEnum
        addlossNone = 0
        addlossFitting = 1
        addlossUser = 2
    End Enum

End Class

''' <summary>
''' Reads the added fitting losses of a pipe from its loss string (Pipe_Cls.PipeLossString): entries
''' separated by "|", each "DefaultIndex,Category,KNL,Loss2K,TankThrow,NumberOfUserLosses".
''' </summary>
Friend Class AddLossManager

    ''' <summary>
    ''' Reads entry Index (1-based) of LossString into the ByRef fields and moves Index on to the
    ''' next entry. Past the last entry (or for an empty string) DefaultIndex is -1 and the other
    ''' fields are 0. A field that is not a number reads as 0.
    ''' </summary>
    Friend Sub ParseLossString(ByRef Index As Integer, ByVal LossString As String, ByRef Category As FittingLossItem.addlossCatEnum,
                               ByRef DefaultIndex As Integer, ByRef KNL As Integer, ByRef Loss2K As Single, ByRef TankThrow As Single,
                               ByRef NumberOfUserLosses As Integer)
        Category = FittingLossItem.addlossCatEnum.addlossNone
        DefaultIndex = -1
        KNL = 0
        Loss2K = 0
        TankThrow = 0
        NumberOfUserLosses = 0
        If String.IsNullOrEmpty(LossString) OrElse Index < 1 Then Exit Sub
        Dim Entries() As String = LossString.Split("|"c)
        If Index > Entries.Length Then Exit Sub
        Dim Fields() As String = Entries(Index - 1).Split(","c)
        DefaultIndex = CInt(FieldValue(Fields, 0))
        Category = CType(CInt(FieldValue(Fields, 1)), FittingLossItem.addlossCatEnum)
        KNL = CInt(FieldValue(Fields, 2))
        Loss2K = CSng(FieldValue(Fields, 3))
        TankThrow = CSng(FieldValue(Fields, 4))
        NumberOfUserLosses = CInt(FieldValue(Fields, 5))
        Index += 1
    End Sub

    Private Shared Function FieldValue(ByVal Fields() As String, ByVal i As Integer) As Double
        Dim v As Double
        If i < Fields.Length AndAlso Double.TryParse(Fields(i).Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Return v
        Return 0
    End Function

End Class
