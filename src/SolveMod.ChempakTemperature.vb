' Works out a fluid temperature from a known property value at a given pressure, restores a
' scenario's archived output for display, and finds a multi-scenario output row for an object. The
' temperature search calls the Chempak library to bracket the known value with three temperatures,
' then narrows the bracket by quadratic interpolation. The archive routine reloads stored output,
' rebuilds derived solver state and then calls the result views. Both routines report through the
' shared SolverError value. The temperature search sets it on library failure or non-convergence,
' and the archive routine resets it and sets it from the unarchive status and RunCompleteFlag.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod


#Region "Solve module global declarations"

    ''' <summary>
    ''' Returns the temperature at which property KnownStateType equals Known at pressure PKnown,
    ''' passed through TemperatureLimit. It returns 100 directly when the library flags an error
    ''' while bracketing. The search treats the property as rising with temperature, so a property
    ''' below Known means the temperature must go higher. Known is passed ByRef but is only read.
    ''' </summary>
    Private Function ChempakTempFromP_Any(ByVal KnownStateType As Integer, ByRef Known As Double, ByVal PKnown As Double) As Double

        Dim Upper As Double
        Dim Value As Double
        Dim CalcProp As Double
        Dim Range As Double
        Dim Tolerance As Single
        Dim Temp(3) As Double
        Dim Property_Renamed(3) As Double
        Dim TempIndex As Integer
        Dim PropertyIndex As Integer
        Dim A(4) As Double 'coeff

        Dim Lowest As Double

        Dim IL As Integer
        Dim SwapValue As Double
        Dim RetFlag As Integer
        Dim FlagLowTemp As Boolean

        Dim DontSync As Boolean
        Dim LastAvg As Double

        DontSync = True

        ' PKnown is ByVal, so this default of 14.7 applies only inside this call and is not seen
        ' by the caller.
        If PKnown <= 0.0 Then PKnown = 14.7 '01/20/06 remove variable, replaced by constant
        Range = 25.0#
        ' Tolerance is the relative tolerance used in the convergence test at the end of the loop.
        ' It is 1e-4 when InterpolationAccuracy is 2 and 1e-5 otherwise.
        If SystemData.InterpolationAccuracy = 2 Then
            Tolerance = 0.0001!
        Else
            Tolerance = 0.00001!
        End If
        ' These two values are passed unchanged to PolynomialCurveFitD on every pass. The fitted
        ' coefficients are later read as A(0) to A(2).
        TempIndex = 3 'light hydrocarbon
        PropertyIndex = 2

        'Critical temp 'These "estimates" are replace when
        '   temp limits are changed by higher/lower
        '   magnitude - High pressures may not start search at critical
        If PureFluidIR(1) > 600 And PureFluidIR(1) < 755 Then
            ' Sets the starting temperature Upper. The temperature argument is 1.0 when
            ' PureFluidIR(1) lies strictly between 600 and 755, and 0.0 otherwise. The RetFlag
            ' returned by this call picks the Select Case branch below.
            Upper = Chempak.AFTGetChempakPropertyPT(1, PKnown, 1.0#, -1,
                                            RetFlag, 0, True, 1)
        Else
            Upper = Chempak.AFTGetChempakPropertyPT(1, PKnown, 0.0#, -1,
                                            RetFlag, 0, True, 1)
        End If

        ' RetFlag 4 sets Upper to 560 and any other positive flag sets Upper to 750. In both cases
        ' Lowest is the property at that Upper. A zero or negative flag keeps the library's Upper,
        ' and Lowest comes from the same flag -1 form used for Upper.
        Select Case RetFlag
            Case 4
                'this part inserted for high pressure compressible fluids
                'P>102 atm(1500 psi), the Tcrit search will return to highest
                'case and returns 4.  The temp will then be reset
                'to determine a fluid temp if one of the other estimates
                'doesn't give flow. - set to 560F
                Upper = 560.0#
                Lowest = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Upper, 0,
                                                 RetFlag, 0, True, 1)
            Case Is > 0
                Upper = 750.0#
                Lowest = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Upper, 0,
                                                 RetFlag, 0, True, 1)
            Case Else
                Lowest = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, 0.0#, -1,
                                                 RetFlag, 0, True, 1)
        End Select

        If Known > Lowest Then

            ' Searches upward from Upper in 10-degree steps. For example, with Upper = 300 the
            ' points are 300, 305 and 310. If Known still exceeds the property at 310, the window
            ' shifts to 310 and 320, and so on.
            Range = 10.0#
            Temp(1) = Upper
            Temp(3) = Temp(1) + Range
            Temp(2) = CommonNumbers.Avg_D(Temp(1), Temp(3))
            Property_Renamed(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(1), 0,
                                                          RetFlag, 0, True, 1)
            Property_Renamed(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(2), 0,
                                                          RetFlag, 0, True, 1)
            Property_Renamed(3) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(3), 0,
                                                          RetFlag, 0, True, 1)

            ' Each step turns the old top into the bottom. Temp(2) and Property_Renamed(2) go
            ' stale here, and both are recomputed after the bracketing.
            While Known > Property_Renamed(3)

                Property_Renamed(1) = Property_Renamed(3)
                Temp(1) = Temp(3)
                Temp(3) = Temp(3) + Range
                Property_Renamed(3) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(3), 0,
                                                              RetFlag, 0, True, 1)
                'Critical temp change triggered by Changes in what prop is modeled etc
                If RetFlag > 0 Then
                    ' A library error while stepping up ends the search with 100, which bypasses
                    ' TemperatureLimit.
                    WriteLog()
                    SolverError = SolverErrorEnum.ENTHALPY_INTERPOLATION
                    '01/21/06 change code to return value of 100 as it appears elsewhere in
                    '  this function's code when the pure fluid portion of the chempak libray has an error.
                    Return 100.0#
                End If
            End While

        Else

            ' Range is still 25 here, so the first window lies below Upper. For example, Upper =
            ' 300 gives the points 265, 277.5 and 290.
            Temp(3) = Upper - 10.0#
            Temp(1) = Temp(3) - Range
            Temp(2) = CommonNumbers.Avg_D(Temp(1), Temp(3))
            Property_Renamed(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(1), 0,
                                                          RetFlag, 0, True, 1)
            Property_Renamed(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(2), 0,
                                                          RetFlag, 0, True, 1)
            Property_Renamed(3) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(3), 0,
                                                          RetFlag, 0, True, 1)

            ' Known lies between the property at Upper-10 and Lowest. The bracket therefore
            ' becomes Upper-10 to Upper, with Lowest used as the top property without a new
            ' library call.
            If Known > Property_Renamed(3) Then

                Property_Renamed(1) = Property_Renamed(3)
                Temp(1) = Temp(3)
                Property_Renamed(3) = Lowest
                Temp(3) = Upper

            Else

                FlagLowTemp = False

                ' Steps down by 25 until the bottom property falls below Known. The old bottom
                ' becomes the new top each time.
                Do Until Known > Property_Renamed(1)

                    Property_Renamed(3) = Property_Renamed(1)
                    Temp(3) = Temp(1)
                    Temp(1) = Temp(1) - Range
                    Property_Renamed(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(1), 0,
                                                                  RetFlag, 0, True, 1)

                    ' The first RetFlag of 1 jumps the bottom straight to CP_LowTemp, and this
                    ' happens only once. If Known is still not above the property there, stepping
                    ' continues down from CP_LowTemp. A later flag of 1, or any other positive
                    ' flag, returns 100.
                    If (RetFlag = 1) And Not FlagLowTemp Then 'assumed solid
                        FlagLowTemp = True
                        Temp(1) = CP_LowTemp
                        Property_Renamed(1) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(1), 0,
                                                                      RetFlag, 0, True, 1)
                    ElseIf RetFlag > 0 Then
                        WriteLog()
                        SolverError = SolverErrorEnum.ENTHALPY_INTERPOLATION
                        '01/21/06 change code to return value of 100 as it appears elsewhere in
                        '  this function's code when the pure fluid portion of the chempak libray has an error.
                        Return 100.0#
                    End If

                Loop

            End If

        End If

        ' Both bracketing paths end here, so the middle point is rebuilt from the final bracket
        ' ends.
        Temp(2) = CommonNumbers.Avg_D(Temp(1), Temp(3))
        Property_Renamed(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(2), 0,
                                                      RetFlag, 0, True, 1)

        ' When both ends give the same property, the fit has no spread in property to work with,
        ' so the midpoint temperature is used.
        If Property_Renamed(1) = Property_Renamed(3) Then
            Value = Temp(2)
        Else
            IL = 0

            ' The loop ends when the property matches Known and the estimate has settled. A match
            ' means a relative error below Tolerance or an absolute error below 0.01, and settled
            ' means a relative change from LastAvg below Tolerance. VB gives And a higher
            ' precedence than Or, so more than 1000 passes also ends it. If Known is 0, the
            ' relative test cannot pass, so only the 0.01 test can.
            Do
                IL = IL + 1

                ' LastAvg keeps the previous estimate for the settling test. On the first pass
                ' Value has not been assigned yet.
                LastAvg = Value

                ' Fits temperature as a quadratic in the property through the three bracket
                ' points. The fit is then evaluated at Known, which is inverse interpolation.
                CommonNumbers.PolynomialCurveFitD(Property_Renamed, Temp, TempIndex, PropertyIndex, A)

                Value = A(0) + A(1) * Known + A(2) * Known ^ 2
                CalcProp = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Value, 0,
                                                      RetFlag, 0, True, 1)

                ' Narrows the bracket around the new estimate. If its property is below the middle
                ' one, the middle point becomes the new top; if above, it becomes the new bottom.
                ' An exact tie leaves the bracket as it is and sets LastAvg to Value, so the step
                ' change reads as zero.
                If DontSync Then
                    Select Case CalcProp
                        Case Is < Property_Renamed(2)
                            'Point is head of pointer
                            Property_Renamed(3) = Property_Renamed(2)
                            Temp(3) = Temp(2)
                        Case Is > Property_Renamed(2)
                            Property_Renamed(1) = Property_Renamed(2)
                            Temp(1) = Temp(2)
                        Case Else
                            LastAvg = Value
                    End Select
                Else
                    Select Case CalcProp
                        Case Is < Property_Renamed(2)
                            'Point is head of pointer
                            Property_Renamed(3) = Property_Renamed(2)
                            Temp(1) = Temp(2)
                        Case Is > Property_Renamed(2)
                            Property_Renamed(1) = Property_Renamed(2)
                            Temp(3) = Temp(2)
                        Case Else
                            LastAvg = Value
                    End Select
                End If

                ' An inverted bracket is only logged, and the iteration goes on.
                If Temp(1) > Temp(3) Then
                    WriteLog()
                End If

                ' A bracket whose ends now share one property forces the loop to exit by making
                ' both convergence tests pass.
                If Property_Renamed(1) = Property_Renamed(3) Then
                    LastAvg = Value
                    CalcProp = Known
                Else
                    ' When the estimate's property equals an end of the bracket, the step falls
                    ' back to bisection. This avoids a repeated fit point. Otherwise the estimate
                    ' becomes the new middle point.
                    If (CalcProp = Property_Renamed(3)) Or (CalcProp = Property_Renamed(1)) Then
                        Temp(2) = CommonNumbers.Avg_D(Temp(1), Temp(3))
                        Property_Renamed(2) = Chempak.AFTGetChempakPropertyPT(KnownStateType, PKnown, Temp(2), 0,
                                                                      RetFlag, 0, True, 1)
                        Value = Temp(2)
                        CalcProp = Property_Renamed(2)
                    Else
                        Temp(2) = Value
                        Property_Renamed(2) = CalcProp
                    End If
                End If

                ' The new middle can fall outside its ends, so at most one swap restores Temp(1)
                ' <= Temp(2) <= Temp(3) with the matching properties. Only one of the two cases is
                ' handled per pass.
                If Temp(1) > Temp(2) Then
                    SwapValue = Temp(2)
                    Temp(2) = Temp(1)
                    Temp(1) = SwapValue
                    SwapValue = Property_Renamed(2)
                    Property_Renamed(2) = Property_Renamed(1)
                    Property_Renamed(1) = SwapValue

                ElseIf Temp(2) > Temp(3) Then
                    SwapValue = Temp(2)
                    Temp(2) = Temp(3)
                    Temp(3) = SwapValue
                    SwapValue = Property_Renamed(2)
                    Property_Renamed(2) = Property_Renamed(3)
                    Property_Renamed(3) = SwapValue
                End If

            Loop Until _
                ((Abs((Known - CalcProp) / Known) < Tolerance) Or
                 (Abs(Known - CalcProp) < 0.01)) And _
                (Abs((Value - LastAvg) / Value) < Tolerance) Or IL > 1000

            ' Failing to converge in 1000 passes flags an error, but the last estimate is still
            ' returned.
            If IL > 1000 Then SolverError = SolverErrorEnum.ENTHALPY_INTERPOLATION
        End If

        Return TemperatureLimit(Value)

    End Function

    Private Function XStream_ChempakTempFromP_Any(ByVal KnownStateType As Integer, ByRef Known As Double,
                                                  ByVal PKnown As Double) As Double
    End Function

