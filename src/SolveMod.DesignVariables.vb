Option Strict Off
Option Explicit On
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Math
Imports System.IO
Imports DevExpress.XtraEditors
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid.Classic
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraNavBar
Imports DevExpress.XlsReport.Model
Imports C1.Win.C1Report
Imports VB = Microsoft.VisualBasic
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Configuration
Imports DevExpress.CodeParser
Imports Microsoft.VisualBasic.FileIO
Imports FileSystem = Microsoft.VisualBasic.FileIO.FileSystem
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.Utils.Drawing.Helpers
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Security.Cryptography
Imports DevExpress.DataProcessing
Imports DevExpress.Charts.Native
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraCharts
Imports Northwoods.Go.Layout
Imports DevExpress.TreeMapControl
Imports C1.C1Preview
Imports System.Reflection
Imports DevExpress.Utils.CommonDialogs
Imports DevExpress.XtraDiagram
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.XtraSpellChecker.Parser
Imports DevExpress.DXperience.Demos
Imports DevExpress.XtraRichEdit.Export.Html
Imports DevExpress.XtraRichEdit.Fields
Imports DevExpress.XtraCharts.Designer.Native
Imports DevExpress.XtraTreeList.Internal
Imports System.Diagnostics.Eventing.Reader
Imports FathomKernelControl.SolveProgressFileClass
Imports DevExpress.LookAndFeel
Imports DevExpress.Xpo.DB
Imports System.Web.Security
Imports DevExpress.Snap.Core.Native.Data
Imports System.Web.UI
Imports FathomKernelControl
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraGrid.Scrolling
Imports DevExpress.CodeParser.Diagnostics
Imports DevExpress.LookAndFeel.Design
Imports Color = System.Drawing.Color

Partial Module SolveMod

