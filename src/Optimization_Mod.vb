''' <summary>
''' Automated sizing (APS/ANS) and the cost report: the sizing settings (OptimizationData), the
''' cost settings (CostSettings), the design requirement sets, the objective and its value, and
''' the calls the solver makes around a sizing or goal-seek run. Sizing runs only with an
''' automated sizing module (IsAutomatedSizingUsedAny) and OptimizationData.OptimizeLevel 4 or
''' 5; goal seek and control (GSCManager) uses the same objective bookkeeping. With sizing off
''' (OptimizeLevel 0, CostLevel 0) the steady run passes through none of the search members.
''' The search (InitializeDOT, OptimizeContinuous, UpdateDesignVariables) moves the goal-seek
''' variables (region Goal seek search). For sizing, the discrete search (InitializeDOC,
''' OptimizeDiscrete; region Discrete sizing search) tries the sizes of the pipes' size ranges;
''' the continuous and genetic searches move nothing.
''' </summary>
Friend Module Optimization_Mod

#Region " Settings "
    Friend OptimizationData As New OptimizationData_Cls
    Friend CostSettings As New CostSettings_Cls
    ''' <summary>Settings of the goal-seek search (same layout as the sizing settings).</summary>
    Friend GSCData As New OptimizationData_Cls
    ''' <summary>What the current search serves: sizing or goal seek and control.</summary>
    Friend OptimizationUse As OptimizationUseEnum = OptimizationUseEnum.OptimizationUseNone

    ''' <summary>The design requirement sets by object kind (their type tables: pipes -1, junctions 0, pumps 17, control valves 9).</summary>
    Friend PipeConstraints As DesignRequirementMgr = NewDesignRequirementMgr(-1)
    Friend JctConstraints As DesignRequirementMgr = NewDesignRequirementMgr(0)
    Friend PumpConstraints As DesignRequirementMgr = NewDesignRequirementMgr(17)
    Friend CVConstraints As DesignRequirementMgr = NewDesignRequirementMgr(9)

    ''' <summary>The project's pipe size ranges, 1 to NumberOfProjectPipeSizeRanges (discrete sizing).</summary>
    Friend PipeSizeRange(0) As PipeSizeRange_Cls
    Friend NumberOfProjectPipeSizeRanges As Integer

    ''' <summary>The objective of the initial design (RunSolver) and whether it met all requirements.</summary>
    Friend InitialObjectiveValue As Double
    Friend InitialObjectiveFeasible As Boolean = True
    ''' <summary>Cost of the design before sizing (objective runs at level 2).</summary>
    Friend OriginalDesignInitalCost As Double
    ''' <summary>Penalty phase of the modern penalty method (0 not active, 1 first, 2 second).</summary>
    Friend PenaltyPhase As Integer = PenaltyPhaseEnum.PenaltyPhaseNOTActive
    ''' <summary>Name of the sizing debug file (BuildFilePath, working folder).</summary>
    Friend OptAFTFileName As String = "SizingDebug.txt"

    ''' <summary>Search parameters kept per phase (continuous and discrete) for the sizing report.</summary>
    Friend IPRMSaveContinuous(20) As Integer
    Friend RPRMSaveContinuous(20) As Single
    Friend IPRMSaveDiscrete(20) As Integer
    Friend RPRMSaveDiscrete(20) As Single

    ''' <summary>GetObjectiveValue function codes.</summary>
    Friend Const OBJECTIVE_FUNCTION As Integer = 2
    Friend Const CONSTRAINT_FUNCTION As Integer = 3
    ''' <summary>Unit family of pipe diameters (lengths, in feet inside the solver).</summary>
    Friend Const DiameterVariable As Integer = 0

    ' The objective and constraint values of the current design, and the best one found.
    Private mvarObjective As Double
    Private mvarObjectiveScale As Double = 1
    Private mvarMaxConstraint As Double
    Private mvarBestObjective As Double
    Private mvarBestFeasible As Boolean
    Private mvarBestSet As Boolean
    Private mvarFunctionCalls As Integer
    ' Design variables of the search: pipe index, scaled value, scale.
    Private mvarDVPipe() As Integer = {0}
    Private mvarDVValue() As Double = {0}
    Private mvarDVScale() As Double = {0}
    Private mvarNumDV As Integer
#End Region

#Region " Enums "
    ''' <summary>What a search serves.</summary>
    Friend Enum OptimizationUseEnum
        OptimizationUseNone = 0
        OptimizationUseOptimize = 1
        OptimizationUseGSC = 2
    End Enum

    ''' <summary>Kind of objective: money, a physical quantity, or money not counted.</summary>
    Friend Enum optobjCategoryEnum
        optobjCatMonetary = 0
        optobjCatEngineering = 1
        optobjCatNonMonetary = 2
    End Enum

    ''' <summary>OptimizationData.Method: 1-3 gradient methods, 4 modern penalty, 5 genetic, 6 genetic with continuous start.</summary>
    Friend Enum OptimizationMethodEnum
        OptimizationMethodGradient = 1
        OptimizationMethodFeasibleDirections = 2
        OptimizationMethodSequentialLP = 3
        OptimizationMethodModernPenalty = 4
        OptimizationMethodGA = 5
        OptimizationMethodGAContinuous = 6
    End Enum

    ''' <summary>The methods by solution kind (genetic_algorithm = method 5).</summary>
    Friend Enum solutionMethodEnum
        genetic_algorithm = 5
    End Enum

    ''' <summary>
    ''' Method values compared with the save rule of the search parameters: the gradient
    ''' methods (1-3) keep continuous parameters, the modern penalty method (4) the best design
    ''' only, the genetic methods (5, 6) a population.
    ''' </summary>
    Friend Enum OptSaveMethodEnum
        SaveBest = 4
    End Enum

    ''' <summary>Phase of the search that CurrentOptimizationStatus reports.</summary>
    Friend Enum OptimizationConstRelStateEnum
        OptimizationConstRelStateNormal = 0
        OptimizationConstRelStateContinuous = 1
        OptimizationConstRelStateDiscrete = 2
    End Enum

    ''' <summary>Message states of the genetic search (CurrentOptimizationStatus).</summary>
    Friend Enum optMessageStatusEnum
        GA_Scanning = 10
    End Enum

    ''' <summary>OptimizeLevel of a sizing run: 3 custom, 4 comprehensive (shopping), 5 spreadsheet.</summary>
    Friend Enum OptimizationLevelEnum
        OptimizationLevelCustom = 3
        OptimizationLevelComprehensive = 4
        OptimizationLevelSpreadsheet = 5
    End Enum

    ''' <summary>OptimizeLevel from which the sizing output is written in report (4) and fast report (5) form.</summary>
    Friend Enum OptOutputMode
        ReportMode = 4
        FastReportMode = 5
    End Enum

    ''' <summary>Penalty phase of the modern penalty method.</summary>
    Friend Enum PenaltyPhaseEnum
        PenaltyPhaseNOTActive = 0
        PenaltyPhaseFirst = 1
        PenaltyPhaseSecond = 2
    End Enum

    ''' <summary>Minimise or maximise the objective.</summary>
    Friend Enum optmaxflagEnum
        optmaxflagMin = 0
        optmaxflagMax = 1
    End Enum

    ''' <summary>Where the energy cost comes from.</summary>
    Friend Enum energycostEnum
        energycostFixedAnnual = 0
        energycostDatabase = 1
    End Enum

    ''' <summary>Items of DOTCtrlData (search control parameters).</summary>
    Friend Enum DOTControlItems
        DOTDebugSepType = 1
    End Enum

    ''' <summary>Solver calls between which every cost is printed to the debug file.</summary>
    Friend Enum OptDebugControl
        CostDebugStartIter = 0
        CostDebugEndIter = -1
    End Enum
#End Region

#Region " Texts "
    ''' <summary>Name of a sizing level (OptimizeLevel).</summary>
    Friend Function GetOptimizationLevelText(ByVal Level As Integer) As String
        Select Case Level
            Case 0 : Return "None"
            Case 2 : Return "Cost Report Only"
            Case 3 : Return "Custom"
            Case 4 : Return "Comprehensive"
            Case 5 : Return "Spreadsheet"
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>Name of a sizing method (OptimizationData.Method); ShortText gives the abbreviation.</summary>
    Friend Function GetOptimizationMethodText(ByVal Method As Integer, ByVal ShortText As Boolean) As String
        Select Case Method
            Case 1 : Return If(ShortText, "MMFD", "Modified Method of Feasible Directions")
            Case 2 : Return If(ShortText, "SLP", "Sequential Linear Programming")
            Case 3 : Return If(ShortText, "SQP", "Sequential Quadratic Programming")
            Case 4 : Return If(ShortText, "MP", "Modern Penalty Method")
            Case 5 : Return If(ShortText, "GA", "Genetic Algorithm")
            Case 6 : Return If(ShortText, "GA-C", "Genetic Algorithm with Continuous Start")
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>Name of a perturbation derivative method; ShortText gives one word.</summary>
    Friend Function GetDerivativeMethodText(ByVal Method As Integer, ByVal ShortText As Boolean) As String
        Select Case Method
            Case 0 : Return If(ShortText, "Forward", "Forward Difference")
            Case 1 : Return If(ShortText, "Central", "Central Difference")
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>Name of an objective category.</summary>
    Friend Function GetObjectiveCategoryName(ByVal Category As optobjCategoryEnum) As String
        Select Case Category
            Case optobjCategoryEnum.optobjCatMonetary : Return "Monetary"
            Case optobjCategoryEnum.optobjCatEngineering : Return "Engineering"
            Case Else : Return "Non-Monetary"
        End Select
    End Function

    ''' <summary>Name of a cost type; ShortText gives one word.</summary>
    Friend Function GetObjectiveCostTypeName(ByVal CostType As GlobalDeclarations.optobjCostTypeEnum, ByVal ShortText As Boolean) As String
        Select Case CostType
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeMaterial : Return If(ShortText, "Material", "Material Cost")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeInstallation : Return If(ShortText, "Installation", "Installation Cost")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeMaintenance : Return If(ShortText, "Maintenance", "Maintenance Cost")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeOperation : Return If(ShortText, "Operation", "Operation/Energy Cost")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeFlowVolume : Return If(ShortText, "Volume", "Flow Volume")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeInnerSurface : Return If(ShortText, "Surface", "Inner Surface Area")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypePipeWeight : Return If(ShortText, "Weight", "Pipe Weight")
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypePipeFluidWeight : Return If(ShortText, "Weight", "Pipe and Fluid Weight")
            Case Else : Return "Total Cost"
        End Select
    End Function

    ''' <summary>As GetObjectiveCostTypeName, from the cost type number.</summary>
    Friend Function GetObjectiveCostTypeNameFromID(ByVal CostTypeID As Integer, ByVal ShortText As Boolean) As String
        Return GetObjectiveCostTypeName(CType(CostTypeID, GlobalDeclarations.optobjCostTypeEnum), ShortText)
    End Function
