' Collects solver results across transient time steps into arrays indexed by object row and
' absolute step number, scans such arrays for extremes, reports possible junction cavitation,
' tests check valve state, and refreshes the solution progress form. Each time-range helper calls
' its per-step output routine once for each sampled step, going from the start step to the stop
' step in strides of TransientControl.Frequency, and copies the returned row values into one
' column of a two-dimensional result. GetMaxMin2D reads arrays of that same shape. The cavitation
' check feeds the junction range helper into GetMaxMin2D to get a minimum pressure over time. All
' of these share TransientControl's step count and stride and the module's object counts.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports DevExpress.Utils.MVVM
Imports MatLibFathom13D
Partial Module SolveMod

    'Variables used in pressure solution


    Friend Sub UpdateFormIterateTimeStep(ByVal PRGValue As Integer)
        ' Refreshes the elapsed time on every call and moves the transient progress bar to
        ' PRGValue, clamped to the bar's range. The bar and the percentage label are skipped when
        ' the value has not changed.
        With FORMSolutionProgress
            .TXT_Time.Text = TimeElapsedDisplay(GetElapsedRunTimeSeconds(SolverTimeElapsed))
            If PRGValue = .PRG_Transient.Value Then GoTo PercentCompleteDone
            ' Example: a PRGValue of 150 with Maximum 100 becomes 100 and takes the full-bar
            ' branch below; a negative value is raised to Minimum.
            If PRGValue > .PRG_Transient.Maximum Then PRGValue = .PRG_Transient.Maximum
            If PRGValue < .PRG_Transient.Minimum Then PRGValue = .PRG_Transient.Minimum
            If PRGValue = .PRG_Transient.Maximum Then
                '        'This is a workaround to screen refresh problems following a large number of iterations. Display won't update until value of PRG_Transient is changed AND the form is refreshed externally (e.g., by the user clicking on it).
                .PRG_Transient.Maximum = 101
                ' The bar is briefly pushed to 101 so that the final setting of 100 is a real
                ' change of Value. This branch always leaves Maximum at 100.
                .PRG_Transient.Value = 101
                .PRG_Transient.Maximum = 100
                .PRG_Transient.Value = 100

            Else
                ' Setting one above and then back forces a value change that repaints the bar.
                ' PRGValue+1 stays within Maximum because this branch runs only when PRGValue is
                ' below it.
                .PRG_Transient.Value = PRGValue + 1
                .PRG_Transient.Value = PRGValue
            End If

            .PRG_Transient.Update()
            .LBL_PercentComplete.Text = PRGValue.ToString & "%"
