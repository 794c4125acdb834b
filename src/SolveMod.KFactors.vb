' Computes junction loss coefficients (K-factors) and related flow quantities for a pipe-network
' solver, reading the shared JctObj, PipeObj and SolverLegObj arrays and writing to some of them.
' FinalKFactor reports a junction's K at the solved flows by dispatching to RJct, control-valve,
' weir, relief-valve and spray logic, and returns special output flags where no single K applies.
' FindKFactor turns a loss model and a mass flow into a K, using FindFlowVariable to express the
' flow as volume flow, mass flow, velocity or Reynolds number; the 3-K and equivalent-length
' helpers supply K for valves and elbows. FindKnownFlowInLeg fixes leg flows imposed by boundary
' junctions and marks the other legs variable. FindTeeLoss classifies the flow pattern at a
' three-pipe tee or wye and hands it to the matching loss routine, and Option Compare Text makes
' string comparisons in the file case-insensitive.
Option Compare Text

Imports System.Math

Partial Module SolveMod

#Region " Declarations "
#End Region


#Region " Junction Properties "

    ''' <summary>
    ''' Returns the K-factor reported for a junction at its solved pipe flows. It first sorts the
    ''' connected pipes by the sign of their signed index, then gets a base K from RJct, and finally
    ''' lets the junction type override that value. Where no single K describes the junction, it
    ''' returns a value from GetSpecialOutputFlags instead.
    ''' </summary>
    Private Function FinalKFactor(ByRef JctIndex As Integer, Optional ForceNewtonian As Boolean = False) As Single
        ' ***********************************************************************
        ' *** Determine values of kfinal for the specific flow if necessary. ***
        ' ***********************************************************************

        Dim Pindex1 As Integer = 0, Pindex2 As Integer = 0, Temp As Single
        ' Holds the K being built, filled by reference from RJct and the other K routines. It
        ' stays 0 for relief valves until their own case sets it.
        Dim K1 As Single
        Dim PipeIdx As Integer, PipeEnd As Integer
        Dim RJctResult As Single

        ' A positive signed index puts the pipe in Pindex1 and a negative one puts it in Pindex2.
        ' Slot 2 is tested after slot 1, so if both slots carry the same sign, slot 2's pipe
        ' overwrites the first and the other index stays 0.
        With JctObj(JctIndex)

            ' *** Negative Pipe Index means flow is in the negative direction. ***
            If .PipeIndexSigned(1) > 0 Then Pindex1 = .PipeIndex(1) Else If .PipeIndexSigned(1) < 0 Then Pindex2 = .PipeIndex(1)
            If .PipeIndexSigned(2) > 0 Then Pindex1 = .PipeIndex(2) Else If .PipeIndexSigned(2) < 0 Then Pindex2 = .PipeIndex(2)

        End With

        ' Relief valves skip the generic RJct call here, so K1 keeps its initial 0 until the
        ' relief-valve case sets it.
        If ReliefValveType(JctIndex) > 0 Then
            '  *** Handled in case block below by calling RJCT. ***

        ElseIf Pindex1 > 0 And Pindex2 = 0 And JctObj(JctIndex).NumberOfPipes = 1 Then
            ' RJct receives the pipe's solved output flow and a zero pressure drop, and it returns
            ' the junction K through the by-reference K1 argument.
            RJctResult = RJct(JctIndex, Pindex1, PipeObj(Pindex1).OutputFlowPipe, 0, -1, K1, False, False)

        ElseIf Pindex1 = 0 And Pindex2 > 0 And JctObj(JctIndex).NumberOfPipes = 1 Then
            RJctResult = RJct(JctIndex, Pindex2, PipeObj(Pindex2).OutputFlowPipe, 0, -1, K1, False, False)

        ElseIf Pindex1 > 0 And Pindex2 > 0 And JctObj(JctIndex).NumberOfPipes = 2 Then
            ' With one inflow pipe and one outflow pipe, a K is taken for each pipe and the two
            ' are summed. This is the only RJct call in the block that passes ForceNewtonian
            ' through.
            RJctResult = RJct(JctIndex, Pindex1, PipeObj(Pindex1).OutputFlowPipe, 0, -1, K1, False, ForceNewtonian)
            RJctResult = RJct(JctIndex, Pindex2, PipeObj(Pindex2).OutputFlowPipe, 0, -1, Temp, False, ForceNewtonian)
            K1 = K1 + Temp

        Else
            ' Any other pipe pattern, such as two pipes with the same sign or a pipe count that
            ' does not match, is marked with -1. That value is tested in the branch group below
            ' and is returned as is by Case Else.
            K1 = -1

        End If

        Select Case JctObj(JctIndex).JctType
            Case ComponentData.jcttypeEnum.jcttypeBranch, ComponentData.jcttypeEnum.jcttypeTank, ComponentData.jcttypeEnum.jcttypeWye, ComponentData.jcttypeEnum.jcttypeVent, ComponentData.jcttypeEnum.jcttypeSpray, ComponentData.jcttypeEnum.jcttypeDiffuserSimple
                ' When AllZeroK holds, the result is 0 for these types. The exception is a spray
                ' junction with a nonzero equation number, which gets its K from the spray
                ' resistance.
                If AllZeroK(JctIndex, -1, False) Then
                    K1 = 0
                    If JctObj(JctIndex).JctType = ComponentData.jcttypeEnum.jcttypeSpray And JctObj(JctIndex).JctEqnNumber <> 0 Then
                        ' *** The spray head is active and the flow is now non-zero. *** 
                        If Pindex1 > 0 Then
                            ' Scales the spray resistance RSpray by the fluid density and the
                            ' squared solver-reduced area of the connected pipe, together with
                            ' fixed constants. Pindex1 is preferred, and Pindex2 is used only when
                            ' no positive-signed pipe exists.
                            K1 = JctObj(JctIndex).JSpray.RSpray * 2.0 * 32.174 * PipeObj(Pindex1).rho * (PipeObj(Pindex1).Area(diaChangeEnum.diaSolverReduced) ^ 2) / 0.0069444438888889

                        ElseIf Pindex2 > 0 Then
                            K1 = JctObj(JctIndex).JSpray.RSpray * 2.0 * 32.174 * PipeObj(Pindex2).rho * (PipeObj(Pindex2).Area(diaChangeEnum.diaSolverReduced) ^ 2) / 0.0069444438888889

                        End If
                    End If
                    FinalKFactor = K1

                ElseIf K1 = -1 Or ((JctObj(JctIndex).NumberOfPipes >= 2) And (Abs(JctObj(JctIndex).FlowJct) > 0.00000001#)) Then
                    FinalKFactor = GetSpecialOutputFlags(2, False)

                ElseIf JctObj(JctIndex).JctType = ComponentData.jcttypeEnum.jcttypeSpray And JctObj(JctIndex).NumberOfPipes = 1 Then
                    ' *** The spray header F(p) relationship is input as head loss, not as a K-factor, *** 
                    ' *** so a special solution is required in this case.                              ***
                    If Pindex1 Then
                        PipeIdx = Pindex1

                    Else
                        PipeIdx = Pindex2

                    End If

                    ' Zero pipe flow gives K = 0. This avoids dividing by the squared flow in the
                    ' formula below.
                    If Abs(PipeObj(PipeIdx).OutputFlowPipe) > 0.0# Then
                        PipeEnd = FindPipeEndpoint(PipeIdx, JctIndex)
                        ' Backs out K from the stagnation-pressure difference between the pipe end
                        ' that touches the junction and the junction itself, multiplied by density
                        ' and squared reduced area and divided by the squared flow.
                        ' FindPipeEndpoint decides which end's pressure is read.
                        K1 = 9266.124261289926 * (PipeObj(PipeIdx).OutputPressureStag(PipeEnd) - JctObj(JctIndex).OutputPressureStag) * PipeObj(PipeIdx).rho * (PipeObj(PipeIdx).Area(diaChangeEnum.diaSolverReduced) ^ 2) / PipeObj(PipeIdx).OutputFlowPipe ^ 2

                    Else
                        K1 = 0

                    End If

                    ' Abs removes whatever sign the pressure difference carries, so the reported K
                    ' is never negative.
                    FinalKFactor = Abs(K1)

                Else
                    ' For two pipes, K1 already holds the sum of both RJct results from the block
                    ' above, so nothing more is computed here.
                    If JctObj(JctIndex).NumberOfPipes = 2 Then
                        '  *** Handled in case block above by calling RJCT. ***

                    ElseIf Pindex1 > 0 Then
                        RJctResult = RJct(JctIndex, Pindex1, PipeObj(Pindex1).OutputFlowPipe, 0, -1, K1, False, False)

                    ElseIf Pindex2 > 0 Then
                        RJctResult = RJct(JctIndex, Pindex2, PipeObj(Pindex2).OutputFlowPipe, 0, -1, K1, False, False)

                    End If

                    FinalKFactor = K1

                End If

            Case ComponentData.jcttypeEnum.jcttypeFCV
                ' Flow control valves take their K from GetCtrlVlvKValue. Any K1 computed above is
                ' discarded.
                K1 = GetCtrlVlvKValue(JctIndex, ForceNewtonian)
                FinalKFactor = K1

            Case ComponentData.jcttypeEnum.jcttypeWeir
                K1 = Solver3.GetWeirKValue(JctIndex)
                FinalKFactor = K1

                ' *** Test for relief valve. ***
            Case ComponentData.jcttypeEnum.jcttypeReliefValve
                ' The valve's pressure drop is computed once and passed to whichever K routine the
                ' valve configuration uses.
                Dim rvDP As Double = GetReliefValveDP(JctIndex, 0, False)

                Select Case ReliefValveType(JctIndex)
                    Case ComponentData.valveConfigEnum.valve1Inlet1Outlet
                        ' With one inlet and one outlet, the positive-signed pipe is used.
                        RJctResult = RJct(JctIndex, Pindex1, PipeObj(Pindex1).OutputFlowPipe, rvDP, -1, K1, False, False)

                    Case ComponentData.valveConfigEnum.valve2Inlets1Outlet
                        ' With two inlets and one outlet, the negative-signed pipe is used.
                        RJctResult = RJct(JctIndex, Pindex2, PipeObj(Pindex2).OutputFlowPipe, rvDP, -1, K1, False, False)

                    Case ComponentData.valveConfigEnum.valve2Inlets2Outlets
                        ' A closed two-inlet, two-outlet valve has no K and returns flag 3
                        ' instead.
                        If ReliefValveJctIsOpen(JctIndex) Then
                            Dim Pindex3 As Integer

                            With JctObj(JctIndex)

                                ' The pipe in slot 2 is used when its signed index is positive;
                                ' otherwise the pipe in slot 1 is used.
                                If .PipeIndexSigned(2) > 0 Then
                                    Pindex3 = .PipeIndex(2)
                                Else
                                    Pindex3 = .PipeIndex(1)
                                End If

                                ' Linear and CurveFit loss types go through the relief-valve
                                ' routine, which also receives the valve pressure drop. Every
                                ' other loss type uses the general FindKFactor with the valve's
                                ' mass flow MDotSpray.
                                Select Case .JReliefValve.LossType
                                    Case ComponentData.kLossTypeEnum.Linear, ComponentData.kLossTypeEnum.CurveFit
                                        K1 = FindKFactorReliefValve(JctIndex, .JReliefValve.LossType, .JReliefValve.MDotSpray, rvDP, Pindex3, .PipeAreaForLossSqFt)

                                    Case Else
                                        K1 = FindKFactor(JctIndex, .JReliefValve.LossType, .JReliefValve.FlowType, .JReliefValve.MDotSpray, Pindex3, .PipeAreaForLossSqFt, False)

                                End Select

                            End With

                        Else
                            K1 = GetSpecialOutputFlags(3, False)

                        End If

                End Select

                ' Configurations not listed above leave K1 as set earlier: 0, or the generic RJct
                ' value when ReliefValveType is not positive.
                FinalKFactor = K1

            Case ComponentData.jcttypeEnum.jcttypeTeeWye
                ' A tee or wye reports 0 only when all its K values are zero and it uses the
                ' varkSumma loss type. Every other combination returns the flag, because tee
                ' losses depend on the full three-pipe flow split.
                If AllZeroK(JctIndex, -1, False) And JctObj(JctIndex).JTeeWye.LossType = ComponentData.kLossTypeEnum.varkSumma Then
                    FinalKFactor = 0

                Else
                    FinalKFactor = GetSpecialOutputFlags(2, False)

                End If

            Case ComponentData.jcttypeEnum.jcttypeMovingLeg              ' *** It is too hard to find k for each known flow condition *** 
                ' *** in this case, so just return a flag here.  The code    ***
                ' *** must handle this case as a variable head loss.         ***
                FinalKFactor = GetSpecialOutputFlags(2, False)

            Case Else
                ' Other junction types return the generic RJct result, or -1 when the pipe pattern
                ' matched none of the cases.
                FinalKFactor = K1

        End Select

    End Function

    ''' <summary>
    ''' Expresses a mass flow as the flow variable selected by FlowType, for use as the abscissa of
    ''' loss curves. For example, with mdot = -10 lbm/s, density 62.4 and area 0.5, VEL gives 10 /
    ''' 31.2, about 0.32 fps. A FlowType not listed returns 0.
    ''' </summary>
    Friend Function FindFlowVariable(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal FlowType As Integer, ByVal mdot As Double,
                                     ByRef PipeAreaForK As Single, Optional ByRef Rho1 As Single = -1) As Single
        ' *********************************************************************
        ' *** Return a requested flow variable for a specific junction and  ***
        ' *** pipe index.                                                   ***
        ' *********************************************************************
        Select Case FlowType
            Case ComponentData.flowconditionEnum.Q   ' *** Volume flow rate, cu-ft/s. ***
                FindFlowVariable = Abs(mdot) / GetRhoAtJct(JctIndex, PipeIndex)

            Case ComponentData.flowconditionEnum.MDOT   ' *** Mass flow rate, lbm/s. ***
                FindFlowVariable = Abs(mdot)

            Case ComponentData.flowconditionEnum.VEL   ' *** Velocity, fps. ***
                FindFlowVariable = Abs(mdot) / (GetRhoAtJct(JctIndex, PipeIndex) * PipeAreaForK)

            Case ComponentData.flowconditionEnum.RE   ' *** Reynolds number, - ***
                ' Only the Reynolds-number case passes mdot with its sign. The other cases take
                ' Abs(mdot) first.
                FindFlowVariable = Re_Fathom(PipeIndex, mdot, False)

        End Select

    End Function

    ''' <summary>
    ''' Computes K = A/Re + B(1 + C/D^0.3) with D in inches, then divides by the square of
    ''' BaseAreaRatio. For example, A = 800, Re = 100000, B = 0.14, C = 4 and D = 4 give 0.008 +
    ''' 0.14 × (1 + 4/1.516), about 0.517.
    ''' </summary>
    Friend Function FindJct3KFactor(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByRef mdot As Double) As Double
        ' *********************************************************************
        ' *** Return the K factor from the Darby 3-K method.               ***
        ' *********************************************************************

        Dim ReynoldsNumber As Single   ' *** Unitless ***
        Dim IDft As Single   ' *** In. ***
        Dim Astar As Single, Bstar As Single, Cstar As Single
        Dim JctFactor1 As Double

        ' IDFeet is in feet, so multiplying by 12 gives the inch diameter that the D^0.3 term
        ' takes.
        IDft = PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12

        ' *** Find the K factor based on the Darby method. ***
        ReynoldsNumber = Re_Fathom(PipeIndex, mdot, True)

        ' Junction types other than this valve and the elbow leave A, B and C at 0.
        If JctObj(JctIndex).JctType = ComponentData.jcttypeEnum.jcttypeValveEnterOnlyWye Then
            With JctObj(JctIndex).JValve
                If .Darby3KLossType = ComponentData.valvesys3kTypeEnum.userinput Then
                    Astar = .LossValue(diaChangeEnum.diaInput)
                    Bstar = .LossValue2(diaChangeEnum.diaInput)
                    Cstar = .LossValue3(diaChangeEnum.diaInput)

                Else
                    ' For a built-in valve type, the table routine fills A, B and C through its
                    ' by-reference arguments; the same applies to elbows below.
                    Darby3KLossTypeValues_Valves(.Darby3KLossType, Astar, Bstar, Cstar)

                End If

            End With

        ElseIf JctObj(JctIndex).JctType = ComponentData.jcttypeEnum.jcttypeElbow Then
            With JctObj(JctIndex).JElbow
                If .Darby3KLossType = ComponentData.bend3kTypeEnum.userinput Then
                    Astar = .LossValue(diaChangeEnum.diaInput)
                    Bstar = .LossValue2(diaChangeEnum.diaInput)
                    Cstar = .LossValue3(diaChangeEnum.diaInput)

                Else
                    Darby3KLossTypeValues_Elbows(.Darby3KLossType, Astar, Bstar, Cstar)

                End If

            End With
        End If

        ' ****************************************************************
        ' *** Set k factor based on the current Reynolds number and    ***
        ' *** the pipe diameter.                                       ***
        ' ****************************************************************

        JctFactor1 = Astar / ReynoldsNumber + Bstar * (1 + Cstar / IDft ^ 0.3)

        ' Dividing by the squared area ratio moves K onto the base area used by the solver.
        JctFactor1 = JctFactor1 / (JctObj(JctIndex).BaseAreaRatio ^ 2)

        Return JctFactor1

    End Function

    ''' <summary>
    ''' Computes K = f × Le / D from the pipe friction factor at this mass flow, the junction's
    ''' equivalent length and the reduced pipe diameter. For example, f = 0.02, Le = 30 ft and D =
    ''' 0.5 ft give K = 1.2. Junction types other than the valve and elbow return 0.
    ''' </summary>
    Friend Function FindJctEquivLengthFactor(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByRef mdot As Double) As Double
        ' *********************************************************************
        ' *** Return the K factor from the equivalent length method.       ***
        ' *********************************************************************

        Dim JctFactor1 As Double

        If JctObj(JctIndex).JctType = ComponentData.jcttypeEnum.jcttypeValveEnterOnlyWye Then
            JctFactor1 = f_factor(PipeIndex, mdot, -1, False, -1, True, -1) * JctObj(JctIndex).JValve.EquivLengthSolver / PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)

        ElseIf JctObj(JctIndex).JctType = ComponentData.jcttypeEnum.jcttypeElbow Then
            JctFactor1 = f_factor(PipeIndex, mdot, -1, False, -1, True, -1) * JctObj(JctIndex).JElbow.EquivLengthSolver / PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)

        End If

        Return JctFactor1

    End Function

    ''' <summary>
    ''' Computes the K-factor of a junction for a given loss model, flow variable and mass flow,
    ''' applying a non-Newtonian correction factor (DPDropPos) first. Loss types that store K
    ''' directly scale the stored constant. Curve types convert a head or pressure loss into K using
    ''' the density and area, and heat exchangers build K from the tube friction. A LossType not
    ''' listed returns 0.
    ''' </summary>
    Friend Function FindKFactor(ByRef JctIndex As Integer, ByVal LossType As Integer, ByVal FlowType As Integer, ByVal mdot As Double,
                                ByRef PipeIndex As Integer, Optional PipeAreaForLoss As Single = -1, Optional ForceNewtonian As Boolean = False) As Double
        ' *********************************************************************
        ' *** Find the K-factor for a particular junction and flow rate.   ***
        ' *********************************************************************

        Dim kfactor As Single, Q As Single, VelSqrd As Single, hfrict As Single, KTube As Single
        Dim UnitsString As String, HexIndex As Integer, QHex As Double
        Dim DPDropPos As Single

        ' A negative area means none was given, so the pipe's solver-reduced area is used.
        If PipeAreaForLoss < 0 Then PipeAreaForLoss = PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced)

        ' *** Base K on the pipe velocity. ***
        Q = Abs(mdot) / PipeAreaForLoss / GetRhoAtJct(JctIndex, PipeIndex)

        ' Q here is a velocity (mass flow over area and density), so this floor is in fps.
        Dim minQ As Single = 0.00001   ' *** Minimum flow rate when getting non-Newtonian correction factor, fps. ***

        ' Flows below 1e-5 fps are raised to that floor and mdot is rebuilt from it. This keeps
        ' the correction factor and the later divisions by mdot finite. The rebuilt mdot is always
        ' positive, whatever sign the caller passed.
        If Q < minQ Then
            Q = minQ
            mdot = Q * PipeAreaForLoss * GetRhoAtJct(JctIndex, PipeIndex)
        End If

        ' DPDropPos is a multiplier on the loss. It is 1 for PDCVs and when no correction applies,
        ' and otherwise comes from GetKCorrectForNonnewtonian.
        With ComponentData.SystemData

            ' *** Make appropriate non-Newtonian correction. ***
            If JctIsPDCV(JctIndex) Then
                ' *** For a PDCV just return K. ***
                DPDropPos = 1

            ' The correction is computed when the ATKF method is selected, or when variable
            ' properties are on or the viscosity data has a nonzero adh. Both branches make the
            ' same call.
            ElseIf .KCorrectForNonnewtonianMethod = ComponentData.kcorrectTypeEnum.kcorrectATKF Then
                DPDropPos = GetKCorrectForNonnewtonian(JctIndex, PipeIndex, LossType, -1, -1.2201901E+20!, ForceNewtonian)

            ElseIf .VariableProperties = 1 Or .ViscosityData.adh <> 0 Then
                DPDropPos = GetKCorrectForNonnewtonian(JctIndex, PipeIndex, LossType, -1, -1.2201901E+20!, ForceNewtonian)

            Else
                ' *** Use the user-supplied k-factor. ***
                DPDropPos = 1

            End If

        End With


        ' Constant-style loss types all return the stored junction constant times the correction
        ' factor.
        Select Case LossType
            Case ComponentData.kLossTypeEnum.Constant, ComponentData.kLossTypeEnum.VaporHead
                kfactor = DPDropPos * JctConstant(JctIndex, 0)

            Case ComponentData.kLossTypeEnum.linear4
                kfactor = DPDropPos * JctConstant(JctIndex, 0)

            Case ComponentData.kLossTypeEnum.density, ComponentData.kLossTypeEnum.densityVar
                kfactor = DPDropPos * JctConstant(JctIndex, 0)

            Case ComponentData.kLossTypeEnum.varkSumma
                VelSqrd = FindFlowVariable(JctIndex, PipeIndex, FlowType, mdot, PipeAreaForLoss)
                ' The flow variable is passed to VarKSum as its abscissa, and the result is moved
                ' onto the base area through the squared area ratio.
                kfactor = DPDropPos * VarKSum(JctIndex, VelSqrd) / (JctObj(JctIndex).BaseAreaRatio ^ 2)

            Case ComponentData.kLossTypeEnum.FlowCurve, ComponentData.kLossTypeEnum.Linear, ComponentData.kLossTypeEnum.CurveFit
                ' XY-interpolation curves read the loss from a raw data set. Other curve fits
                ' evaluate VarDPSum instead.
                If JctObj(JctIndex).SpecificJunctionType.CurveFitType = curvefittypeEnums.curvefittypeXYInterpolation Then
                    VelSqrd = FindFlowVariable(JctIndex, PipeIndex, FlowType, mdot, PipeAreaForLoss)
                    ' For a FlowCurve keyed on mass flow, the flow is divided by the reference
                    ' density ratio before the lookup. The resulting loss is multiplied back by
                    ' the same ratio below.
                    If LossType = ComponentData.kLossTypeEnum.FlowCurve And FlowType = ComponentData.flowconditionEnum.MDOT Then VelSqrd = VelSqrd / JctObj(JctIndex).RefDensityRatio(JctObj(JctIndex).rho)

                    ' An index of 0 or less means no data set was found for the file name, and K
                    ' becomes 0.
                    HexIndex = ComponentData.RawDataManager.GetDataSetIndex(JctObj(JctIndex).RawDataFileName)
                    If HexIndex > 0 Then
                        hfrict = ComponentData.RawDataManager.Item(HexIndex).GetInterpolatedValueSolverUnits(VelSqrd, 1, True, 0, False, False, False)

                        UnitsString = ComponentData.RawDataManager.Item(HexIndex).YUnits(1)
                        ' Y units in family 11 are taken as already in the needed form. Any other
                        ' unit is converted from head to pressure with HToP, using the junction's
                        ' first pipe.
                        If Units_Mod.IsUnitsInFamily(11, UnitsString) Then
                            hfrict = DPDropPos * hfrict
                            If LossType = ComponentData.kLossTypeEnum.FlowCurve Then hfrict = hfrict * JctObj(JctIndex).RefDensityRatio(JctObj(JctIndex).rho)

                        Else
                            hfrict = DPDropPos * hfrict * HToP(JctObj(JctIndex).PipeIndex(1), G, True, False)

                        End If

                        If mdot <> 0.0# Then
                            ' Converts the loss into K through K = 2 × loss × constants × rho ×
                            ' A^2 / mdot^2. The flow floor set earlier keeps mdot away from zero.
                            kfactor = 2 * hfrict / 0.0069444438888889 * 32.17404 * GetRhoAtJct(JctIndex, PipeIndex) * (PipeAreaForLoss ^ 2) / mdot ^ 2

                        Else
                            ' This branch applies only when mdot is exactly zero, and it drops
                            ' both the loss and the division by mdot.
                            kfactor = 2 * GetRhoAtJct(JctIndex, PipeIndex) * (PipeAreaForLoss ^ 2) * G
                        End If

                        ' The user loss multiplier is applied after the conversion, so it scales K
                        ' directly.
                        kfactor = kfactor * JctObj(JctIndex).SpecificJunctionType.LossMultiplierValue

                    Else
                        kfactor = 0.0#

                    End If

                Else
                    VelSqrd = FindFlowVariable(JctIndex, PipeIndex, FlowType, mdot, PipeAreaForLoss)
                    hfrict = DPDropPos * VarDPSum(JctIndex, VelSqrd)

                    ' Below 1e-10 lbm/s, the zero-flow form is used instead of dividing by mdot
                    ' squared.
                    If Abs(mdot) > 0.0000000001 Then
                        kfactor = 2 * hfrict / 0.0069444438888889 * 32.17404 * GetRhoAtJct(JctIndex, PipeIndex) * (PipeAreaForLoss ^ 2) / mdot ^ 2

                    Else
                        kfactor = 2 * GetRhoAtJct(JctIndex, PipeIndex) * (PipeAreaForLoss ^ 2) * G

                    End If

                End If

                ' All curve-based K values are moved onto the base area through the squared area
                ' ratio.
                kfactor = kfactor / (JctObj(JctIndex).BaseAreaRatio ^ 2)

            Case ComponentData.kLossTypeEnum.HeatExchanger
                With JctObj(JctIndex).JHeatExch

                    ' *** Use the heat exchanger tube as the base pipe. ***
                    PipeObj(0) = .HexTubeObj

                    ' *** Handle blockage by increasing the flow through the tubes. ***
                    If .PctBlockedTubes > 0 Then
                        ' Flow per tube is the total flow divided by the open tubes per pass. For
                        ' example, 200 tubes in 2 passes with 10% blocked leaves 90 open tubes, so
                        ' 45 lbm/s gives 0.5 lbm/s per tube.
                        QHex = Abs(mdot) / (.TotalNumTubes / .NumPasses * (100 - .PctBlockedTubes) / 100) ' *** lbm/s. ***

                    Else
                        QHex = Abs(mdot) / (.TotalNumTubes / .NumPasses) ' *** lbm/s. ***

                    End If

                    ' The tube takes the junction's viscosity so that its friction factor reflects
                    ' the fluid at this junction.
                    PipeObj(0).mu = GetMuAtJct(JctIndex, PipeIndex)

                    ' *** Friction loss of one tube. ***
                    KTube = f_factor(0, QHex, -1, False, -1, False, -1) * PipeObj(0).LengthTotalFeet / PipeObj(0).IDFeet(diaChangeEnum.diaSolverReduced)

                    ' *** Add local losses. ***
                    KTube = KTube + .AdditionalLossFactor

                    ' *** Correct for diameter difference between heat exchanger tube and base pipe. ***
                    KTube = KTube * (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) / PipeObj(0).Area(diaChangeEnum.diaSolverReduced)) ^ 2

                    ' *** Add in all the passes. ***
                    kfactor = KTube * .NumPasses

                    ' *** Correct K value, so it corresponds to the branch flow. ***
                    kfactor = kfactor * (QHex / mdot) ^ 2

                    ' The tube K is rescaled to the branch flow by (QHex/mdot)^2 above, and then a
                    ' fixed 1.5 is added on top.
                    kfactor = kfactor + 1.5

                End With

                ' *** Reset the base pipe to its original form. ***
                PipeObj(0) = New Pipe_Cls

        End Select

        ' Slot 0 of PipeObj was replaced by a fresh Pipe_Cls just before this, so anything held
        ' there before the heat-exchanger case is lost.
        Return kfactor

    End Function

    ''' <summary>
    ''' Checks both end junctions of a solver leg for a condition that fixes the leg's flow, and
    ''' returns that flow (0 by default). When neither end fixes the flow, the leg's type is set to
    ''' variable; otherwise LegType is not changed here.
    ''' </summary>
    Friend Function FindKnownFlowInLeg(ByRef Leg As Integer) As Single
        ' *********************************************************************
        ' *** Enter with Leg specifying the leg number.  Return the known  ***
        ' *** flow in the leg, if any.                                      ***
        ' *********************************************************************
        FindKnownFlowInLeg = 0.0#

        Dim JctIndex, j As Integer, KnownFlow As Boolean = False

        ' The ends are visited in order 1 then 2. If both ends fix the flow, the value from end 2
        ' is the one returned.
        For j = 1 To 2
            JctIndex = SolverLegObj(Leg).JctIndexAtEndPoint(j)

            Select Case JctObj(JctIndex).JctType
                Case ComponentData.jcttypeEnum.jcttypeHxer
                    If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
                        FindKnownFlowInLeg = 0.0#
                        KnownFlow = True
                    End If

                Case ComponentData.jcttypeEnum.jcttypeReservoir
                    ' End 1 keeps the reservoir's assigned flow and end 2 negates it, so the flow
                    ' stays in the leg's own direction.
                    If j = 1 Then
                        ' End 1 keeps the assigned flow's sign and end 2 negates it.
                        FindKnownFlowInLeg = JctObj(JctIndex).FlowJct

                    Else
                        FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct

                    End If

                    KnownFlow = True

                Case ComponentData.jcttypeEnum.jcttypeVent
                    ' *** Flow = zero. ***
                    FindKnownFlowInLeg = 0.0#
                    KnownFlow = True

                Case ComponentData.jcttypeEnum.jcttypePump
                    ' A closed pump with an integral check valve blocks the flow. Otherwise only
                    ' fixed-flow or control-flow pumps fix the flow.
                    If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed And JctObj(JctIndex).JPump.IntegralCheckValve Then
                        FindKnownFlowInLeg = 0.0#
                        KnownFlow = True

                    Else
                        With JctObj(JctIndex).JPump
                            If .IsFixedFlowPump Or .IsControlFlowPump Then
                                If j = 1 Then
                                    ' At end 1, the sign is reversed when the pump's first pipe is
                                    ' also the leg's first pipe, except for submerged pumps.
                                    If (JctObj(JctIndex).PipeIndex(1) = SolverLegObj(Leg).PipeIndex(1)) And (Not .SubmergedPump) Then
                                        FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct

                                    Else
                                        FindKnownFlowInLeg = JctObj(JctIndex).FlowJct
                                    End If

                                Else
                                    ' At end 2, the pump's flow keeps its sign when the pump's
                                    ' first pipe is the leg's last pipe, and is negated otherwise.
                                    If JctObj(JctIndex).PipeIndex(1) = SolverLegObj(Leg).LastPipeIndex(False) Then
                                        FindKnownFlowInLeg = JctObj(JctIndex).FlowJct

                                    Else
                                        FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct

                                    End If
                                End If

                                KnownFlow = True
                            End If
                        End With
                    End If

                Case ComponentData.jcttypeEnum.jcttypeFCV
                    If JctIsFCV(JctIndex) Then
                        ' An FCV that has MdotSet as its special condition does not fix the leg
                        ' flow. Otherwise its flow is signed the same way as a fixed-flow pump.
                        If JctObj(JctIndex).SpecialCondition <> ComponentData.specialconditionEnum.MdotSet Then
                            If j = 1 Then
                                If JctObj(JctIndex).PipeIndex(1) = SolverLegObj(Leg).PipeIndex(1) Then
                                    FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct

                                Else
                                    FindKnownFlowInLeg = JctObj(JctIndex).FlowJct

                                End If

                            Else
                                If JctObj(JctIndex).PipeIndex(1) = SolverLegObj(Leg).LastPipeIndex(False) Then
                                    FindKnownFlowInLeg = JctObj(JctIndex).FlowJct

                                Else
                                    FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct

                                End If

                            End If

                            KnownFlow = True

                        End If
                    End If

                Case ComponentData.jcttypeEnum.jcttypeSpray
                    ' *** If this is a spray head with no spray, the flow at the head is zero. ***
                    If Not SprayJctIsOpen(JctIndex) And JctObj(JctIndex).JctEqnNumber = 0 Then
                        FindKnownFlowInLeg = 0.0#
                        KnownFlow = True
                    End If

                Case ComponentData.jcttypeEnum.jcttypeReliefValve
                    Select Case JctObj(JctIndex).JReliefValve.ValveType
                        Case ComponentData.reliefvalveType.vacuumbreaker, ComponentData.reliefvalveType.bursterdisk
                            ' Only closed vacuum breakers and burst disks block the flow. Other
                            ' relief-valve types leave the flow unknown.
                            If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
                                FindKnownFlowInLeg = 0.0#
                                KnownFlow = True
                            End If
                    End Select

                Case Else
                    ' Dead-end junctions force zero flow. A junction whose system curve is
                    ' fixed-flow forces its SystemCurveMdot, taken without any sign change for the
                    ' end.
                    If IsDeadEndType(JctIndex) Then
                        FindKnownFlowInLeg = 0.0!
                        KnownFlow = True

                    ElseIf JctObj(JctIndex).SystemCurveIsFixedFlow Then
                        ' *** Check to see if the F(p) curve for the system is fixed flow. ***
                        FindKnownFlowInLeg = JctObj(JctIndex).SystemCurveMdot
                        KnownFlow = True

                    End If
            End Select
        Next j

        ' *** If the flow is unknown at both end points, the leg is a variable leg. ***
        If Not KnownFlow Then SolverLegObj(Leg).LegType = SolverLegObject.legtypeEnum.legtypeVariable

    End Function

    ''' <summary>
    ''' Returns True for a branch with three or more pipes or with boundary flow, and for a tank
    ''' with three or more pipes that is not a reference-pressure tank. Every other junction returns
    ''' False.
    ''' </summary>
    Private Function IsBranchType(ByRef JctIndex As Integer) As Boolean
        ' *********************************************************************
        ' *** Return true if this is a branch junction or a tank with more ***
        ' *** than one pipe.                                                ***
        ' *********************************************************************
        IsBranchType = False

        With JctObj(JctIndex)
            Select Case .JctType
                Case ComponentData.jcttypeEnum.jcttypeBranch
                    If .NumberOfPipes >= 3 Then
                        IsBranchType = True
                    Else
                        If .JBranch.IsThereBoundaryFlow Then IsBranchType = True
                    End If

                Case ComponentData.jcttypeEnum.jcttypeTank
                    If (.NumberOfPipes >= 3) And (Not .JTank.IsReferencePressure) Then
                        IsBranchType = True
                    End If
            End Select
        End With

    End Function

    ''' <summary>
    ''' Returns 1 when the junction is the pipe's upstream end, 2 when it is the downstream end and
    ''' 0 when it is neither. Pipe 0 always reports 1.
    ''' </summary>
    Public Function FindPipeEndpoint(ByVal PipeIndex As Integer, ByVal JctIndex As Integer) As Integer
        ' *** Determine whether JctIndex is at the upstream or downstream end of PipeIndex. ***

        ' *** If the PipeIndex is equal to zero, the end is always the upstream end. ***
        If PipeIndex = 0 Then Return 1

        With PipeObj(PipeIndex)
            If .UpstreamJctIndex = JctIndex Then
                Return 1

            ElseIf .DownstreamJctIndex = JctIndex Then
                Return 2

            End If

        End With

        ' *** The junction is not connected to this pipe. ***
        Return 0

    End Function

    ''' <summary>
    ''' Returns the loss of a three-pipe tee or wye. It gets each pipe's flow direction relative to
    ''' the junction and its flow magnitude, maps the direction pattern to a FormID from 1 to 6, and
    ''' calls the loss routine for the junction's TYType. Steady-state calls read solver leg flows,
    ''' while time-step calls read the pipe flows stored for that step.
    ''' </summary>
    Friend Function FindTeeLoss(ByRef JctIndex As Integer, ByRef PipeIndex As Integer,
                                Optional ByRef TimeStep As Integer = -1, Optional ByRef TransientFlow As Boolean = False) As Single
        ' *********************************************************************
        ' *** Return the loss for a TEE or a WYE.  The three flows are     ***
        ' *** derived as two flows in and one flow out or one flow in and  ***
        ' *** two flows out.                                               ***
        ' *********************************************************************
        Dim Loss As Single, Angle As Single, Vel(3) As Integer, Q(3) As Double
        Dim FormID As Integer, Leg As Integer, PipeIndexSigned As Integer, PipeEnd As Integer
        Dim AreaMainIn As Single, MinVel As Single, MinFlow As Single, SumFlow As Single
        Dim QVar() As Double
        Dim TestZeroFlow As Boolean
        Dim j As Integer

        ' *** Set some variables here. ***
        Angle = JctObj(JctIndex).JTeeWye.Angle
        ' MinVel is a fraction of the summed flow. MinFlow is this fraction times SumFlow, and it
        ' sets the threshold below which a pipe's flow is treated as zero.
        MinVel = 0.0!

        ' *** Set the flow into the branch. ***
        If TimeStep < 0 Then
            ' *** Use the steady state flow into the branch. ***
            AreaMainIn = Abs(PipeObj(PipeIndex).OutputFlowPipe)

        Else
            ' *** Get the pipe flows for this time step. ***
            ReDim QVar(MaxPipeIndex)
            ' Fills QVar, indexed by pipe, with the pipe flows stored for the given time step.
            GetPipeOutputVars(QVar, 4, "", 0, False, False, TimeStep, True)
            AreaMainIn = Abs(QVar(PipeIndex))

        End If

        '  *** Determine the flow directions and magnitudes. ***
        SumFlow = 0.0!

        For j = 1 To 3
            PipeIndexSigned = JctObj(JctIndex).PipeIndexSigned(j)

            ' The steady-state path applies only when no time step is given and TransientFlow is
            ' False.
            If TimeStep < 0 And Not TransientFlow Then
                Leg = PipeObj(Abs(PipeIndexSigned)).PipeInWhichLeg
                ' The leg's direction sign makes the signed pipe index agree with the direction of
                ' the leg's flow.
                PipeIndexSigned = PipeIndexSigned * SolverLegObj(Leg).GetPipeDirectionSign(PipeIndexSigned)

                With SolverLegObj(Leg)
                    SumFlow = SumFlow + Abs(.FlowLeg)

                    Select Case Abs(PipeIndexSigned)
                        Case JctObj(JctIndex).PipeIndex(1)
                            ' Vel(j) is the sign of the signed pipe index times the sign of the
                            ' leg flow, so it is +1, -1 or 0. Q(j) stores the magnitude
                            ' separately.
                            Vel(1) = System.Math.Sign(PipeIndexSigned) * System.Math.Sign(.FlowLeg)
                            Q(1) = Abs(.FlowLeg)

                        Case JctObj(JctIndex).PipeIndex(2)
                            Vel(2) = System.Math.Sign(PipeIndexSigned) * System.Math.Sign(.FlowLeg)
                            Q(2) = Abs(.FlowLeg)

                        Case JctObj(JctIndex).PipeIndex(3)
                            Vel(3) = System.Math.Sign(PipeIndexSigned) * System.Math.Sign(.FlowLeg)
                            Q(3) = Abs(.FlowLeg)

                    End Select

                End With

            Else
                PipeIndexSigned = Abs(PipeIndexSigned)
                SumFlow = SumFlow + Abs(QVar(Abs(PipeIndexSigned)))

                ' *** Find the positive flow direction into the junction. ***
                PipeEnd = FindPipeEndpoint(Abs(PipeIndexSigned), JctIndex)

                ' At the pipe's upstream end, positive pipe flow leaves the junction, so its sign
                ' is negated. At the downstream end, positive flow enters the junction. Vel
                ' greater than 0 therefore means flow into the tee.
                Select Case PipeIndexSigned
                    Case JctObj(JctIndex).PipeIndex(1)
                        If PipeEnd = 1 Then
                            Vel(1) = -System.Math.Sign(QVar(PipeIndexSigned))

                        Else
                            Vel(1) = System.Math.Sign(QVar(PipeIndexSigned))

                        End If

                        Q(1) = Abs(QVar(PipeIndexSigned))

                    Case JctObj(JctIndex).PipeIndex(2)
                        If PipeEnd = 1 Then
                            Vel(2) = -System.Math.Sign(QVar(PipeIndexSigned))

                        Else
                            Vel(2) = System.Math.Sign(QVar(PipeIndexSigned))

                        End If

                        Q(2) = Abs(QVar(PipeIndexSigned))

                    Case JctObj(JctIndex).PipeIndex(3)
                        If PipeEnd = 1 Then
                            Vel(3) = -System.Math.Sign(QVar(PipeIndexSigned))

                        Else
                            Vel(3) = System.Math.Sign(QVar(PipeIndexSigned))

                        End If

                        Q(3) = Abs(QVar(PipeIndexSigned))

                End Select

            End If

        Next j

        ' With MinVel at 0.0, MinFlow is also 0.
        MinFlow = MinVel * SumFlow

        ' *** If a pipe's Q < MinFlow, reset it to zero.  This results in zero loss ***
        ' *** for that junction. This is done to reduce iteration errors for this class of junctions. ***
        For j = 1 To 3
            If Abs(Q(j)) < MinFlow Then Q(j) = 0.0#
        Next j

        TestZeroFlow = True

        ' No flow in any of the three pipes means there is no loss.
        If Vel(1) = 0 And Vel(2) = 0 And Vel(3) = 0 And TestZeroFlow Then
            Return 0.0!
        End If

        ' *****************************************************************
        ' *** Determine the type of WYE/TEE we have and send the flow  ***
        ' *** vector to the proper loss sub.                           ***
        ' *****************************************************************
        If Vel(1) = 0 And TestZeroFlow Then
            ' When pipe 1 carries no flow, the form is chosen from pipe 1's configured sign and
            ' the directions in pipes 2 and 3. The following branches do the same for pipes 2 and
            ' 3.
            If JctObj(JctIndex).PipeIndexSigned(1) > 0 Then
                If Vel(2) <= 0 And Vel(3) >= 0 Then
                    FormID = 2

                Else
                    FormID = 6
                End If
            Else
                If Vel(2) <= 0 And Vel(3) >= 0 Then
                    FormID = 5

                Else
                    FormID = 3

                End If
            End If

        ElseIf Vel(2) = 0 And TestZeroFlow Then
            If JctObj(JctIndex).PipeIndexSigned(2) > 0 Then
                If Vel(1) <= 0 And Vel(3) >= 0 Then
                    FormID = 4

                Else
                    FormID = 6
                End If
            Else
                If Vel(1) <= 0 And Vel(3) >= 0 Then
                    FormID = 5

                Else
                    FormID = 1

                End If
            End If

        ElseIf Vel(3) = 0 And TestZeroFlow Then
            If JctObj(JctIndex).PipeIndexSigned(3) > 0 Then
                If Vel(1) <= 0 And Vel(2) >= 0 Then
                    FormID = 4

                Else
                    FormID = 2

                End If
            Else
                If Vel(1) <= 0 And Vel(2) >= 0 Then
                    FormID = 3

                Else
                    FormID = 1

                End If
            End If

        Else
            ' When all three pipes carry flow, the direction pattern picks the form. For example,
            ' Vel = (1, -1, -1), with flow into pipe 1 and out of pipes 2 and 3, gives FormID 1;
            ' Vel = (-1, -1, 1) gives FormID 5.
            If Vel(1) > 0 And Vel(2) <= 0 And Vel(3) <= 0 Then
                FormID = 1

            ElseIf Vel(1) >= 0 And Vel(2) < 0 And Vel(3) > 0 Then
                FormID = 2

            ElseIf Vel(1) <= 0 And Vel(2) > 0 And Vel(3) <= 0 Then
                FormID = 3

            ElseIf Vel(1) < 0 And Vel(2) >= 0 And Vel(3) > 0 Then
                FormID = 4

            ElseIf Vel(1) < 0 And Vel(2) < 0 And Vel(3) > 0 Then
                FormID = 5

            ElseIf Vel(1) > 0 And Vel(2) > 0 And Vel(3) < 0 Then
                FormID = 6

            End If

        End If

        ' Each tee type has its own loss routine, and each receives the flow magnitudes, the form,
        ' the angle and the requesting pipe. A TYType not listed leaves the loss at 0.
        Select Case JctObj(JctIndex).JTeeWye.TYType
            Case ComponentData.tyjType.tyjStraightPortion
                Loss = TeeStraightLoss(Q, FormID, JctIndex, PipeIndex, Angle)

            Case ComponentData.tyjType.tyjStraightEdges
                Loss = TeeStraightLossRounded(Q, FormID, JctIndex, PipeIndex, Angle)

            Case ComponentData.tyjType.tyjAreaChange
                Loss = TeeAreaChangeLoss(Q, FormID, JctIndex, PipeIndex, Angle)

            Case ComponentData.tyjType.tyjWye
                Loss = WyeLoss(Q, FormID, JctIndex, PipeIndex, Angle)

        End Select

        ' A negative loss is clamped to zero when any pipe carries no flow. Zero loss is also
        ' returned when the flow into the requesting pipe is below MinFlow.
        If Loss < 0.0# And (Vel(1) = 0 Or Vel(2) = 0 Or Vel(3) = 0) Then
            Loss = 0.0#

        ElseIf AreaMainIn < MinFlow Then
            ' *** No flow into tee.  Set loss to zero. ***
            Loss = 0.0#

        End If

        Return Loss

    End Function

#End Region

End Module