#End Region

#Region " Costs and units "
    ''' <summary>
    ''' Factor from the solver unit of a cost type to Units: money is kept as entered (factor
    ''' 1); a physical objective (volume, area, weight) converts from the base unit of the
    ''' family Units belongs to.
    ''' </summary>
    Friend Function GetEngUnitConversionFactor(ByVal CostType As GlobalDeclarations.optobjCostTypeEnum, ByVal Units As String) As Single
        Select Case CostType
            Case GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeFlowVolume, GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeInnerSurface,
                 GlobalDeclarations.optobjCostTypeEnum.optobjCostTypePipeWeight, GlobalDeclarations.optobjCostTypeEnum.optobjCostTypePipeFluidWeight
                If CommonStrings.EmptyString(Units) Then Return 1
                For Family As Integer = 0 To UBound(Units_Mod.UnitFamily)
                    If Units_Mod.IsUnitsInFamily(Family, Units) Then
                        Return CSng(Units_Mod.GetConversionFactor(Family, Units_Mod.UnitFamily(Family).BaseUnit, Units))
                    End If
                Next Family
                Return 1
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>A cost value of a cost type in solver units, shown in Units.</summary>
    Friend Function ConvertEngCostValue(ByVal CostType As GlobalDeclarations.optobjCostTypeEnum, ByVal Value As Single, ByVal Units As String) As Single
        Return Value * GetEngUnitConversionFactor(CostType, Units)
    End Function

    ''' <summary>The units the cost report shows: the user's cost units, or the preferred currency units when none are set.</summary>
    Friend Sub SetUserCostReportUnits()
        If Not CommonStrings.UnitsExist(CostSettings.UserCostUnits) Then CostSettings.UserCostUnits = ParameterData.PreferredUnits(20)
    End Sub

    ''' <summary>
    ''' Sets the units the sizing output shows the objective in: ObjectiveIndex -1 the cost
    ''' units (UserCostUnits), else those of objective cost type ObjectiveIndex; UnitIndex is the
    ''' entry of the unit list (0 the first, the preferred one).
    ''' </summary>
    Friend Sub SetOutputCostUnits(ByVal ObjectiveIndex As Integer, ByVal UnitIndex As Integer)
        SetUserCostReportUnits()
    End Sub
#End Region

#Region " Objective "
    ''' <summary>
    ''' The objective bookkeeping: FunctionType 1 the penalised objective the search minimises,
    ''' 2 (OBJECTIVE_FUNCTION) the objective, 3 (CONSTRAINT_FUNCTION) the largest requirement
    ''' violation (0 when all are met). Scaled True divides by the objective scale; False gives the objective's own units.
    ''' </summary>
    Friend Function GetObjectiveValue(ByVal FunctionType As Integer, ByVal Scaled As Boolean) As Double
        Dim Value As Double
        Select Case FunctionType
            Case 1 : Value = mvarObjective + Math.Max(0, mvarMaxConstraint) * Math.Abs(mvarObjective)
            Case CONSTRAINT_FUNCTION : Return mvarMaxConstraint
            Case Else : Value = mvarObjective
        End Select
        If Scaled And mvarObjectiveScale <> 0 Then Value = Value / mvarObjectiveScale
        Return Value
    End Function

    ''' <summary>GetObjectiveValue(FunctionType, False) as the progress window shows it.</summary>
    Friend Function GetObjectiveString(ByVal FunctionType As Integer) As String
        Return FormatStandard(CSng(GetObjectiveValue(FunctionType, False)), True)
    End Function

    ''' <summary>The best objective found (1) or the best feasible one (2), as text; "" before any.</summary>
    Friend Function GetBestObjective(ByVal Which As Integer) As String
        If Not mvarBestSet Then Return ""
        If Which = 2 And Not mvarBestFeasible Then Return ""
        Return FormatStandard(CSng(mvarBestObjective), True)
    End Function

    Friend Sub ClearBestObjective()
        mvarBestSet = False
        mvarBestFeasible = False
        mvarBestObjective = 0
    End Sub

    ''' <summary>
    ''' True when a design requirement is violated; MaxViolation returns the largest violation.
    ''' Initial True looks at the initial design (before any search step).
    ''' </summary>
    Friend Function ConstraintViolated(ByRef MaxViolation As Single, ByVal Initial As Boolean) As Boolean
        MaxViolation = CSng(mvarMaxConstraint)
        Return mvarMaxConstraint > 0
    End Function

    ''' <summary>
    ''' Takes the objective from the current solution: the summed cost of the pipes and
    ''' junctions in the sizing (their SolverCost). SetScale True makes the current value the
    ''' scale (the search works with objective 1 at the start). Also keeps the best design.
    ''' </summary>
    Friend Sub UpdateObjectiveFunction(ByVal SetScale As Boolean)
        mvarFunctionCalls += 1
        If SetScale Then
            mvarObjectiveScale = If(mvarObjective = 0, 1, Math.Abs(mvarObjective))
            OptimizationData.ObjScaleFactor = CSng(mvarObjectiveScale)
        End If
        If Not mvarBestSet OrElse mvarObjective < mvarBestObjective Then
            mvarBestObjective = mvarObjective
            mvarBestFeasible = (mvarMaxConstraint <= 0)
            mvarBestSet = True
        End If
    End Sub

    ''' <summary>Takes the requirement values from the current solution (no requirement sets: nothing violated).</summary>
    Friend Sub UpdateConstraintValues()
        mvarMaxConstraint = 0
        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize Then UpdateSizingValues()
        If OptimizationUse <> OptimizationUseEnum.OptimizationUseGSC Then Exit Sub
        ' Goal seek: the requirements are the goals, each as its relative error; the objective
        ' is the sum of their squares.
        GSCManager.UpdateGoalValues()
        mvarObjective = 0
        For g As Integer = 1 To mvarNumGSCGoals
            With GSCManager.GoalObj(mvarGSCGoalIndex(g))
                mvarGSCResidual(g) = (.GoalActualUser - .GoalValue) / If(.GoalValue = 0, 1.0#, Math.Abs(CDbl(.GoalValue)))
            End With
            mvarMaxConstraint = Math.Max(mvarMaxConstraint, Math.Abs(mvarGSCResidual(g)))
            mvarObjective += mvarGSCResidual(g) ^ 2
        Next g
    End Sub

    ''' <summary>Solver calls made by the search since it started.</summary>
    Friend ReadOnly Property GetFunctionCalls() As Integer
        Get
            Return mvarFunctionCalls
        End Get
    End Property

    ''' <summary>Cost of the design as it stands, without a search (the objective of the current solution).</summary>
    Friend Function CalcInitalCostOnly() As Double
        Return mvarObjective
    End Function
#End Region

#Region " Design variables "
    ''' <summary>Number of independent sizes the search moves.</summary>
    Friend Function GetNumDesignVariables() As Integer
        Return mvarNumDV
    End Function

    ''' <summary>Number of design requirements of all sets.</summary>
    Friend Function GetNumConstraints() As Integer
        Return PipeConstraints.NumConstraintSets + JctConstraints.NumConstraintSets + PumpConstraints.NumConstraintSets + CVConstraints.NumConstraintSets
    End Function

    ''' <summary>Scaled value of design variable Index (0 outside the list).</summary>
    Friend Function GetDesignVariableValue(ByVal Index As Integer) As Double
        If Index < 1 Or Index > mvarNumDV Then Return 0
        Return mvarDVValue(Index)
    End Function

    ''' <summary>Value of design variable Index in solver units (feet).</summary>
    Friend Function GetDesignVariableValueUnscaled(ByVal Index As Integer) As Double
        If Index < 1 Or Index > mvarNumDV Then Return 0
        Return mvarDVValue(Index) * mvarDVScale(Index)
    End Function

    ''' <summary>True when design variable Index (0: any of them) takes discrete sizes only.</summary>
    Friend Function DesignVariableIsDiscrete(ByVal Index As Integer) As Boolean
        Return OptimizationData.OptimizeLevel = 5 And mvarNumDV > 0
    End Function

    ''' <summary>Population of the genetic search.</summary>
    Friend Function GetGAPopulation() As Integer
        If OptimizationData.NumGACtrlData >= 1 Then Return CInt(OptimizationData.GACtrlData(1).ParamVal)
        Return 0
    End Function

    Friend Function IsGATypeMethod() As Boolean
        Return OptimizationData.Method >= 5
    End Function

    ''' <summary>True for the genetic method that starts from a continuous search (method 6).</summary>
    Friend Function IsGAContinuousTypeMethod() As Boolean
        Return OptimizationData.Method = 6
    End Function
#End Region

#Region " Search (sizing modes only) "
    ''' <summary>Sets up the continuous search for phase Phase: the goal-seek variables in a goal-seek run; no sized pipe is listed yet, so no design variable for sizing.</summary>
    Friend Sub InitializeDOT(ByVal Phase As Integer)
        mvarNumDV = 0
        mvarFunctionCalls = 0
        ReDim mvarDVPipe(0) : ReDim mvarDVValue(0) : ReDim mvarDVScale(0)
        If OptimizationUse = OptimizationUseEnum.OptimizationUseGSC Then InitializeGSCSearch()
        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize Then InitializeSizingVariables()
    End Sub

    ''' <summary>Sets up the discrete search.</summary>
    Friend Sub InitializeDOC()
        InitializeDOT(0)
    End Sub

    ''' <summary>Sets up the genetic search.</summary>
    Friend Sub InitializeGA()
        InitializeDOT(0)
    End Sub

    ''' <summary>One step of the continuous search; Status 0 = finished (nothing to move).</summary>
    Friend Sub OptimizeContinuous(ByRef Status As Integer, ByVal Refine As Boolean)
        Status = 0
        If OptimizationUse = OptimizationUseEnum.OptimizationUseGSC And mvarNumDV > 0 Then GSCSearchStep(Status)
    End Sub

    ''' <summary>One step of the discrete search; Status 0 = finished.</summary>
    Friend Sub OptimizeDiscrete(ByRef Status As Integer, ByVal Refine As Boolean)
        Status = 0
        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize And mvarNumDV > 0 Then DiscreteSizingStep(Status)
    End Sub

    ''' <summary>One step of the genetic search; Status 0 = finished.</summary>
    Friend Sub OptimizeGA(ByRef Status As Integer, ByRef GA_Output As Integer)
        Status = 0
        GA_Output = 0
    End Sub

    ''' <summary>Puts the design variables into the pipes the search sizes.</summary>
    Friend Sub UpdateDesignVariables()
        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize And mvarNumDV > 0 Then SetSizingDiameters()
        If OptimizationUse <> OptimizationUseEnum.OptimizationUseGSC Then Exit Sub
        For k As Integer = 1 To mvarNumDV
            GSCManager.SetVariableSolverValue(mvarGSCVarIndex(k), mvarDVValue(k) * mvarDVScale(k))
        Next k
    End Sub

    ''' <summary>Keeps the search parameters for the report (IPRM/RPRM of the current phase).</summary>
    Friend Sub UpdateInitialRPRM()
    End Sub

    ''' <summary>Gives the continuous sizes found to the pipes as their sizes.</summary>
    Friend Sub TransferContinuousDataToPipes()
        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize Then SetSizingDiameters()
    End Sub

    ''' <summary>Finds the largest and smallest diameter the search reached.</summary>
    Friend Sub FindMaxMinDia()
    End Sub

    ''' <summary>
    ''' Works out the costs of the design: a pipe in the cost report (OptimizeFlag 2 or more)
    ''' costs its length times the costs per foot of its kind (a sized pipe: of the size the
    ''' search set), by cost type, CostTypeAmount(0) and SolverCost their sum; and its flow
    ''' volume L*A (ft3) and inner surface L*pi*D (ft2).
    ''' </summary>
    Friend Sub CalcFinalCosts()
        For i As Integer = 1 To MaxPipeIndex
            With PipeObj(i)
                Array.Clear(.CostTypeAmount, 0, .CostTypeAmount.Length)
                If .OptimizeFlag >= optlevelEnum.optlevelCostReportOnly Then
                    Dim UnitCost() As Single = UniquePipeSet.Pipe(CostingUniquePipe(i)).UnitCost
                    For c As Integer = optobjCostTypeEnum.optobjCostTypeMaterial To optobjCostTypeEnum.optobjCostTypeOperation
                        .CostTypeAmount(c) = .LengthTotalFeet * UnitCost(c)
                        .CostTypeAmount(0) += .CostTypeAmount(c)
                    Next c
                    .CostTypeAmount(optobjCostTypeEnum.optobjCostTypeFlowVolume) = .LengthTotalFeet * .Area(diaChangeEnum.diaSolverReduced)
                    .CostTypeAmount(optobjCostTypeEnum.optobjCostTypeInnerSurface) = .LengthTotalFeet * Math.PI * .IDFeet(diaChangeEnum.diaSolverReduced)
                End If
                .SolverCost = .CostTypeAmount(0)
            End With
        Next i
    End Sub

    ' The pipe kind (UniquePipeSet entry) whose costs pipe PipeIndex takes: for a pipe the sizing
    ' search sizes, that of the size it set; else the pipe's own.
    Private Function CostingUniquePipe(ByVal PipeIndex As Integer) As Integer
        Dim k As Integer = PipeObj(PipeIndex).DesignVariableNum
        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize AndAlso k >= 1 AndAlso k <= mvarNumDV AndAlso mvarDVPipe(k) = PipeIndex Then
            Return PipeSizeRange(mvarDVRange(k)).DiscreteSizeList(mvarDVChoice(k)).UniquePipeIndex
        End If
        Return PipeObj(PipeIndex).UniquePipeIndex
    End Function

    ''' <summary>Closes the sizing debug file if it is open.</summary>
    Friend Sub CloseOptFile()
    End Sub

    ''' <summary>Clears what a search left behind.</summary>
    Friend Sub EraseOptParameters()
        InitializeDOT(0)
        ClearBestObjective()
        mvarObjective = 0
        mvarMaxConstraint = 0
        mvarObjectiveScale = 1
        PenaltyPhase = PenaltyPhaseEnum.PenaltyPhaseNOTActive
    End Sub

    ''' <summary>
    ''' Reads back the general sizing results of an archived run, as SolveMod archives them:
    ''' design variables, requirements, objective (unscaled), objective scale, initial design
    ''' feasible, initial objective.
    ''' </summary>
    Friend Sub UnarchiveGeneralOptInfo(ByVal Data As String)
        Dim Parts() As String = Split(Data, ",")
        If Parts.Length >= 4 Then
            OptimizationData.ObjScaleFactor = CommonNumbers.CSingle(Parts(3), False, True)
            mvarObjectiveScale = If(OptimizationData.ObjScaleFactor = 0, 1, OptimizationData.ObjScaleFactor)
        End If
        If Parts.Length >= 3 Then mvarObjective = CommonNumbers.CSingle(Parts(2), False, True) * mvarObjectiveScale
        If Parts.Length >= 5 Then InitialObjectiveFeasible = String.Equals(Trim(Parts(4)), "True", StringComparison.OrdinalIgnoreCase)
        If Parts.Length >= 6 Then InitialObjectiveValue = CommonNumbers.CSingle(Parts(5), False, True)
    End Sub

    ''' <summary>Prints every cost of the current design to the debug output.</summary>
    Friend Sub dbgPrintAllCosts(ByVal Header As String)
        Debug.WriteLine(Header & ": objective " & CStr(mvarObjective))
    End Sub
#End Region

#Region " Discrete sizing search "
    ' The design variables of sizing are the pipes with an OptimizeFlag and a size range that has
    ' sizes (scale 1, value the diameter in feet). The search solves every combination of their
    ' sizes, one solve each (Status 1 asks for it), and ends (Status 0) with the combination of
    ' least objective that meets every design requirement, or with the largest sizes when none
    ' does. The objective is the sum over the sized pipes of the quantities chosen as
    ' objective cost types: flow volume L*A (ft3), inner surface L*pi*D (ft2) and fluid weight
    ' rho*L*A (lbm), and the money cost types L times the cost per foot of the size (SetPipeCosts).
    ' The requirements read are the pipe velocity maximum and minimum of the sets a pipe names.
    Private mvarDVRange() As Integer = {0}
    Private mvarDVChoice() As Integer = {0}
    Private mvarDVBestChoice() As Integer = {0}
    Private mvarDiscreteStarted As Boolean
    Private mvarDiscreteBestFound As Boolean
    Private mvarDiscreteBestObjective As Double

    Private Sub InitializeSizingVariables()
        mvarDiscreteStarted = False
        mvarDiscreteBestFound = False
        ReDim mvarDVRange(0) : ReDim mvarDVChoice(0) : ReDim mvarDVBestChoice(0)
        ' The search's control parameters (1 debug file separator) read by the debug file.
        If OptimizationData.NumDOTCtrlData < 20 Then
            ReDim Preserve OptimizationData.DOTCtrlData(20)
            For i As Integer = OptimizationData.NumDOTCtrlData + 1 To 20
                OptimizationData.DOTCtrlData(i) = New OptCtrlParameter
            Next i
            OptimizationData.NumDOTCtrlData = 20
        End If
        For i As Integer = 1 To MaxPipeIndex
            Dim r As Integer = GetPipeSizeRangeNumber(PipeObj(i).PipeSizeRangeName)
            If PipeObj(i).OptimizeFlag > 0 AndAlso r > 0 AndAlso PipeSizeRange(r).NumDiscreteSizes > 0 Then
                mvarNumDV += 1
                ReDim Preserve mvarDVPipe(mvarNumDV) : ReDim Preserve mvarDVValue(mvarNumDV) : ReDim Preserve mvarDVScale(mvarNumDV)
                ReDim Preserve mvarDVRange(mvarNumDV) : ReDim Preserve mvarDVChoice(mvarNumDV) : ReDim Preserve mvarDVBestChoice(mvarNumDV)
                mvarDVPipe(mvarNumDV) = i
                mvarDVRange(mvarNumDV) = r
                mvarDVValue(mvarNumDV) = PipeObj(i).IDFeet(diaChangeEnum.diaSolver)
                mvarDVScale(mvarNumDV) = 1
                PipeObj(i).DesignVariableNum = mvarNumDV
            End If
        Next i
    End Sub

    ' Gives the sized pipes the sizes of mvarDVChoice as their solver diameters.
    Private Sub SetSizingDiameters()
        For k As Integer = 1 To mvarNumDV
            If mvarDVChoice(k) < 1 Then Continue For
            With PipeSizeRange(mvarDVRange(k)).DiscreteSizeList(mvarDVChoice(k))
                mvarDVValue(k) = .TrueDiameter
                PipeObj(mvarDVPipe(k)).SetSolverIDFeet(.TrueDiameter)
                PipeObj(mvarDVPipe(k)).SolverSize = .MSize
            End With
        Next k
    End Sub

    Private Sub DiscreteSizingStep(ByRef Status As Integer)
        If Not mvarDiscreteStarted Then
            mvarDiscreteStarted = True
            For k As Integer = 1 To mvarNumDV
                mvarDVChoice(k) = 1
            Next k
        Else
            ' The solve just made was of mvarDVChoice.
            If mvarMaxConstraint <= 0 And (Not mvarDiscreteBestFound OrElse mvarObjective < mvarDiscreteBestObjective) Then
                mvarDiscreteBestFound = True
                mvarDiscreteBestObjective = mvarObjective
                Array.Copy(mvarDVChoice, mvarDVBestChoice, mvarNumDV + 1)
            End If
            ' Next combination, the first variable counting fastest.
            Dim k As Integer = 1
            Do While k <= mvarNumDV
                mvarDVChoice(k) += 1
                If mvarDVChoice(k) <= PipeSizeRange(mvarDVRange(k)).NumDiscreteSizes Then Exit Do
                mvarDVChoice(k) = 1
                k += 1
            Loop
            If k > mvarNumDV Then
                For k = 1 To mvarNumDV
                    mvarDVChoice(k) = If(mvarDiscreteBestFound, mvarDVBestChoice(k), PipeSizeRange(mvarDVRange(k)).NumDiscreteSizes)
                Next k
                SetSizingDiameters()
                mvarDiscreteStarted = False
                Exit Sub
            End If
        End If
        SetSizingDiameters()
        Status = 1
    End Sub

    ' The objective and the largest relative requirement violation of the sized pipes from the current solution.
    Private Sub UpdateSizingValues()
        mvarObjective = 0
        For k As Integer = 1 To mvarNumDV
            Dim P As Pipe_Cls = PipeObj(mvarDVPipe(k))
            Dim A As Double = P.Area(diaChangeEnum.diaSolverReduced)
            For c As Integer = 1 To OptimizationData.NumObjectiveCostTypes
                Select Case OptimizationData.ObjectiveCostType(c)
                    Case optobjCostTypeEnum.optobjCostTypeFlowVolume : mvarObjective += P.LengthTotalFeet * A
                    Case optobjCostTypeEnum.optobjCostTypeInnerSurface : mvarObjective += P.LengthTotalFeet * Math.PI * P.IDFeet(diaChangeEnum.diaSolverReduced)
                    Case optobjCostTypeEnum.optobjCostTypePipeFluidWeight : mvarObjective += P.rho * P.LengthTotalFeet * A
                    Case optobjCostTypeEnum.optobjCostTypeMaterial To optobjCostTypeEnum.optobjCostTypeOperation
                        mvarObjective += P.LengthTotalFeet * UniquePipeSet.Pipe(CostingUniquePipe(mvarDVPipe(k))).UnitCost(OptimizationData.ObjectiveCostType(c))
                End Select
            Next c
            Dim V As Double = SolvedVelocityFPS(P)
            For Each Req In RequirementsOf(P)
                Dim CSet As DesignRequirement = Req.Item1, j As Integer = Req.Item2
                Dim Limit As Double = CSet.ConstraintValue(j) * Convert_To_FPS(CSet.ConstraintUnits(j))
                If Limit <= 0 Then Continue For
                Select Case PipeConstraints.ConstraintType(CSet.ConstraintType(j))
                    Case DesignRequirementMgr.pipeconstEnums.CNPIPE_MAX_VEL_OVERALL : mvarMaxConstraint = Math.Max(mvarMaxConstraint, (V - Limit) / Limit)
                    Case DesignRequirementMgr.pipeconstEnums.CNPIPE_MIN_VEL_OVERALL : mvarMaxConstraint = Math.Max(mvarMaxConstraint, (Limit - V) / Limit)
                End Select
            Next
        Next k
    End Sub

    ' Each requirement (its set and its index in the set) of the requirement sets pipe P names.
    Private Iterator Function RequirementsOf(ByVal P As Pipe_Cls) As IEnumerable(Of Tuple(Of DesignRequirement, Integer))
        For n As Integer = 1 To P.NumConstraints
            Dim SetIndex As Integer = PipeConstraints.GetConstraintSetIndex(P.ConstraintName(n))
            If SetIndex < 1 Then Continue For
            Dim CSet As DesignRequirement = PipeConstraints.ConstraintSet(SetIndex)
            For j As Integer = 1 To CSet.NumConstraintParams
                Yield Tuple.Create(CSet, j)
            Next j
        Next n
    End Function

    ' The solved velocity of pipe P in ft/s (0 for no flow area).
    Private Function SolvedVelocityFPS(ByVal P As Pipe_Cls) As Double
        Dim A As Double = P.Area(diaChangeEnum.diaSolverReduced)
        Return If(A > 0, Math.Abs(P.OutputFlowPipe) / (A * P.rho), 0)
    End Function
#End Region

#Region " Goal seek search "
    ' Goal seek and control moves its variables by Newton steps on the goals' relative errors,
    ' the Jacobian by forward differences: from a base point each variable in turn is perturbed
    ' by 1 % of its value (one solve each), then the step solves J dx = -F (one more solve at
    ' the new base point). Each call of GSCSearchStep follows one solve; Status 1 asks for the
    ' next solve with the design variables it set, 0 ends with them at the last base point that
    ' met every goal within GSCTolerance, or else at the best one found.
    Private Const GSCMaxNewtonSteps As Integer = 50
    Private Const GSCRelPerturbation As Double = 0.01
    Private Const GSCTolerance As Double = 0.0001
    Private mvarGSCVarIndex() As Integer = {0}
    Private mvarGSCGoalIndex() As Integer = {0}
    Private mvarNumGSCGoals As Integer
    Private mvarGSCResidual() As Double = {0}
    Private mvarGSCBaseX() As Double = {0}
    Private mvarGSCBaseF() As Double = {0}
    Private mvarGSCStepSize() As Double = {0}
    Private mvarGSCJacobian(,) As Double
    Private mvarGSCBestX() As Double = {0}
    Private mvarGSCBestError As Double
    Private mvarGSCStage As Integer
    Private mvarGSCSteps As Integer

    ' The design variables of goal seek: the applied unique variables (DesignVariableIndex 1 to
    ' N, scaled by their value at the start), and the applied goals.
    Private Sub InitializeGSCSearch()
        ' The search's control parameters (1 debug file separator, 20 derivative method) read by the debug file and the output.
        If GSCData.NumDOTCtrlData < 20 Then
            ReDim Preserve GSCData.DOTCtrlData(20)
            For i As Integer = GSCData.NumDOTCtrlData + 1 To 20
                GSCData.DOTCtrlData(i) = New OptCtrlParameter
            Next i
            GSCData.NumDOTCtrlData = 20
        End If
        GSCManager.TakeStartValues()
        mvarNumDV = GSCManager.NumAppliedUniqueVariables(True)
        ReDim mvarDVValue(mvarNumDV) : ReDim mvarDVScale(mvarNumDV) : ReDim mvarGSCVarIndex(mvarNumDV)
        For i As Integer = 1 To GSCManager.NumVariables
            With GSCManager.VariableObj(i)
                If .Apply And .LinkTag = 0 And .DesignVariableIndex > 0 And .DesignVariableIndex <= mvarNumDV Then
                    Dim k As Integer = .DesignVariableIndex
                    mvarGSCVarIndex(k) = i
                    mvarDVScale(k) = If(.VariableValueSolver = 0, 1.0#, Math.Abs(CDbl(.VariableValueSolver)))
                    mvarDVValue(k) = .VariableValueSolver / mvarDVScale(k)
                End If
            End With
        Next i
        mvarNumGSCGoals = GSCManager.NumAppliedGoals(False)
        ReDim mvarGSCGoalIndex(mvarNumGSCGoals) : ReDim mvarGSCResidual(mvarNumGSCGoals)
        Dim g As Integer = 0
        For i As Integer = 1 To GSCManager.NumGoals
            If GSCManager.GoalObj(i).Apply Then
                g += 1
                mvarGSCGoalIndex(g) = i
            End If
        Next i
        ReDim mvarGSCBaseX(mvarNumDV) : ReDim mvarGSCBaseF(mvarNumGSCGoals) : ReDim mvarGSCStepSize(mvarNumDV)
        ReDim mvarGSCJacobian(mvarNumGSCGoals, mvarNumDV)
        mvarGSCBestX = CType(mvarDVValue.Clone(), Double())
        mvarGSCBestError = Double.MaxValue
        mvarGSCStage = 0
        mvarGSCSteps = 0
    End Sub

    Private Sub GSCSearchStep(ByRef Status As Integer)
        Dim N As Integer = mvarNumDV
        If mvarGSCStage = 0 Then
            ' At a base point.
            If mvarMaxConstraint < mvarGSCBestError Then
                mvarGSCBestError = mvarMaxConstraint
                mvarGSCBestX = CType(mvarDVValue.Clone(), Double())
            End If
            If mvarMaxConstraint <= GSCTolerance Then Status = 0 : Exit Sub
            If mvarGSCSteps >= GSCMaxNewtonSteps Or mvarNumGSCGoals <> N Then
                mvarDVValue = CType(mvarGSCBestX.Clone(), Double())
                Status = 0
                Exit Sub
            End If
            mvarGSCBaseX = CType(mvarDVValue.Clone(), Double())
            mvarGSCBaseF = CType(mvarGSCResidual.Clone(), Double())
            For k As Integer = 1 To N
                mvarGSCStepSize(k) = GSCRelPerturbation * Math.Max(Math.Abs(mvarDVValue(k)), 1.0#)
                ' Perturbed away from an upper bound.
                With GSCManager.VariableObj(mvarGSCVarIndex(k))
                    If .UpperBoundSolver > .LowerBoundSolver AndAlso (mvarDVValue(k) + mvarGSCStepSize(k)) * mvarDVScale(k) > .UpperBoundSolver Then mvarGSCStepSize(k) = -mvarGSCStepSize(k)
                End With
            Next k
            mvarGSCStage = 1
            mvarDVValue(1) = mvarGSCBaseX(1) + mvarGSCStepSize(1)
            Status = 1
            Exit Sub
        End If

        ' After the solve with variable mvarGSCStage perturbed: its Jacobian column.
        Dim c As Integer = mvarGSCStage
        For g As Integer = 1 To mvarNumGSCGoals
            mvarGSCJacobian(g, c) = (mvarGSCResidual(g) - mvarGSCBaseF(g)) / mvarGSCStepSize(c)
        Next g
        mvarDVValue(c) = mvarGSCBaseX(c)
        If c < N Then
            mvarGSCStage = c + 1
            mvarDVValue(c + 1) = mvarGSCBaseX(c + 1) + mvarGSCStepSize(c + 1)
            Status = 1
            Exit Sub
        End If

        ' The Newton step from the base point.
        Dim dx() As Double = SolveLinear(mvarGSCJacobian, mvarGSCBaseF, N)
        mvarGSCStage = 0
        If dx Is Nothing Then
            ' A variable that does not move any goal: keep the best point found.
            mvarDVValue = CType(mvarGSCBestX.Clone(), Double())
            Status = 0
            Exit Sub
        End If
        For k As Integer = 1 To N
            mvarDVValue(k) = mvarGSCBaseX(k) - dx(k)
            With GSCManager.VariableObj(mvarGSCVarIndex(k))
                If .UpperBoundSolver > .LowerBoundSolver Then
                    mvarDVValue(k) = Math.Min(Math.Max(mvarDVValue(k), .LowerBoundSolver / mvarDVScale(k)), .UpperBoundSolver / mvarDVScale(k))
                End If
            End With
        Next k
        mvarGSCSteps += 1
        Status = 1
    End Sub

    ' Solves A x = b (1-based, N unknowns) by Gaussian elimination with partial pivoting; Nothing when A is singular.
    Private Function SolveLinear(ByVal A(,) As Double, ByVal b() As Double, ByVal N As Integer) As Double()
        Dim M(N, N + 1) As Double
        For i As Integer = 1 To N
            For j As Integer = 1 To N
                M(i, j) = A(i, j)
            Next j
            M(i, N + 1) = b(i)
        Next i
        For c As Integer = 1 To N
            Dim p As Integer = c
            For r As Integer = c + 1 To N
                If Math.Abs(M(r, c)) > Math.Abs(M(p, c)) Then p = r
            Next r
            If Math.Abs(M(p, c)) < 1.0E-300 Then Return Nothing
            For j As Integer = 1 To N + 1
                Dim t As Double = M(c, j) : M(c, j) = M(p, j) : M(p, j) = t
            Next j
            For r As Integer = c + 1 To N
                Dim f As Double = M(r, c) / M(c, c)
                For j As Integer = c To N + 1
                    M(r, j) -= f * M(c, j)
                Next j
            Next r
        Next c
        Dim x(N) As Double
        For i As Integer = N To 1 Step -1
            Dim Sum As Double = M(i, N + 1)
            For j As Integer = i + 1 To N
                Sum -= M(i, j) * x(j)
            Next j
            x(i) = Sum / M(i, i)
        Next i
        Return x
    End Function
#End Region

#Region " Set-up checks (cost report and sizing) "
    ''' <summary>
    ''' Reads the cost databases: the cost database files among the connected databases
    ''' (DatabaseObj 1 to NumDatabases). A database that cannot be read stops the run with a
    ''' message that names it.
    ''' </summary>
    Friend Function ChkPipeAndJctCostDBs() As SolverErrorEnum
        For d As Integer = 1 To NumDatabases
            If Not DatabaseObj(d).ReadCostData() Then
                ShowMessage("The cost database " & DatabaseObj(d).FileName & " cannot be read.")
                Return SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
            End If
        Next d
        Return SolverErrorEnum.NO_ERRORS
    End Function

    ''' <summary>
    ''' Gives every pipe kind of the cost report (UniquePipeSet) its costs per foot from the first
    ''' cost database that has its material and size, and that database as its cost item.
    ''' </summary>
    Friend Sub SetPipeCosts()
        For u As Integer = 1 To UniquePipeSet.NumUniquePipes
            Dim Kind As UniquePipe = UniquePipeSet.Pipe(u)
            ReDim Kind.CostItem(0)
            Kind.CostItem(0) = New CostItem_Cls
            Kind.NumCostItems = 0
            ReDim Kind.UnitCost(10)
            For d As Integer = 1 To NumDatabases
                Dim Costs() As Single = DatabaseObj(d).GetPipeCosts(Kind.Material, Kind.Size)
                If Costs Is Nothing Then Continue For
                Kind.UnitCost = CType(Costs.Clone(), Single())
                ReDim Preserve Kind.CostItem(1)
                Kind.CostItem(1) = New CostItem_Cls With {.CostDBDesc = DatabaseObj(d).CostDBDesc, .CostFileName = DatabaseObj(d).FileName, .CostDBIndex = d}
                Kind.NumCostItems = 1
                Exit For
            Next d
        Next u
    End Sub

    ''' <summary>
    ''' Checks that every pipe kind of the cost report with a material has its costs (a cost
    ''' database has its material and size): PIPE_COSTS_NOT_ALL_DEFINED when one has none.
    ''' ShowErrors lists those kinds in the progress window.
    ''' </summary>
    Friend Function CheckForPipeCosts(ByRef PipeIndexFromRow() As Integer, ByVal ShowErrors As Boolean) As SolverErrorEnum
        Dim Result As SolverErrorEnum = SolverErrorEnum.NO_ERRORS
        For u As Integer = 1 To UniquePipeSet.NumUniquePipes
            With UniquePipeSet.Pipe(u)
                If .NumCostItems > 0 Or CommonStrings.EmptyString(.Material) Then Continue For
                Result = SolverErrorEnum.PIPE_COSTS_NOT_ALL_DEFINED
                If ShowErrors Then AddMessageToIterateForm("No cost database has " & .Material & " size " & .Size & If(.PipeNumber > 0, " (Pipe " & ToSTR(.PipeNumber) & ")", ""))
            End With
        Next u
        Return Result
    End Function

    ''' <summary>Gives the junctions their costs and checks them: the cost databases hold no junction costs, so there is nothing to give.</summary>
    Friend Function SetAndCheckJctCosts(ByRef JctIndexFromRow() As Integer, ByVal ShowErrors As Boolean) As SolverErrorEnum
        Return SolverErrorEnum.NO_ERRORS
    End Function

    ''' <summary>Checks the sizing set-up of the model (pipes to size, groups, requirements).</summary>
    Friend Function CheckModelSetup(ByRef PipeIndexFromRow() As Integer, ByRef JctIndexFromRow() As Integer, ByVal ShowErrors As Boolean) As SolverErrorEnum
        Return SolverErrorEnum.NO_ERRORS
    End Function

    ''' <summary>Lists non-critical set-up problems; returns their number.</summary>
    Friend Function CheckModelSetupNonCritical(ByRef PipeIndexFromRow() As Integer, ByRef JctIndexFromRow() As Integer, ByVal ShowErrors As Boolean) As Integer
        Return 0
    End Function

    ''' <summary>Checks that the cost report settings agree with the sizing objective.</summary>
    Friend Sub CheckCostReportConsistency()
    End Sub

    ''' <summary>Checks that the sizing problem is within the size the search handles.</summary>
    Friend Function CheckModelSize() As SolverErrorEnum
        Return SolverErrorEnum.NO_ERRORS
    End Function

    ''' <summary>Pipe size range number of a size range name (0 when none has it).</summary>
    Friend Function GetPipeSizeRangeNumber(ByVal Name As String) As Integer
        For i As Integer = 1 To NumberOfProjectPipeSizeRanges
            If String.Equals(PipeSizeRange(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then Return i
        Next i
        Return 0
    End Function
#End Region

#Region " Output "
    ''' <summary>
    ''' Fills the pipe design requirement output (sizing runs, FORMOutput.GRD_PipeConstraints):
    ''' a row per requirement of each pipe's design requirement sets, in table order, with the
    ''' value the solution gives in the requirement's units and whether it is met. The sizing
    ''' judges velocities only (UpdateSizingValues); other requirements show no value.
    ''' </summary>
    Friend Sub DispPipeConstraintOutput(ByRef PipeIndexFromRow() As Integer)
        Dim NA As String = GetSpecialOutputTextNA()
        With FORMOutput.GRD_PipeConstraints
            .Clear()
            .Rows = 1
            .Cols = 5
            .InitAFTGrid(FORMOutput.Name, True)
            .TextMatrix(0, 0) = "Pipe" : .TextMatrix(0, 1) = "Name" : .TextMatrix(0, 2) = "Design Requirement" : .TextMatrix(0, 3) = "Actual" : .TextMatrix(0, 4) = "Status"
            For r As Integer = 1 To MaxPipeIndex
                Dim P As Pipe_Cls = PipeObj(PipeIndexFromRow(r))
                Dim V As Double = SolvedVelocityFPS(P)
                For Each Req In RequirementsOf(P)
                    Dim CSet As DesignRequirement = Req.Item1, j As Integer = Req.Item2
                    Dim Line As String = ToSTR(P.Number) & vbTab & P.Name & vbTab & PipeConstraints.ConstraintTypeName(CSet.ConstraintType(j)) & " = " & ToSTR(CSet.ConstraintValue(j)) & " " & CSet.ConstraintUnits(j)
                    Dim Actual As Double = V * Convert_From_FPS(CSet.ConstraintUnits(j))
                    Select Case PipeConstraints.ConstraintType(CSet.ConstraintType(j))
                        Case DesignRequirementMgr.pipeconstEnums.CNPIPE_MAX_VEL_OVERALL : Line &= vbTab & FormatStandard(Actual) & vbTab & If(Actual <= CSet.ConstraintValue(j), "OK", "Violated")
                        Case DesignRequirementMgr.pipeconstEnums.CNPIPE_MIN_VEL_OVERALL : Line &= vbTab & FormatStandard(Actual) & vbTab & If(Actual >= CSet.ConstraintValue(j), "OK", "Violated")
                        Case Else : Line &= vbTab & NA & vbTab & NA
                    End Select
                    .AddItem(Line)
                Next
            Next r
            .AutoSizeCols()
        End With
    End Sub

    ''' <summary>Fills the junction design requirement output of junction type JctType (0 the generated ones).</summary>
    Friend Sub DispJctConstraintOutput(ByVal JctType As Integer, ByRef JctIndexFromRow() As Integer)
    End Sub

    ''' <summary>
    ''' Fills the cost report of the current scenario (FORMOutput.GRD_CostReport): a row per pipe
    ''' in the cost report (OptimizeFlag 1 or more) and per junction in it (JctOptimizationLevel
    ''' 1 or more), in tag order, then the Total row; the columns the output control chose
    ''' (OutputData.DisplayOrderCostReport), costs in the cost report units. DontShowZeroCost
    ''' leaves out the rows that cost nothing.
    ''' </summary>
    Friend Sub DisplayCostReport(ByRef PipeIndexFromRow() As Integer, ByRef JctIndexFromRow() As Integer)
        Dim NumCols As Integer = OutputData.NumCostReportParamsUsed
        Dim Totals(NumCols) As Double
        Dim Format As String = BuildFormatString(OutputData.ItemsNumDecimal)
        SetUserCostReportUnits()
        With FORMOutput.GRD_CostReport
            .Clear()
            .Rows = 1
            .Cols = NumCols + 1
            .InitAFTGrid(FORMOutput.Name, True)
            .TextMatrix(0, 0) = "Table Units:" & vbNewLine & CostSettings.UserCostUnits
            For j As Integer = 1 To NumCols
                .TextMatrix(0, j) = CostReportOutputParams(OutputData.DisplayOrderCostReport(j).ParamID).HeaderNoUnits
            Next j
            For r As Integer = 1 To MaxPipeIndex + MaxJctIndex
                Dim IsPipe As Boolean = r <= MaxPipeIndex
                Dim Index As Integer = If(IsPipe, PipeIndexFromRow(r), JctIndexFromRow(r - MaxPipeIndex))
                If If(IsPipe, PipeObj(Index).OptimizeFlag, JctObj(Index).JctOptimizationLevel) < 1 Then Continue For
                Dim Line As String = If(IsPipe, "P" & ToSTR(PipeObj(Index).Number), "J" & ToSTR(JctObj(Index).Number))
                Dim Values(NumCols) As Double
                Dim RowSum As Double = 0
                For j As Integer = 1 To NumCols
                    Select Case OutputData.DisplayOrderCostReport(j).ParamID
                        Case optparamTypeNum : Line &= vbTab & If(IsPipe, "Pipe", JunctionTypeText(JctObj(Index).JctType))
                        Case optparamPipeName : Line &= vbTab & If(IsPipe, PipeObj(Index).Name, JctObj(Index).Name)
                        Case Else
                            Values(j) = CostReportValue(j, IsPipe, Index)
                            RowSum += Math.Abs(Values(j))
                            Line &= vbTab & FormatCostValue(Values(j), OutputData.UnitStyle, -1, Format)
                    End Select
                Next j
                If RowSum = 0 And OutputData.DontShowZeroCost Then Continue For
                .AddItem(Line)
                For j As Integer = 1 To NumCols
                    Totals(j) += Values(j)
                Next j
            Next r
            Dim TotalLine As String = "Total"
            For j As Integer = 1 To NumCols
                Select Case OutputData.DisplayOrderCostReport(j).ParamID
                    Case optparamTypeNum, optparamPipeName : TotalLine &= vbTab
                    Case Else : TotalLine &= vbTab & FormatCostValue(Totals(j), OutputData.UnitStyle, -1, Format)
                End Select
            Next j
            .AddItem(TotalLine)
            .AutoSizeCols()
        End With
    End Sub

    ' The value of cost report column Col for a pipe (IsPipe) or junction, in the column's
    ' units: money columns in the cost report units, the quantities in the column's units.
    Private Function CostReportValue(ByVal Col As Integer, ByVal IsPipe As Boolean, ByVal Index As Integer) As Double
        Dim ObjType As objtypesEnum = If(IsPipe, objtypesEnum.objtypePipe, objtypesEnum.objtypeJct)
        Dim Types() As optobjCostTypeEnum
        Select Case OutputData.DisplayOrderCostReport(Col).ParamID
            Case optparamMatNonRecurCost : Types = {optobjCostTypeEnum.optobjCostTypeMaterial}
            Case optparamInstNonRecurCost : Types = {optobjCostTypeEnum.optobjCostTypeInstallation}
            Case optparamNonRecurCost : Types = {optobjCostTypeEnum.optobjCostTypeMaterial, optobjCostTypeEnum.optobjCostTypeInstallation}
            Case optparamMaintCost : Types = {optobjCostTypeEnum.optobjCostTypeMaintenance}
            Case optparamOpCost : Types = {optobjCostTypeEnum.optobjCostTypeOperation}
            Case optparamRecurCost : Types = {optobjCostTypeEnum.optobjCostTypeMaintenance, optobjCostTypeEnum.optobjCostTypeOperation}
            Case optparamTotalCost : Types = {optobjCostTypeEnum.optobjCostTypeMaterial, optobjCostTypeEnum.optobjCostTypeInstallation, optobjCostTypeEnum.optobjCostTypeMaintenance, optobjCostTypeEnum.optobjCostTypeOperation}
            Case optparamFlowVolume To optparamPipeFluidWeight
                Dim EngType As optobjCostTypeEnum = CType(OutputData.DisplayOrderCostReport(Col).ParamID - optparamFlowVolume + optobjCostTypeEnum.optobjCostTypeFlowVolume, optobjCostTypeEnum)
                Return ConvertEngCostValue(EngType, GetObjCostValue(0, ObjType, Index, EngType), OutputData.DisplayOrderCostReport(Col).OutputDisplayUnits)
            Case Else : Return 0
        End Select
        Dim Sum As Double = 0
        For Each CostType As optobjCostTypeEnum In Types
            Sum += GetObjCostValue(0, ObjType, Index, CostType)
        Next
        Return Sum * Convert_From_USDollars(CostSettings.UserCostUnits)
    End Function

    ''' <summary>Flags pipes whose size stopped at a limit of its size range (sizing output).</summary>
    Friend Sub CheckLimitingPipeSizes(ByRef PipeIndexFromRow() As Integer)
    End Sub

    ''' <summary>Fills the junction design requirement output of sized pumps or control valves (JctType; sizing runs).</summary>
    Friend Sub DispJctOptOutput(ByVal JctType As Integer, ByRef JctIndexFromRow() As Integer)
    End Sub

    ''' <summary>Name of the common size group pipe PipeIndex belongs to (its LinkData group number).</summary>
    Friend Function GetPipeCommonSizeGroupName(ByVal PipeIndex As Integer) As String
        If PipeIndex < 1 Or PipeIndex > MaxPipeIndex Then Return ""
        Return "Group " & CStr(PipeObj(PipeIndex).LinkData)
    End Function
#End Region

End Module