PercentCompleteDone:
        End With

        ' Processes pending window messages so the form repaints while the solver keeps the UI
        ' thread busy. It runs even when the percentage update was skipped.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Fills TempArray2D with one pipe output quantity over a range of time steps. Rows are pipe
    ''' indexes and columns are absolute step numbers, so row ic, column i holds pipe ic at step i.
    ''' Only steps reached by the Frequency stride are written; the others stay zero from the ReDim.
    ''' Because the bounds are ByRef, a caller that passes variables gets the resolved defaults
    ''' back.
    ''' </summary>
    Friend Sub GetPipeOutputVarsTimeRange(ByRef TempArray2D(,) As Double, ByRef OutType As Integer, ByRef Units As String,
                                          ByRef Index As Integer, Optional ByRef GetTrueInput As Boolean = False,
                                          Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)

        Dim TempArray() As Double, ic, i As Integer

        ' A bound of -1 means open-ended: the start falls back to step 0 and the stop to the last
        ' step. A stop before the start is raised to it, so at least one step is read.
        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index = 0 Then 'if Index = 0 get for all objects
            ReDim TempArray(MaxPipeIndex)
            ' The second dimension is sized to TimeStepStop, not to the range length, so a range
            ' starting at step 20 still stores step 20 in column 20. Row 0 is not written in the
            ' all-pipes case.
            ReDim TempArray2D(MaxPipeIndex, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ' For one pipe the array still has rows 0 to Index, but only row Index receives data.
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        ' Example: start 0, stop 10 and Frequency 3 read steps 0, 3, 6 and 9; column 10 is left
        ' unfilled.
        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            ' Each call refills TempArray for the single step i, so its values are copied out
            ' before the next iteration overwrites them.
            GetPipeOutputVars(TempArray, OutType, Units, Index, GetTrueInput, ConvertUnits, i, True)
            If Index = 0 Then
                For ic = 1 To MaxPipeIndex
                    TempArray2D(ic, i) = TempArray(ic)
                Next
            Else
                TempArray2D(Index, i) = TempArray(Index)
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Returns one pipe's values for each sampled step from 0 to TotalTimeSteps, indexed by step
    ''' number. NumTimeSteps is set to that last step so the caller can size its loop; unsampled
    ''' steps stay zero.
    ''' </summary>
    Friend Sub GetPipeOutputVarsTimeRangeSinglePipe(ByRef ValuesOverTime() As Double, ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef GetTrueInput As Boolean = False, Optional ByRef ConvertUnits As Boolean = True)
        Dim TempArray() As Double, i As Integer

        ' Sized for all pipes because the per-step routine fills by pipe index; only the entry at
        ' ObjIndex is read back.
        ReDim TempArray(MaxPipeIndex)
        NumTimeSteps = TransientControl.TotalTimeSteps

        ReDim ValuesOverTime(NumTimeSteps)
        For i = 0 To NumTimeSteps Step TransientControl.Frequency
            GetPipeOutputVars(TempArray, OutType, Units, ObjIndex, GetTrueInput, ConvertUnits, i, True)
            ValuesOverTime(i) = TempArray(ObjIndex)
        Next i

    End Sub
    ''' <summary>
    ''' Junction counterpart of the pipe range routine, with the same bound defaults, array shape
    ''' and Frequency stride. When Index is 0 the rows are junction indexes up to MaxJctIndex.
    ''' </summary>
    Friend Sub GetJctOutputVarsTimeRange(ByRef TempArray2D(,) As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)

        Dim TempArray() As Double, ic, i As Integer
        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index = 0 Then
            ReDim TempArray(MaxJctIndex)
            ReDim TempArray2D(MaxJctIndex, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            GetJctOutputVars(TempArray, OutType, Units,
                             Index, ConvertUnits, i, False, 3, True)
            If Index = 0 Then
                For ic = 1 To MaxJctIndex
                    TempArray2D(ic, i) = TempArray(ic)  'swapped indexes
                Next
            Else
                TempArray2D(Index, i) = TempArray(Index)
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Returns one junction's values for each sampled step from 0 to TotalTimeSteps, indexed by
    ''' step. After each per-step fill it reads TempArray at ObjIndex.
    ''' </summary>
    Friend Sub GetJctOutputVarsTimeRangeSingleJunction(ByRef ValuesOverTime() As Double, ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True)
        Dim TempArray() As Double, i As Integer

        ReDim TempArray(MaxJctIndex)
        NumTimeSteps = TransientControl.TotalTimeSteps

        ReDim ValuesOverTime(NumTimeSteps)
        For i = 0 To NumTimeSteps Step TransientControl.Frequency
            GetJctOutputVars(TempArray, OutType, Units, ObjIndex, ConvertUnits, i, True, 3, True)
            ValuesOverTime(i) = TempArray(ObjIndex)
        Next i
    End Sub
    ''' <summary>
    ''' Tank summary version of the range routine. When Index is 0 the rows run from 1 to
    ''' NumDataObjs, and RowTankIndex is passed through unchanged to each per-step call.
    ''' </summary>
    Friend Sub GetTankSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowTankIndex() As Integer, ByRef TempArray2D(,) As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)

        Dim TempArray() As Double, ic, i As Integer

        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            GetTankSumOutputVars(NumDataObjs, RowTankIndex, TempArray, OutType, Units, Index, ConvertUnits, i, False)
            If Index = 0 Then
                For ic = 1 To NumDataObjs
                    TempArray2D(ic, i) = TempArray(ic)
                Next
            Else
                TempArray2D(Index, i) = TempArray(Index)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Wraps one tank as a one-row summary: a single-entry row map holding ObjIndex, a row count of
    ''' 1 and Index 1. Each step's result therefore comes back in TempArray(1) and is stored at that
    ''' step's position in ValuesOverTime.
    ''' </summary>
    Friend Sub GetTankOutputVarsTimeRangeSingleTank(ByRef ValuesOverTime() As Double, ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True)
        'This sub should only be called for simple junction output.
        Dim TempArray() As Double, i As Integer

        ReDim TempArray(MaxJctIndex)
        NumTimeSteps = TransientControl.TotalTimeSteps

        ReDim ValuesOverTime(NumTimeSteps)
        ' Only element 1 of the row map is set; element 0 is left unused, matching the 1-based
        ' rows of the summary routines.
        Dim RowTankIndex(1) As Integer
        RowTankIndex(1) = ObjIndex
        For i = 0 To NumTimeSteps Step TransientControl.Frequency
            GetTankSumOutputVars(1, RowTankIndex, TempArray, OutType, Units, 1, ConvertUnits, i, True)
            ValuesOverTime(i) = TempArray(1)
        Next i

    End Sub

    ''' <summary>
    ''' Flags junctions whose pressure falls below the vapor pressure at an attached pipe end and
    ''' posts one possible-cavitation message for each such junction. Steady runs compare the
    ''' steady-state pressure, and other analyses compare the minimum pressure over the whole
    ''' transient. Extended time-series runs also report when that minimum occurred.
    ''' </summary>
    Private Sub ChkJunctionCavitation()
        Dim ExitLimit As Byte
        Dim Press As Single
        Dim i, ic, iv, j As Integer
        Dim PressV As Single

        Dim Max, Min As Double
        Dim MaxTime, MinTime As String
        Dim TempArray() As Double, valC, vdL As Single
        Dim StopFormBasedFEA As Boolean

        StopFormBasedFEA = True

        ' When VariableProperties is 2 or less and fluid 1 has no vapor data, the routine returns
        ' before the loop.
        If SystemData.VariableProperties <= 2 Then
            If VaporDataExists(1) = False Then
                Exit Sub
            End If
        End If
        For i = 1 To MaxJctIndex
            ' The loop runs over rows; JctIndexFromRow maps each row to the junction index used by
            ' JctObj and the output arrays.
            iv = JctIndexFromRow(i)
            If VaporDataExists(JctObj(iv).FluidIndex) = True Then
                ' Only junctions with a positive restricted area and an empty JctClosedBy are
                ' checked.
                If GetJctRestrictedArea(iv) > 0 And JctObj(iv).JctClosedBy = "" Then
                    ' The flag makes the all-junction fetch below run at most once, on the first
                    ' junction that passes the filters, rather than once per junction.
                    If StopFormBasedFEA = True Then 'The previous calculation derived from the last valid set of pressures. This loop only executes once in a set of time steps.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                            ReDim TempArray(MaxJctIndex)
                            ' Fetches output type 45 for every junction (Index 0) without unit
                            ' conversion, so TempArray is indexed by junction index.
                            GetJctOutputVars(TempArray, 45, "", 0, False, -1, False, 3, True)
                            Press = CSng(TempArray(iv))
                        End If
                        StopFormBasedFEA = False
                    End If
                    ' For water-hammer analyses the one-off fetch above still runs, but this
                    ' transient branch replaces Press with the minimum over time.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        Press = CSng(TempArray(iv)) 'All JctObj share a grid, although only those in FEA hold valid information. Thus, use the steady-state pressures to check cavitation of steady-state points
                    Else 'Need max/min transient pressure information.
                        ' Declared inside the loop with rows up to iv; the range routine ReDims it
                        ' again to the same shape.
                        Dim TempArray2D(iv, TransientControl.TotalTimeSteps) As Double
                        ' ConvertUnits is False and both bounds are -1, so the call covers step 0
                        ' through TotalTimeSteps.
                        GetJctOutputVarsTimeRange(TempArray2D, 45, "", iv, False, -1, -1)
                        ' MinTime receives the display text of the earliest step holding the
                        ' minimum; it is shown only for extended time-series runs.
                        GetMaxMin2D(TempArray2D, objtypesEnum.objtypeJct, iv, Max, Min, MaxTime, MinTime, -1, -1)
                        Press = CSng(Min)
                    End If
                    ' The vapor pressure comes from the junction's first connected pipe when
                    ' PipeNumber(1) is set, and otherwise from its second. It is read at whichever
                    ' end FindPipeEndpoint returns for this junction.
                    If JctObj(iv).PipeNumber(1) > 0 Then
                        j = JctObj(iv).PipeIndex(1)
                    Else
                        j = JctObj(iv).PipeIndex(2)
                    End If
                    PressV = PipeObj(j).vp(FindPipeEndpoint(j, iv))
                    If Press < PressV Then
                        ' The pressure is converted to the preferred pressure unit only for the
                        ' message text; the comparison above uses the unconverted values.
                        valC = ConvertPressure(Press, "", ParameterData.PreferredUnits(LibraryParameters.pressureUnit), -1)
                        Dim valueAdded As Boolean = False
                        Dim Messages As New List(Of String)
                        Messages.Add(JctObj(iv).NumberAndName(False, 1, False))
                        Messages.Add(FormattedNumber(valC, Abs(valC), Abs(valC), OutputData.Digits) & " " & ParameterData.PreferredUnits(LibraryParameters.pressureUnit).Trim)
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            valueAdded = True
                            Messages.Add(AddParen(MinTime & " " & GetCustomDisplayUnit(unitsConstants.Time, OutputData.TimeFormat), False))
                        End If
                        ' valueAdded is True, and a third message part holding the time is
                        ' present, only for extended time-series runs.
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.JctPossibleCavitation, Messages, JctObj(iv).Number, valueAdded)
                    End If
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Finds the largest and smallest values in TempArray2D over a step range and returns the
    ''' display time text of the step where each was first reached. It scans one row when Index is
    ''' above 0, or every data row for the object type otherwise. Bounds default as in the range
    ''' routines and the same Frequency stride is used, so with matching bounds it visits exactly
    ''' the columns those routines wrote.
    ''' </summary>
    Friend Sub GetMaxMin2D(ByRef TempArray2D(,) As Double, ByRef ObjType As objtypesEnum, ByRef Index As Integer, Optional ByRef MaxVal As Double = 0, Optional ByRef MinVal As Double = 0, Optional ByRef MaxValTime As String = "", Optional ByRef MinValTime As String = "", Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)

        Dim ctr, ctr2, Limit2, i, u, rw, Limit As Integer

        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index > 0 Then
            u = Index
            rw = Index
        Else
            ' With Index 0 the scanned rows run from 1 to the object type's count: MaxPipeIndex,
            ' MaxJctIndex, or an entry of NumberOfComponentTypes for summaries. A cost report or
            ' an unlisted type leaves u and rw at 0, so only row 0 is scanned.
            Select Case ObjType
                Case objtypesEnum.objtypePipe
                    u = 1 'Simulate starting at 1.
                    rw = MaxPipeIndex
                Case objtypesEnum.objtypeJct
                    u = 1 'Simulate starting at 1.
                    rw = MaxJctIndex
                Case objtypesEnum.objtypeTankSummary
                    u = 1 ' SSSS.MinRow
                    rw = NumberOfComponentTypes(2)
                Case objtypesEnum.objtypePumpSummary
                    u = 1 ' SSSS.MinRow
                    rw = NumberOfComponentTypes(17)
                Case objtypesEnum.objtypeValveSummary '2 rows 1st pipe on X-axis, last on Y-axis
                    u = 1 ' SSSS.MinRow
                    rw = NumberOfComponentTypes(8)
                Case objtypesEnum.objtypeHexSummary '2 rows 1st pipe on X-axis, last on Y-ax
                    u = 1 ' SSSS.MinRow
                    rw = NumberOfComponentTypes(15)
                Case objtypesEnum.objtypeCostReport
            End Select
        End If

        ' Seeds from the first row at timeStepStart, and both times start as that step's text. A
        ' time changes only when a strictly larger or smaller value appears, so ties keep the
        ' earlier step.
        MaxVal = TempArray2D(u, timeStepStart)
        MinVal = TempArray2D(u, timeStepStart)
        MaxValTime = FORMOutput.CurrentTimeText(timeStepStart, False)
        MinValTime = MaxValTime

        ' Example with rows 1 and 2, where step 0 holds 5 and 3 and step 3 holds 7 and 1. Both
        ' seeds are 5, and row 2 at step 0 lowers the minimum to 3. Step 3 then raises the maximum
        ' to 7 and lowers the minimum to 1, so both times end as step 3's text.
        For ctr2 = timeStepStart To TimeStepStop Step TransientControl.Frequency
            If Index = 0 Then              'row data
                For ctr = u To rw
                    If TempArray2D(ctr, ctr2) > MaxVal Then
                        MaxVal = TempArray2D(ctr, ctr2)
                        MaxValTime = FORMOutput.CurrentTimeText(ctr2, False)
                    End If
                    If TempArray2D(ctr, ctr2) < MinVal Then
                        MinVal = TempArray2D(ctr, ctr2)
                        MinValTime = FORMOutput.CurrentTimeText(ctr2, False)
                    End If
                Next ctr
            Else
                If TempArray2D(Index, ctr2) > MaxVal Then
                    MaxVal = TempArray2D(Index, ctr2)
                    MaxValTime = FORMOutput.CurrentTimeText(ctr2, False)
                End If
                If TempArray2D(Index, ctr2) < MinVal Then
                    MinVal = TempArray2D(Index, ctr2)
                    MinValTime = FORMOutput.CurrentTimeText(ctr2, False)
                End If
            End If
        Next ctr2

    End Sub
    Private Sub dbgPrintEqns()
        Dim I1 As Integer
        For I1 = 1 To NEQNS
        Next I1
    End Sub

    ''' <summary>
    ''' Pump summary counterpart of the range routine, with the same bound defaults, array shape and
    ''' stride. ViscDataExist is passed through to each per-step call.
    ''' </summary>
    Private Sub GetPumpSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowPumpIndex() As Integer, ByRef TempArray2D(,) As Double, ByRef OutType As pumpsumOutputEnum, ByRef Units As String, ByRef Index As Integer, ByRef ViscDataExist As Boolean, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)
        Dim TempArray() As Double, ic, i As Integer

        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, TempArray, OutType, Units, Index,
                                 ViscDataExist, ConvertUnits, i, False)
            If Index = 0 Then
                For ic = 1 To NumDataObjs
                    TempArray2D(ic, i) = TempArray(ic)
                Next
            Else
                TempArray2D(Index, i) = TempArray(Index)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Single-pump wrapper using the one-row summary form: row map entry 1 holds ObjIndex, and both
    ''' the count and Index are 1. At each sampled step TempArray(1) is copied to ValuesOverTime.
    ''' </summary>
    Friend Sub GetPumpOutputVarsTimeRangeSinglePump(ByRef ValuesOverTime() As Double, ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef ViscDataExist As Boolean = False)

        Dim TempArray() As Double, i As Integer
        ReDim TempArray(MaxJctIndex)
        NumTimeSteps = TransientControl.TotalTimeSteps

        ReDim ValuesOverTime(NumTimeSteps)
        Dim RowPumpIndex(1) As Integer
        RowPumpIndex(1) = ObjIndex

        For i = 0 To NumTimeSteps Step TransientControl.Frequency
            GetPumpSumOutputVars(1, RowPumpIndex, TempArray, OutType, Units, 1, ViscDataExist, ConvertUnits, i, True)
            ValuesOverTime(i) = TempArray(1)          'singlePumpOutput
        Next i
    End Sub

    ''' <summary>
    ''' Valve summary counterpart of the range routine, with the same bound defaults, array shape
    ''' and Frequency stride.
    ''' </summary>
    Private Sub GetValveSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowValveIndex() As Integer, ByRef TempArray2D(,) As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)

        Dim TempArray() As Double, ic, i As Integer

        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            GetValveSumOutputVars(NumDataObjs, RowValveIndex, TempArray, OutType, Units,
                                  Index, ConvertUnits, i, False)
            If Index = 0 Then
                For ic = 1 To NumDataObjs
                    TempArray2D(ic, i) = TempArray(ic)
                Next
            Else
                TempArray2D(Index, i) = TempArray(Index)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Single-valve wrapper using the one-row summary form; it stores each sampled step's
    ''' TempArray(1) by step number.
    ''' </summary>
    Friend Sub GetValveOutputVarsTimeRangeSingleValve(ByRef ValuesOverTime() As Double, ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True)
        Dim TempArray() As Double, i As Integer

        ReDim TempArray(MaxJctIndex)
        NumTimeSteps = TransientControl.TotalTimeSteps

        ReDim ValuesOverTime(NumTimeSteps)
        Dim RowValveIndex(1) As Integer
        RowValveIndex(1) = ObjIndex
        For i = 0 To NumTimeSteps Step TransientControl.Frequency
            GetValveSumOutputVars(1, RowValveIndex, TempArray, OutType, Units, 1, ConvertUnits, i, True)
            ValuesOverTime(i) = TempArray(1)
        Next i

    End Sub
    ''' <summary>
    ''' Hex summary counterpart of the range routine, with the same bound defaults, array shape and
    ''' Frequency stride.
    ''' </summary>
    Private Sub GetHexSumOutputVarsTimeRange(ByRef NumDataObjs As Integer, ByRef RowHexIndex() As Integer, ByRef TempArray2D(,) As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByRef timeStepStart As Integer = -1, Optional ByRef TimeStepStop As Integer = -1)

        Dim TempArray() As Double, ic, i As Integer

        If timeStepStart = -1 Then timeStepStart = 0
        If TimeStepStop = -1 Then TimeStepStop = TransientControl.TotalTimeSteps
        If TimeStepStop < timeStepStart Then TimeStepStop = timeStepStart

        If Index = 0 Then
            ReDim TempArray(NumDataObjs)
            ReDim TempArray2D(NumDataObjs, TimeStepStop)
        Else
            ReDim TempArray(Index)
            ReDim TempArray2D(Index, TimeStepStop)
        End If

        For i = timeStepStart To TimeStepStop Step TransientControl.Frequency
            GetHexSumOutputVars(NumDataObjs, RowHexIndex, TempArray, OutType, Units, Index, ConvertUnits, i, False)
            If Index = 0 Then
                For ic = 1 To NumDataObjs
                    TempArray2D(ic, i) = TempArray(ic)
                Next
            Else
                TempArray2D(Index, i) = TempArray(Index)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Single Hex wrapper using the one-row summary form; it stores each sampled step's
    ''' TempArray(1) by step number.
    ''' </summary>
    Friend Sub GetHexOutputVarsTimeRangeSingleHex(ByRef ValuesOverTime() As Double, ByRef NumTimeSteps As Integer, ByRef OutType As Integer, ByRef Units As String, ByRef ObjIndex As Integer, Optional ByRef ConvertUnits As Boolean = True)

        Dim TempArray() As Double, i As Integer

        ReDim TempArray(MaxJctIndex)
        NumTimeSteps = TransientControl.TotalTimeSteps

        ReDim ValuesOverTime(NumTimeSteps)
        Dim RowHexIndex(1) As Integer
        RowHexIndex(1) = ObjIndex
        For i = 0 To NumTimeSteps Step TransientControl.Frequency
            GetHexSumOutputVars(1, RowHexIndex, TempArray, OutType, Units, 1, ConvertUnits, i, True)
            ValuesOverTime(i) = TempArray(1)
        Next i

    End Sub
    ''' <summary>
    ''' Returns True when one of the conditions below holds for a check valve junction, and False
    ''' otherwise, including for any junction that is not a check valve. A closed valve is tested by
    ''' inertia model against a torque flag, a force flag or leg flow. An open valve is tested only
    ''' in extended time-series runs, against the stagnation pressure difference across it.
    ''' </summary>
    Private Function CheckValveStateChange(ByRef JctIndex As Integer) As Boolean
        Dim P1, P2 As Single
        Dim LegNumber As Integer
        CheckValveStateChange = False
        With JctObj(JctIndex)
            If .JctType <> JunctionType.JTCheckValve Then Exit Function
            ' LegNumber is the solver leg holding the junction. A value of 0 or less makes each
            ' flow-based test below return False.
            LegNumber = .JctInWhichLeg
            With .JCheckValve
                Select Case .ValveState
                    Case Valstate.Closed
                        ' A SpecialCondition of 2 makes a closed valve return False before any
                        ' model test.
                        If JctObj(JctIndex).SpecialCondition = 2 Then Exit Function
                        If .ValveInertiaModel = CheckValve.checkvalveInertiaType.SwingCheck Then
                            ' Swing check: the torque flag being set is enough; otherwise the leg
                            ' flow must be zero or negative.
                            If .SwingCheckValveClosedOnTorque Then
                                CheckValveStateChange = True
                            Else
                                If LegNumber <= 0 Then Exit Function

                                If SolverLegObj(LegNumber).FlowLeg <= 0.0# Then CheckValveStateChange = True
                                'This block is well documented in SwngChkQ brief as it is more complex; its replacement in 2 in 1 2021 is extended to all Check Valve types
                            End If
                        ' Translating disk: the same pattern, using the force flag in place of
                        ' torque.
                        ElseIf .ValveInertiaModel = CheckValve.checkvalveInertiaType.TranslatingDisk Then
                            If .TransCheckValveClosedOnForce Then
                                CheckValveStateChange = True
                            Else
                                If LegNumber <= 0 Then Exit Function

                                If SolverLegObj(LegNumber).FlowLeg <= 0 Then CheckValveStateChange = True
                            End If
                        Else
                            If LegNumber <= 0 Then Exit Function

                            ' Other models multiply leg flow by the direction sign of pipe 1, so
                            ' the flow is measured relative to that pipe. The test also needs that
                            ' flow at or below CloseFlowrateSolver, a LegType below 8 and a
                            ' SpecialConditionSolver of 0.
                            If SolverLegObj(LegNumber).FlowLeg * SolverLegObj(LegNumber).GetPipeDirectionSign(JctObj(JctIndex).PipeIndex(1)) <= .CloseFlowrateSolver And SolverLegObj(LegNumber).LegType < 8 And JctObj(JctIndex).SpecialConditionSolver = 0 Then CheckValveStateChange = True
                        End If
                    Case Is = Valstate.Open
                        ' Only extended time-series runs test an open valve; other analyses return
                        ' False here.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            ' The difference is the stagnation pressure at end 2 of pipe 1 minus
                            ' that at end 1 of pipe 2. Example: P1 120, P2 100 and
                            ' DeltaPressureSolver 15 give 20 > 15, so the result is True if
                            ' SpecialConditionSolver is 0; with DeltaPressureSolver 25 it stays
                            ' False.
                            P1 = CType(PipeObj(JctObj(JctIndex).PipeIndex(1)).OutputPressureStag(2), Single)
                            P2 = CType(PipeObj(JctObj(JctIndex).PipeIndex(2)).OutputPressureStag(1), Single)
                            If P1 - P2 > .DeltaPressureSolver Then
                                If JctObj(JctIndex).SpecialConditionSolver = 0 Then CheckValveStateChange = True
                            End If
                        End If
                End Select
            End With
        End With

    End Function

End Module
