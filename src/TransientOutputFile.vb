''' <summary>
''' The results file of one scenario: every output value of every pipe, junction and summary
''' object, per output point (a steady run has one point, step 0), in solver units. The values are
''' kept under the output parameter ids that the Get*OutputVars readers ask for (PipeOutputParams,
''' JctOutputParams, PumpSumOutputParams … ids), so a reader gets from the file what it would
''' work out from the live objects. Negative ids hold the live solution fields themselves
''' (flows, pressures, temperatures, status) that UnarchiveOutput puts back into the model.
''' The file is plain text beside the model (Scenario.TransientOutputFileNameFullPath):
'''   RESULTS,1
'''   HEADER,scenario,steady (1|0),total time steps,frequency,start time s,time step s,ambient psia
'''   OBJECTS,object type,count,tag 1,tag 2,…
'''   PIPEINPUT,index,length ft,sections,inlet elev ft,outlet elev ft,HToP psi/ft,elevs 0;…;n,cum lengths 0;…;n
'''   STEP,step,time s
'''   V,object type,index,id:value,id:value,…
''' A run fills the file in memory and writes it when it is closed; OpenFile reads it back.
''' </summary>
Friend Class TransientOutputFile

    ''' <summary>The pipe geometry kept in the file (GetPipeInputValue).</summary>
    Friend Enum PipeInputDataEnum
        pipeinputLenTotFeet = 1
        pipeinputNumLenSegs = 2
        pipeinputSegElevs = 3
        pipeinputBeginElevFeet = 4
        pipeinputEndElevFeet = 5
        pipeinputHtoP = 6
    End Enum

    ''' <summary>Ids of the live solution fields kept for every pipe (negative, apart from the output ids).</summary>
    Private Enum PipeStateEnum
        FlowPipe = -1
        PressureStagIn = -2
        PressureStagOut = -3
        PressureStaticIn = -4
        PressureStaticOut = -5
        TemperatureStagIn = -6
        TemperatureStagOut = -7
        TemperatureStaticIn = -8
        TemperatureStaticOut = -9
        RPipe = -10
        SolutionStatus = -11
    End Enum

    ''' <summary>Ids of the live solution fields kept for every junction.</summary>
    Private Enum JctStateEnum
        PressureStag = -1
        TemperatureStag = -2
        TemperatureStatic = -3
        FlowJct = -4
        SolutionStatus = -5
    End Enum

    Private Const FileFormatVersion As Integer = 1

    ''' <summary>The geometry of one pipe as stored.</summary>
    Private Class PipeInputRecord
        Friend LengthFeet As Single
        Friend NumSegs As Integer
        Friend BeginElevFeet As Single
        Friend EndElevFeet As Single
        Friend HtoP As Single
        Friend SegElevs() As Single = {0.0F}
        Friend CumLengths() As Single = {0.0F}
    End Class

    Private ReadOnly Tags As New Dictionary(Of TransObjTypeEnum, List(Of Integer))
    Private ReadOnly PipeInputs As New List(Of PipeInputRecord)
    Private ReadOnly StepTimes As New List(Of Single)
    Private ReadOnly StepValues As New List(Of Dictionary(Of Long, Double))

    Private mFileIsOpen As Boolean
    Private mWriting As Boolean
    Private mChanged As Boolean
    Private mOutFileName As String
    Private mScenarioIndex As Integer
    Private mSteady As Boolean = True
    Private mTotalTimeSteps As Integer
    Private mFrequency As Integer
    Private mStartTime As Single
    Private mStepSize As Single
    Private mPAmbient As Single

#Region " Open and close "

    ''' <summary>True while the file's results are loaded (after CreateAndOpenFile or a successful OpenFile).</summary>
    Friend ReadOnly Property FileIsOpen As Boolean
        Get
            Return mFileIsOpen
        End Get
    End Property

    ''' <summary>Full path of the file; Nothing when no file has been created or opened.</summary>
    Friend ReadOnly Property OutFileName As String
        Get
            Return mOutFileName
        End Get
    End Property

    ''' <summary>The scenario (ScenarioMgr index) whose results the file holds.</summary>
    Friend ReadOnly Property ScenarioIndexForFile As Integer
        Get
            Return mScenarioIndex
        End Get
    End Property

    ''' <summary>
    ''' Starts the results file of a run of the current scenario: its name comes from the
    ''' scenario (a free "model_Fn.out" name when it has none), the object lists and the pipe
    ''' geometry are taken from the model as set up for the run. Steps are added by
    ''' WriteCurrentOutput; CloseFile writes the file.
    ''' </summary>
    Friend Sub CreateAndOpenFile()
        Clear()
        mScenarioIndex = ComponentData.ScenarioMgr.CurrentNumber
        With ComponentData.ScenarioMgr.ActiveScenario
            If String.IsNullOrEmpty(.TransientOutputFileName) Then
                .TransientOutputFileName = Output_Mod.GetAvailableTransientOutputFilename()
            End If
            mOutFileName = .TransientOutputFileNameFullPath
        End With

        mSteady = (FORMMDI.AnalysisType <> GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS)
        With ComponentData.TransientControl
            mTotalTimeSteps = If(mSteady, 0, .TotalTimeSteps)
            mFrequency = If(mSteady, 1, Math.Max(1, .Frequency))
            mStartTime = If(mSteady, 0.0F, .StartTimeSeconds)
            mStepSize = If(mSteady, 0.0F, .TimeStepSeconds)
        End With
        mPAmbient = ComponentData.SystemData.PAmbientPSIA

        SetupObjectLists()
        mFileIsOpen = True
        mWriting = True
        mChanged = True
    End Sub

    ''' <summary>
    ''' Loads the results file of scenario ScenarioIndex (-1 or 0: the current scenario). The file
    ''' is put back from the scenario's archive first when it is missing beside the model.
    ''' FileIsOpen tells whether it could be read; with ReportErrors a failure is also shown.
    ''' SteadyState and TemporaryRead (one value read, then closed) need nothing different here.
    ''' </summary>
    Friend Sub OpenFile(ByVal SteadyState As Boolean, ByVal ScenarioIndex As Integer, ByVal TemporaryRead As Boolean, ByVal ReportErrors As Boolean)
        Dim Lines() As String
        Dim Scen As Integer = If(ScenarioIndex < 1, ComponentData.ScenarioMgr.CurrentNumber, ScenarioIndex)

        Clear()
        If Scen < 1 Or Scen > ComponentData.ScenarioMgr.NumScenarios Then Exit Sub
        With ComponentData.ScenarioMgr.Scenario(Scen)
            If String.IsNullOrEmpty(.TransientOutputFileNameFullPath) Then Exit Sub
            If Not CommonFiles.FileExists(.TransientOutputFileNameFullPath) Then .RestoreResultsFile()
            If Not CommonFiles.FileExists(.TransientOutputFileNameFullPath) Then Exit Sub
            mOutFileName = .TransientOutputFileNameFullPath
        End With
        mScenarioIndex = Scen

        Try
            Lines = IO.File.ReadAllLines(mOutFileName)
            If Not ParseLines(Lines) Then
                Clear()
                mOutFileName = Nothing
            End If
        Catch ex As Exception
            Clear()
            If ReportErrors Then Common_Mod.ShowMessage(ex, FORMMDI, "Cannot read the results file " & mOutFileName)
            mOutFileName = Nothing
        End Try
        If Not mFileIsOpen AndAlso ReportErrors AndAlso mOutFileName Is Nothing Then
            Common_Mod.ShowMessage("The results file of scenario " & ComponentData.ScenarioMgr.Scenario(Scen).Name & " cannot be read.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, HelpSource.HelpEnum.helpNone, MessageBoxDefaultButton.Button1, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Ends the use of the file: results of a run are written to disk first, and with DeleteFile
    ''' the file is then removed. The loaded results are dropped either way.
    ''' </summary>
    Friend Sub CloseFile(ByVal DeleteFile As Boolean)
        If mFileIsOpen AndAlso mWriting AndAlso mChanged AndAlso Not DeleteFile Then SaveFile()
        If DeleteFile Then DeleteOutFile()
        Dim KeepName As String = mOutFileName
        Dim KeepScenario As Integer = mScenarioIndex
        Clear()
        mOutFileName = KeepName
        mScenarioIndex = KeepScenario
    End Sub

    ''' <summary>Drops the results of a run that did not finish and removes its file.</summary>
    Friend Sub CloseAndDeleteFile()
        CloseFile(True)
    End Sub

    ''' <summary>
    ''' Checks that a transient file has the current run's time axis: step count, frequency,
    ''' start time and step size.
    ''' </summary>
    Friend Function CheckMultiScenFile(ByVal NumTimeSteps As Integer, ByVal Frequency As Integer, ByVal StartTime As Single, ByVal StepSize As Single) As MultiScenErrorEnum
        If Not mFileIsOpen Then Return MultiScenErrorEnum.multiscenerrorNoOutputFile
        If mTotalTimeSteps <> NumTimeSteps Then Return MultiScenErrorEnum.multiscenerrorXTSSteps
        If mFrequency <> Math.Max(1, Frequency) Then Return MultiScenErrorEnum.multiscenerrorXTSFrequency
        If Math.Abs(mStartTime - StartTime) > 0.000001 * Math.Max(1.0F, Math.Abs(StartTime)) Then Return MultiScenErrorEnum.multiscenerrorXTSStartTime
        If Math.Abs(mStepSize - StepSize) > 0.000001 * Math.Max(1.0F, Math.Abs(StepSize)) Then Return MultiScenErrorEnum.multiscenerrorXTSDeltaTime
        Return MultiScenErrorEnum.multiscenerrorNone
    End Function

    Private Sub Clear()
        Tags.Clear()
        PipeInputs.Clear()
        StepTimes.Clear()
        StepValues.Clear()
        mFileIsOpen = False
        mWriting = False
        mChanged = False
        mOutFileName = Nothing
        mScenarioIndex = 0
        mSteady = True
        mTotalTimeSteps = 0
        mFrequency = 1
        mStartTime = 0
        mStepSize = 0
        mPAmbient = 0
    End Sub

    Private Sub DeleteOutFile()
        Try
            If CommonFiles.FileExists(mOutFileName) Then IO.File.Delete(mOutFileName)
        Catch ex As Exception
            CommonFiles.WriteLog(ex)
        End Try
    End Sub

#End Region

#Region " Writing "

    ''' <summary>
    ''' Adds an output point with the live results of every object: step 0 for a steady run, the
    ''' next step for each transient output point (time = start + step · frequency · time step).
    ''' </summary>
    Friend Sub WriteCurrentOutput()
        If Not (mFileIsOpen And mWriting) Then Exit Sub
        Dim NewStep As New Dictionary(Of Long, Double)
        StepTimes.Add(mStartTime + StepTimes.Count * mFrequency * mStepSize)
        StepValues.Add(NewStep)
        StoreObjectValues(NewStep, False)
        mChanged = True
    End Sub

    ''' <summary>Puts the tanks' values of the last point written again, after the tanks were updated for it.</summary>
    Friend Sub UpdateTankOutput(ByVal TimeStep As Integer)
        If Not (mFileIsOpen And mWriting) OrElse StepValues.Count = 0 Then Exit Sub
        StoreObjectValues(StepValues(StepValues.Count - 1), True)
        mChanged = True
    End Sub

    ''' <summary>
    ''' Adds the cost of every pipe, additional loss and junction by cost type
    ''' (optobjCostTypeEnum) to the last point written (the cost report reads them with step -1).
    ''' </summary>
    Friend Sub WriteCostReportData()
        If Not (mFileIsOpen And mWriting) Then Exit Sub
        If StepValues.Count = 0 Then
            StepTimes.Add(mStartTime)
            StepValues.Add(New Dictionary(Of Long, Double))
        End If
        Dim Values As Dictionary(Of Long, Double) = StepValues(StepValues.Count - 1)
        For Each CostType As Integer In [Enum].GetValues(GetType(optobjCostTypeEnum))
            For i As Integer = 1 To MaxPipeIndex
                Try
                    Values(Key(TransObjTypeEnum.TransObjTypePipeCostReport, i, CostType)) = PipeObj(i).GetCostForType(CostType, ComponentData.objtypesEnum.objtypePipe)
                    Values(Key(TransObjTypeEnum.TransObjTypeAddLossCostReport, i, CostType)) = PipeObj(i).GetCostForType(CostType, ComponentData.objtypesEnum.objtypeAddLoss)
                Catch ex As Exception
                    ' A cost that cannot be worked out is not kept; the report shows it as not available.
                End Try
            Next
            For j As Integer = 1 To MaxJctIndex
                Try
                    Values(Key(TransObjTypeEnum.TransObjTypeJctCostReport, j, CostType)) = JctObj(j).GetCostForType(CostType)
                Catch ex As Exception
                End Try
            Next
        Next
        mChanged = True
    End Sub

    ''' <summary>The tag lists of the run's objects and the pipe geometry, taken once when the file is created.</summary>
    Private Sub SetupObjectLists()
        Dim PipeTags As New List(Of Integer)
        Dim JctTags As New List(Of Integer)
        For i As Integer = 1 To MaxPipeIndex
            PipeTags.Add(PipeObj(i).Number)
            PipeInputs.Add(GetPipeGeometry(i))
        Next
        For j As Integer = 1 To MaxJctIndex
            JctTags.Add(JctObj(j).Number)
        Next
        Tags(TransObjTypeEnum.TransObjTypePipe) = PipeTags
        Tags(TransObjTypeEnum.TransObjTypePipeHT) = New List(Of Integer)(PipeTags)
        Tags(TransObjTypeEnum.TransObjTypeOptPipe) = New List(Of Integer)(PipeTags)
        Tags(TransObjTypeEnum.TransObjTypeSlurry) = New List(Of Integer)(PipeTags)
        Tags(TransObjTypeEnum.TransObjTypePipeCostReport) = New List(Of Integer)(PipeTags)
        Tags(TransObjTypeEnum.TransObjTypeAddLossCostReport) = New List(Of Integer)(PipeTags)
        Tags(TransObjTypeEnum.TransObjTypeJct) = JctTags
        Tags(TransObjTypeEnum.TransObjTypeJctCostReport) = New List(Of Integer)(JctTags)
        Tags(TransObjTypeEnum.TransObjTypePump) = SummaryTags(SummaryRows(TransObjTypeEnum.TransObjTypePump))
        Tags(TransObjTypeEnum.TransObjTypeValve) = SummaryTags(SummaryRows(TransObjTypeEnum.TransObjTypeValve))
        Tags(TransObjTypeEnum.TransObjTypeHex) = SummaryTags(SummaryRows(TransObjTypeEnum.TransObjTypeHex))
        Tags(TransObjTypeEnum.TransObjTypeTank) = SummaryTags(SummaryRows(TransObjTypeEnum.TransObjTypeTank))
    End Sub

    Private Function GetPipeGeometry(ByVal PipeIndex As Integer) As PipeInputRecord
        Dim Rec As New PipeInputRecord
        Try
            With PipeObj(PipeIndex)
                Rec.LengthFeet = .LengthTotalFeet
                Rec.NumSegs = .NumLengthSegments
                Rec.BeginElevFeet = .PipeElevationFeet(1)
                Rec.EndElevFeet = .PipeElevationFeet(2)
                Rec.HtoP = CSng(.HToP)
                ReDim Rec.SegElevs(Math.Max(Rec.NumSegs, 0))
                ReDim Rec.CumLengths(Math.Max(Rec.NumSegs, 0))
                For s As Integer = 0 To Rec.NumSegs
                    Rec.SegElevs(s) = .LengthSegmentEndElevFeet(s)
                    Rec.CumLengths(s) = .LengthCumulative(s)
                Next
            End With
        Catch ex As Exception
            ' A pipe without geometry keeps the zeros.
        End Try
        Return Rec
    End Function

    ''' <summary>
    ''' The junction indexes of a summary table in row order: pumps (type 17), valves (types 8,
    ''' 9, 10, 21 and 27, a three-way valve also as -index for its second outlet), heat
    ''' exchangers (15) and tanks (2).
    ''' </summary>
    Private Function SummaryRows(ByVal ObjType As TransObjTypeEnum) As Integer()
        Dim Rows As New List(Of Integer)
        For j As Integer = 1 To MaxJctIndex
            Select Case ObjType
                Case TransObjTypeEnum.TransObjTypePump
                    If JctObj(j).JctType = jcttypePump Then Rows.Add(j)
                Case TransObjTypeEnum.TransObjTypeValve
                    Select Case JctObj(j).JctType
                        Case 8, 9, 10, 21
                            Rows.Add(j)
                        Case 27
                            Rows.Add(j)
                            Rows.Add(-j)
                    End Select
                Case TransObjTypeEnum.TransObjTypeHex
                    If JctObj(j).JctType = jcttypeHxer Then Rows.Add(j)
                Case TransObjTypeEnum.TransObjTypeTank
                    If JctObj(j).JctType = jcttypeTank Then Rows.Add(j)
            End Select
        Next
        Rows.Insert(0, 0)
        Return Rows.ToArray()
    End Function

    ''' <summary>The tags of summary rows: the junction tag, negative for a -index row.</summary>
    Private Function SummaryTags(ByVal Rows() As Integer) As List(Of Integer)
        Dim Result As New List(Of Integer)
        For n As Integer = 1 To Rows.Length - 1
            Result.Add(Math.Sign(Rows(n)) * JctObj(Math.Abs(Rows(n))).Number)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Stores the values of every output id for the objects of the file in Values, as the
    ''' Get*OutputVars readers give them from the live objects in solver units. TanksOnly stores
    ''' the tank summary and the tank junctions only.
    ''' </summary>
    Private Sub StoreObjectValues(ByVal Values As Dictionary(Of Long, Double), ByVal TanksOnly As Boolean)
        Dim NoUnits As String = ""
        Dim AllObjects As Integer = 0
        Dim Id As Integer

        If Not TanksOnly Then
            ' Pipes
            Dim PipeVals(MaxPipeIndex) As Double
            For Id = 1 To LastId(PipeOutputParams, 196)
                Dim OutType As Integer = Id
                If FillArray(PipeVals, Sub() SolveMod.GetPipeOutputVars(PipeVals, OutType, NoUnits, AllObjects, False, False, -1, False)) Then
                    For i As Integer = 1 To MaxPipeIndex
                        StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, Id, PipeVals(i))
                    Next
                End If
            Next
            For i As Integer = 1 To MaxPipeIndex
                With PipeObj(i)
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.FlowPipe, .OutputFlowPipe)
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.PressureStagIn, .OutputPressureStag(1))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.PressureStagOut, .OutputPressureStag(2))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.PressureStaticIn, .OutputPressureStatic(1))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.PressureStaticOut, .OutputPressureStatic(2))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.TemperatureStagIn, .OutputTemperatureStag(1))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.TemperatureStagOut, .OutputTemperatureStag(2))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.TemperatureStaticIn, .OutputTemperatureStatic(1))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.TemperatureStaticOut, .OutputTemperatureStatic(2))
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.RPipe, .OutputRPipe)
                    StoreValue(Values, TransObjTypeEnum.TransObjTypePipe, i, PipeStateEnum.SolutionStatus, .SolutionStatus)
                End With
            Next

            ' Pipe heat transfer, sizing and slurry tables (same pipe order)
            For Id = 1 To LastId(PipeHTOutputParams, 30)
                Dim OutType As Integer = Id
                If FillArray(PipeVals, Sub() SolveMod.GetPipeHTOutputVars(PipeVals, OutType, NoUnits, AllObjects, False, False)) Then
                    For i As Integer = 1 To MaxPipeIndex
                        StoreValue(Values, TransObjTypeEnum.TransObjTypePipeHT, i, Id, PipeVals(i))
                    Next
                End If
            Next
            Dim PipeRows(MaxPipeIndex) As Integer
            For i As Integer = 1 To MaxPipeIndex
                PipeRows(i) = i
            Next
            If IsAutomatedSizingUsedAny() Then
                For Id = 1 To LastId(PipeOptOutputParams, 19)
                    Dim OutType As Integer = Id
                    If FillArray(PipeVals, Sub() SolveMod.GetPipeOptOutputVars(MaxPipeIndex, PipeRows, PipeVals, OutType, NoUnits, AllObjects, False, False)) Then
                        For i As Integer = 1 To MaxPipeIndex
                            StoreValue(Values, TransObjTypeEnum.TransObjTypeOptPipe, i, Id, PipeVals(i))
                        Next
                    End If
                Next
            End If
            If IsSettlingSlurryMode() Then
                For Id = 1 To LastId(SlurryOutputParams, 56)
                    Dim OutType As SlurryOutputEnum = CType(Id, SlurryOutputEnum)
                    If FillArray(PipeVals, Sub() SolveMod.GetSlurryOutputVars(MaxPipeIndex, PipeRows, PipeVals, OutType, NoUnits, AllObjects, False, -1, False)) Then
                        For i As Integer = 1 To MaxPipeIndex
                            StoreValue(Values, TransObjTypeEnum.TransObjTypeSlurry, i, Id, PipeVals(i))
                        Next
                    End If
                Next
            End If
            ' Goal seek: each variable's value and each goal's achieved value (id 1), by their
            ' numbers, as the GSC tables read them.
            If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                For n As Integer = 1 To GSCManager.NumVariables
                    StoreValue(Values, TransObjTypeEnum.TransObjTypeVariable, n, 1, GSCManager.VariableObj(n).VariableValueSolver)
                Next
                For n As Integer = 1 To GSCManager.NumGoals
                    StoreValue(Values, TransObjTypeEnum.TransObjTypeGoal, n, 1, GSCManager.GoalObj(n).GoalActualSolver)
                Next
            End If
        End If

        ' Junctions
        Dim JctVals(MaxJctIndex) As Double
        For Id = 1 To LastId(JctOutputParams, 69)
            Dim OutType As Integer = Id
            If FillArray(JctVals, Sub() SolveMod.GetJctOutputVars(JctVals, OutType, NoUnits, AllObjects, False, -1, False)) Then
                For j As Integer = 1 To MaxJctIndex
                    If TanksOnly AndAlso JctObj(j).JctType <> jcttypeTank Then Continue For
                    StoreValue(Values, TransObjTypeEnum.TransObjTypeJct, j, Id, JctVals(j))
                Next
            End If
        Next
        For j As Integer = 1 To MaxJctIndex
            If TanksOnly AndAlso JctObj(j).JctType <> jcttypeTank Then Continue For
            With JctObj(j)
                StoreValue(Values, TransObjTypeEnum.TransObjTypeJct, j, JctStateEnum.PressureStag, .OutputPressureStag)
                StoreValue(Values, TransObjTypeEnum.TransObjTypeJct, j, JctStateEnum.TemperatureStag, .OutputTemperatureStag)
                StoreValue(Values, TransObjTypeEnum.TransObjTypeJct, j, JctStateEnum.TemperatureStatic, .OutputTemperatureStatic)
                StoreValue(Values, TransObjTypeEnum.TransObjTypeJct, j, JctStateEnum.FlowJct, .FlowJct)
                StoreValue(Values, TransObjTypeEnum.TransObjTypeJct, j, JctStateEnum.SolutionStatus, .SolutionStatus)
            End With
        Next

        ' Summary tables
        If Not TanksOnly Then
            Dim ViscDataExist As Boolean = False
            StoreSummaryTable(Values, TransObjTypeEnum.TransObjTypePump, LastId(PumpSumOutputParams, 55),
                Sub(Rows, NumRows, SumVals, OutType) SolveMod.GetPumpSumOutputVars(NumRows, Rows, SumVals, CType(OutType, pumpsumOutputEnum), NoUnits, AllObjects, ViscDataExist, False, -1, False))
            StoreSummaryTable(Values, TransObjTypeEnum.TransObjTypeValve, LastId(ValveSumOutputParams, 26),
                Sub(Rows, NumRows, SumVals, OutType) SolveMod.GetValveSumOutputVars(NumRows, Rows, SumVals, OutType, NoUnits, AllObjects, False, -1, False))
            StoreSummaryTable(Values, TransObjTypeEnum.TransObjTypeHex, LastId(HexSumOutputParams, 22),
                Sub(Rows, NumRows, SumVals, OutType) SolveMod.GetHexSumOutputVars(NumRows, Rows, SumVals, OutType, NoUnits, AllObjects, False, -1, False))
        End If
        StoreSummaryTable(Values, TransObjTypeEnum.TransObjTypeTank, LastId(TankSumOutputParams, 16),
            Sub(Rows, NumRows, SumVals, OutType) SolveMod.GetTankSumOutputVars(NumRows, Rows, SumVals, OutType, NoUnits, AllObjects, False, -1, False))
    End Sub

    ''' <summary>Keeps summary table ObjType (ids 1 to LastIdValue) of the objects it lists; Read(Rows, NumRows, Values, Id) is the table's reader.</summary>
    Private Sub StoreSummaryTable(ByVal Values As Dictionary(Of Long, Double), ByVal ObjType As TransObjTypeEnum, ByVal LastIdValue As Integer,
                                  ByVal Read As Action(Of Integer(), Integer, Double(), Integer))
        Dim Rows() As Integer = SummaryRows(ObjType)
        Dim NumRows As Integer = Rows.Length - 1
        If NumRows <= 0 Then Exit Sub
        Dim SumVals(NumRows) As Double
        For Id As Integer = 1 To LastIdValue
            Dim OutType As Integer = Id
            If FillArray(SumVals, Sub() Read(Rows, NumRows, SumVals, OutType)) Then StoreRows(Values, ObjType, Id, SumVals, NumRows)
        Next
    End Sub

    ''' <summary>The highest id of an output parameter table (its upper bound), or Default before the tables are set up.</summary>
    Private Shared Function LastId(ByVal Params As Array, ByVal [Default] As Integer) As Integer
        If Params Is Nothing Then Return [Default]
        Return Params.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' Runs a reader that fills Vals; False when it fails (an output that cannot be worked out
    ''' for this model is then not kept, and reads back as not available).
    ''' </summary>
    Private Shared Function FillArray(ByVal Vals() As Double, ByVal Reader As Action) As Boolean
        Dim NotAvailable As Double = Common_Mod.GetSpecialOutputFlags(3, False)
        For i As Integer = 0 To Vals.Length - 1
            Vals(i) = NotAvailable
        Next
        Try
            Reader()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub StoreRows(ByVal Values As Dictionary(Of Long, Double), ByVal ObjType As TransObjTypeEnum, ByVal Id As Integer, ByVal Vals() As Double, ByVal NumRows As Integer)
        For n As Integer = 1 To NumRows
            StoreValue(Values, ObjType, n, Id, Vals(n))
        Next
    End Sub

    ''' <summary>Keeps a value; not-available values are left out (they read back as not available).</summary>
    Private Shared Sub StoreValue(ByVal Values As Dictionary(Of Long, Double), ByVal ObjType As TransObjTypeEnum, ByVal ObjIndex As Integer, ByVal Id As Integer, ByVal Value As Double)
        If Value = Common_Mod.GetSpecialOutputFlags(3, False) Then
            Values.Remove(Key(ObjType, ObjIndex, Id))
        Else
            Values(Key(ObjType, ObjIndex, Id)) = Value
        End If
    End Sub

    Private Shared Function Key(ByVal ObjType As TransObjTypeEnum, ByVal ObjIndex As Integer, ByVal Id As Integer) As Long
        Return (CLng(ObjType) * 10000000L + ObjIndex) * 100000L + (Id + 50000L)
    End Function

#End Region

#Region " Reading values "

    ''' <summary>
    ''' The index in the file of the object of type ObjectType with this tag (signed for valve
    ''' rows); SuggestedIndex is tried first. 0 when the tag is not in the file.
    ''' </summary>
    Friend Function GetObjIndexFromTag(ByVal ObjectType As TransObjTypeEnum, ByVal Tag As Integer, Optional ByVal SuggestedIndex As Integer = 0) As Integer
        Dim List As List(Of Integer) = Nothing
        If Not Tags.TryGetValue(ObjectType, List) Then Return 0
        If SuggestedIndex >= 1 AndAlso SuggestedIndex <= List.Count AndAlso List(SuggestedIndex - 1) = Tag Then Return SuggestedIndex
        Return List.IndexOf(Tag) + 1
    End Function

    ''' <summary>The number of objects of type ObjectType in the file.</summary>
    Friend Function NumObjects(ByVal ObjectType As TransObjTypeEnum) As Integer
        Dim List As List(Of Integer) = Nothing
        If Not Tags.TryGetValue(ObjectType, List) Then Return 0
        Return List.Count
    End Function

    ''' <summary>The tag of object ObjIndex (1-based) of type ObjectType in the file; 0 when there is none.</summary>
    Friend Function ObjectTag(ByVal ObjectType As TransObjTypeEnum, ByVal ObjIndex As Integer) As Integer
        Dim List As List(Of Integer) = Nothing
        If Not Tags.TryGetValue(ObjectType, List) OrElse ObjIndex < 1 OrElse ObjIndex > List.Count Then Return 0
        Return List(ObjIndex - 1)
    End Function

    ''' <summary>
    ''' The value of output id ParamID of object ObjIndex (index in the file) at output point
    ''' TimeStep (a negative or too large step is the last point). InternalUnits (or Units "None"
    ''' or "") gives solver units; otherwise the value is converted to Units. Special flags and a
    ''' value that is not in the file (not available) come back unconverted. Time and Section
    ''' are not needed: points are addressed by step and values are kept per object.
    ''' </summary>
    Friend Function GetSingleValue(ByVal ObjectType As TransObjTypeEnum, ByVal ObjIndex As Integer, ByVal ParamID As Integer,
                                   Optional ByVal Time As Single = 0, Optional ByVal TimeStep As Integer = -1, Optional ByVal Units As String = "None",
                                   Optional ByVal InternalUnits As Boolean = True, Optional ByVal Section As Long = 0) As Double
        If Not mFileIsOpen OrElse StepValues.Count = 0 Then Return Common_Mod.GetSpecialOutputFlags(3, False)
        Dim StepIndex As Integer = If(TimeStep < 0 OrElse TimeStep >= StepValues.Count, StepValues.Count - 1, TimeStep)
        Return ConvertOut(RawValue(ObjectType, ObjIndex, ParamID, StepIndex), Units, InternalUnits)
    End Function

    ''' <summary>
    ''' The largest (MaxFlag) or smallest (MinFlag) value of an output over the points from
    ''' StartStep to EndStep (-1: first / last), or over StartTime to EndTime (-1: the end) when
    ''' no steps are given. With IgnoreFlags, special flags do not count.
    ''' </summary>
    Friend Function GetMaxMinValue(ByVal ObjectType As TransObjTypeEnum, ByVal ObjIndex As Integer, ByVal ParamID As Integer, ByVal MaxMin As MaxMinEnum,
                                   ByVal IgnoreFlags As Boolean, ByVal StartTime As Single, ByVal EndTime As Single, ByVal StartStep As Integer, ByVal EndStep As Integer,
                                   ByVal Units As String, ByVal InternalUnits As Boolean) As Double
        Dim NotAvailable As Double = Common_Mod.GetSpecialOutputFlags(3, False)
        Dim Limit As Double = Common_Mod.GetSpecialOutputFlags(0, True)
        Dim FirstStep As Integer, LastStep As Integer
        Dim Found As Boolean = False
        Dim Result As Double = NotAvailable
        Dim WantMax As Boolean = (MaxMin = MaxMinEnum.MaxFlag OrElse MaxMin = MaxMinEnum.Max)

        If Not mFileIsOpen Then Return NotAvailable
        StepRange(StartTime, EndTime, StartStep, EndStep, FirstStep, LastStep)
        For s As Integer = FirstStep To LastStep
            Dim V As Double = RawValue(ObjectType, ObjIndex, ParamID, s)
            If V = NotAvailable Then Continue For
            If IgnoreFlags AndAlso V <= Limit Then Continue For
            If Not Found OrElse (WantMax AndAlso V > Result) OrElse (Not WantMax AndAlso V < Result) Then
                Result = V
                Found = True
            End If
        Next
        If Not Found Then Return NotAvailable
        Return ConvertOut(Result, Units, InternalUnits)
    End Function

    ''' <summary>
    ''' The values of an output over a range of points (as GetMaxMinValue chooses it) in
    ''' Values(1 … NumValues); with FillTimes their times go to Times(1 … NumValues). Arrays too
    ''' small are enlarged.
    ''' </summary>
    Friend Sub GetRangeValues(ByVal ObjectType As TransObjTypeEnum, ByVal ObjIndex As Integer, ByVal ParamID As Integer, ByRef NumValues As Integer, ByRef Values() As Single,
                              ByVal StartTime As Single, ByVal EndTime As Single, ByVal StartStep As Integer, ByVal EndStep As Integer,
                              ByVal Units As String, ByVal InternalUnits As Boolean, ByVal FillTimes As Boolean, ByRef Times() As Single)
        Dim FirstStep As Integer, LastStep As Integer
        NumValues = 0
        If Not mFileIsOpen OrElse StepValues.Count = 0 Then Exit Sub
        StepRange(StartTime, EndTime, StartStep, EndStep, FirstStep, LastStep)
        NumValues = Math.Max(0, LastStep - FirstStep + 1)
        If Values Is Nothing OrElse Values.Length < NumValues + 1 Then ReDim Preserve Values(NumValues)
        If FillTimes AndAlso (Times Is Nothing OrElse Times.Length < NumValues + 1) Then ReDim Preserve Times(NumValues)
        For n As Integer = 1 To NumValues
            Dim s As Integer = FirstStep + n - 1
            Values(n) = CSng(ConvertOut(RawValue(ObjectType, ObjIndex, ParamID, s), Units, InternalUnits))
            If FillTimes Then Times(n) = StepTimes(s)
        Next
    End Sub

    ''' <summary>The output point whose time is nearest Time.</summary>
    Friend Function GetNearestTimeStepInFile(ByVal Time As Single) As Integer
        Dim Best As Integer = 0
        For s As Integer = 1 To StepTimes.Count - 1
            If Math.Abs(StepTimes(s) - Time) < Math.Abs(StepTimes(Best) - Time) Then Best = s
        Next
        Return Best
    End Function

    ''' <summary>A value of the stored geometry of pipe PipeIndex (index in the file); Segment picks the section end for pipeinputSegElevs.</summary>
    Friend Function GetPipeInputValue(ByVal PipeIndex As Integer, ByVal InputType As PipeInputDataEnum, ByVal Segment As Integer) As Single
        If PipeIndex < 1 OrElse PipeIndex > PipeInputs.Count Then Return 0
        With PipeInputs(PipeIndex - 1)
            Select Case InputType
                Case PipeInputDataEnum.pipeinputLenTotFeet
                    Return .LengthFeet
                Case PipeInputDataEnum.pipeinputNumLenSegs
                    Return .NumSegs
                Case PipeInputDataEnum.pipeinputSegElevs
                    If Segment < 0 OrElse Segment > .SegElevs.Length - 1 Then Return 0
                    Return .SegElevs(Segment)
                Case PipeInputDataEnum.pipeinputBeginElevFeet
                    Return .BeginElevFeet
                Case PipeInputDataEnum.pipeinputEndElevFeet
                    Return .EndElevFeet
                Case PipeInputDataEnum.pipeinputHtoP
                    Return .HtoP
            End Select
        End With
        Return 0
    End Function

    ''' <summary>The length in feet from the inlet of pipe PipeIndex (index in the file) to the end of section Segment.</summary>
    Friend Function GetPipeCumLengthToSeg(ByVal PipeIndex As Integer, ByVal Segment As Integer) As Single
        If PipeIndex < 1 OrElse PipeIndex > PipeInputs.Count Then Return 0
        With PipeInputs(PipeIndex - 1)
            If Segment <= 0 Then Return 0
            If Segment > .CumLengths.Length - 1 Then Return .LengthFeet
            Return .CumLengths(Segment)
        End With
    End Function

    ''' <summary>The number of computing sections of pipe PipeIndex (its length sections; at least 1).</summary>
    Friend Function PipeNumComputeSec(ByVal PipeIndex As Integer) As Integer
        If PipeIndex < 1 OrElse PipeIndex > PipeInputs.Count Then Return 1
        Return Math.Max(1, PipeInputs(PipeIndex - 1).NumSegs)
    End Function

    ''' <summary>
    ''' A value at computing point Point of pipe PipeIndex: for PIPE_INTERNAL_X its distance from
    ''' the inlet, in feet (InternalUnits) or in Units.
    ''' </summary>
    Friend Function GetAxPointSingleValue(ByVal Parameter As PipeInternalParameters, ByVal PipeIndex As Integer, ByVal Point As Integer, ByVal Time As Single,
                                          ByVal TimeStep As Integer, ByVal Units As String, ByVal InternalUnits As Boolean) As Single
        Select Case Parameter
            Case PipeInternalParameters.PIPE_INTERNAL_X
                Return CSng(ConvertOut(GetPipeCumLengthToSeg(PipeIndex, Point), Units, InternalUnits))
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' The ambient pressure (psia) of the run at elevation ElevationFeet: the run's constant
    ''' ambient pressure, or the model's ambient pressure at that elevation when it varies.
    ''' </summary>
    Friend Function GetPAmbientTransValue(ByVal ElevationFeet As Single) As Single
        If ComponentData.SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure Then Return mPAmbient
        Return SolveMod.GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, ElevationFeet, 0)
    End Function

    ''' <summary>The stored value at point StepIndex; not available when it is not in the file.</summary>
    Private Function RawValue(ByVal ObjectType As TransObjTypeEnum, ByVal ObjIndex As Integer, ByVal ParamID As Integer, ByVal StepIndex As Integer) As Double
        Dim V As Double
        If StepIndex < 0 OrElse StepIndex >= StepValues.Count Then Return Common_Mod.GetSpecialOutputFlags(3, False)
        If StepValues(StepIndex).TryGetValue(Key(ObjectType, ObjIndex, ParamID), V) Then Return V
        Return Common_Mod.GetSpecialOutputFlags(3, False)
    End Function

    Private Sub StepRange(ByVal StartTime As Single, ByVal EndTime As Single, ByVal StartStep As Integer, ByVal EndStep As Integer, ByRef FirstStep As Integer, ByRef LastStep As Integer)
        Dim Last As Integer = StepValues.Count - 1
        If StartStep >= 0 Then
            FirstStep = Math.Min(StartStep, Last)
        Else
            FirstStep = 0
            Do While FirstStep < Last AndAlso StepTimes(FirstStep) < StartTime
                FirstStep += 1
            Loop
        End If
        If EndStep >= 0 Then
            LastStep = Math.Min(EndStep, Last)
        ElseIf EndTime >= 0 Then
            LastStep = Last
            Do While LastStep > FirstStep AndAlso StepTimes(LastStep) > EndTime
                LastStep -= 1
            Loop
        Else
            LastStep = Last
        End If
    End Sub

    ''' <summary>
    ''' A value in solver units turned into Units (its unit family is found from the unit name;
    ''' pressures gauge against the run's ambient pressure). Flags and unknown units are left as
    ''' they are.
    ''' </summary>
    Private Function ConvertOut(ByVal Value As Double, ByVal Units As String, ByVal InternalUnits As Boolean) As Double
        If InternalUnits OrElse String.IsNullOrEmpty(Units) OrElse String.Equals(Units, "None", StringComparison.OrdinalIgnoreCase) Then Return Value
        If Value <= Common_Mod.GetSpecialOutputFlags(0, True) Then Return Value
        For Family As Integer = 0 To Units_Mod.UnitFamily.Length - 1
            If Units_Mod.IsUnitsInFamily(Family, Units) Then
                Select Case Family
                    Case 6, 12
                        Return Units_Mod.ConvertPressure(Value, "", Units, mPAmbient)
                    Case 7, 26
                        Return Units_Mod.ConvertTemperature(Value, "", Units)
                    Case Else
                        Return Value * Units_Mod.GetConversionFactor(Family, Units_Mod.UnitFamily(Family).BaseUnit, Units)
                End Select
            End If
        Next
        Return Value
    End Function

#End Region

#Region " Live solution "

    ''' <summary>
    ''' Puts the live solution fields kept at the last point (flows, pressures, temperatures,
    ''' resistances, status) back into the pipes and junctions with the same tags; StatusOnly puts
    ''' back the solution status only. Returns False when the file is not open.
    ''' </summary>
    Friend Function LoadSolutionIntoModel(ByVal StatusOnly As Boolean) As Boolean
        If Not mFileIsOpen OrElse StepValues.Count = 0 Then Return False
        Dim Last As Integer = StepValues.Count - 1
        Dim NA As Double = Common_Mod.GetSpecialOutputFlags(3, False)
        Dim V As Double
        For i As Integer = 1 To MaxPipeIndex
            Dim f As Integer = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeObj(i).Number, i)
            If f = 0 Then Continue For
            With PipeObj(i)
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.SolutionStatus, Last) : If V <> NA Then .SolutionStatus = CInt(V)
                If StatusOnly Then Continue For
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.FlowPipe, Last) : If V <> NA Then .OutputFlowPipe = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.PressureStagIn, Last) : If V <> NA Then .OutputPressureStag(1) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.PressureStagOut, Last) : If V <> NA Then .OutputPressureStag(2) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.PressureStaticIn, Last) : If V <> NA Then .OutputPressureStatic(1) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.PressureStaticOut, Last) : If V <> NA Then .OutputPressureStatic(2) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.TemperatureStagIn, Last) : If V <> NA Then .OutputTemperatureStag(1) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.TemperatureStagOut, Last) : If V <> NA Then .OutputTemperatureStag(2) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.TemperatureStaticIn, Last) : If V <> NA Then .OutputTemperatureStatic(1) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.TemperatureStaticOut, Last) : If V <> NA Then .OutputTemperatureStatic(2) = V
                V = RawValue(TransObjTypeEnum.TransObjTypePipe, f, PipeStateEnum.RPipe, Last) : If V <> NA Then .OutputRPipe = V
            End With
        Next
        For j As Integer = 1 To MaxJctIndex
            Dim f As Integer = GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctObj(j).Number, j)
            If f = 0 Then Continue For
            With JctObj(j)
                V = RawValue(TransObjTypeEnum.TransObjTypeJct, f, JctStateEnum.SolutionStatus, Last) : If V <> NA Then .SolutionStatus = CInt(V)
                If StatusOnly Then Continue For
                V = RawValue(TransObjTypeEnum.TransObjTypeJct, f, JctStateEnum.PressureStag, Last) : If V <> NA Then .OutputPressureStag = V
                V = RawValue(TransObjTypeEnum.TransObjTypeJct, f, JctStateEnum.TemperatureStag, Last) : If V <> NA Then .OutputTemperatureStag = V
                V = RawValue(TransObjTypeEnum.TransObjTypeJct, f, JctStateEnum.TemperatureStatic, Last) : If V <> NA Then .OutputTemperatureStatic = V
                V = RawValue(TransObjTypeEnum.TransObjTypeJct, f, JctStateEnum.FlowJct, Last) : If V <> NA Then .FlowJct = V
            End With
        Next
        Return True
    End Function