#Region "Solve Steps"


    ''' <summary>
    ''' Refreshes solver inputs from the design variables of each dirty junction and then rebuilds
    ''' the leg data that depends on them. LocalJctIndex of zero or less covers junctions 1 to
    ''' MaxJctIndex, and a positive value limits the pass to that one junction. SpecialJctChange
    ''' forces every junction in range to take its special condition again from the input data.
    ''' FromUnArchive skips the leg and known-flow rebuild, but the spray update at the end still
    ''' runs.
    ''' </summary>
    Friend Sub UpdateSolverDataAffectedByDesignVariables(Optional LocalJctIndex As Integer = 0, Optional ByRef SpecialJctChange As Boolean = False, Optional ByRef FromUnArchive As Boolean = False)

        '----------------------------------------------------------------------------------------------
        '   Called by: ModelData.GetModelData, Output.NewCase(), Pump.[BootNetworkFromExcel]. 
        '
        '   1. Calls FindPipeEndPoint() to help assign solver data for SpecialCondition junctions.
        '       Eventually, this call should be removed.
        '   2. A junction is checked if the design variable dirty bit is set
        '   3. Depending on the junction type the associated object's input data is retrieved and transferred 
        '       to the prime solver variables for the respective junction type. 
        ' 
        '   4. Basically used to retrieve or calculate the Prime Solver variables for junctions
        '		in advance of the solver.
        '----------------------------------------------------------------------------------------------
        Dim A_Leg As Integer 'Solver leg index
        Dim PipeIndex As Integer 'Pipe Index
        Dim JctIndexStart As Integer, JctIndexStop As Integer
        Dim i As Integer 'Loop index
        Dim Endpoint As Integer
        Dim KFire As Single
        Dim CdAFire As Single
        Dim R As Single
        Dim SpecFlow As Single '25-12-09 note this should be double for consistency but isnt necessary as AlterFlow change test takes care of numerical error
        Dim LiqHight As Boolean
        Dim SpecialCondFlowChange As Boolean
        Dim PipeDesignVariableElevation As Boolean
        Dim CVPrSetFlag As Boolean
        Dim MinFlowArea As Single
        Dim Pk As Single
        Dim LoopCtr As Integer
        Dim ChokeFlg() As Boolean            'Spray Nozzle choked flow indicator.  Needed for Datapoint exit
        Dim SolverInputsChanged As Boolean
        Dim SpecialValveChange As Boolean
        Dim ChkConfigGood As Integer
        Dim SpecialJctFlagChg As Boolean
        Dim SprayPresent As Boolean

        ' The upper bound is inclusive, so the array can be indexed by any junction number from 1
        ' to MaxJctIndex. Entries start False and are set only for spray junctions whose open or
        ' closed state switched during this call.
        ReDim ChokeFlg(MaxJctIndex)

        SpecialCondFlowChange = False
        LiqHight = False
        SolverInputsChanged = False
        CVPrSetFlag = False
        SpecialValveChange = False
        PipeDesignVariableElevation = False
        SpecialJctFlagChg = False
        SprayPresent = False

        If LocalJctIndex > 0 Then
            JctIndexStart = LocalJctIndex
            JctIndexStop = LocalJctIndex
        Else
            JctIndexStart = 1
            JctIndexStop = MaxJctIndex
        End If

        For i = JctIndexStart To JctIndexStop
            With JctObj(i)
                ' Read before the dirty-bit test, so an elevation change on a junction that is not
                ' otherwise dirty still triggers the hydrostatic recalculation further down.
                If .GSCDesignVariableElevation = True Then PipeDesignVariableElevation = True
                ' Only dirty junctions are reloaded. Both flags are cleared after the Select for
                ' every junction in range, whether or not it was dirty.
                If JctObj(i).GSCDesignVariableDirty = True Then
                    ' Only junctions with a positive loss area and a base area type up to
                    ' downstream get their reduced loss area refreshed. A zero area skips this
                    ' step.
                    If (JctObj(i).PipeAreaForLossSqFt > 0) Then
                        If JctObj(i).SpecificJunctionType.BaseAreaType <= BaseAreaTypeEnum.baseareaDownstream Then
                            JctObj(i).UpdatePipeAreaForLoss(diaChangeEnum.diaSolverReduced)
                        End If
                    End If
                    Select Case JctObj(i).JctType
                        Case JunctionTypeEnum.jEnd  'Where a defined flow leaves system
                            With .JBranch
                                ' Holds the flow from the previous call so a change can be
                                ' detected after FlowJct is overwritten. While
                                ' SpecialConditionSolver is not 0, FlowJct keeps its old value,
                                ' and no change is seen.
                                SpecFlow = JctObj(i).FlowJct 'This is FORTRAN Input flow
                                If JctObj(i).SpecialConditionSolver = 0 Then JctObj(i).FlowJct = .BoundaryFlowSolver
                                'Following lines of code checks for connected variable outflow pipe
                                Dim FlowChange As Boolean = False
                                ' A tolerance compare, so round-off in the boundary flow does not
                                ' count as a new input on every call.
                                If Not (NearRealNumbers(SpecFlow, JctObj(i).FlowJct, 0.99999)) Then
                                    'Boundary Flow Changed
                                    For A_Leg = 1 To JctObj(i).NumLegsAtJct
                                        ' If any leg at this junction is variable, the new
                                        ' boundary flow is not reported as a solver input change.
                                        ' Known-flow legs are then not re-read for it on the
                                        ' non-special path.
                                        If SolverLegObj(JctObj(i).LegsAtJct(A_Leg)).LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                                            FlowChange = True
                                            Exit For
                                        End If
                                    Next
                                    ' A changed boundary flow only marks the inputs as changed
                                    ' when none of the legs at this junction is variable.
                                    If Not FlowChange Then SolverInputsChanged = True
                                End If
                            End With
                        Case JunctionTypeEnum.jTank 'Tank junction
                            With .JTank
                                ' Set for every dirty tank, so hydrostatic leg pressures are
                                ' recalculated even if the levels did not actually move.
                                LiqHight = True
                                ' Height is measured from the tank bottom. For example, a liquid
                                ' elevation of 120 ft with a bottom at 100 ft gives 20 ft. Both
                                ' the initial and the hydro levels are converted.
                                .LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) - .BottomTankElevationFt
                                .LiquidHeightFt(LiqLevelEnum.LiqLevelHydro) = .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) - .BottomTankElevationFt
                                Dim UsingPipeElevation As Boolean = False

                                ' Pipe ends follow the junction elevation only when
                                ' UsePipeElevation is 0 and the junction elevation uses a
                                ' variable.
                                If (.UsePipeElevation = 0) Then
                                    'Determine if junction elevation used variables
                                    If JctObj(i).IsGSCVariableTypeUsed(0) Then '10/9/15 added condition to check if variable type determination was false
                                        UsingPipeElevation = True
                                        PipeDesignVariableElevation = True
                                    End If
                                End If

                                If UsingPipeElevation Then
                                    .UpdatePipeDepthData(True) '10/9/15 added condition to updatae pipe depth data if design variable elvation true
                                Else
                                    .UpdatePipeDepthData(False)
                                End If

                                'Do the number of connected pipes ------------------------------------------------------------------
                                For A_Leg = 1 To JctObj(i).NumberOfPipes
                                    PipeIndex = JctObj(i).PipeIndex(A_Leg)
                                    'Following line in case variable elevation to update endpoint elevations
                                    If UsingPipeElevation Then
                                        ' With variable elevation, the pipe end elevations are
                                        ' reset to the junction elevations before the depth and
                                        ' pressure tests below read them.
                                        PipeObj(PipeIndex).SetEndElevationsToJcts()
                                    End If

                                    ' The pipe is special in the solver but not in the input. It
                                    ' is reopened if its depth at this tank is positive, or if its
                                    ' stagnation pressure at the tank end exceeds the tank surface
                                    ' pressure.
                                    If PipeObj(PipeIndex).SpecialConditionSolver = 1 And PipeObj(PipeIndex).SpecialCondition = 0 Then
                                        Endpoint = FindPipeEndpoint(PipeIndex, i)

                                        If .PipeDepthFt(A_Leg, -1) > 0 Then
                                            PipeObj(PipeIndex).SpecialConditionSolver = 0
                                            SpecialCondFlowChange = True
                                        ElseIf PipeObj(PipeIndex).OutputPressureStag(Endpoint) > .SurfacePressureSolver Then
                                            PipeObj(PipeIndex).SpecialConditionSolver = 0
                                            SpecialCondFlowChange = True
                                        End If
                                    ElseIf Not ((JctObj(i).PipeIndexSigned(A_Leg) > 0 And PipeObj(PipeIndex).OutputFlowPipe > 0) Or _
                                        (JctObj(i).PipeIndexSigned(A_Leg) < 0 And PipeObj(PipeIndex).OutputFlowPipe < 0)) Then
                                        If .PipeDepthFt(A_Leg, -1) < 0 Then
                                            If PipeObj(PipeIndex).SpecialConditionSolver <> 1 Then
                                                PipeObj(PipeIndex).SpecialConditionSolver = 1
                                                SpecialCondFlowChange = True
                                            End If
                                        End If
                                    End If

                                Next

                                ' A pressurized tank cannot hold liquid above its own height. For
                                ' example, a height of 30 ft with an initial level of 35 ft is
                                ' clamped to 30 ft, and the elevation becomes 30 plus the bottom
                                ' elevation. Only the initial level is clamped, not the hydro
                                ' level.
                                If (.TankType = TankTypeEnum.Pressurized) And (.LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) > .TankHeightFt) Then
                                    .LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) = .TankHeightFt
                                    .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) = .LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) + .BottomTankElevationFt
                                    ' The clamp moved the level, so the pipe depths are recomputed
                                    ' from the new value.
                                    .UpdatePipeDepthData(False)
                                End If

                                ' The tank surface pressure becomes the fixed stagnation pressure
                                ' of this junction for the solve.
                                JctObj(i).OutputPressureStag = .SurfacePressureSolver

                                If IsHeatTransferModeled() Then
                                    JctObj(i).OutputTemperatureStag = .TemperatureSolver
                                    JctObj(i).OutputTemperatureStag = TemperatureLimit(JctObj(i).OutputTemperatureStag)
                                End If

                            End With
                        Case JunctionTypeEnum.jFlowKnown  'An input flow condition
                            With .JFlowKnown
                                'Check for changed condition
                                Select Case .Position
                                    ' Outgoing flow is stored as a negative value, so a FlowSolver
                                    ' of 10 becomes a FlowJct of −10. The compare uses the same
                                    ' sign convention, so the sign alone never reads as a change.
                                    Case FlowPositionEnum.Incoming
                                        If Not (NearRealNumbers(JctObj(i).FlowJct, .FlowSolver, 0.99999)) Then
                                            JctObj(i).FlowJct = .FlowSolver
                                            SolverInputsChanged = True
                                        End If
                                    Case FlowPositionEnum.Outgoing
                                        If Not (NearRealNumbers(JctObj(i).FlowJct, -.FlowSolver, 0.99999)) Then
                                            JctObj(i).FlowJct = -.FlowSolver
                                            SolverInputsChanged = True
                                        End If
                                End Select
                                ' Zero flow marks the junction special (1), and a nonzero flow
                                ' returns it to 0. Any other special value, such as 2, is left
                                ' unchanged here.
                                If JctObj(i).FlowJct = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                    JctObj(i).SpecialConditionSolver = 1
                                    SpecialCondFlowChange = True
                                ElseIf (JctObj(i).FlowJct <> 0) And JctObj(i).SpecialConditionSolver = 1 Then
                                    JctObj(i).SpecialConditionSolver = 0
                                    SpecialCondFlowChange = True
                                End If
                                If Output_Mod.IsHeatTransferModeled() Then
                                    Temperature_InFlowPipe(i) = .TemperatureSolver
                                    JctObj(i).OutputTemperatureStag = TemperatureLimit(Temperature_InFlowPipe(i))
                                    JctObj(i).OutputTemperatureStatic = TemperatureLimit(Temperature_InFlowPipe(i))
                                End If
                            End With
                        Case JunctionTypeEnum.jPressKnown  'Assigned Pressure
                            'Just assign output pressure to current pressure
                            With .JPresKnown
                                JctObj(i).OutputPressureStag = .PressureSolver
                                If Output_Mod.IsHeatTransferModeled() Then
                                    Temperature_InFlowPipe(i) = .TemperatureSolver
                                    JctObj(i).OutputTemperatureStag = TemperatureLimit(Temperature_InFlowPipe(i))
                                End If
                            End With
                        Case JunctionTypeEnum.jBurner 'Nothing to do here
                        Case JunctionTypeEnum.jCoilHeat 'Nothing to do here
                        Case JunctionTypeEnum.jCompressor 'no code necessary
                        Case JunctionTypeEnum.jValve  'valve junction
                            'Variables to consider: K, position
                            'Valve k value is simply check to see if (<0), else nothing to see
                            With .JValve
                                Select Case .LossType
                                    Case 0 'Cv
                                        ' The Cv conversion is sized on pipe 1 when its signed
                                        ' index is positive, and on pipe 2 otherwise. The same
                                        ' rule is used for every Cv and Kv case in this routine.
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If
                                        JctConstant(i, 0) = K_From_Cv_Fathom(PipeIndex, .LossValue(diaChangeEnum.diaSolver))
                                    Case 1 'K
                                        JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver)
                                    Case 7 'Kv
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If
                                        JctConstant(i, 0) = K_From_Kv_Fathom(PipeIndex, .LossValue(diaChangeEnum.diaSolver))
                                End Select

                                ' The multiplier applies to the result of whichever loss type was
                                ' converted above.
                                JctConstant(i, 0) *= .LossMultiplierValue

                                ' A negative K closes the valve for the solver (special 1), and
                                ' any K of zero or more reopens it. The flag is raised only when
                                ' the state flips.
                                If (JctConstant(i, 0) < 0) And (JctObj(i).SpecialConditionSolver = 0) Then
                                    JctObj(i).SpecialConditionSolver = 1
                                    SpecialCondFlowChange = True
                                ElseIf JctConstant(i, 0) >= 0 And JctObj(i).SpecialConditionSolver = 1 Then
                                    JctObj(i).SpecialConditionSolver = 0
                                    SpecialCondFlowChange = True
                                End If
                            End With
                        Case JunctionTypeEnum.jControlValve 'Control Valve junction. note:  pressure variability is committed to valve stagnation switch
                            With .JControlValve
                                Select Case .ValveType
                                    Case 0   'Downstream pressure set.

                                        .PrSet = .PressureControlSolver ' output target pressure already updated. so why do this?
                                        ' With Stagnation set, the dynamic pressure of pipe 2 at
                                        ' its last output flow is added. The set point therefore
                                        ' depends on the previous solution's flow.
                                        If .Stagnation = 1 Then
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                            .PrSet += DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                                        End If
                                        ' Only this case raises the flag. It makes the non-special
                                        ' path reset the controlled discharge pressure junctions.
                                        CVPrSetFlag = True
                                        JctObj(i).OutputPressureStag = .PrSet
                                    Case 1 'Pressure Differential.
                                        .PrSet = .PressureControlSolver
                                        ' A differential set point takes its dynamic pressure from
                                        ' pipe 1 instead of pipe 2.
                                        If .Stagnation = 1 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                            .PrSet += DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                                        End If
                                        JctObj(i).OutputPressureStag = .PrSet
                                    Case 2 'Constant Flow case
                                        If Not (NearRealNumbers(JctObj(i).FlowJct, .FlowControlSolver, 0.99999)) Then
                                            JctObj(i).FlowJct = .FlowControlSolver
                                            SolverInputsChanged = True
                                        End If
                                        ' Same zero-flow open and close rule as for a known-flow
                                        ' junction.
                                        If JctObj(i).FlowJct = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 1
                                            SpecialCondFlowChange = True
                                        ElseIf (JctObj(i).FlowJct <> 0) And JctObj(i).SpecialConditionSolver = 1 Then
                                            JctObj(i).SpecialConditionSolver = 0
                                            SpecialCondFlowChange = True
                                        End If

                                    Case 3 'Constant dimensionless case
                                        ' In the dimensionless case the control value is used
                                        ' directly as the loss constant, with no area ratio and no
                                        ' multiplier.
                                        JctConstant(i, 0) = .PressureControlSolver
                                End Select
                            End With
                        Case JunctionTypeEnum.jCheckValve 'Check valve junction

                            'See comments for jValve
                            With .JCheckValve
                                Select Case .LossType
                                    Case 0 'Cv
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If

                                        ' Check valves apply the multiplier inside each case, and
                                        ' they never change SpecialConditionSolver here. For K = 2
                                        ' with an area ratio of 0.5, the K case gives 2 / 0.25 = 8
                                        ' before the multiplier. The Cv and Kv cases are not
                                        ' divided by the ratio.
                                        JctConstant(i, 0) = K_From_Cv_Fathom(PipeIndex, .LossValue(diaChangeEnum.diaSolver)) * .LossMultiplierValue
                                    Case 1 'K
                                        JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue

                                    Case 7 'Kv
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If
                                        JctConstant(i, 0) = K_From_Kv_Fathom(PipeIndex, .LossValue(diaChangeEnum.diaSolver)) * .LossMultiplierValue
                                End Select

                            End With
                        Case JunctionTypeEnum.jOutlet 'nothing to do here outlet is shown in a different sub
                        Case JunctionTypeEnum.jOrifice 'Orifice plate junction
                            'No losses if fixed O plate coeffient
                            'If the input Cd (variable) is < 0, check for special flow condition
                            With .JOrifice
                                ' Fixed and variable Cd plates take a K directly. All other
                                ' primary element types go through LossType.
                                If .OrificeType <= PrimaryElementTypeEnum.Orifice Then 'Fixed or variable Cd
                                    JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) _
                                            / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                                Else ' Cd and variable equations for nozzle, thin plate and E plate and cone
                                    Select Case .LossType
                                        Case 0 'Cv
                                            'Not sure what to use minimum flow ratio
                                            MinFlowArea = .FlowAreaSolver / PipeObj(JctObj(i).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) 'critical
                                            If .LossValue(diaChangeEnum.diaSolverReduced) > 0 Then
                                                JctConstant(i, 0) = K_Orifice_From_Cd(.LossValue(diaChangeEnum.diaSolverReduced), MinFlowArea) _
                                            * .LossMultiplierValue 'MinFlowArea critical
                                            End If

                                        Case 1 'K
                                            JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) _
                                            / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                                        Case Else
                                            'should never get here
                                    End Select
                                End If

                            End With
                        Case JunctionTypeEnum.jVenturi 'Venturi junction
                            'No losses if fixed O plate coeffient
                            'If the input Cd (variable) is < 0, check for special flow condition
                            With .JVenturi
                                JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                            End With
                        Case JunctionTypeEnum.jScreen 'Screen junction
                            With .JScreen
                                Select Case .LossType
                                    Case 1 'K
                                        If .ScreenType < 4 Then
                                            JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) _
                                                    / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                                        Else
                                            JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) _
                                                    / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                                        End If
                                    Case Else
                                        'should never get here
                                End Select
                            End With
                        Case JunctionTypeEnum.jHeatExch 'Heat Exchanger junction
                            With .JHeatExch
                                JctConstant(i, 0) = .FloK(diaChangeEnum.diaSolver) / (JctObj(i).BaseAreaRatio() ^ 2) * _
                                        .LossMultiplierValue
                            End With
                        Case JunctionTypeEnum.jSpray 'sprinkler
                            'Convert Kd to Area (i.e. Cd*A), store in .CdASolver before the update of R
                            With .JSpray
                                Select Case .LossType
                                    Case 0 'CdA
                                        ' LossType 0 takes CdA directly, and LossType 1 derives it
                                        ' from the K value and its factor.
                                        CdAFire = .CdASolver
                                    Case 1
                                        'Change the formula for A to calculate CdA from Kfire.  KFire = 0.0263080 for K related to A in sqin (0.946 sqin = 1 sqcm)
                                        'Convert K to A should use because A = sp area virtual K
                                        KFire = .KFireSolver
                                        CdAFire = KFire * CommonNumbers.Sqrt(0.006731509123029702) * .KFireFactor
                                End Select
                                ' The per-hole CdA is scaled by the hole count. For example, 0.01
                                ' with 4 holes gives 0.04.
                                CdAFire *= .SpargerHolesSolver
                                ' R is set only for a positive CdA. Every branch below that uses R
                                ' also requires CdA > 0. R varies as 1 / CdA², so doubling CdA
                                ' quarters R.
                                If CdAFire > 0 Then
                                    R = 1 / (2 * CdAFire ^ 2 * AvgRhoAtJct(i) * 32.17404 / 0.0069444438888889)
                                End If
                                ' State changes are handled first. A junction that opens gets R,
                                ' and one that closes gets −1, the closed marker. ChokeFlg records
                                ' the switch so that RSpray is scaled by the design factor after
                                ' UpdateSprayJcts.
                                If CdAFire > 0 And (JctObj(i).SpecialConditionSolver = 1) Then
                                    JctObj(i).SpecialConditionSolver = 0
                                    SpecialCondFlowChange = True
                                    SpecialValveChange = True
                                    ChokeFlg(i) = True
                                    .RSpray = R  'No line to initialize it so this extra set
                                ElseIf CdAFire <= 0 And (JctObj(i).SpecialConditionSolver = 0) Then
                                    JctObj(i).SpecialConditionSolver = 1
                                    SpecialCondFlowChange = True
                                    SpecialValveChange = True
                                    ChokeFlg(i) = True
                                    .RSpray = -1.0!  'No line to initialize it so this extra set
                                ElseIf Not String.IsNullOrEmpty(JctObj(i).JctClosedBy) Then
                                    .RSpray = -1.0! '12-7-09 added to close sprayer if operator sets close from Results
                                ElseIf CdAFire > 0 And (JctObj(i).SpecialConditionSolver <> 1) And String.IsNullOrEmpty(JctObj(i).JctClosedBy) Then
                                    'CdAFire <> 0 means spray is active set actual R like valve execpt MDot is BC
                                    .RSpray = R 'CdAFire <> 0 confirms JctConstant(i) = R
                                Else
                                    .RSpray = -1.0!
                                End If
                            End With
                            ' Set for every dirty spray junction, open or closed, so
                            ' UpdateSprayJcts runs.
                            SprayPresent = True
                        Case JunctionTypeEnum.jPump
                            With .JPump
                                Select Case .PumpType
                                    Case PumpTypeEnum.variableSpeedPump
                                        Select Case .ControlType
                                            Case 0 'constant speed
                                                'If control type is Speed and speed is zero
                                                If .SpeedSolver = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                                    JctObj(i).SpecialConditionSolver = 2
                                                    SpecialCondFlowChange = True
                                                ElseIf Not .SpeedSolver = 0 And JctObj(i).SpecialConditionSolver = 2 Then
                                                    JctObj(i).SpecialConditionSolver = 0
                                                    SpecialCondFlowChange = True
                                                End If
                                            Case 1  'Constant Flow
                                                ' The control value becomes the pump flow before the
                                                ' change test, so FlowJct follows it.
                                                .PumpFlowSolver = .ControlValueSolver
                                                'Also signal that a special condition is set at either 0 or Pi
                                                If Not (NearRealNumbers(JctObj(i).FlowJct, .PumpFlowSolver, 0.99999)) Then
                                                    JctObj(i).FlowJct = .PumpFlowSolver
                                                    SolverInputsChanged = True
                                                End If

                                                'Review possible changes in control batch file.  Not a continuously variable setting (i.e. each parsume batch file)
                                                .UpdateSolverControlPoint()

                                                ' Same zero-flow open and close rule as for a
                                                ' known-flow junction.
                                                If .PumpFlowSolver = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                                    JctObj(i).SpecialConditionSolver = 1
                                                    SpecialCondFlowChange = True
                                                ElseIf (.PumpFlowSolver <> 0) And JctObj(i).SpecialConditionSolver = 1 Then
                                                    JctObj(i).SpecialConditionSolver = 0 'FORTRAN_release 21.4.1 set to 0 normal RMS calculation is done FORTRAN special
                                                    'which is kind of strange
                                                    SpecialCondFlowChange = True
                                                End If

                                            Case 2  'Differential Flow control
                                                .PumpFlowSolver = .ControlValueSolver

                                                If Not (NearRealNumbers(JctObj(i).FlowJct, .PumpFlowSolver, 0.99999)) Then
                                                    JctObj(i).FlowJct = .PumpFlowSolver
                                                    SolverInputsChanged = True
                                                End If

                                                'Review possible changes in control batch file.  Not a continuously variable setting (i.e. each parsume batch file)
                                                .UpdateSolverControlPoint()

                                                If .PumpFlowSolver = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                                    JctObj(i).SpecialConditionSolver = 1
                                                    SpecialCondFlowChange = True
                                                ElseIf (.PumpFlowSolver <> 0) And JctObj(i).SpecialConditionSolver = 1 Then
                                                    JctObj(i).SpecialConditionSolver = 0 'FORTRAN_release 21.4.1 set to 0 normal RMS calculation is done FORTRAN special
                                                    'which is kind of strange
                                                    SpecialCondFlowChange = True
                                                End If


                                            Case 3 'constant discharge pressure


                                                ' In this case the control value is a pressure. It
                                                ' is compared with the stored discharge pressure
                                                ' before being written over it, so CVPrSetFlag rises
                                                ' only on a real change.
                                                SpecFlow = .ControlValueSolver 'Flow is output of pump.  Value stored in ControlValueSolver

                                                If Not (NearRealNumbers(SpecFlow, .DischargePressureSolver, 0.99999)) Then 'PressureSolver is RHS target
                                                    'so it is solver input
                                                    CVPrSetFlag = True
                                                End If

                                                .DischargePressureSolver = CSng(SpecFlow) 'STORE PRESSURE set in PrimaryVariables.NetInit()
                                                .UpdateSolverControlPoint() 'Review possible changes in control batch file. Not a continuously variable setting (Each Parsume Batch File)

                                            Case 4 ' constant suction pressure
                                                Pk = .ControlValueSolver 'ControlValueSolver obtained from PumpObj.readData

                                                ' Same order as the case above: compare first, then
                                                ' store. Storing first would hide the change.
                                                If Not (NearRealNumbers(Pk, .DischargePressureSolver, 0.99999)) Then 'DischargePressureSolver is critical
                                                    CVPrSetFlag = True
                                                End If
                                                .DischargePressureSolver = Pk 'STORE PRESSURE set in PrimaryVariables.NetInit(). critical
                                                .UpdateSolverControlPoint() ' Every parsume batch file

                                            Case 5 'Constant Suction Pressure in outlet jct
                                                .SuctionPressureSolver = .ControlValueSolver

                                                ' Both suction cases pin the junction stagnation
                                                ' pressure to the suction target and raise no change
                                                ' flag.
                                                JctObj(i).OutputPressureStag = .SuctionPressureSolver
                                                .UpdateSolverControlPoint()
                                            Case 6 'Constant Suction Pressure in outlet branch
                                                .SuctionPressureSolver = .ControlValueSolver

                                                JctObj(i).OutputPressureStag = .SuctionPressureSolver
                                                .UpdateSolverControlPoint()
                                        End Select
                                    Case PumpTypeEnum.FixedSpeedPump
                                        'See comments for variable speed pump

                                        If Not (NearRealNumbers(JctObj(i).FlowJct, .PumpFlowSolver, 0.99999)) Then
                                            JctObj(i).FlowJct = .PumpFlowSolver
                                            SolverInputsChanged = True
                                        End If

                                        If .PumpFlowSolver = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 1
                                            SpecialCondFlowChange = True
                                        ElseIf (.PumpFlowSolver <> 0) And JctObj(i).SpecialConditionSolver = 1 Then
                                            JctObj(i).SpecialConditionSolver = 0   'FORTRAN_release 21.4.1 never back to 0
                                            SpecialCondFlowChange = True
                                        End If
                                    Case PumpTypeEnum.TwoSpeedPump
                                        'See comments fro variable speed
                                        If Not (NearRealNumbers(JctObj(i).FlowJct, .PumpFlowSolver, 0.99999)) Then
                                            JctObj(i).FlowJct = .PumpFlowSolver
                                            SolverInputsChanged = True
                                        End If

                                        If .PumpFlowSolver = 0 And JctObj(i).SpecialConditionSolver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 1
                                            SpecialCondFlowChange = True
                                        ElseIf (.PumpFlowSolver <> 0) And JctObj(i).SpecialConditionSolver = 1 Then
                                            JctObj(i).SpecialConditionSolver = 0
                                            SpecialCondFlowChange = True
                                        End If
                                End Select

                            End With
                        Case JunctionTypeEnum.jFilter
                            'Nothing to do here. Looking at crafted user's manual apperntly there aer pressure losses
                            'Within the filter object.
                        Case JunctionTypeEnum.jClosedEnd
                            'Nothing to do here
                        Case JunctionTypeEnum.jReceiver
                            'Nothing to do here
                        Case JunctionTypeEnum.jGenComp
                            With .JGenComp
                                JctConstant(i, 0) = .FloK(diaChangeEnum.diaSolver) / (JctObj(i).BaseAreaRatio() ^ 2) * _
                                        .LossMultiplierValue
                            End With
                        Case JunctionTypeEnum.jReliefValve
                            'Variables to consider: K, CdA
                            With .JReliefValve
                                Select Case .LossType
                                    Case 0 'Cv
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If

                                        JctConstant(i, 0) = K_From_Cv_Fathom(PipeIndex, .LossValue(diaChangeEnum.diaSolver)) _
                                                / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                                        ' Liquid spray relief valves also get a spray resistance
                                        ' from the Cv times the multiplier. Doubling that value
                                        ' quarters RSpray. MDotSpray is zeroed so that the spray
                                        ' update starts from no flow.
                                        If .ValveType = 3 Then 'liquid spray check null
                                            .RSpray = 1 / ((.LossValue(diaChangeEnum.diaSolver) * .LossMultiplierValue) ^ 2 * AvgRhoAtJct(i) * 62.375 * 4.964028560100001E-06)
                                            .MDotSpray = 0 'Brings precision to the flow rate when mdot test eliminated in
                                        End If

                                    Case 1 'K
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If
                                        JctConstant(i, 0) = .LossValue(diaChangeEnum.diaSolver) _
                                            / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue
                                        If .ValveType = 3 Then 'liquid spray use Cv index to set R temporary solution
                                            ' The K, already divided by the area ratio and scaled,
                                            ' is converted back to a Cv on the reduced area. The
                                            ' multiplier is therefore not applied a second time.
                                            Dim RKC As Single = Cv_From_K_Fathom(PipeIndex, JctConstant(i, 0), diaChangeEnum.diaSolverReduced)
                                            .RSpray = 1 / ((RKC) ^ 2 * AvgRhoAtJct(i) * 62.375 * 4.964028560100001E-06)
                                            .MDotSpray = 0
                                        End If

                                    Case 7 'Kv
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If

                                        JctConstant(i, 0) = K_From_Kv_Fathom(PipeIndex, .LossValue(diaChangeEnum.diaSolver)) _
                                                / (JctObj(i).BaseAreaRatio() ^ 2) * .LossMultiplierValue

                                        If .ValveType = 3 Then 'liquid spray check null
                                            ' Kv is converted to Cv first, so the spray resistance
                                            ' uses the same formula as the Cv case.
                                            Dim CVSpray As Single = Kv_To_Cv(.LossValue(diaChangeEnum.diaSolver))
                                            .RSpray = 1 / ((CVSpray * .LossMultiplierValue) ^ 2 * AvgRhoAtJct(i) * 62.375 * 4.964028560100001E-06)
                                            .MDotSpray = 0 'Brings precision to the flow rate when mdot test eliminated in
                                        End If

                                    Case 12 ' CdA
                                        If JctObj(i).PipeIndexSigned(1) > 0 Then
                                            PipeIndex = JctObj(i).PipeIndex(1)
                                        Else
                                            PipeIndex = JctObj(i).PipeIndex(2)
                                        End If

                                        ' The area ratio uses pipe 1 when flow area units are set.
                                        ' Otherwise a ratio of 1 is used. The Cd comes from the
                                        ' input value, not the solver value.
                                        If CommonStrings.UnitsExist(.FlowAreaUnits) Then
                                            MinFlowArea = .FlowAreaSolver / PipeObj(JctObj(i).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) 'critical
                                        Else
                                            MinFlowArea = 1
                                        End If

                                        JctConstant(i, 0) = K_Orifice_From_Cd(.LossValue(diaChangeEnum.diaInput), MinFlowArea) _
                                             * .LossMultiplierValue

                                        If .ValveType = 3 Then
                                            If JctObj(i).PipeIndexSigned(1) > 0 Then
                                                PipeIndex = JctObj(i).PipeIndex(1)
                                            Else
                                                PipeIndex = JctObj(i).PipeIndex(2)
                                            End If
                                            Dim RKC As Single = Cv_From_K_Fathom(PipeIndex, JctConstant(i, 0), diaChangeEnum.diaSolverReduced)
                                            .RSpray = 1 / ((RKC) ^ 2 * AvgRhoAtJct(i) * 62.375 * 4.964028560100001E-06)
                                            ' Unlike the other cases, the CdA case seeds the spray
                                            ' flow with the current flow sum at the junction
                                            ' instead of zero.
                                            .MDotSpray = SumFlowAtJct(i)
                                        End If

                                End Select
                                ' Set for every dirty relief valve, whatever its ValveType.
                                SprayPresent = True
                            End With
                        Case JunctionTypeEnum.jClosed
                        Case JunctionTypeEnum.jOpen
                        Case JunctionTypeEnum.jLinked
                        Case JunctionTypeEnum.ThreeWayValve 'Series entry valve
                            With .JThreeWayValve
                                ' The previous state is saved so that a change can be detected
                                ' after it is reassigned. Values: 1 when both are zero, 3 when the
                                ' first is zero, 4 when the second is zero, 0 when both are open.
                                ' Any other LossType leaves the state unchanged.
                                Dim LrSpecial As Integer = JctObj(i).SpecialConditionSolver
                                Select Case .LossType
                                    Case 0 'Cv
                                        If .Cv1Solver = 0 And .Cv2Solver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 1  'Valve closed
                                        ElseIf .Cv1Solver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 3   'Valve has B only set to zero
                                        ElseIf .Cv2Solver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 4   'Valve has A only set to zero
                                        Else
                                            JctObj(i).SpecialConditionSolver = 0  'This had been active for three_topo_valve.fthtoplgy no debug only to check
                                        End If

                                    Case 7 'Kv
                                        If .Kv1Solver = 0 And .Kv2Solver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 1  'Valve closed
                                        ElseIf .Kv1Solver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 3   'Valve has B only set to zero
                                        ElseIf .Kv2Solver = 0 Then
                                            JctObj(i).SpecialConditionSolver = 4   'Valve has A only set to zero
                                        Else
                                            JctObj(i).SpecialConditionSolver = 0  'This had been active for three_topo_valve.fthtoplgy no debug only to check
                                        End If

                                End Select

                                If JctObj(i).SpecialConditionSolver <> LrSpecial Then SpecialCondFlowChange = True 'Causes GlobalDeclarations.SetModelStatus(ModelStatusEnum.JctChktmHdSpecialSolve, True)
                            End With
                    End Select
                End If
                ' The flags are consumed here for every junction in range, so a second call will
                ' not reload the same changes.
                .GSCDesignVariableElevation = False
                .GSCDesignVariableDirty = False

                ' This runs after the Select, so it replaces any special state the solver-side
                ' rules set above. Transient XTS runs restore the per-time-step value, and all
                ' other analyses restore the input value.
                If SpecialJctChange Then
                    If FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
                        .SpecialConditionSolver = .SpecialConditionForTimeStep
                    Else
                        .SpecialConditionSolver = .SpecialCondition
                    End If

                End If

                'Check to see if a special condition exists on a control valve.
                'This actually a simulation status now.
                '17-1-08  This is morphing the ModelStatus into being junction-based rather than model-based
                If .JctType = JunctionTypeEnum.jControlValve Then
                    ' A control valve under a pump special check forces the full rebuild below,
                    ' even if no special state changed.
                    If .ModelStatus = ModelStatusEnum.PumpSpecialCheck Then
                        SpecialJctFlagChg = True
                    End If
                End If
            End With
        Next i

        ' A full rebuild runs whenever any special state changed. Statuses are cleared and set
        ' before leg status is determined, check valve configuration and controlled pressures
        ' follow, and known flows are read last from the rebuilt legs.
        If (SpecialCondFlowChange Or SpecialJctChange Or SpecialJctFlagChg) And Not FromUnArchive Then      '26/11/2015 add Special Check Valve State Change here as well
            ClearModelStatus(True)
            ClearModelStatus(True)
            NumSpecialValveChange = 0    'Below line shouldn't be necessary for previous line to work but included when partial chg done

            'Reinitializing status quo for checked valves and special junctions  31-10-09
            'Reinitializing pressure initial values to original molecular weight in case of change 12/13/14
            SetModelStatus(False, False, False) 'All statuses not set to false except all closed and still closed 'changed for tank drain sys. status runs 16-10-09

            SetModelStatus(True, False, True) 'All closed and still closed status set to false 'changed for tank drain sys. status runs 16-10-09
            ' Leg status is determined after the closed statuses are set, so closed junctions are
            ' seen when the legs are classified.
            DetermineLegStatus(False) 'Note the setting of the closed and all closed statuses must come before this

            'Calculate the iterative flows thorugh check valves.
            ChkConfigGood = CInt(ChkConfig(False))
            ' On this path the reset is unconditional. On the non-special path it runs only when
            ' CVPrSetFlag is set.
            ResetControlledDischargePressureJcts()  '6-20-100323 As addressed earlier reset controlled pressure jcts JctFlowFixedSwitch to default 0 (not fixed) 10/27/14

            CalcLegHydroPress()

            For LoopCtr = 1 To NumSolverLegObjs
                With SolverLegObj(LoopCtr)
                    ' Only Set and SetExternal legs are re-read here. The non-special path also
                    ' re-reads SetInternal legs.
                    If .LegType = SolverLegObject.legtypeEnum.legtypeSet Or .LegType = SolverLegObject.legtypeEnum.legtypeSetExternal Then .FlowLeg = FindKnownFlowInLeg(LoopCtr)
                End With
            Next

            MapKnownFlows(False)

        ElseIf Not FromUnArchive Then
            ' Hydrostatic pressures are recomputed only after a tank level or elevation change.
            If LiqHight = True Or PipeDesignVariableElevation = True Then
                CalcLegHydroPress()
            End If

            'This has been added for running design variables via Score 5.12.11
            If SolverInputsChanged Then
                For LoopCtr = 1 To NumSolverLegObjs
                    With SolverLegObj(LoopCtr)
                        If .LegType = SolverLegObject.legtypeEnum.legtypeSet Or .LegType = SolverLegObject.legtypeEnum.legtypeSetExternal Or .LegType = SolverLegObject.legtypeEnum.legtypeSetInternal Then .FlowLeg = FindKnownFlowInLeg(LoopCtr) 'tank changes this flow
                    End With
                Next
            End If '3/28/16 added illustrates the "if" problems (if changes value "B" must be assigned outside conditional


            ' Leg status and known flow mapping run on every non-archive call, even when nothing
            ' changed.
            DetermineLegStatus(False)
            MapKnownFlows(False)

            If CVPrSetFlag Then ResetControlledDischargePressureJcts() 'Be sure not to call this from local junction calls such as retrieve model data during NewCase
        End If

        ' Runs even when FromUnArchive is set, for any dirty spray or relief valve junction.
        If SprayPresent Then

            'This evaluates properly node with spray 8/31/2013
            UpdateSprayJcts() ' 18-8-09 Does calculations on spray flows
        End If

        ' Applied after UpdateSprayJcts, only to sprays whose state switched in this call. A
        ' positive resistance on a junction with an equation is scaled by DesignFactor, and −1 is
        ' left as it is. A spray with no equation takes its exit pressure as its stagnation
        ' pressure.
        If SpecialValveChange Then
            For i = 1 To MaxJctIndex
                If JctObj(i).JctType = JunctionTypeEnum.jSpray And ChokeFlg(i) Then
                    With JctObj(i).JSpray
                        If JctObj(i).JctEqnNumber <> 0 Then
                            If .RSpray > 0 Then
                                .RSpray *= JctObj(i).DesignFactor
                            End If
                        Else
                            JctObj(i).OutputPressureStag = .ExitPressureSolver
                        End If
                    End With
                End If
            Next
        End If

    End Sub

#End Region

End Module
