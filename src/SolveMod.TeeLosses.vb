Option Strict Off
Option Explicit On

Imports System.Math
Partial Module SolveMod
#Region "Tee Junction Losses"
    '*****************************************************************************
    ' Procedure  : TeeAreaChangeLoss
    ' Purpose    : Obtain the loss across a three-port Tee junction.
    '              at a pipe with an Area Change.  See docVol8 Sect 4.3.2
    '              Note that FlowPipeTee is entering the Tee at + and leaving at -
    ' Inputs     : Array Of flows into and out of the tee; Pattern of the Tee;
    '              Index of Junction
    '*****************************************************************************
    Private Function TeeAreaChangeLoss(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, ByRef JctIndex As Integer,
                                    ByRef PipeIndex As Integer, ByVal Angle As Single) As Single

        ' Returns the loss coefficient for PipeIndex, scaled to that pipe's own velocity or
        ' dynamic pressure. Each pattern picks one leg as the reference pipe, and that leg always
        ' gets 0. Angle is ByVal, so the changes made to it here stay local. FlowPipeTee entries
        ' may be raised to the minimum split and written back to the caller.
        Const DegToRad As Double = 3.1415927 / 180
        Dim Log As Single
        Dim Log1 As Single
        Dim Sg2 As Integer
        Dim Sg3 As Single
        Dim P3 As Single 'Miller Tee Branch Loss
        Dim D1 As Single
        Dim D2 As Single
        Dim AreaRatio As Single
        Dim Beta As Single
        Dim RhoRatioSg1ToSg3 As Single
        Dim Pi1 As Integer
        Dim Pi2 As Integer
        Dim Pi3 As Integer
        Dim FalseV As Integer = 0
        Dim TrueV As Integer = Not FalseV

        Dim EstMinV As Single
        ' Only a user split in [0, 0.1] is accepted; anything else falls back to 0.001. A value of
        ' 0 turns the floor off, because an Abs ratio is never below 0.
        If (UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1) Then
            EstMinV = UserMinFlowSplit
        Else
            EstMinV = 0.001
        End If


        'Initialize variables:
        If (JctObj(JctIndex).JTeeWye.LossType = TeeWye_Mod.LossTypeEnum.NoLoss) Then ' No loss was defined
            ' A junction with no loss defined gives 0 for every leg and pattern, and FlowPipeTee
            ' is left untouched.
            TeeAreaChangeLoss = 0.0
        Else

            With JctObj(JctIndex)

                '               pi2                     Config (front view) of Tee
                '                |
                '         ___pi1_|_pi3____                -------------- (area change pipe)
                '                |                     pi = pipe index
                '                |
                '               pi2                     Back view is same
                '                |
                '                |
                '                |
                '               pi1

                Pi1 = .PipeIndex(1)
                Pi2 = .PipeIndex(2)
                Pi3 = .PipeIndex(3)
            End With

            ' A Pattern outside 1 to 6 matches no case, and the function returns its default value
            ' of 0.
            Select Case Pattern


                '**********************************************************
                ' Pattern 1:     pi2                 Opposing Branch Flows
                '                 |                  F1 + F3 = F2
                '          ___pi1_|_pi3____          F3 = 0.94(F1)^1.99
                '                 |                   Flipping the Tee can allow
                '                 |                   this angle to be 90 or less.
                '                pi2
                '                 |
                '                 |
                '          ___pi3_|_pi1____          F2 = F1 + F3
                '                 |
                '                 |
                '                pi1
                '**********************************************************
            Case 1

                ' Pi1 is the reference pipe for Pattern 1. Its loss is carried by the Pi2 and Pi3
                ' coefficients, so it returns 0 here.
                If PipeIndex = Pi1 Then
                    TeeAreaChangeLoss = 0.0
                Else
                    'Calculate Momentum Flux at the Run Entrance

                    'Set Limits on Angle measured
                    Angle = 180 - Angle
                    ' The measured angle is turned into the interior angle and held at or below
                    ' 90°. Example: 150 becomes 30, and 60 becomes 120, which is then capped to
                    ' 90.
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle

                    'Calculate momentum flux ratio along run coming into junction

                    'if Tee is facing run, subscript 1 is for run
                    Sg2 = Pi1
                    Log = FlowPipeTee(1) / (PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(Sg2).rho)
                    'area compensated velocity
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    'Set Flow ratio and minimum limit
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(1) * RhoRatioSg1ToSg3)
                    D2 = Abs(FlowPipeTee(2) / FlowPipeTee(1) * RhoRatioSg1ToSg3)
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        ' FlowPipeTee is passed ByRef, so this write changes the caller's array.
                        ' F3 is rebuilt to match the floored ratio. Example: F1 = 10, density
                        ' ratio 1.2 and EstMinV 0.001 give F3 = ±0.001 × 10 / 1.2 ≈ ±0.0083.
                        ' Math.Sign(0) is 0, so a zero F3 stays zero even though D1 becomes
                        ' EstMinV.
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(1) / RhoRatioSg1ToSg3)
                    End If
                    ' After the floor, D1 lies between EstMinV and 1. A zero F1 with nonzero F3
                    ' makes the ratio infinite, and this cap turns it into 1.
                    If D1 > 1 Then D1 = 1

                    'Set Abs value of tee area ratio
                    If PipeIndex = Pi3 Then


                        ' Dividing D1 by this ratio gives the branch velocity relative to the
                        ' reference pipe. Example: D1 = 0.4 and AreaRatio = 0.5 give 0.8.
                        AreaRatio = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                        'Calculate area change loss coefficient for a diverging flow at a Tee
                        P3 = 1 + (1 - KsPrime(Angle)) * (D1 / AreaRatio) ^ 2 - 2 * (D1 / AreaRatio) * Cos(Beta)
                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(3) / (PipeObj(PipeIndex).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)

                    ElseIf PipeIndex = Pi2 Then


                        ' D2 comes from F2/F1 and, unlike D1, is never floored or capped before
                        ' use.
                        AreaRatio = PipeObj(Pi2).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                        'Calculate area change loss coefficient for a diverging flow at a Tee
                        P3 = K_DivergingAreaChange(D2, AreaRatio, Angle)
                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(2) / (PipeObj(PipeIndex).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)
                    End If

                    'calculate change in momentum loss for Tee
                    If Abs(Log1) > 1.0E-10 Then
                        ' Converts a coefficient based on the reference pipe's velocity into one
                        ' based on this pipe's velocity. Example: reference velocity 3, this
                        ' pipe's velocity 6 and P3 = 0.8 give 0.8 × (3/6)^2 = 0.2. A near-zero
                        ' target velocity returns 0 and does not divide.
                        TeeAreaChangeLoss = P3 * (Log / Log1) ^ 2
                    Else
                        TeeAreaChangeLoss = 0
                    End If
                End If 'Junction Located Properly

                '**********************************************************  
                'Pattern 2:      pi2             Diverging Tee
                '                 |              Based upon Branch Pi2 flow
                '          ___pi1_|_pi3____      F2 / (F1 + F2) <= 0.86    
                '                 |              Flipping the Tee can allow 
                '                 |              this angle to be 90 or less.
                '                pi3
                '                 |
                '                 |
                '          ___pi3_|_pi1____
                '                 |
                '                 |
                '                pi2
                '**********************************************************
            Case 2

                ' Pi2 is the reference pipe for Pattern 2. Only Pi1 and Pi3 get a coefficient.
                If PipeIndex = Pi2 Then
                    TeeAreaChangeLoss = 0.0
                Else
                    'Calculate momentum flux ratio along horizontal branch
                    Sg2 = Pi2    'relocate sub index of branch pipe to run of tee equations
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(2) * RhoRatioSg1ToSg3)    'flow ratio
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(2) / RhoRatioSg1ToSg3)
                    End If
                    If D1 > 1 Then D1 = 1
                    ' From here D2 holds the area ratio A3/A2, not a flow ratio as in Patterns 1
                    ' and 3. AreaRatioRunToBranch is A1/A2.
                    D2 = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                    Dim AreaRatioRunToBranch As Single = PipeObj(Pi1).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                    ' Unlike Patterns 1 and 4, Patterns 2 and 3 use the measured angle directly,
                    ' only capped at 90°.
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle
                    'Retrieve specific area loss for Tee 
                    Dim LnAup_NoAdjust As Single = DynPressureInPipe_Fathom(FlowPipeTee(2), Sg2)

                    If PipeIndex = Pi1 Then
                        P3 = (1 + ((1 - D1) / AreaRatioRunToBranch) ^ 2 - (2 / AreaRatioRunToBranch * (1 - D1) ^ 2) - (2 * Cos(Beta) * D1 ^ 2 / D2)) + KsDPrime(D2, Angle)
                        Dim Ln1 As Single
                        If FlowPipeTee(1) <> 0 Then
                            ' Here the scaling uses the ratio of dynamic pressures instead of
                            ' squared velocities. Example: P3 = 0.5, reference value 200 and pipe
                            ' value 400 give 0.25. Only an exactly zero flow is skipped.
                            Ln1 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(1), Pi1)
                        Else
                            Ln1 = 0
                        End If
                        TeeAreaChangeLoss = Ln1

                    ElseIf PipeIndex = Pi3 Then

                        P3 = (1 + (D1 / D2) ^ 2 - (2 / AreaRatioRunToBranch * (1 - D1) ^ 2) - (2 * Cos(Beta) * D1 ^ 2 / D2)) + Kss(D2, Angle)
                        Dim L3 As Single
                        If FlowPipeTee(3) <> 0 Then
                            L3 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(3), Pi3)
                        Else
                            L3 = 0
                        End If
                        TeeAreaChangeLoss = L3
                    End If
                End If 'checks for location of junction node

                '**********************************************************
                ' Pattern 3:      pi2              Opposing Branch Flows
                '                 |                F2 + F3 = F1
                '          ___pi1_|_pi3____        F3 = 0.96(F2)^0.9
                '                 |
                '                 |
                '                pi1
                '                 |
                '                 |
                '          ___pi3_|_pi1____
                '                 |
                '                 |
                '                pi2
                '**********************************************************
            Case 3

                ' Pi2 is the reference pipe for Pattern 3. Pi3 uses the KsPrime form and Pi1 uses
                ' K_DivergingAreaChange.
                If PipeIndex = Pi2 Then
                    TeeAreaChangeLoss = 0.0
                Else
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle

                    'Calculate momentum flux ratio for branch line
                    Sg2 = Pi2 'relocate sub index of branch pipe to run of tee equations
                    Log = FlowPipeTee(2) / (PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(Sg2).rho)
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(2) * RhoRatioSg1ToSg3)
                    D2 = Abs(FlowPipeTee(1) / FlowPipeTee(2) * RhoRatioSg1ToSg3)
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(2) / RhoRatioSg1ToSg3)
                    End If
                    If D1 > 1 Then D1 = 1

                    If PipeIndex = Pi3 Then

                        AreaRatio = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                        'Calculate area change loss coefficient for a diverging flow at a Tee
                        P3 = 1 + (1 - KsPrime(Angle)) * (D1 / AreaRatio) ^ 2 - 2 * (D1 / AreaRatio) * Cos(Beta)
                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(3) / (PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)

                    ElseIf PipeIndex = Pi1 Then

                        AreaRatio = PipeObj(Pi1).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                        'Calculate area change loss coefficient for a diverging flow at a Tee
                        P3 = K_DivergingAreaChange(D2, AreaRatio, Angle)
                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(1) / (PipeObj(Pi1).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)

                    End If

                    'calculate change in momentum loss
                    If Abs(Log1) > 1.0E-10 Then
                        TeeAreaChangeLoss = P3 * (Log / Log1) ^ 2
                    Else
                        TeeAreaChangeLoss = 0
                    End If
                End If 'Checks for location fo the junction


                '**********************************************************
                ' Pattern 4:     pi2              Pi 2 & Pi 1 both pick up flow
                '                 |               from Pi 3.  
                '          ___pi1_|_pi3____        F3 = F1 + F2. (Opposing flow)      
                '                 |              F1  & F2 > 0.86 * (F1 + F2) 
                '                 |               
                '                pi1            
                '                 |              
                '                 |              
                '          ___pi3_|_pi2____      
                '                 |               
                '                 |               
                '                pi2
                '**********************************************************
            Case 4

                If PipeIndex = Pi1 Then
                    TeeAreaChangeLoss = 0.0
                Else
                    ' Pi1 is the reference pipe for Pattern 4. As in Pattern 1, the angle is
                    ' inverted to its interior value further down.
                    Sg2 = Pi1    'relocate sub index of branch pipe to run of tee equations
                    'Calculate Momentum Flux ratio along Pi3
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(1) * RhoRatioSg1ToSg3)
                    ' Here the cap comes before the floor. Because EstMinV never exceeds 0.1, the
                    ' result matches the floor-then-cap order used in the other patterns.
                    If D1 > 1 Then D1 = 1
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(1) / RhoRatioSg1ToSg3)
                    End If
                    D2 = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                    ' Despite its name, this holds A2/A1 in Pattern 4, while D2 holds A3/A1.
                    Dim AreaRatioRunToBranch As Single = PipeObj(Pi2).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)

                    'Set Interior angle
                    Angle = 180 - Angle
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle

                    'Retrieve specific area loss for Tee 
                    Dim LnAup_NoAdjust As Single = DynPressureInPipe_Fathom(FlowPipeTee(1), Sg2)

                    If PipeIndex = Pi2 Then
                        P3 = (1 + ((1 - D1) / AreaRatioRunToBranch) ^ 2 - (2 / AreaRatioRunToBranch * (1 - D1) ^ 2) - (2 * Cos(Beta) * D1 ^ 2 / D2)) + KsDPrime(D2, Angle)
                        Dim Ln2 As Single
                        If FlowPipeTee(2) <> 0 Then
                            Ln2 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(2), Pi2)
                        Else
                            Ln2 = 0
                        End If
                        TeeAreaChangeLoss = Ln2

                    ElseIf PipeIndex = Pi3 Then
                        P3 = (1 + (D1 / D2) ^ 2 - (2 / AreaRatioRunToBranch * (1 - D1) ^ 2) - (2 * Cos(Beta) * D1 ^ 2 / D2)) + Kss(D2, Angle)
                        Dim L3 As Single
                        If FlowPipeTee(3) <> 0 Then
                            L3 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(3), Pi3)
                        Else
                            L3 = 0
                        End If
                        TeeAreaChangeLoss = L3
                    End If
                End If 'Checks for location of junction node

                '**********************************************************
                ' Pattern 5:    pi2          There are two possible results 
                '                |           Pi 2 & Pi 1 both pickup flow from Pi 3
                '          _pi1__|_pi3__         F3 = F1 + F2, Opposing Flow Alignment
                '                |               F2 > .86(F1 + F2) 
                '                |               F3 > 0, F2, F1 < 0                                           
                '               pi3
                '                |
                '                |
                '          _pi1__|_pi2___ 
                '                |
                '                |
                '               pi1                
                '**********************************************************
            Case 5
                ' Patterns 5 and 6 ignore the area change and use the straight-tee formulas. That
                ' call can also overwrite FlowPipeTee.
                TeeAreaChangeLoss = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)

            Case 6
                TeeAreaChangeLoss = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)

            End Select 'Pattern
        End If 'No Loss coeff was defined

    End Function

    ''' <summary>
    ''' Same pattern layout and reference legs as TeeAreaChangeLoss, but for a tee without a branch
    ''' area change. It uses the APrime, TAU and A_Tee factors in place of the area-change terms.
    ''' Patterns 5 and 6 are handled only here, with a converging reference leg Pi3. FlowPipeTee
    ''' entries may be overwritten here too.
    ''' </summary>
    Private Function TeeStraightLoss(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, ByRef JctIndex As Integer,
                                ByRef PipeIndex As Integer, ByVal Angle As Single) As Single
        Const DegToRad As Double = 3.1415927 / 180
        Dim Log As Single
        Dim Log1 As Single
        Dim Sg1 As Single
        Dim Sg2 As Integer
        Dim Sg3 As Single
        Dim P1 As Single
        Dim P3 As Single 'Miller Tee Branch Loss
        Dim D1 As Single
        Dim D2 As Single
        Dim Beta As Single
        Dim RhoRatioSg1ToSg3 As Single
        Dim Pi1 As Integer
        Dim Pi2 As Integer
        Dim Pi3 As Integer
        Dim FalseV As Integer = 0
        Dim TrueV As Integer = Not FalseV


        'Initialize variables:
        If (JctObj(JctIndex).JTeeWye.LossType = TeeWye_Mod.LossTypeEnum.NoLoss) Then ' No loss was defined
            TeeStraightLoss = 0.0
        Else

            With JctObj(JctIndex)

                '               pi2                     Config (front view) of Tee
                '                |
                '         ___pi1_|_pi3____                -------------- (area change pipe)
                '                |                     pi = pipe index
                '                |
                '               pi2                     Back view is same
                '                |
                '                |
                '                |
                '               pi1

                Pi1 = .PipeIndex(1)
                Pi2 = .PipeIndex(2)
                Pi3 = .PipeIndex(3)
            End With

            ' Same acceptance range as in TeeAreaChangeLoss, but evaluated only when a loss type
            ' is defined.
            Dim EstMinV As Single
            If (UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1) Then
                EstMinV = UserMinFlowSplit
            Else
                EstMinV = 0.001
            End If

            Select Case Pattern


                '**********************************************************
                ' Pattern 1:     pi2                 Opposing Branch Flows
                '                 |                  F1 + F3 = F2
                '          ___pi1_|_pi3____          F3 = 0.94(F1)^1.99
                '                 |                   Flipping the Tee can allow
                '                 |                   this angle to be 90 or less.
                '                pi2
                '                 |
                '                 |
                '          ___pi3_|_pi1____          F2 = F1 + F3
                '                 |
                '                 |
                '                pi1
                '**********************************************************
            Case 1

                If PipeIndex = Pi1 Then
                    TeeStraightLoss = 0.0
                Else
                    'Calculate Momentum Flux at the Run Entrance

                    'Set Limits on Angle measured
                    Angle = 180 - Angle
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle

                    'Calculate momentum flux ratio along run coming into junction

                    'if Tee is facing run, subscript 1 is for run
                    Sg2 = Pi1
                    Log = FlowPipeTee(1) / (PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(Sg2).rho)
                    'area compensated velocity
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    'Set Flow ratio and minimum limit
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(1) * RhoRatioSg1ToSg3)
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(1) / RhoRatioSg1ToSg3)
                    End If
                    If D1 > 1 Then D1 = 1

                    'Set Abs value of tee area ratio
                    D2 = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                    If PipeIndex = Pi3 Then

                        'Calculate area change loss coefficient for a diverging flow at a Tee
                        P3 = APrime(D1, D2, Angle) * (1 + (D1 / D2) ^ 2 - 2 * (D1 / D2) * Cos(Beta))

                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(3) / (PipeObj(PipeIndex).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)

                    ElseIf PipeIndex = Pi2 Then
                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(2) / (PipeObj(PipeIndex).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)

                        ' For the straight branch leg, the coefficient is TAU times the square of
                        ' the floored and capped split ratio D1.
                        P3 = TAU(D1, D2) * D1 ^ 2

                    End If

                    'calculate change in momentum loss for Tee
                    If Abs(Log1) > 1.0E-10 Then
                        TeeStraightLoss = P3 * (Log / Log1) ^ 2
                    Else
                        TeeStraightLoss = 0
                    End If
                End If 'Junction Located Properly

                '**********************************************************  
                'Pattern 2:      pi2             Diverging Tee
                '                 |              Based upon Branch Pi2 flow
                '          ___pi1_|_pi3____      F2 / (F1 + F2) <= 0.86    
                '                 |              Flipping the Tee can allow 
                '                 |              this angle to be 90 or less.
                '                pi3
                '                 |
                '                 |
                '          ___pi3_|_pi1____
                '                 |
                '                 |
                '                pi2
                '**********************************************************
            Case 2

                If PipeIndex = Pi2 Then
                    TeeStraightLoss = 0.0
                Else
                    'Calculate momentum flux ratio along horizontal branch
                    Sg2 = Pi2    'relocate sub index of branch pipe to run of tee equations
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(2) * RhoRatioSg1ToSg3)    'flow ratio
                    ' The floor and cap keep D1 in [EstMinV, 1] before the angle-dependent
                    ' formulas below use it.
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(2) / RhoRatioSg1ToSg3)
                    End If
                    If D1 > 1 Then D1 = 1
                    D2 = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle
                    'Retrieve specific area loss for Tee 
                    Dim LnAup_NoAdjust As Single = DynPressureInPipe_Fathom(FlowPipeTee(2), Sg2)

                    If PipeIndex = Pi1 Then
                        ' Up to 60° the momentum formula is used. At 90° the fixed curve 1.55·D1 −
                        ' D1² applies, and in between the two end values are interpolated on
                        ' Angle. Example with D1 = 0.5 and D2 = 1: the 60° value is 0.5 and the
                        ' 90° value is 0.525. Angle is already capped at 90, so the Else case
                        ' means exactly 90.
                        If Angle <= 60 Then
                            P3 = 1 - (1 - D1) ^ 2 - (2 * Cos(Beta) * D1 ^ 2 / D2)
                        ElseIf Angle < 90 Then
                            Dim ThetaLessThan60 As Single = 1 - (1 - D1) ^ 2 - (2 * Cos(60 * DegToRad) * D1 ^ 2 / D2)
                            Dim ThetaEqualTo90 As Single = 1.55 * D1 - D1 ^ 2
                            P3 = CommonNumbers.Interpolate_Y(Angle, 60, 90, ThetaLessThan60, ThetaEqualTo90)
                        Else
                            P3 = 1.55 * D1 - D1 ^ 2
                        End If

                        Dim Ln1 As Single
                        If FlowPipeTee(1) <> 0 Then
                            Ln1 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(1), Pi1)
                        Else
                            Ln1 = 0
                        End If
                        TeeStraightLoss = Ln1

                    ElseIf PipeIndex = Pi3 Then
                        ' A_Tee multiplies the run-leg momentum term. The same expression is
                        ' reused for Pi3 in Pattern 4.
                        P3 = A_Tee(D1, D2) * (1 + (D1 / D2) ^ 2 - 2 * (1 - D1) ^ 2 - 2 * Cos(Beta) * D1 ^ 2 / D2)
                        Dim L3 As Single
                        If FlowPipeTee(3) <> 0 Then
                            L3 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(3), Pi3)
                        Else
                            L3 = 0
                        End If
                        TeeStraightLoss = L3
                    End If
                End If 'checks for location of junction node

                '**********************************************************
                ' Pattern 3:      pi2              Opposing Branch Flows
                '                 |                F2 + F3 = F1
                '          ___pi1_|_pi3____        F3 = 0.96(F2)^0.9
                '                 |
                '                 |
                '                pi1
                '                 |
                '                 |
                '          ___pi3_|_pi1____
                '                 |
                '                 |
                '                pi2
                '**********************************************************
            Case 3

                If PipeIndex = Pi2 Then
                    TeeStraightLoss = 0.0
                Else
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle

                    'Calculate momentum flux ratio for branch line
                    Sg2 = Pi2 'relocate sub index of branch pipe to run of tee equations
                    Log = FlowPipeTee(2) / (PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(Sg2).rho)
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(2) * RhoRatioSg1ToSg3)
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(2) / RhoRatioSg1ToSg3)
                    End If
                    If D1 > 1 Then D1 = 1
                    D2 = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)

                    If PipeIndex = Pi3 Then
                        'Calculate area change loss coefficient for a diverging flow at a Tee
                        P3 = APrime(D1, D2, Angle) * (1 + (D1 / D2) ^ 2 - 2 * (D1 / D2) * Cos(Beta))
                        Sg3 = PipeObj(PipeIndex).rho
                        'area compensated velocity
                        Log1 = FlowPipeTee(3) / (PipeObj(PipeIndex).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg3)

                    ElseIf PipeIndex = Pi1 Then

                        Log1 = FlowPipeTee(1) / (PipeObj(PipeIndex).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(PipeIndex).rho)
                        P3 = TAU(D1, D2) * D1 ^ 2
                    End If

                    'calculate change in momentum loss
                    If Abs(Log1) > 1.0E-10 Then
                        TeeStraightLoss = P3 * (Log / Log1) ^ 2
                    Else
                        TeeStraightLoss = 0
                    End If
                End If 'Checks for location fo the junction


                '**********************************************************
                ' Pattern 4:     pi2              Pi 2 & Pi 1 both pick up flow
                '                 |               from Pi 3.  
                '          ___pi1_|_pi3____        F3 = F1 + F2. (Opposing flow)      
                '                 |              F1  & F2 > 0.86 * (F1 + F2) 
                '                 |               
                '                pi1            
                '                 |              
                '                 |              
                '          ___pi3_|_pi2____      
                '                 |               
                '                 |               
                '                pi2
                '**********************************************************
            Case 4

                If PipeIndex = Pi1 Then
                    TeeStraightLoss = 0.0
                Else
                    Sg2 = Pi1    'relocate sub index of branch pipe to run of tee equations
                    'Calculate Momentum Flux ratio along Pi3
                    RhoRatioSg1ToSg3 = PipeObj(Sg2).rho / PipeObj(Pi3).rho
                    D1 = Abs(FlowPipeTee(3) / FlowPipeTee(1) * RhoRatioSg1ToSg3)
                    If D1 < EstMinV Then
                        D1 = EstMinV
                        FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(1) / RhoRatioSg1ToSg3)
                    End If
                    If D1 > 1 Then D1 = 1
                    D2 = PipeObj(Pi3).Area(CodeBase.diaChangeEnum.diaSolverReduced) / PipeObj(Sg2).Area(CodeBase.diaChangeEnum.diaSolverReduced)

                    'Set Interior angle
                    Angle = 180 - Angle
                    If Angle > 90 Then Angle = 90
                    Beta = DegToRad * Angle

                    'Set Loss Coefficient
                    P3 = A_Tee(D1, D2) * (1 + (D1 / D2) ^ 2 - 2 * (1 - D1) ^ 2 - 2 * Cos(Beta) * D1 ^ 2 / D2)
                    ' Both coefficients are built before PipeIndex is checked. P1 goes to Pi2 and
                    ' P3 goes to Pi3, each later scaled by the Pi1 dynamic pressure.
                    If Angle <= 60 Then
                        P1 = 1 - (1 - D1) ^ 2 - (2 * Cos(Beta) * D1 ^ 2 / D2)
                    ElseIf Angle < 90 Then
                        Dim ThetaLessThan60 As Single = 1 - (1 - D1) ^ 2 - (2 * Cos(60 * DegToRad) * D1 ^ 2 / D2)
                        Dim ThetaEqualTo90 As Single = 1.55 * D1 - D1 ^ 2
                        P1 = CommonNumbers.Interpolate_Y(Angle, 60, 90, ThetaLessThan60, ThetaEqualTo90)
                    Else
                        P1 = 1.55 * D1 - D1 ^ 2
                    End If

                    'Retrieve specific area loss for Tee 
                    Dim LnAup_NoAdjust As Single = DynPressureInPipe_Fathom(FlowPipeTee(1), Sg2)

                    If PipeIndex = Pi2 Then
                        Dim Ln2 As Single
                        If FlowPipeTee(2) <> 0 Then
                            Ln2 = P1 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(2), Pi2)
                        Else
                            Ln2 = 0
                        End If
                        TeeStraightLoss = Ln2

                    ElseIf PipeIndex = Pi3 Then
                        Dim L3 As Single
                        If FlowPipeTee(3) <> 0 Then
                            L3 = P3 * LnAup_NoAdjust / DynPressureInPipe_Fathom(FlowPipeTee(3), Pi3)
                        Else
                            L3 = 0
                        End If
                        TeeStraightLoss = L3
                    End If
                End If 'Checks for location of junction node

                '**********************************************************
                ' Pattern 5:    pi2          There are two possible results 
                '                |           Pi 2 & Pi 1 both pickup flow from Pi 3
                '          _pi1__|_pi3__         F3 = F1 + F2, Opposing Flow Alignment
                '                |               F2 > .86(F1 + F2) 
                '                |               F3 > 0, F2, F1 < 0                                           
                '               pi3
                '                |
                '                |
                '          _pi1__|_pi2___ 
                '                |
                '                |
                '               pi1                
                '**********************************************************
            Case 5
                ' Pi3 is the reference pipe for Pattern 5. Only Pi1 and Pi2 get a coefficient.
                If PipeIndex = Pi3 Then
                    TeeStraightLoss = 0.0
                Else
                    ' Pi3 is the reference here. Its velocity is the numerator, and Pi1 or Pi2
                    ' supplies the denominator.
                    Sg3 = Pi3 'Subscript 3 is always the converging branch
                    Log = FlowPipeTee(3) / (PipeObj(Sg3).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(Sg3).rho)

                    'Determine which branch is fed, needed to find location of EGL to interpolate for 
                    Dim ENdPt As Integer = FindPipeEndpoint(PipeIndex, JctIndex)

                    'Perform momentum  flux calculate along each branch
                    If PipeIndex = Pi1 Then
                        ' The floor is applied to whichever of F1 and F3 is below EstMinV times
                        ' the other. The test compares magnitudes, not signed values. Only one of
                        ' the two flows is adjusted per call.
                        If Abs(FlowPipeTee(1)) < EstMinV * Abs(FlowPipeTee(3)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Sg3).rho / PipeObj(Pi1).rho
                            ' Rebuilds F1 as EstMinV × |F3| × ρ1/ρ3 and keeps F1's sign. Example:
                            ' F3 = 50 with equal densities gives ±0.05.
                            FlowPipeTee(1) = Sign(FlowPipeTee(1)) * D1 * Abs(FlowPipeTee(3) / RhoRatioSg1ToSg3)
                        ElseIf Abs(FlowPipeTee(3)) < EstMinV * Abs(FlowPipeTee(1)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Pi1).rho / PipeObj(Sg3).rho
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(1) / RhoRatioSg1ToSg3)
                        End If
                        Sg1 = PipeObj(Pi1).rho
                        Log1 = FlowPipeTee(1) / (PipeObj(Pi1).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg1)
                    Else
                        If Abs(FlowPipeTee(2)) < EstMinV * Abs(FlowPipeTee(3)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Sg3).rho / PipeObj(Pi2).rho
                            FlowPipeTee(2) = Sign(FlowPipeTee(2)) * D1 * Abs(FlowPipeTee(3) / RhoRatioSg1ToSg3)
                        ElseIf Abs(FlowPipeTee(3)) < EstMinV * Abs(FlowPipeTee(2)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Pi2).rho / PipeObj(Sg3).rho
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(2) / RhoRatioSg1ToSg3)
                        End If
                        Sg1 = PipeObj(Pi2).rho
                        Log1 = FlowPipeTee(2) / (PipeObj(Pi2).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg1)
                    End If


                    'Retrieving loss coefficient for each branch of tee assuming a miter tee.
                    If PipeIndex = Pi1 Then
                        ' The flow ratio here is taken after the floor above, so it uses any value
                        ' just written back into FlowPipeTee.
                        P3 = MillerTeeBranchFlow(1, FlowPipeTee(1) / FlowPipeTee(3))
                    ElseIf PipeIndex = Pi2 Then
                        P3 = MillerTeeBranchFlow(1, FlowPipeTee(2) / FlowPipeTee(3))
                    Else
                        P3 = MillerTeeBranchFlow(1, 1)
                    End If

                    ' This guard only catches an exact zero, unlike the 1E-10 threshold in
                    ' Patterns 1 to 3.
                    If Log1 <> 0 Then
                        TeeStraightLoss = P3 * (Log / Log1) ^ 2
                    Else
                        TeeStraightLoss = 0
                    End If

                End If
            Case 6
                If PipeIndex = Pi3 Then
                    TeeStraightLoss = 0.0
                Else
                    Sg3 = Pi3 'Subscript 3 is always the converging branch
                    Log = FlowPipeTee(3) / (PipeObj(Sg3).Area(CodeBase.diaChangeEnum.diaSolverReduced) * PipeObj(Sg3).rho)



                    'Perform momentum  flux calculate along each branch
                    If PipeIndex = Pi1 Then
                        ' Same floor rule as Pattern 5: a magnitude comparison, with only one of the
                        ' two flows adjusted.
                        If Abs(FlowPipeTee(1)) < EstMinV * Abs(FlowPipeTee(3)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Sg3).rho / PipeObj(Pi1).rho
                            FlowPipeTee(1) = Sign(FlowPipeTee(1)) * D1 * Abs(FlowPipeTee(3) / RhoRatioSg1ToSg3)
                        ElseIf Abs(FlowPipeTee(3)) < EstMinV * Abs(FlowPipeTee(1)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Pi1).rho / PipeObj(Sg3).rho
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(1) / RhoRatioSg1ToSg3)
                        End If
                        Sg1 = PipeObj(Pi1).rho
                        Log1 = FlowPipeTee(1) / (PipeObj(Pi1).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg1)
                    Else
                        If Abs(FlowPipeTee(2)) < EstMinV * Abs(FlowPipeTee(3)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Sg3).rho / PipeObj(Pi2).rho
                            FlowPipeTee(2) = Sign(FlowPipeTee(2)) * D1 * Abs(FlowPipeTee(3) / RhoRatioSg1ToSg3)
                        ElseIf Abs(FlowPipeTee(3)) < EstMinV * Abs(FlowPipeTee(2)) Then
                            D1 = EstMinV
                            RhoRatioSg1ToSg3 = PipeObj(Pi2).rho / PipeObj(Sg3).rho
                            FlowPipeTee(3) = Sign(FlowPipeTee(3)) * D1 * Abs(FlowPipeTee(2) / RhoRatioSg1ToSg3)
                        End If
                        Sg1 = PipeObj(Pi2).rho
                        Log1 = FlowPipeTee(2) / (PipeObj(Pi2).Area(CodeBase.diaChangeEnum.diaSolverReduced) * Sg1)
                    End If

                    If PipeIndex = Pi1 Then
                        ' Identical to Pattern 5 except for the first argument passed to
                        ' MillerTeeBranchFlow.
                        P3 = MillerTeeBranchFlow(3, FlowPipeTee(1) / FlowPipeTee(3))
                    ElseIf PipeIndex = Pi2 Then
                        P3 = MillerTeeBranchFlow(3, FlowPipeTee(2) / FlowPipeTee(3))
                    Else ' Pi3
                        P3 = MillerTeeBranchFlow(3, 1)
                    End If

                    'calculate change in momentum loss Assuming sharp corner miter pipe
                    If Log1 <> 0 Then
                        TeeStraightLoss = P3 * (Log / Log1) ^ 2
                    Else
                        TeeStraightLoss = 0
                    End If
                End If
            End Select 'Pattern
        End If
    End Function
#End Region
End Module
