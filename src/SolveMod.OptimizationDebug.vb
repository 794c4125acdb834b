' Writes one row per solver call to a delimited debug file, rebuilds the set of unique pipe sizes
' used by sizing, and reloads stored pipe flows into the solver's legs so that pressures, pump
' data and valve states are recomputed from them. WriteOptDebug has two independent modes, chosen
' by OptimizationUse. One logs cost, constraint status and design-variable sizes for each call;
' the other logs GSC variable and goal values. In both modes the first call truncates the file and
' writes headers, and later calls append a row. SetUniquePipes first merges pipe add-loss IDs into
' their size ranges, then registers entries with a fresh UniquePipeManager.
' ReadArchiveDataIntoSolver and IncreaseInitalFlowRates both change leg flows and then rerun the
' dependent updates in a fixed order.
Option Compare Text
Option Strict Off
Option Explicit On

Imports EGIS.ShapeFileLib
Imports C1.Win.C1FlexGrid
Imports System.Xml.Serialization
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports Fathom.LicenseEnums
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Data.SqlClient
Imports DevExpress.Office.Utils
Imports C1.Win.C1FlexGrid.Classic
Imports DevExpress.XtraSplashScreen
Imports DevExpress.Office
imports CodeBase.DateAndTimeFunctions
Imports CodeBase.Pump_Mod
Imports EGIS.Projection
Imports System.Data.Common
Imports CodeBase.PhysicalProperties_Mod
Partial Module SolveMod

#Region "Imports Stmts"

#End Region

#Region "Declarations"

#Region "Solver Data Arrays"

#End Region

#End Region

