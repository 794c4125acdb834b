''' <summary>
''' Goal seek and control (GlobalDeclarations.GSCManager): the variables (inputs the search may
''' change) and the goals (results it must reach), both 1-based, each applied or not. Only a
''' run with goal seek in use (MDI gscAccess) sets up and runs the search; in every other run
''' the manager has no applied variable or goal and the steady solve passes through it.
''' ObjectType of both: 0 a pipe, greater than 0 a junction type; for goals -1 a junction group
''' and -2 the maximum or minimum over a group.
''' </summary>
Friend Class GSCMgr

    Private ReadOnly mvarVariables As New List(Of GSCVariable) From {New GSCVariable}
    Private ReadOnly mvarGoals As New List(Of GSCGoal) From {New GSCGoal}

    Friend ReadOnly Property NumVariables() As Integer
        Get
            Return mvarVariables.Count - 1
        End Get
    End Property

    Friend ReadOnly Property NumGoals() As Integer
        Get
            Return mvarGoals.Count - 1
        End Get
    End Property

    ''' <summary>Variable Index (an empty one outside 1 to NumVariables).</summary>
    Friend ReadOnly Property VariableObj(ByVal Index As Integer) As GSCVariable
        Get
            If Index < 1 Or Index >= mvarVariables.Count Then Return New GSCVariable
            Return mvarVariables(Index)
        End Get
    End Property

    ''' <summary>Goal Index (an empty one outside 1 to NumGoals).</summary>
    Friend ReadOnly Property GoalObj(ByVal Index As Integer) As GSCGoal
        Get
            If Index < 1 Or Index >= mvarGoals.Count Then Return New GSCGoal
            Return mvarGoals(Index)
        End Get
    End Property

    ''' <summary>Number of applied variables.</summary>
    Friend ReadOnly Property NumAppliedVariables() As Integer
        Get
            Dim n As Integer = 0
            For i As Integer = 1 To NumVariables
                If mvarVariables(i).Apply Then n += 1
            Next i
            Return n
        End Get
    End Property

    ''' <summary>Number of applied goals; DifferentialOnly counts the differential ones alone.</summary>
    Friend Function NumAppliedGoals(ByVal DifferentialOnly As Boolean) As Integer
        Dim n As Integer = 0
        For i As Integer = 1 To NumGoals
            If mvarGoals(i).Apply And (Not DifferentialOnly Or mvarGoals(i).Differential) Then n += 1
        Next i
        Return n
    End Function

    ''' <summary>
    ''' Number of applied variables the search moves on its own: linked variables (LinkTag not 0)
    ''' follow another and are not counted. SolverOnly counts those already set up for the solver.
    ''' </summary>
    Friend Function NumAppliedUniqueVariables(ByVal SolverOnly As Boolean) As Integer
        Dim n As Integer = 0
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                If .Apply And .LinkTag = 0 And (Not SolverOnly Or .DesignVariableIndex > 0) Then n += 1
            End With
        Next i
        Return n
    End Function

    ''' <summary>True when an applied variable is a value of the junction numbered JctNumber.</summary>
    Friend Function IsJctaGSCVariable(ByVal JctNumber As Integer) As Boolean
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                If .Apply And .ObjectType > 0 And .ObjectTag = JctNumber Then Return True
            End With
        Next i
        Return False
    End Function

    ''' <summary>Adds a variable (the goal seek window's list); returns its number.</summary>
    Friend Function AddVariable(ByVal Variable As GSCVariable) As Integer
        mvarVariables.Add(Variable)
        Return NumVariables
    End Function

    ''' <summary>Adds a goal (the goal seek window's list); returns its number.</summary>
    Friend Function AddGoal(ByVal Goal As GSCGoal) As Integer
        mvarGoals.Add(Goal)
        Return NumGoals
    End Function

    ''' <summary>True in a goal-seek run when an applied variable is parameter ParameterType of the junction numbered JctNumber.</summary>
    Friend Function IsJctaGSCVariableType(ByVal JctNumber As Integer, ByVal ParameterType As Integer) As Boolean
        If FORMMDI Is Nothing OrElse FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Return False
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                If .Apply And .ObjectType > 0 And .ObjectTag = JctNumber And .ParameterType = ParameterType Then Return True
            End With
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Before a goal-seek run: finds the pipe or junction of every applied variable and goal
    ''' (ObjectIndex, Object index of the goal ends) and numbers the design variables. Returns
    ''' False, with the problems one a line in Message, when an applied one names no object.
    ''' </summary>
    Friend Function SetupSolver(ByRef Message As String) As Boolean
        Message = ""
        Dim DV As Integer = 0
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                .ObjectIndex = FindObject(.ObjectType, .ObjectTag)
                .DesignVariableIndex = 0
                If .Apply Then
                    If .ObjectIndex = 0 Then Message = Message & "Variable " & CStr(i) & " refers to an object that does not exist." & vbCrLf
                    If .ObjectIndex > 0 Then .VariableValueSolver = GetObjectValue(mvarVariables(i))
                    If .LinkTag = 0 Then
                        DV += 1
                        .DesignVariableIndex = DV
                    End If
                End If
            End With
        Next i
        For i As Integer = 1 To NumGoals
            With mvarGoals(i)
                If .ObjectType >= 0 Then
                    .Object1Index = FindObject(.ObjectType, .Object1Tag)
                    .Object2Index = If(.Differential, FindObject(.ObjectType, .Object2Tag), 0)
                    If .Apply And (.Object1Index = 0 Or (.Differential And .Object2Index = 0)) Then
                        Message = Message & "Goal " & CStr(i) & " refers to an object that does not exist." & vbCrLf
                    End If
                End If
            End With
        Next i
        Return Message.Length = 0
    End Function

    ''' <summary>
    ''' Checks that the applied variables and goals can be solved together: at least as many
    ''' goals as unique variables. Returns False with the reason in Message. ScenarioIndex and
    ''' ShowAll are taken from the callers (-1: the current scenario).
    ''' </summary>
    Friend Function CheckVariablesAndGoals(ByRef Message As String, ByVal ScenarioIndex As Integer, ByVal ShowAll As Boolean) As Boolean
        Message = ""
        Dim NumVars As Integer = NumAppliedUniqueVariables(False)
        Dim NumGoalsApplied As Integer = NumAppliedGoals(False)
        If NumVars <> NumGoalsApplied Then
            Message = "There are " & CStr(NumVars) & " applied variables and " & CStr(NumGoalsApplied) & " applied goals. The number of variables must equal the number of goals."
            Return False
        End If
        Return True
    End Function

    ''' <summary>After the setup solve of a goal-seek run: each applied variable takes its object's present value (solver units), where the search starts.</summary>
    Friend Sub TakeStartValues()
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                If .Apply And .ObjectIndex > 0 Then .VariableValueSolver = GetObjectValue(mvarVariables(i))
            End With
        Next i
    End Sub

    ''' <summary>Sets up the variable bounds in solver units (gated: goal seek in use).</summary>
    Friend Sub SetupBoundsSolver()
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                .LowerBoundSolver = FromUserValue(mvarVariables(i), .LowerBound)
                .UpperBoundSolver = FromUserValue(mvarVariables(i), .UpperBound)
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Puts Value (solver units) into variable Index and into the variables linked to it
    ''' (LinkTag = Index), within the bounds when an upper bound above the lower is set, and
    ''' marks their junctions so that UpdateSolverDataAffectedByDesignVariables takes them up.
    ''' Junction variables: a tank (2) its liquid elevation, surface pressure or temperature
    ''' (solveValueEnum, through the tank's own GSC transfer), a pump (17) its speed (fraction),
    ''' a branch (1) or assigned flow (3) its flow (lbm/s), an assigned pressure (4) its pressure
    ''' or temperature (solveValueEnum), a control valve (9) its set point (pressure, or flow for a
    ''' flow control valve). Pipe variables (ObjectType 0): ParameterType 0 the diameter, 1 the
    ''' length (feet), the sizes the solver uses until the next run starts.
    ''' </summary>
    Friend Sub SetVariableSolverValue(ByVal Index As Integer, ByVal Value As Double)
        For i As Integer = 1 To NumVariables
            Dim V As GSCVariable = mvarVariables(i)
            If Not V.Apply Or V.ObjectIndex = 0 Or (i <> Index And V.LinkTag <> Index) Then Continue For
            Dim X As Double = Value
            If V.UpperBoundSolver > V.LowerBoundSolver Then X = Math.Min(Math.Max(X, V.LowerBoundSolver), V.UpperBoundSolver)
            V.VariableValueSolver = CSng(X)
            Select Case V.ObjectType
                Case JunctionTypeEnum.jTank
                    With JctObj(V.ObjectIndex).JTank
                        .TransferXTSAndGSCValuesToSolver(solverValueTypeEnum.solverValueTypeGSC, V.ParameterType, CSng(X))
                        ' A steady level is also the level of the hydrostatic pressures.
                        If V.ParameterType = solveValueEnum.solveElevation And .LiquidSurfaceType = 0 Then .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) = X
                    End With
                Case JunctionTypeEnum.jPump
                    With JctObj(V.ObjectIndex).JPump
                        .SpeedSolver = CSng(X)
                        .UpdatePumpCurveData(.ImpellerSizeSolver, .ImpellerRatioSolver, .SpeedSolver, .PumpCH, .PumpCQ, .PumpCE)
                    End With
                Case 0
                    If V.ParameterType = 0 Then PipeObj(V.ObjectIndex).SetSolverIDFeet(X)
                    If V.ParameterType = 1 Then PipeObj(V.ObjectIndex).SetSolverLengthFeet(X)
                Case JunctionTypeEnum.jEnd
                    JctObj(V.ObjectIndex).JBranch.BoundaryFlowSolver = CSng(X)
                Case JunctionTypeEnum.jFlowKnown
                    JctObj(V.ObjectIndex).JFlowKnown.FlowSolver = X
                Case JunctionTypeEnum.jPressKnown
                    If V.ParameterType = solveValueEnum.solvePressure Then JctObj(V.ObjectIndex).JPresKnown.PressureSolver = CSng(X)
                    If V.ParameterType = solveValueEnum.solveTemperature Then JctObj(V.ObjectIndex).JPresKnown.TemperatureSolver = CSng(X)
                Case JunctionTypeEnum.jControlValve
                    With JctObj(V.ObjectIndex).JControlValve
                        If .ValveType = GlobalDeclarations.cvtypeFCV Then .FlowControlSolver = CSng(X) Else .PressureControlSolver = CSng(X)
                    End With
            End Select
            If V.ObjectType > 0 Then JctObj(V.ObjectIndex).GSCDesignVariableDirty = True
        Next i
    End Sub

    ' The present value of a variable's parameter in solver units (as SetVariableSolverValue).
    Private Shared Function GetObjectValue(ByVal V As GSCVariable) As Single
        Dim SolverValue As Single
        Select Case V.ObjectType
            Case JunctionTypeEnum.jTank
                JctObj(V.ObjectIndex).JTank.GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, V.ParameterType, "", SolverValue)
            Case JunctionTypeEnum.jPump
                SolverValue = JctObj(V.ObjectIndex).JPump.SpeedSolver
            Case 0
                If V.ParameterType = 0 Then SolverValue = CSng(PipeObj(V.ObjectIndex).IDFeet(diaChangeEnum.diaSolver))
                If V.ParameterType = 1 Then SolverValue = PipeObj(V.ObjectIndex).LengthTotalFeet
            Case JunctionTypeEnum.jEnd
                SolverValue = JctObj(V.ObjectIndex).JBranch.BoundaryFlowSolver
            Case JunctionTypeEnum.jFlowKnown
                SolverValue = CSng(JctObj(V.ObjectIndex).JFlowKnown.FlowSolver)
            Case JunctionTypeEnum.jPressKnown
                SolverValue = If(V.ParameterType = solveValueEnum.solveTemperature, JctObj(V.ObjectIndex).JPresKnown.TemperatureSolver, JctObj(V.ObjectIndex).JPresKnown.PressureSolver)
            Case JunctionTypeEnum.jControlValve
                With JctObj(V.ObjectIndex).JControlValve
                    SolverValue = If(.ValveType = GlobalDeclarations.cvtypeFCV, .FlowControlSolver, .PressureControlSolver)
                End With
            Case Else
                SolverValue = V.VariableValueSolver
        End Select
        Return SolverValue
    End Function

    ' A value of variable V in its user units, in solver units.
    Private Shared Function FromUserValue(ByVal V As GSCVariable, ByVal UserValue As Single) As Single
        If Not UnitsExist(V.VariableUserUnits) Then Return UserValue
        Select Case V.ObjectType
            Case JunctionTypeEnum.jTank
                If V.ParameterType = solveValueEnum.solveElevation Then Return CSng(UserValue * Convert_To_Feet(V.VariableUserUnits))
                If V.ParameterType = solveValueEnum.solvePressure Then Return CSng(ConvertPressure(UserValue, V.VariableUserUnits, "", -1))
                If V.ParameterType = solveValueEnum.solveTemperature Then Return CSng(ConvertTemperature(UserValue, V.VariableUserUnits, ""))
            Case JunctionTypeEnum.jPump
                Return CSng(UserValue * Convert_To_Decimal(V.VariableUserUnits))
            Case 0
                Return CSng(UserValue * Convert_To_Feet(V.VariableUserUnits))
            Case JunctionTypeEnum.jEnd, JunctionTypeEnum.jFlowKnown, JunctionTypeEnum.jPressKnown, JunctionTypeEnum.jControlValve
                If IsUnitsInFamily(UnitsEnum.unitsPressure, V.VariableUserUnits) Then Return CSng(ConvertPressure(UserValue, V.VariableUserUnits, "", -1))
                If V.ParameterType = solveValueEnum.solveTemperature And V.ObjectType = JunctionTypeEnum.jPressKnown Then Return CSng(ConvertTemperature(UserValue, V.VariableUserUnits, ""))
                Return CSng(UserValue * MassFlowFactor(V))
        End Select
        Return UserValue
    End Function

    ' A solver value of variable V in its user units.
    Private Shared Function ToUserValue(ByVal V As GSCVariable, ByVal SolverValue As Single) As Single
        If Not UnitsExist(V.VariableUserUnits) Then Return SolverValue
        Select Case V.ObjectType
            Case JunctionTypeEnum.jTank
                If V.ParameterType = solveValueEnum.solveElevation Then Return CSng(SolverValue * Convert_From_Feet(V.VariableUserUnits))
                If V.ParameterType = solveValueEnum.solvePressure Then Return CSng(ConvertPressure(SolverValue, "", V.VariableUserUnits, -1))
                If V.ParameterType = solveValueEnum.solveTemperature Then Return CSng(ConvertTemperature(SolverValue, "", V.VariableUserUnits))
            Case JunctionTypeEnum.jPump
                Return CSng(SolverValue / Convert_To_Decimal(V.VariableUserUnits))
            Case 0
                Return CSng(SolverValue * Convert_From_Feet(V.VariableUserUnits))
            Case JunctionTypeEnum.jEnd, JunctionTypeEnum.jFlowKnown, JunctionTypeEnum.jPressKnown, JunctionTypeEnum.jControlValve
                If IsUnitsInFamily(UnitsEnum.unitsPressure, V.VariableUserUnits) Then Return CSng(ConvertPressure(SolverValue, "", V.VariableUserUnits, -1))
                If V.ParameterType = solveValueEnum.solveTemperature And V.ObjectType = JunctionTypeEnum.jPressKnown Then Return CSng(ConvertTemperature(SolverValue, "", V.VariableUserUnits))
                Return CSng(SolverValue / MassFlowFactor(V))
        End Select
        Return SolverValue
    End Function

    ' A flow variable's factor from its user units to lbm/s: a volumetric unit takes the density of the junction's first pipe.
    Private Shared Function MassFlowFactor(ByVal V As GSCVariable) As Double
        If IsUnitsInFamily(UnitsEnum.unitsFlow, V.VariableUserUnits) Then Return Convert_To_CFS(V.VariableUserUnits) * PipeObj(JctObj(V.ObjectIndex).PipeIndex(1)).rho
        Return Convert_To_lbm_s(V.VariableUserUnits)
    End Function

    ''' <summary>
    ''' Takes the achieved value of every applied goal from the solution: the output parameter
    ''' ParameterType of its pipe (ObjectType 0) or junction (greater than 0), in solver units
    ''' (GoalActualSolver) and in the goal's units (GoalActualUser); a differential goal takes
    ''' object 1 less object 2. Group goals (ObjectType below 0) are left as they are.
    ''' </summary>
    Friend Sub UpdateGoalValues()
        For i As Integer = 1 To NumGoals
            With mvarGoals(i)
                If Not .Apply Or .ObjectType < 0 Or .Object1Index = 0 Then Continue For
                .GoalActualSolver = CSng(OutputValue(.ObjectType, .ParameterType, .Object1Index, "", False))
                .GoalActualUser = CSng(OutputValue(.ObjectType, .ParameterType, .Object1Index, .GoalValueUnits, True))
                If .Differential And .Object2Index > 0 Then
                    .GoalActualSolver -= CSng(OutputValue(.ObjectType, .ParameterType, .Object2Index, "", False))
                    .GoalActualUser -= CSng(OutputValue(.ObjectType, .ParameterType, .Object2Index, .GoalValueUnits, True))
                End If
            End With
        Next i
    End Sub

    ' Output parameter OutType of pipe (ObjectType 0) or junction ObjIndex, in Units when Convert.
    Private Shared Function OutputValue(ByVal ObjectType As Integer, ByVal OutType As Integer, ByVal ObjIndex As Integer, ByVal Units As String, ByVal Convert As Boolean) As Double
        If ObjectType = 0 Then
            Dim Vals(MaxPipeIndex) As Double
            SolveMod.GetPipeOutputVars(Vals, OutType, Units, 0, False, Convert, -1, False)
            Return Vals(ObjIndex)
        End If
        Dim JVals(MaxJctIndex) As Double
        SolveMod.GetJctOutputVars(JVals, OutType, Units, 0, Convert, -1, False)
        Return JVals(ObjIndex)
    End Function

    ''' <summary>Clears the achieved values of the goals before the search.</summary>
    Friend Sub InitializeGoals()
        For i As Integer = 1 To NumGoals
            mvarGoals(i).GoalActualUser = 0
            mvarGoals(i).MaxMinObjIndex = 0
        Next i
    End Sub

    ''' <summary>
    ''' After the search: the final variable values become the values the user sees
    ''' (VariableValueUser) and, with FromOutput True, the goals' achieved values are taken from
    ''' the displayed results.
    ''' </summary>
    Friend Sub UpdateFinalValues(ByVal FromOutput As Boolean)
        For i As Integer = 1 To NumVariables
            With mvarVariables(i)
                If .Apply Then .VariableValueUser = ToUserValue(mvarVariables(i), .VariableValueSolver)
            End With
        Next i
    End Sub

    ''' <summary>Drops the variables and goals whose pipe or junction no longer exists.</summary>
    Friend Sub ClearAllUnusedTags()
        For i As Integer = mvarVariables.Count - 1 To 1 Step -1
            With mvarVariables(i)
                If FindObject(.ObjectType, .ObjectTag) = 0 Then mvarVariables.RemoveAt(i)
            End With
        Next i
        For i As Integer = mvarGoals.Count - 1 To 1 Step -1
            With mvarGoals(i)
                If .ObjectType >= 0 AndAlso (FindObject(.ObjectType, .Object1Tag) = 0 OrElse (.Differential AndAlso FindObject(.ObjectType, .Object2Tag) = 0)) Then
                    mvarGoals.RemoveAt(i)
                End If
            End With
        Next i
    End Sub

    ' Index of the pipe (ObjectType 0) or junction (greater than 0) numbered Tag; 0 when none.
    Private Shared Function FindObject(ByVal ObjectType As Integer, ByVal Tag As Integer) As Integer
        If ObjectType = 0 Then
            For i As Integer = 1 To MaxPipeIndex
                If PipeObj(i).Number = Tag Then Return i
            Next i
        ElseIf ObjectType > 0 Then
            For j As Integer = 1 To MaxJctIndex
                If JctObj(j).Number = Tag Then Return j
            Next j
        End If
        Return 0
    End Function

End Class

''' <summary>
''' A goal-seek variable: the object (type, number, index once set up) and parameter it
''' changes, its bounds, its value as the user sees it and in solver units, whether it is
''' applied, the variable it follows (LinkTag, 0 none) and its design variable number.
''' </summary>
Friend Class GSCVariable
    Friend Apply As Boolean
    Friend ObjectType As Integer
    Friend ObjectTag As Integer
    Friend ObjectIndex As Integer
    Friend ParameterType As Integer
    Friend LinkTag As Integer
    Friend DesignVariableIndex As Integer
    Friend LowerBound As Single
    Friend UpperBound As Single
    Friend LowerBoundSolver As Single
    Friend UpperBoundSolver As Single
    Friend VariableValueUser As Single
    Friend VariableValueSolver As Single
    Friend VariableUserUnits As String = ""
End Class

''' <summary>
''' A goal: the objects (numbers Object1Tag/Object2Tag, their locations 0 the junction, 1 the
''' pipe inlet, 2 its outlet) and parameter, the goal value and units, whether it is a
''' difference of two objects, the junction type of a group max/min goal, and what the search
''' achieved (GoalActualUser, the object of the max/min).
''' </summary>
Friend Class GSCGoal
    Friend Apply As Boolean
    Friend Differential As Boolean
    Friend ObjectType As Integer
    Friend ParameterType As Integer
    Friend GroupMaxMinJctType As Integer
    Friend Object1Tag As Integer
    Friend Object1Location As Integer
    Friend Object1Index As Integer
    Friend Object2Tag As Integer
    Friend Object2Location As Integer
    Friend Object2Index As Integer
    Friend GoalValue As Single
    Friend GoalValueUnits As String = ""
    Friend GoalActualUser As Single
    Friend MaxMinObjIndex As Integer
    ''' <summary>The achieved value in solver units (set by the search).</summary>
    Friend GoalActualSolver As Single

    ''' <summary>The achieved value in solver units; Scaled divides by the goal value.</summary>
    Friend Function GetCurrentSolverValue(ByVal Scaled As Boolean) As Single
        If Scaled And GoalValue <> 0 Then Return GoalActualSolver / GoalValue
        Return GoalActualSolver
    End Function

    ''' <summary>True when the achieved value meets the goal within the relative tolerance of 0.1 %. SolVarTag returns the tag of the object checked.</summary>
    Friend Function CheckGoalResult(ByRef SolVarTag As String) As Boolean
        SolVarTag = CStr(Object1Tag)
        If GoalValue = 0 Then Return Math.Abs(GoalActualUser) < 0.000001
        Return Math.Abs(GoalActualUser - GoalValue) <= 0.001 * Math.Abs(GoalValue)
    End Function
End Class