#End Region

#Region " File text "

    Private Sub SaveFile()
        If String.IsNullOrEmpty(mOutFileName) Then Exit Sub
        Try
            Using Writer As New IO.StreamWriter(mOutFileName, False)
                For Each Line As String In BuildLines()
                    Writer.WriteLine(Line)
                Next
            End Using
            mChanged = False
            ' The run's results are on disk: there is output to show (IsCurrentScenarioOutputDisplayed).
            ComponentData.OutputData.IsThereOutput = -1
        Catch ex As Exception
            Common_Mod.ShowMessage(ex, FORMMDI, "Cannot write the results file " & mOutFileName)
        End Try
    End Sub

    Private Shared Function Num(ByVal Value As Double) As String
        Return Value.ToString("R", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ParseNum(ByVal Text As String) As Double
        Return Double.Parse(Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The file's lines (see the class summary).</summary>
    Private Iterator Function BuildLines() As IEnumerable(Of String)
        Yield "RESULTS," & FileFormatVersion
        Yield String.Join(",", "HEADER", mScenarioIndex, If(mSteady, 1, 0), mTotalTimeSteps, mFrequency, Num(mStartTime), Num(mStepSize), Num(mPAmbient))
        For Each Entry As KeyValuePair(Of TransObjTypeEnum, List(Of Integer)) In Tags
            Yield "OBJECTS," & CInt(Entry.Key) & "," & Entry.Value.Count & If(Entry.Value.Count > 0, "," & String.Join(",", Entry.Value), "")
        Next
        For i As Integer = 0 To PipeInputs.Count - 1
            With PipeInputs(i)
                Yield String.Join(",", "PIPEINPUT", i + 1, Num(.LengthFeet), .NumSegs, Num(.BeginElevFeet), Num(.EndElevFeet), Num(.HtoP),
                                  String.Join(";", .SegElevs.Select(Function(x) Num(x))), String.Join(";", .CumLengths.Select(Function(x) Num(x))))
            End With
        Next
        For s As Integer = 0 To StepValues.Count - 1
            Yield "STEP," & s & "," & Num(StepTimes(s))
            ' One line per object: its values in id order.
            Dim Line As Text.StringBuilder = Nothing
            Dim LineObj As Long = -1
            For Each Entry As KeyValuePair(Of Long, Double) In StepValues(s).OrderBy(Function(kv) kv.Key)
                Dim Obj As Long = Entry.Key \ 100000L
                Dim Id As Long = Entry.Key Mod 100000L - 50000L
                If Obj <> LineObj Then
                    If Line IsNot Nothing Then Yield Line.ToString()
                    Line = New Text.StringBuilder("V," & (Obj \ 10000000L) & "," & (Obj Mod 10000000L))
                    LineObj = Obj
                End If
                Line.Append(",").Append(Id).Append(":").Append(Num(Entry.Value))
            Next
            If Line IsNot Nothing Then Yield Line.ToString()
        Next
    End Function

    ''' <summary>Reads the file's lines; False when they are not a results file.</summary>
    Private Function ParseLines(ByVal Lines() As String) As Boolean
        If Lines.Length = 0 OrElse Not Lines(0).StartsWith("RESULTS,") Then Return False
        Dim Current As Dictionary(Of Long, Double) = Nothing
        For Each Line As String In Lines
            Dim F() As String = Line.Split(","c)
            Select Case F(0)
                Case "HEADER"
                    mSteady = (F(2) = "1")
                    mTotalTimeSteps = CInt(F(3))
                    mFrequency = CInt(F(4))
                    mStartTime = CSng(ParseNum(F(5)))
                    mStepSize = CSng(ParseNum(F(6)))
                    mPAmbient = CSng(ParseNum(F(7)))
                Case "OBJECTS"
                    Dim List As New List(Of Integer)
                    For n As Integer = 3 To F.Length - 1
                        List.Add(CInt(F(n)))
                    Next
                    Tags(CType(CInt(F(1)), TransObjTypeEnum)) = List
                Case "PIPEINPUT"
                    Dim Rec As New PipeInputRecord With {.LengthFeet = CSng(ParseNum(F(2))), .NumSegs = CInt(F(3)), .BeginElevFeet = CSng(ParseNum(F(4))),
                                                         .EndElevFeet = CSng(ParseNum(F(5))), .HtoP = CSng(ParseNum(F(6)))}
                    Rec.SegElevs = F(7).Split(";"c).Select(Function(x) CSng(ParseNum(x))).ToArray()
                    Rec.CumLengths = F(8).Split(";"c).Select(Function(x) CSng(ParseNum(x))).ToArray()
                    PipeInputs.Add(Rec)
                Case "STEP"
                    Current = New Dictionary(Of Long, Double)
                    StepTimes.Add(CSng(ParseNum(F(2))))
                    StepValues.Add(Current)
                Case "V"
                    If Current Is Nothing Then Return False
                    Dim ObjType As TransObjTypeEnum = CType(CInt(F(1)), TransObjTypeEnum)
                    Dim ObjIndex As Integer = CInt(F(2))
                    For n As Integer = 3 To F.Length - 1
                        Dim Colon As Integer = F(n).IndexOf(":"c)
                        Current(Key(ObjType, ObjIndex, CInt(F(n).Substring(0, Colon)))) = ParseNum(F(n).Substring(Colon + 1))
                    Next
            End Select
        Next
        mFileIsOpen = True
        Return True
    End Function

#End Region

End Class