#Region "Event-Called Routines"

    ''' <summary>
    ''' Appends one row for the current solver call to a debug file; when FirstItem is True it
    ''' recreates the file and writes the header lines first. The optimization block and the GSC
    ''' block are separate If statements, each with its own separator setting and file. A separator
    ''' setting that is neither tab nor comma makes the routine return before any file is touched.
    ''' FirstItem is ByRef but is not assigned here.
    ''' </summary>
    Friend Sub WriteOptDebug(Optional ByRef FirstItem As Boolean = False)

        Dim RemoveDiscrete As Boolean
        Dim S As String = "", LineStr As String = "", BarStr As String = ""
        Dim SepType2 As String = ""
        Dim OptDebugFileName As String
        Dim Filename As String
        Dim I As Integer
        Dim FileNum As Integer
        Dim ChangedPipe As Pipe_Cls
        Dim j As Integer
        Dim K As Integer
        Dim DiscreteSizeFound As Boolean
        Dim Multiplier As Single
        Dim atmp As String
        Dim Temp As Boolean
        ' ConstraintViolated fills this, and it is printed in the Design Requirements column; as a
        ' local Single it starts at 0.
        Dim MaxConstraintValue As Single

        If OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize Then

            RemoveDiscrete = True   ' assume true until overridden below.

            ' NearLong rounds the stored separator parameter to a whole number before it is
            ' matched to the enum; BarStr holds padding text for header lines, and SepType2 is the
            ' delimiter actually placed between columns.
            Select Case NearLong(OptimizationData.DOTCtrlData(DOTControlItems.DOTDebugSepType).ParamVal, True)
                Case sepTypeEnum.sepTypeTab
                    BarStr = "        |"
                    SepType2 = GetSepTypeCharacter(sepTypeEnum.sepTypeTab)
                Case sepTypeEnum.SepTypeComma
                    BarStr = "        ,"
                    SepType2 = GetSepTypeCharacter(sepTypeEnum.SepTypeComma)
                Case Else
                    Exit Sub        ' not used before or "Do not Store" selected
            End Select

            ' Below the Comprehensive level nothing is written here, but control still falls
            ' through to the GSC check further down.
            If OptimizationData.OptimizeLevel >= OptimizationLevelEnum.OptimizationLevelComprehensive Then  ' continue below only if shopping, otherwise return

                ' The file name is fetched again on every call, so both the truncating open and
                ' the append open use whatever name GetAvailableSizingDebugFileName returns at
                ' that moment.
                OptDebugFileName = GetAvailableSizingDebugFileName()

                Filename = BuildFilePath(OptDebugFileName, FathomWorkingFileEnum.DebugWorkingFile, 0)
                FileNum = FreeFile()
                ' Solver sizes are held in feet, and every size written below is multiplied by
                ' this factor so it appears in the preferred diameter units; for example, a factor
                ' of 12 turns 0.5 ft into 6.0000.
                Multiplier = GetConversionFactor(DiameterVariable, FootUnits, ComponentData.ParameterData.PreferredUnits(DiameterVariable))  ' all diameters are in feet.

                If FirstItem Then

                    ' OpenMode.Output truncates any earlier file, so each run starts a fresh log.
                    FileOpen(FileNum, Filename, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)

                    ' At the Spreadsheet level, a table of every allowed discrete size is written
                    ' ahead of the per-call header, with one column per design variable.
                    If OptimizationData.OptimizeLevel = OptimizationLevelEnum.OptimizationLevelSpreadsheet Then ' write the discrete sizes only; Custom = 3; Shopping = 4; Spreadsheet = 5

                        LineStr = "Valid Discrete Sizes - Diameter Units (" & ComponentData.ParameterData.PreferredUnits(DiameterVariable) & ")"
                        LineStr = LineStr & BarStr & BarStr & BarStr & BarStr

                        ' All four pipe loops in this routine use the same column rule: skip pipes
                        ' whose OptimizeFlag is below gradient and pipes with positive LinkData. A
                        ' non-duct pipe gives one column, and a rectangular duct gives a width
                        ' column and a height column when each is optimized. The loops must keep
                        ' identical filters, or the size, header and data columns stop lining up.
                        For I = 1 To MaxPipeIndex
                            ' PipeIndexFromRow maps row order to a pipe index, so the columns
                            ' follow row order rather than the pipe array order.
                            ChangedPipe = PipeObj(PipeIndexFromRow(I))
                            If ChangedPipe.OptimizeFlag < OptimizationMethodEnum.OptimizationMethodGradient Then Continue For
                            If ChangedPipe.LinkData > 0 Then Continue For
                            If ChangedPipe.Geometry <> PipeGeomEnum.GeomDuctArea Then
                                LineStr = LineStr & SepType2 & ToSTR(ChangedPipe.Number)
                                If ChangedPipe.LinkData <= 0 Then LineStr = LineStr & " (DV #" & ToSTR(ChangedPipe.DesignVariableNum) & ")"

                            Else
                                If ChangedPipe.RectWidthOptimized Then
                                    LineStr = LineStr & SepType2 & ToSTR(ChangedPipe.Number)
                                    If ChangedPipe.LinkData <= 0 Then LineStr = LineStr & " (DV #" & ToSTR(ChangedPipe.DesignVariableNum) & ")"
                                End If
                                If ChangedPipe.RectHeightOptimized Then
                                    LineStr = LineStr & SepType2 & ToSTR(ChangedPipe.Number)
                                    ' Height columns are labeled with DesignVariableNum2, while
                                    ' width columns use DesignVariableNum.
                                    If ChangedPipe.LinkData <= 0 Then LineStr = LineStr & " (DV #" & ToSTR(ChangedPipe.DesignVariableNum2) & ")"
                                End If
                            End If

                            ChangedPipe = Nothing
                        Next I

                        PrintLine(FileNum, LineStr)   ' write out the first text line

                        ' K walks the discrete lists in step: row K holds the K-th size of each
                        ' column's range, or a blank cell when that range is shorter. The loop
                        ' stops at the first K where no column has a size. For example, ranges
                        ' with 3 and 5 sizes give five rows, with the first column blank in rows 4
                        ' and 5.
                        K = 0
                        DiscreteSizeFound = True
                        Do While DiscreteSizeFound

                            DiscreteSizeFound = False
                            K = K + 1
                            ' Four separators here plus the one added before each cell put the
                            ' first size in the sixth column, under the first design-variable
                            ' column of the per-call table written next.
                            LineStr = SepType2 & SepType2 & SepType2 & SepType2

                            For I = 1 To MaxPipeIndex
                                ChangedPipe = PipeObj(PipeIndexFromRow(I))
                                If ChangedPipe.OptimizeFlag < OptimizationMethodEnum.OptimizationMethodGradient Then Continue For
                                With ChangedPipe
                                    If .LinkData > 0 Then Continue For
                                    If .LinkData <= 0 Then
                                        ' The range name passes through a local and is assigned
                                        ' back to the pipe after GetPipeSizeRangeNumber resolves
                                        ' it to an index into PipeSizeRange.
                                        atmp = .PipeSizeRangeName
                                        j = GetPipeSizeRangeNumber(atmp)
                                        .PipeSizeRangeName = atmp
                                        If .Geometry <> PipeGeomEnum.GeomDuctArea Then
                                            ' A size exists for row K only while K is within
                                            ' UBound of that range's list.
                                            If K <= UBound(PipeSizeRange(j).DiscreteSizeList) Then
                                                DiscreteSizeFound = True
                                                LineStr = LineStr & SepType2 & Format$(PipeSizeRange(j).DiscreteSizeList(K).TrueDiameter * Multiplier, "####0.0000")
                                            Else
                                                LineStr = LineStr & SepType2
                                            End If
                                        Else
                                            If .RectWidthOptimized Then
                                                If K <= UBound(PipeSizeRange(j).DiscreteWidthList) Then
                                                    DiscreteSizeFound = True
                                                    LineStr = LineStr + SepType2 & Format$(PipeSizeRange(j).DiscreteWidthList(K).TrueDuctWidth * Multiplier, "####0.0000")
                                                Else
                                                    LineStr = LineStr & SepType2
                                                End If
                                            End If
                                            If .RectHeightOptimized Then
                                                If K <= UBound(PipeSizeRange(j).DiscreteHeightList) Then
                                                    DiscreteSizeFound = True
                                                    LineStr = LineStr & SepType2 & Format$(PipeSizeRange(j).DiscreteHeightList(K).TrueDuctHeight * Multiplier, "####0.0000")
                                                Else
                                                    LineStr = LineStr & SepType2
                                                End If
                                            End If
                                        End If
                                    End If
                                End With
                                ChangedPipe = Nothing

                            Next I

                            ' A row is printed only if at least one column had a size at this K,
                            ' so the final empty pass writes nothing.
                            If DiscreteSizeFound Then PrintLine(FileNum, LineStr)

                        Loop

                        ' A blank line separates the size table from the per-call header.
                        PrintLine(FileNum, "")

                    End If

                    LineStr = "Solver Call"
                    ' The Cost heading includes the current ObjScaleFactor value.
                    LineStr = LineStr & SepType2 & "Cost (" & ToSTR(OptimizationData.ObjScaleFactor) & ")"
                    LineStr = LineStr & SepType2 & "Objective"
                    LineStr = LineStr & SepType2 & "Design Requirements"
                    LineStr = LineStr & SepType2 & "Discrete?"
                    For I = 1 To MaxPipeIndex
                        ChangedPipe = PipeObj(PipeIndexFromRow(I))
                        If ChangedPipe.OptimizeFlag < OptimizationMethodEnum.OptimizationMethodGradient Then Continue For

                        If ChangedPipe.LinkData > 0 Then Continue For
                        If ChangedPipe.Geometry <> PipeGeomEnum.GeomDuctArea Then
                            LineStr = LineStr & SepType2 & ToSTR(ChangedPipe.Number)
                            If ChangedPipe.LinkData <= 0 Then LineStr = LineStr & " (DV #" & ToSTR(ChangedPipe.DesignVariableNum) & ")"

                        Else
                            If ChangedPipe.RectWidthOptimized Then
                                LineStr = LineStr & SepType2 & ToSTR(ChangedPipe.Number)
                                If ChangedPipe.LinkData <= 0 Then LineStr = LineStr & " (DV #" & ToSTR(ChangedPipe.DesignVariableNum) & ")"
                            End If
                            If ChangedPipe.RectHeightOptimized Then
                                LineStr = LineStr & SepType2 & ToSTR(ChangedPipe.Number)
                                If ChangedPipe.LinkData <= 0 Then LineStr = LineStr & " (DV #" & ToSTR(ChangedPipe.DesignVariableNum2) & ")"
                            End If
                        End If

                        ChangedPipe = Nothing
                    Next I
                    PrintLine(FileNum, LineStr)
                Else
                    ' Later calls add one row to the file that the FirstItem call created; if no
                    ' such call came first, Append creates the file with no headers.
                    FileOpen(FileNum, Filename, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)
                End If

                ' Calls are numbered from 1 by adding one to TotalOptimizationCalls. A status
                ' outside the three listed states leaves S empty, so the row then starts with the
                ' function-call count.
                Select Case CurrentOptimizationStatus
                    Case OptimizationConstRelStateEnum.OptimizationConstRelStateNormal
                        S = "Normal " & ToSTR(TotalOptimizationCalls + 1)
                    Case OptimizationConstRelStateEnum.OptimizationConstRelStateContinuous
                        S = "Continuous " & ToSTR(TotalOptimizationCalls + 1)
                    Case OptimizationConstRelStateEnum.OptimizationConstRelStateDiscrete
                        ' In the discrete state, a gradient run whose penalty phase is not active
                        ' is still labeled Continuous.
                        If OptimizationData.Method = OptimizationMethodEnum.OptimizationMethodGradient And PenaltyPhase = PenaltyPhaseEnum.PenaltyPhaseNOTActive Then
                            S = "Continuous " & ToSTR(TotalOptimizationCalls + 1)
                        Else
                            S = "Discrete " & ToSTR(TotalOptimizationCalls + 1)
                        End If
                End Select

                S = S & " - " & ToSTR(GetFunctionCalls) ' show function calls inbetween solver calls

                ' When an optimizer iteration counts as a function call, the row is marked (**) if
                ' the status is discrete and design variable 0 is reported discrete, and (*)
                ' otherwise. RemoveDiscrete then follows DesignVariableIsDiscrete(0) instead of
                ' its True default.
                If OptimizationData.OptIterIsFunctionCall Then
                    RemoveDiscrete = False
                    RemoveDiscrete = DesignVariableIsDiscrete(0)
                    If CurrentOptimizationStatus = OptimizationConstRelStateEnum.OptimizationConstRelStateDiscrete And DesignVariableIsDiscrete(0) Then
                        S = S & " (**)"
                    Else
                        S = S & " (*)"
                    End If
                End If

                ' Comma-separated files send the objective and constraint values through
                ' CDecimalWrite; tab files use ToSTR.
                If SepType2 = "," Then
                    S = S & SepType2 & CDecimalWrite(GetObjectiveValue(OBJECTIVE_FUNCTION, True))
                    S = S & SepType2 & CDecimalWrite(GetObjectiveValue(CONSTRAINT_FUNCTION, True))
                Else
                    S = S & SepType2 & ToSTR(GetObjectiveValue(OBJECTIVE_FUNCTION, True))
                    S = S & SepType2 & ToSTR(GetObjectiveValue(CONSTRAINT_FUNCTION, True))
                End If


                ' ConstraintViolated supplies MaxConstraintValue, which is shown in parentheses
                ' after Violated or OK.
                If ConstraintViolated(MaxConstraintValue, True) Then
                    S = S & SepType2 & "Violated (" & ToSTR(MaxConstraintValue) & ")"
                Else
                    S = S & SepType2 & "OK (" & ToSTR(MaxConstraintValue) & ")"
                End If


                ' The Discrete? column reads Yes only while RemoveDiscrete is True, and in the
                ' discrete state it is checked against DesignVariableIsDiscrete(0) again. For
                ' example, with OptIterIsFunctionCall False, RemoveDiscrete stays True, so outside
                ' the discrete state the column says Yes.
                If CurrentOptimizationStatus = OptimizationConstRelStateEnum.OptimizationConstRelStateDiscrete And RemoveDiscrete = True Then RemoveDiscrete = DesignVariableIsDiscrete(0)
                If RemoveDiscrete = True Then
                    S = S & SepType2 & "Yes"
                Else
                    S = S & SepType2
                End If

                ' Each design-variable cell is the diameter or duct dimension at the diaSolver
                ' setting, converted by Multiplier and written with four decimals, using the same
                ' column filter as the header.
                For I = 1 To MaxPipeIndex
                    With PipeObj(PipeIndexFromRow(I))
                        If .OptimizeFlag < OptimizationMethodEnum.OptimizationMethodGradient Then Continue For

                        If .LinkData > 0 Then Continue For
                        If .Geometry <> PipeGeomEnum.GeomDuctArea Then
                            S = S & SepType2 & Format$(.IDFeet(diaChangeEnum.diaSolver) * Multiplier, "####0.0000")
                        Else
                            If .RectWidthOptimized Then S = S & SepType2 & Format$(.DuctWidthFeet(diaChangeEnum.diaSolver) * Multiplier, "####0.0000")
                            If .RectHeightOptimized Then S = S & SepType2 & Format$(.DuctHeightFeet(diaChangeEnum.diaSolver) * Multiplier, "####0.0000")
                        End If
                    End With
                Next I

                PrintLine(FileNum, S)
                ' The file is closed after every row, so each call reopens it under a fresh
                ' FreeFile number.
                FileClose(FileNum)

                ' Costs are dumped only for calls whose 1-based number lies in the inclusive
                ' window from CostDebugStartIter to CostDebugEndIter; with 5 and 7, calls 5, 6 and
                ' 7 dump.
                If (TotalOptimizationCalls + 1) >= OptDebugControl.CostDebugStartIter And (TotalOptimizationCalls + 1) <= OptDebugControl.CostDebugEndIter Then
                    Temp = True
                    dbgPrintAllCosts(Temp)
                End If

            End If ' not GSC file
        End If

        ' This block runs on its own test, not as an Else, and it reads GSCData's separator
        ' setting and writes to the OptAFTFileName file.
        If OptimizationUse = OptimizationUseEnum.OptimizationUseGSC Then

            Select Case NearLong(GSCData.DOTCtrlData(DOTControlItems.DOTDebugSepType).ParamVal, True)

                Case sepTypeEnum.sepTypeTab
                    BarStr = "        |"
                    SepType2 = GetSepTypeCharacter(sepTypeEnum.sepTypeTab)
                Case sepTypeEnum.SepTypeComma
                    BarStr = "        ,"
                    SepType2 = GetSepTypeCharacter(sepTypeEnum.SepTypeComma)
                Case Else
                    Exit Sub        ' not used before or "Do not Store" selected
            End Select

            ' Nothing is written while GSC is disabled, even when a valid separator is set.
            If Not GSCEnabled Then Exit Sub

            ' only called from SolverWriteCalls; occurs BEFORE each solver call.
            Filename = BuildFilePath(OptAFTFileName, FathomWorkingFileEnum.DebugWorkingFile, 0)
            FileNum = FreeFile()

            If FirstItem Then

                ' As in the optimization block, the first call truncates the file and writes a
                ' header. Here the header has two lines: the first names each applied variable
                ' twice and each applied goal once, and the second labels the variable pairs.
                FileOpen(FileNum, Filename, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)

                LineStr = "Solver Call"
                LineStr = LineStr & SepType2 & "Objective"
                ' The added separator leaves the second header line's Objective cell empty, so the
                ' Scaled and Unscaled labels sit under the variable columns.
                BarStr = BarStr & SepType2
                With GlobalDeclarations.GSCManager
                    For I = 1 To .NumVariables
                        With .VariableObj(I)
                            ' Only variables with LinkTag 0 and Apply set get columns, and the
                            ' data loop below uses the same test so headers and values stay
                            ' aligned.
                            If .LinkTag = 0 And .Apply Then
                                LineStr = LineStr & SepType2 & ToSTR(I)
                                LineStr = LineStr & " (DV #" & ToSTR(.DesignVariableIndex) & ")"
                                LineStr = LineStr & SepType2 & ToSTR(I)
                                LineStr = LineStr & " (DV #" & ToSTR(.DesignVariableIndex) & ")"
                                BarStr = BarStr & SepType2 & "Scaled" & SepType2 & "Unscaled"
                            End If
                        End With
                    Next I

                    For I = 1 To .NumGoals
                        With .GoalObj(I)
                            If .Apply Then LineStr = LineStr & SepType2 & "Goal #" & ToSTR(I)
                        End With
                    Next I
                    PrintLine(FileNum, LineStr)
                    PrintLine(FileNum, BarStr)
                End With

            Else

                FileOpen(FileNum, Filename, OpenMode.Append, OpenAccess.Default, OpenShare.Default, -1)

            End If

            ' BarStr is reused to build the data row, and GSC rows always carry the Continuous
            ' label.
            BarStr = "Continuous " & ToSTR(TotalOptimizationCalls + 1)
            BarStr = BarStr & " - " & ToSTR(GetFunctionCalls)   ' show function calls inbetween solver calls
            If GSCData.OptIterIsFunctionCall Then BarStr = BarStr & " (*)"

            ' The Objective column is filled from the CONSTRAINT_FUNCTION value, formatted with
            ' CDecimalWrite for comma files and ToSTR otherwise.
            If SepType2 = "," Then
                BarStr = BarStr & SepType2 & CDecimalWrite(GetObjectiveValue(CONSTRAINT_FUNCTION, True))
            Else
                BarStr = BarStr & SepType2 & ToSTR(GetObjectiveValue(CONSTRAINT_FUNCTION, True))
            End If

            With GlobalDeclarations.GSCManager
                For I = 1 To .NumVariables
                    With .VariableObj(I)
                        If .LinkTag = 0 And .Apply Then
                            ' Each variable contributes its scaled value and then its unscaled
                            ' value, both narrowed to Single before FormatStandard.
                            BarStr = BarStr & SepType2 & FormatStandard(CSng(GetDesignVariableValue(.DesignVariableIndex)), True)
                            BarStr = BarStr & SepType2 & FormatStandard(CSng(GetDesignVariableValueUnscaled(.DesignVariableIndex)), True)
                        End If
                    End With
                Next I
                For I = 1 To .NumGoals
                    With .GoalObj(I)
                        If .Apply Then
                            ' Each applied goal reports GetCurrentSolverValue(False) in the
                            ' columns after the variable pairs.
                            BarStr = BarStr & SepType2 & FormatStandard(.GetCurrentSolverValue(False), True)
                        End If
                    End With
                Next I
            End With
            PrintLine(FileNum, BarStr)
            FileClose(FileNum)
        End If

    End Sub

#End Region

#Region "Solver Set Up Mod"

    ''' <summary>
    ''' Delegates entirely to UpdateDesignVariables.
    ''' </summary>
    Private Sub UpdateLinkedParameters()
        ' called one time in OptimizationSetup

        UpdateDesignVariables()
    End Sub

    ''' <summary>
    ''' Rebuilds ComponentData.UniquePipeSet from scratch and registers either the discrete sizes of
    ''' each size range in use or individual pipe sizes, attaching the add-loss IDs each entry
    ''' needs. With automated sizing in use, range add-loss lists are merged first and entries
    ''' registered second. Without it, only pipes with a material and an OptimizeFlag of 2 are
    ''' registered. The index AddPipe returns is stored on the discrete size or pipe it belongs to.
    ''' </summary>
    Private Sub SetUniquePipes()
        ' called from ClearAllData, RowChange (optimization route only), & WriteScreen (optimization & dim stress only)

#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
        Dim K As Integer
        Dim LegIndex As Integer
        Dim NewLossID As Long
        Dim LossIndex As Integer
        Dim J As Integer
        Dim I As Integer
        Dim Pipe As Pipe_Cls
        Dim UniqueIndex As Integer
        Dim ExtraComment As String
        Dim PipeSizeRangeNumber As Integer
        Dim Jmatch As Integer
        Dim Kmatch As Integer
        Dim Counter As Integer
        Dim SizeRangeUsed() As Boolean

        If IsAutomatedSizingUsedAny() Then

            ' A new manager replaces the old one, so every entry is registered anew on each call.
            ComponentData.UniquePipeSet = Nothing
            ComponentData.UniquePipeSet = New UniquePipeManager

            ' Need to tag each of the unique pipes (using the new data structure) with the Add Loss ID's 
            ' in preparation for finding the add loss data in the add loss array.
            For K = 1 To MaxPipeIndex
                ' For each discrete or dependent pipe with add losses and a resolved range, any
                ' loss ID not yet in the range's AddLossID list is appended, so the range ends
                ' with the union of its pipes' IDs. For example, pipes with {7, 9} and {9, 12} on
                ' one range leave 7, 9, 12. Range counts are not reset here, so IDs from earlier
                ' calls remain and are matched like new ones.
                Pipe = PipeObj(K)
                If Pipe.AddLossObj.NumAddLosses > 0 Then
                    If Pipe.IsPipeDiscreteOrDependent() Then
                        ExtraComment = Pipe.PipeSizeRangeName
                        PipeSizeRangeNumber = GetPipeSizeRangeNumber(ExtraComment)
                        Pipe.PipeSizeRangeName = ExtraComment
                        If PipeSizeRangeNumber > 0 Then
                            For LegIndex = 1 To Pipe.AddLossObj.NumAddLosses
                                NewLossID = Pipe.AddLossObj.LossID(LegIndex)

                                With PipeSizeRange(PipeSizeRangeNumber)
                                    Counter = 0
                                    For LossIndex = 1 To .NumAddLosses
                                        ' This is a linear search, and Counter stays 0 when the ID
                                        ' is absent.
                                        If .AddLossID(LossIndex) = NewLossID Then
                                            Counter = LossIndex
                                            Exit For
                                        End If
                                    Next LossIndex

                                    If Counter = 0 Then ' Not Found
                                        .NumAddLosses += 1
                                        ' Preserve keeps the earlier IDs; entries are written from
                                        ' index 1 upward.
                                        ReDim Preserve .AddLossID(0 To .NumAddLosses)
                                        .AddLossID(.NumAddLosses) = NewLossID
                                    End If
                                End With
                            Next LegIndex
                        End If
                    End If
                End If
            Next K

            ' SizeRangeUsed is indexed by range number, so each range's discrete sizes are
            ' registered only once however many pipes share that range.
            ReDim SizeRangeUsed(0 To NumberOfProjectPipeSizeRanges)
            If NumberOfProjectPipeSizeRanges > 0 Then ReDim SizeRangeUsed(0 To NumberOfProjectPipeSizeRanges)

            For K = 1 To MaxPipeIndex
                Pipe = PipeObj(K)
                If Pipe.IsPipeDiscreteOrDependent() Then
                    If OptimizationData.OptimizeLevel >= OptimizationLevelEnum.OptimizationLevelComprehensive Then ' custom=3 shopping=4 spreadsheet=5
                        ExtraComment = Pipe.PipeSizeRangeName
                        PipeSizeRangeNumber = GetPipeSizeRangeNumber(ExtraComment)
                        Pipe.PipeSizeRangeName = ExtraComment
                        If PipeSizeRangeNumber > 0 Then
                            If SizeRangeUsed(PipeSizeRangeNumber) = False Then
                                With PipeSizeRange(PipeSizeRangeNumber)
                                    For I = 1 To .NumDiscreteSizes
                                        ' Range entries pass the negated range number and a pipe
                                        ' index of 0, where per-pipe entries pass the pipe number
                                        ' and its index K.
                                        UniqueIndex = ComponentData.UniquePipeSet.AddPipe(.Material,
                                                                                          .DiscreteSizeList(I).MSize,
                                                                                          .DiscreteSizeList(I).MType,
                                                                                          -PipeSizeRangeNumber,
                                                                                          0)

                                        ' Setup the Size Range Object Pointers to the UniqueIndex
                                        .DiscreteSizeList(I).UniquePipeIndex = UniqueIndex
                                        ' Add the Add Loss Objects if needed
                                        For J = 1 To .NumAddLosses
                                            ' Every discrete size of the range gets all of the
                                            ' range's add-loss IDs gathered in the first pass.
                                            Jmatch = ComponentData.UniquePipeSet(UniqueIndex).AddNewAddLossID(.AddLossID(J))
                                        Next J
                                    Next I

                                    SizeRangeUsed(PipeSizeRangeNumber) = True

                                End With
                            End If
                        End If
                    Else
                        ' Make sure that for discretes, that even the fixed values
                        ' (as in C:\FathomTestSuite\4.2_CS\PR_8_26_2013_Optimization\Test4_4KChilledWater_small_EPA_Mixed_Match_FULL_4)
                        ' ... must also be entered into the PipeSizeRangeData (pipe part) - yikes.
                        If Pipe.Material <> "" Then
                            ' there is a pipe material, so treat the diameter as discrete, even if the optimizeflag disagrees
                            UniqueIndex = ComponentData.UniquePipeSet.AddPipe(Pipe.Material, Pipe.Size, Pipe.MaterialType, Pipe.Number, K)
                            ' Below the Comprehensive level, a discrete or dependent pipe with a
                            ' material is registered with its own size and number, and a pipe with
                            ' no material gets no entry.
                            Pipe.UniquePipeIndex = UniqueIndex
                            ' Add the add loss objects if needed
                            For J = 1 To Pipe.AddLossObj.NumAddLosses
                                Jmatch = (ComponentData.UniquePipeSet(UniqueIndex).AddNewAddLossID(Pipe.AddLossObj.LossID(J)))
                            Next J
                        End If
                    End If
                Else
                    ' Make sure that for discretes, that even the fixed values
                    ' (as in C:\FathomTestSuite\4.2_CS\PR_8_26_2013_Optimization\Test4_4KChilledWater_small_EPA_Mixed_Match_FULL_4)
                    ' ... must also be entered into the PipeSizeRangeData (pipe part) - yikes.
                    ' Go ahead and update the duct data the same way. (Old code - pipe only)
                    If Pipe.Material <> "" Then
                        ' there is a pipe material, so treat the diameter as discrete, even if the optimizeflag disagrees
                        UniqueIndex = ComponentData.UniquePipeSet.AddPipe(Pipe.Material, Pipe.Size, Pipe.MaterialType, Pipe.Number, K)
                        ' Non-discrete pipes with a material take the same per-pipe path, and
                        ' their add-loss IDs attach directly to their own entry rather than
                        ' through a range.
                        Pipe.UniquePipeIndex = UniqueIndex
                        ' Add the add loss objects if needed
                        For J = 1 To Pipe.AddLossObj.NumAddLosses
                            Jmatch = (ComponentData.UniquePipeSet(UniqueIndex).AddNewAddLossID(Pipe.AddLossObj.LossID(J)))
                        Next J
                    End If
                End If
            Next K
        Else
            ComponentData.UniquePipeSet = Nothing
            ComponentData.UniquePipeSet = New UniquePipeManager

            For K = 1 To MaxPipeIndex
                With PipeObj(K)
                    If .Material <> "" Then
                        ' In this branch every other pipe keeps whatever UniquePipeIndex it
                        ' already had.
                        If .OptimizeFlag = 2 Then
                            UniqueIndex = ComponentData.UniquePipeSet.AddPipe(.Material, .Size, .MaterialType, .Number, K)
                            .UniquePipeIndex = UniqueIndex

                            ' Add the add loss objects if needed
                            For J = 1 To .AddLossObj.NumAddLosses
                                Kmatch = (ComponentData.UniquePipeSet(UniqueIndex).AddNewAddLossID(.AddLossObj.LossID(J)))
                            Next J
                        End If
                    End If
                End With
            Next K

        End If
    End Sub


    Private Sub ChkNonNewtonianLimits_DEAD()
    End Sub

#End Region

    ''' <summary>
    ''' Returns mass flow divided by density times area; for example, mdot 10, rho 50 and Area 0.2
    ''' give 10 / 10 = 1. A zero or negative area returns GetSpecialOutputFlags(0, True) instead of
    ''' dividing. The ByRef arguments are not assigned.
    ''' </summary>
    Friend Function Velocity(ByRef mdot As Double, ByRef rho As Single, ByRef Area As Single) As Double
        ' V = m-dot / (density * area)

        If Area > 0 Then
            Velocity = mdot / (rho * Area)
        Else
            Velocity = GetSpecialOutputFlags(0, True)
        End If

    End Function

    ''' <summary>
    ''' Copies each pipe's stored output flow onto the solver leg built on it, then recomputes what
    ''' depends on those flows in a fixed order: diameter-dependent arrays, RUpdate, leg
    ''' hydrostatics, closed-leg pressures, pump arrays, stagnation setpoints, energy when heat
    ''' transfer is modeled, control valve states, and finally CalcPDPumpAccHead. Later steps read
    ''' values set by earlier ones, so the order should be kept.
    ''' </summary>
    Friend Sub ReadArchiveDataIntoSolver()
        Dim PipeIndex As Integer
        Dim L As Integer
        Dim ValveCauseState As Boolean
        Dim FailedCause As CVFailedCause

        For L = 1 To NumSolverLegObjs
            ' The sign of the leg's first signed pipe index tells whether the leg runs with or
            ' against the pipe, so the flow is copied as is or negated; for example, -4 gives
            ' FlowLeg = -OutputFlowPipe of pipe 4.
            PipeIndex = SolverLegObj(L).PipeIndexSigned(1)
            With PipeObj(Abs(PipeIndex))
                If PipeIndex > 0 Then
                    SolverLegObj(L).FlowLeg = .OutputFlowPipe
                Else
                    PipeIndex = Abs(PipeIndex)
                    SolverLegObj(L).FlowLeg = -.OutputFlowPipe
                End If
            End With
        Next L

        SetupSolverOnlyArrays_DiameterDependent()
        RUpdate(True, 0)
        CalcLegHydroPress()
        UpdateClosedLegPressures()

        ' Pump arrays are refreshed only when the model has pumps of either listed type.
        If ComponentData.NumberOfComponentTypes(JctType.jctPump) + ComponentData.NumberOfComponentTypes(JctType.JctFlowPump) > 0 Then
            UpdatePumpDPArrays(True)
        End If

        ' With False, known-pressure, pump and normal-state valve output pressures are left alone,
        ' while valve setpoints are still recomputed.
        UpdateStaticPressureJcts(False)

        If IsHeatTransferModeled() Then CalcPipeJctEnergy(False, False)

        ' Each valve reviews its condition and stores the cause left in FailedCause after
        ' ControlValveStateChange as its solver failure state. ValveCauseState and FailedCause are
        ' locals reused across iterations.
        For L = 1 To ComponentData.NumberOfComponentTypes(JctType.JctControlValve)

            JctControlValve(L).JControlValve.ReviewValveCondition(0)
            ControlValveStateChange(JctControlValve(L).JctIndex, ValveCauseState, FailedCause, 0)
            JctControlValve(L).JControlValve.SolverFailureState = FailedCause
        Next L

        ' CalcPDPumpAccHead runs only when JctPump junctions exist.
        If ComponentData.NumberOfComponentTypes(JctType.JctPump) > 0 Then
            CalcPDPumpAccHead()
        End If

    End Sub

    ''' <summary>
    ''' Converts stagnation-type pressure settings on control valves, known-pressure junctions and
    ''' controlled pumps into solver values by adding the dynamic-pressure term of one adjoining
    ''' pipe at its output flow. UpdateJctOutPressures decides whether OutputPressureStag is written
    ''' in the normal-valve, known-pressure and pump branches; the valve override branch writes it
    ''' either way.
    ''' </summary>
    Private Sub UpdateStaticPressureJcts(Optional ByVal UpdateJctOutPressures As Boolean = True)
        Dim PipeIndex As Integer
        Dim J As Integer

        For J = 1 To MaxJctIndex ' determine Pressure Jct output Pressure based on incoming Pipe hydrostatic conditions at end of the Pipe (not including dyn)
            With JctObj(J)
                Select Case .JctType
                    Case JctType.JctControlValve
                        With .JControlValve
                            If .OverrideState = cvoverrideStateEnum.cvoverrideStateNormal Then ' condition based on state of normal operation
                                Select Case .ValveType ' Assume that PressureControl, FlowControl & Relief valves can be Stag
                                    Case ValvePressureControl, ValveReliefControl
                                        If .Stagnation = ckbStagnant Then
                                            Select Case .ValveType
                                                Case ValvePressureControl
                                                    ' Pressure control valves take the dynamic term from
                                                    ' the outlet pipe and relief valves from the inlet
                                                    ' pipe, and PrSet is updated whether or not output
                                                    ' pressures are.
                                                    PipeIndex = JctObj(J).PipeIndex(JctCVOutPipe)
                                                Case ValveReliefControl
                                                    PipeIndex = JctObj(J).PipeIndex(JctCVInPipe)
                                            End Select
                                            .PrSet = .PressureControlSolver + DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                                            If UpdateJctOutPressures = True Then JctObj(J).OutputPressureStag = .PrSet
                                        End If
                                End Select

                            Else 'Control Valve Overidden
                                Select Case .OverrideFunction
                                    Case cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure, cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure
                                        If .OverrideStagnation = ckbStagnant Then
                                            Select Case .OverrideType
                                                Case cvoverrideTypeEnum.cvoverrideTypeElevation
                                                    ' An elevation override adds ambient pressure at the
                                                    ' inlet-side elevation onto the current
                                                    ' OverrideControlSolver, while a value override
                                                    ' replaces it with ControlValue converted from
                                                    ' ControlUnits.
                                                    .OverrideControlSolver = .OverrideControlSolver + GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(J).JctElevation(JctCVInPipe), 0)

                                                Case cvoverrideTypeEnum.cvoverrideTypeValue
                                                    .OverrideControlSolver = ConvertPressure(.ControlValue, .ControlUnits, "", -1)
                                            End Select

                                            Select Case .OverrideFunction
                                                Case cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure
                                                    ' High-outlet overrides take the dynamic term from
                                                    ' the outlet pipe, and low-inlet overrides from the
                                                    ' inlet pipe.
                                                    PipeIndex = JctObj(J).PipeIndex(JctCVOutPipe)
                                                Case cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure
                                                    PipeIndex = JctObj(J).PipeIndex(JctCVInPipe)
                                            End Select
                                            .OverrideControlSolver = .OverrideControlSolver + DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)

                                            JctObj(J).OutputPressureStag = .OverrideControlSolver
                                        End If
                                End Select
                            End If
                        End With

                    Case JctType.JctPressKnown
                        With .JPresKnown
                            If .Stagnation = ckbStagnant Then
                                If UpdateJctOutPressures = True Then
                                    JctObj(J).OutputPressureStag = .PressureSolver
                                    ' Known-pressure junctions use their inlet pipe, and nothing
                                    ' changes here when UpdateJctOutPressures is False.
                                    PipeIndex = JctObj(J).PipeIndex(JctPipeIn)
                                    JctObj(J).OutputPressureStag = JctObj(J).OutputPressureStag + DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                                End If
                            End If

                        End With

                    Case JctType.jctPump

                        If JctIsControlOrFlowPump(J, True) Then
                            With .JPump
                                If .ControlPressureStagnation = ckbStagnant And Not (.ControlType = 2) And Not (.ControlType = 1) Then
                                    Select Case .ControlType
                                        Case ListControlType.ControlDischargePressure,
                                             ListControlType.ControlDischargePressureDifferential
                                            ' Discharge control reads the outlet pipe, except for
                                            ' a submerged pump, which reads the inlet pipe;
                                            ' suction control always reads the inlet pipe.
                                            If IsSubmergedPump(J) Then
                                                PipeIndex = JctObj(J).PipeIndex(JctCVInPipe)
                                            Else
                                                PipeIndex = JctObj(J).PipeIndex(JctCVOutPipe)
                                            End If

                                        Case ListControlType.ControlSuctionPressure,
                                             ListControlType.ControlSuctionPressureDifferential
                                            PipeIndex = JctObj(J).PipeIndex(JctCVInPipe)

                                    End Select

                                    ' The output pressure is set only when PumpCtrlState is at or
                                    ' above VPCSFlow, from PumpControlPressure given the dynamic
                                    ' term.
                                    If Pump_Mod.PumpCtrlState(J) >= VariableSpeedEnum.VPCSFlow And UpdateJctOutPressures = True Then
                                        JctObj(J).OutputPressureStag = .PumpControlPressure(DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex))
                                    End If
                                End If
                            End With
                        End If
                End Select
            End With
        Next J
    End Sub

    ''' <summary>
    ''' Scales every variable leg's flow by the square of the retry count, pushes it to the pipes,
    ''' then recomputes energy, pump arrays and volume-balance junctions. The counter rises before
    ''' scaling, so the first call multiplies by 1, the second by 4 and the third by 9. Because the
    ''' factors compound, a leg holds 36 times its original flow after three calls.
    ''' </summary>
    Private Sub IncreaseInitalFlowRates()

        NumTriesToFindNonConvergedFlowSolution = NumTriesToFindNonConvergedFlowSolution + 1
        Dim L As Integer
        For L = 1 To NumSolverLegObjs
            With SolverLegObj(L)
                If .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                    .FlowLeg = .FlowLeg * ((NumTriesToFindNonConvergedFlowSolution) ^ 2)
                    SolveMod.TransferLegFlowToPipe(L) ' uses SolverLegObj(L).FlowLeg and parallel pipe setup
                End If
            End With
        Next L
        ' Energy, pump DP arrays and volume balance are recomputed only after all legs have
        ' changed, in that order.
        CalcPipeJctEnergy(True, False)

        ' although the flow has changed on all variable legs, the JunctionCommon flows have NOT
        UpdatePumpDPArrays(False)

        UpdateVolBalJcts()

    End Sub

End Module