#End Region

    ''' <summary>
    ''' Reloads the current scenario's stored output into the solver and shows it, but only if the
    ''' scenario has data. SolverError starts as NO_ERRORS, so the UNARCHIVE_ERROR check below
    ''' reflects only the unarchive calls made here.
    ''' </summary>
    Friend Sub DisplayArchiveData()
        SolverError = SolverErrorEnum.NO_ERRORS
        Dim VariableIndex As Integer

        If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
            WriteDebugLineToFile("Current Scenario = " & ScenarioMgr.CurrentPathName, 0, "", 1, 0, False)
        End If
        If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
            WriteDebugLineToFile("Current Scenario = " & ToSTR(ScenarioMgr.CurrentNumber), 0, "", 1, 0, False)
        End If
        If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
            WriteDebugLineToFile("Current Scenario data exists " & ToSTR(ScenarioMgr.DoesCurrentHaveDataAvailable()), 0, "", 1, 0, False)
        End If

        ' With no archived data, the routine leaves without touching OutputData or the output
        ' views.
        If Not ScenarioMgr.DoesCurrentHaveDataAvailable() Then Exit Sub

        If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
            WriteDebugLineToFile("Unarchiving Output", 0, "", 1, 0, False)
        End If
        ScenarioMgr.UnarchiveOutput(1, False)

        ' Models with special junctions first have their model and leg status recomputed from the
        ' unarchived data, and then the output is unarchived a second time with the True argument.
        If SpecialJctsInModel Then
            SetModelStatus(False, False, False)
            SetModelStatus(True, False, True)
            DetermineLegStatus(False)
            ScenarioMgr.UnarchiveOutput(1, True)
        End If

        ' The archive is read into the solver only if unarchiving succeeded and the transient
        ' output file path is both non-empty and present on disk. In every other case
        ' IsThereOutput is set to 0 and nothing is displayed.
        If SolverError = SolverErrorEnum.UNARCHIVE_ERROR Then
            OutputData.IsThereOutput = 0
        ElseIf ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath = "" Then
            OutputData.IsThereOutput = 0
        ElseIf Not FileExists(ScenarioMgr.ActiveScenario.TransientOutputFileNameFullPath) Then
            OutputData.IsThereOutput = 0
        Else
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                WriteDebugLineToFile("Calling ReadArchiveDataIntoSolver", 0, "", 1, 0, False)
            End If
            ReadArchiveDataIntoSolver()

            If NumFiniteTanks > 0 Then
                UpdateTankNonRefPressure(0, False)
            End If

            ' In VB, -1 is the value of True. The flag is set after the archive read and the tank
            ' pressure update.
            OutputData.IsThereOutput = -1

            ' Goal-seek variable data is restored first. Heat-transfer state is refreshed before
            ' the energy recalculation, and goal data is restored after the variable loop.
            If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                    WriteDebugLineToFile("Calling UnarchiveGSCVariableData", 0, "", 1, 0, False)
                End If
                ScenarioMgr.ActiveScenario.UnarchiveGSCVariableData(1)

                If IsHeatTransferModeled() Then
                    RUpdate(True, 0.0#)
                    XferSolutionVars(0, False, True, False, 0.0!)
                End If

                ' CalcPipeJctEnergy runs once for every applied variable with ObjectType 0 and
                ' ParameterType 3. Several matching variables therefore repeat the call.
                For VariableIndex = 1 To GSCManager.NumVariables
                    If GSCManager.VariableObj(VariableIndex).Apply Then
                        If GSCManager.VariableObj(VariableIndex).ObjectType = 0 And GSCManager.VariableObj(VariableIndex).ParameterType = 3 Then
                            CalcPipeJctEnergy(False, True)
                        End If
                    End If
                Next VariableIndex

                If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                    WriteDebugLineToFile("Calling UnarchiveGSCGoalData", 0, "", 1, 0, False)
                End If
                ScenarioMgr.ActiveScenario.UnarchiveGSCGoalData(1)
            End If

            If IsAutomatedSizingUsedAny() Then CheckCostReportConsistency()

            ' A RunCompleteFlag of 1 marks the displayed output as coming from a cancelled run
            ' whose output was kept. Any other value leaves NO_ERRORS.
            SolverError = SolverErrorEnum.NO_ERRORS
            If RunCompleteFlag = 1 Then
                SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT
            Else
                SolverError = SolverErrorEnum.NO_ERRORS
            End If

            ' Marks the current output as loaded from the archive rather than from a fresh solve.
            OutputDataFromArchive = True

            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                WriteDebugLineToFile("Calling ViewResults", 0, "", 1, 0, False)
            End If
            ' Pipe output variables are reset and the non-dimensional heat-transfer numbers are
            ' updated before ViewResults, so the views read values derived from the archived data.
            ResetPipeOutputVariables()
            UpdatePipeNonDimNumbersHT()
            ViewResults(True, False, True, 0)

            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                WriteDebugLineToFile("Calling ArrangeOutputForm", 0, "", 1, 0, False)
            End If
            ArrangeFormOutput()
        End If
    End Sub

#Region "Armored Fathom module level variables"
    '01/17/2001.  Change pipe output structure to an array of single objects
    '             and set it up so that it is declared as a variant so that
    '             32 or 16bit application can call MStructures with everything
    'Move all multiscenario output arrays here and get them into class
#End Region

    ''' <summary>
    ''' Looks up the row in the multi-scenario output table that matches the object's Number and the
    ''' current scenario number. Pipe-based types read the Number from PipeObj, and the summary
    ''' types read it from JctObj. Both arguments are ByRef but are only read.
    ''' </summary>
    Friend Function GetMSOutputRowFromObjIndex(ByRef ObjType As objtypesEnum,
                                                ByRef ObjIndex As Integer) As Integer
        GetMSOutputRowFromObjIndex = 0
        ' Any object type not listed below returns 0.
        Select Case ObjType

            Case objtypesEnum.objtypePipe
                With PipeObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSPipeOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

            Case objtypesEnum.objtypeJct
                With JctObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSJctOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

            ' Pump, valve, heat exchanger and tank summaries each index JctObj, so ObjIndex must
            ' be a junction index for these types.
            Case objtypesEnum.objtypePumpSummary  'Should get from pumpsumoutput structure (VB.Name viewpump) as arg passed
                With JctObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSPumpSumOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

            Case objtypesEnum.objtypeValveSummary  'Should get from valvesumoutput structure (VB.Name viewvalve)
                With JctObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSValveSumOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

            Case objtypesEnum.objtypeHexSummary  'Should get from hexsumoutput structure (VB.Name viewhex)
                With JctObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSHexSumOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

            Case objtypesEnum.objtypeTankSummary  'Should get from tanksumoutput structure (VB.Name viewtank)
                With JctObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSTankSumOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

                '10/01/03 Add
            Case objtypesEnum.objtypePipeOptOutput  'Retreive other pipe data neccessary for pipe optimization
                ' Pipe optimisation and slurry output both index PipeObj, so ObjIndex must be a
                ' pipe index here.
                With PipeObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSOptPipeOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With

            Case objtypesEnum.objtypeSlurryOutput  'Return recirculation and agitation summary data
                With PipeObj(ObjIndex)
                    GetMSOutputRowFromObjIndex = MSSlurryOutput.GetRowFromTag(.Number, ScenarioMgr.CurrentNumber)
                End With
        End Select
    End Function


End Module
