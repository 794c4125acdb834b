' Part of the SolveMod module. It reads a VSM value off a Voken-Swanson nomograph stored as
' hard-coded tables, by drawing straight lines between scales and reading where they cross. It
' also measures the flow imbalance at a junction. Its main routine walks each isolated leg pipe by
' pipe and assigns a stagnation pressure to each run of pipes flagged ENDPIPE_OF_TRANS_SOLVED.
' That pressure comes either from a junction with a known pressure or from one pipe's reference
' pressure. Everything works on the shared JctObj, PipeObj and SolverLegObj arrays, and duplicate
' reference pressures are reported through a dialog and SolverError.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

#Region "Nomograph Calculation"
  ''' <summary>
  ''' Does up to three chained table lookups. Pipe diameter and particle size each give a point, the
  ''' line through them is read at a fixed scale position, and that reading is converted to VSM.
  ''' When the SG is not 2.65, a second line through an SG-dependent point gives the final reading.
  ''' Returns 0 for any non-positive input.
  ''' </summary>
  Friend Function GetVSMFromNomograph(ByVal LocalPipeDiaMeters As Single, ByVal LocalParticleSize As Single, ByVal LocalParticleSG As Single) As Single

    ' *** GET THE VSM FROM THE VOKEN-SWANSON NOMOGRAPH
    ' local pipe diameter in meters
    ' local particle size in meters

    Dim FunctionReturnValue As Single
    Dim Product As Single
    Dim PProductIndex2 As Single, PProductIndex1 As Single
    Dim VSM As Single
    Dim VSM1 As Single, VSM2 As Single
    Dim PProduct1 As Single, PProduct2 As Single
    Dim PProduct As Single
    Dim Slope As Single
    Dim VSMVariable1 As Single, VSMVariable2 As Single  '2 VSMs at the variable part curve intersections
    Dim VariableProduct As Single, PProductVariable As Single
    ' Every table is filled from index 1, so element 0 is never used. X and Y arrays of the same
    ' table share indices, and the lookups below rely on that pairing.
    Dim Par_SG_X(0 To 36) As Single, Par_SG_Y1(0 To 36) As Integer
    Dim PDia_X(0 To 33) As Single, PS1_Y(0 To 33) As Integer, PS2_Y(0 To 33) As Integer
    Dim VSM_X(0 To 20) As Single, VSM_Y(0 To 20) As Integer
    Dim VSMVariable_X(0 To 32) As Single, VSMVariable_Y1(0 To 32) As Integer
    Dim VSMVariable_Y2(0 To 32) As Integer
    Dim VSMVariable2_Y(0 To 20) As Integer

    ' This guard runs before any table is built or read, so zero or negative input never reaches
    ' the line-slope divisions.
    If LocalPipeDiaMeters <= 0.0 Or LocalParticleSize <= 0.0 Or LocalParticleSG <= 0.0 Then
      Return CSng(0.0)
    End If

    'Hard code X, Y used for Voken-Swanson nomograph:
    'Product Table
    Par_SG_X(1) = 0.1 : Par_SG_Y1(1) = 298
    Par_SG_X(2) = 0.11 : Par_SG_Y1(2) = 570
    Par_SG_X(3) = 0.12 : Par_SG_Y1(3) = 836
    Par_SG_X(4) = 0.13 : Par_SG_Y1(4) = 1066
    Par_SG_X(5) = 0.14 : Par_SG_Y1(5) = 1270
    Par_SG_X(6) = 0.15 : Par_SG_Y1(6) = 1476
    Par_SG_X(7) = 0.16 : Par_SG_Y1(7) = 1608
    Par_SG_X(8) = 0.17 : Par_SG_Y1(8) = 1750
    Par_SG_X(9) = 0.18 : Par_SG_Y1(9) = 1880
    Par_SG_X(10) = 0.19 : Par_SG_Y1(10) = 2004
    Par_SG_X(11) = 0.2 : Par_SG_Y1(11) = 2110
    Par_SG_X(12) = 0.21 : Par_SG_Y1(12) = 2212
    Par_SG_X(13) = 0.22 : Par_SG_Y1(13) = 2304
    Par_SG_X(14) = 0.23 : Par_SG_Y1(14) = 2386
    Par_SG_X(15) = 0.24 : Par_SG_Y1(15) = 2466
    Par_SG_X(16) = 0.25 : Par_SG_Y1(16) = 2540
    Par_SG_X(17) = 0.26 : Par_SG_Y1(17) = 2608
    Par_SG_X(18) = 0.27 : Par_SG_Y1(18) = 2674
    Par_SG_X(19) = 0.28 : Par_SG_Y1(19) = 2734
    Par_SG_X(20) = 0.29 : Par_SG_Y1(20) = 2792
    Par_SG_X(21) = 0.3 : Par_SG_Y1(21) = 2848
    Par_SG_X(22) = 0.32 : Par_SG_Y1(22) = 2940
    Par_SG_X(23) = 0.34 : Par_SG_Y1(23) = 3028
    Par_SG_X(24) = 0.36 : Par_SG_Y1(24) = 3114
    Par_SG_X(25) = 0.38 : Par_SG_Y1(25) = 3182
    Par_SG_X(26) = 0.4 : Par_SG_Y1(26) = 3254
    Par_SG_X(27) = 0.42 : Par_SG_Y1(27) = 3312
    Par_SG_X(28) = 0.44 : Par_SG_Y1(28) = 3370
    Par_SG_X(29) = 0.46 : Par_SG_Y1(29) = 3424
    Par_SG_X(30) = 0.48 : Par_SG_Y1(30) = 3468
    Par_SG_X(31) = 0.5 : Par_SG_Y1(31) = 3516
    Par_SG_X(32) = 0.6 : Par_SG_Y1(32) = 3704
    Par_SG_X(33) = 0.7 : Par_SG_Y1(33) = 3848
    Par_SG_X(34) = 0.8 : Par_SG_Y1(34) = 3958
    Par_SG_X(35) = 0.9 : Par_SG_Y1(35) = 4044
    Par_SG_X(36) = 1.0 : Par_SG_Y1(36) = 4119
    'Pipe Diameter and Particle Size #1
    PDia_X(1) = 0.15 : PS1_Y(1) = 2350 : PS2_Y(1) = 2308
    PDia_X(2) = 0.18 : PS1_Y(2) = 2333 : PS2_Y(2) = 2022
    PDia_X(3) = 0.2 : PS1_Y(3) = 2316 : PS2_Y(3) = 1906
    PDia_X(4) = 0.25 : PS1_Y(4) = 2284 : PS2_Y(4) = 1734
    PDia_X(5) = 0.3 : PS1_Y(5) = 2255 : PS2_Y(5) = 1650
    PDia_X(6) = 0.35 : PS1_Y(6) = 2236 : PS2_Y(6) = 1615
    PDia_X(7) = 0.4 : PS1_Y(7) = 2216 : PS2_Y(7) = 1598
    PDia_X(8) = 0.45 : PS1_Y(8) = 2200 : PS2_Y(8) = 1592
    PDia_X(9) = 0.5 : PS1_Y(9) = 2183 : PS2_Y(9) = 1590
    PDia_X(10) = 0.55 : PS1_Y(10) = 2167 : PS2_Y(10) = 1595
    PDia_X(11) = 0.6 : PS1_Y(11) = 2156 : PS2_Y(11) = 1604
    PDia_X(12) = 0.65 : PS1_Y(12) = 2144 : PS2_Y(12) = 1616
    PDia_X(13) = 0.7 : PS1_Y(13) = 2133 : PS2_Y(13) = 1627
    PDia_X(14) = 0.75 : PS1_Y(14) = 2124 : PS2_Y(14) = 1638
    PDia_X(15) = 0.8 : PS1_Y(15) = 2114 : PS2_Y(15) = 1651
    PDia_X(16) = 0.85 : PS1_Y(16) = 2105 : PS2_Y(16) = 1665
    PDia_X(17) = 0.9 : PS1_Y(17) = 2096 : PS2_Y(17) = 1677
    PDia_X(18) = 0.95 : PS1_Y(18) = 2084 : PS2_Y(18) = 1694
    PDia_X(19) = 1.0 : PS1_Y(19) = 2069 : PS2_Y(19) = 1716
    PDia_X(20) = 1.5 : PS1_Y(20) = 2013 : PS2_Y(20) = 1810
    PDia_X(21) = 2.0 : PS1_Y(21) = 1966 : PS2_Y(21) = 1889
    PDia_X(22) = 2.5 : PS1_Y(22) = 1936 : PS2_Y(22) = 1936
    PDia_X(23) = 3.0 : PS1_Y(23) = 1903 : PS2_Y(23) = 1990
    PDia_X(24) = 3.5 : PS1_Y(24) = 1878 : PS2_Y(24) = 2033
    PDia_X(25) = 4.0 : PS1_Y(25) = 1854 : PS2_Y(25) = 2072
    PDia_X(26) = 4.5 : PS1_Y(26) = 1835 : PS2_Y(26) = 2105
    PDia_X(27) = 5.0 : PS1_Y(27) = 1817 : PS2_Y(27) = 2134
    PDia_X(28) = 7.5 : PS1_Y(28) = 1739 : PS2_Y(28) = 2262
    PDia_X(29) = 10.0 : PS1_Y(29) = 1676 : PS2_Y(29) = 2366
    PDia_X(30) = 15.0 : PS1_Y(30) = 1601 : PS2_Y(30) = 2489
    PDia_X(31) = 20.0 : PS1_Y(31) = 1545 : PS2_Y(31) = 2584
    PDia_X(32) = 25.0 : PS1_Y(32) = 1494 : PS2_Y(32) = 2666
    PDia_X(33) = 30.0 : PS1_Y(33) = 1450 : PS2_Y(33) = 2739
    'VSM Table
    VSM_X(1) = 10 : VSM_Y(1) = 298
    VSM_X(2) = 9 : VSM_Y(2) = 342
    VSM_X(3) = 8 : VSM_Y(3) = 400
    VSM_X(4) = 7 : VSM_Y(4) = 482
    VSM_X(5) = 6 : VSM_Y(5) = 588
    VSM_X(6) = 5 : VSM_Y(6) = 738
    VSM_X(7) = 4 : VSM_Y(7) = 962
    VSM_X(8) = 3.5 : VSM_Y(8) = 1130
    VSM_X(9) = 3 : VSM_Y(9) = 1342
    VSM_X(10) = 2.5 : VSM_Y(10) = 1644
    VSM_X(11) = 2.0 : VSM_Y(11) = 2094
    VSM_X(12) = 1.9 : VSM_Y(12) = 2214
    VSM_X(13) = 1.8 : VSM_Y(13) = 2344
    VSM_X(14) = 1.7 : VSM_Y(14) = 2492
    VSM_X(15) = 1.6 : VSM_Y(15) = 2658
    VSM_X(16) = 1.5 : VSM_Y(16) = 2848
    VSM_X(17) = 1.4 : VSM_Y(17) = 3060
    VSM_X(18) = 1.3 : VSM_Y(18) = 3312
    VSM_X(19) = 1.2 : VSM_Y(19) = 3602
    VSM_X(20) = 1.1 : VSM_Y(20) = 3944
    'VSM Table Variable Part
    VSMVariable_X(1) = 1.1 : VSMVariable_Y1(1) = 804 : VSMVariable_Y2(1) = 677
    VSMVariable_X(2) = 1.15 : VSMVariable_Y1(2) = 884 : VSMVariable_Y2(2) = 815
    VSMVariable_X(3) = 1.2 : VSMVariable_Y1(3) = 982 : VSMVariable_Y2(3) = 987
    VSMVariable_X(4) = 1.25 : VSMVariable_Y1(4) = 1032 : VSMVariable_Y2(4) = 1076
    VSMVariable_X(5) = 1.3 : VSMVariable_Y1(5) = 1089 : VSMVariable_Y2(5) = 1174
    VSMVariable_X(6) = 1.4 : VSMVariable_Y1(6) = 1175 : VSMVariable_Y2(6) = 1326
    VSMVariable_X(7) = 1.5 : VSMVariable_Y1(7) = 1251 : VSMVariable_Y2(7) = 1459
    VSMVariable_X(8) = 1.6 : VSMVariable_Y1(8) = 1314 : VSMVariable_Y2(8) = 1568
    VSMVariable_X(9) = 1.7 : VSMVariable_Y1(9) = 1368 : VSMVariable_Y2(9) = 1664
    VSMVariable_X(10) = 1.8 : VSMVariable_Y1(10) = 1414 : VSMVariable_Y2(10) = 1747
    VSMVariable_X(11) = 1.9 : VSMVariable_Y1(11) = 1453 : VSMVariable_Y2(11) = 1813
    VSMVariable_X(12) = 2.0 : VSMVariable_Y1(12) = 1493 : VSMVariable_Y2(12) = 1886
    VSMVariable_X(13) = 2.1 : VSMVariable_Y1(13) = 1530 : VSMVariable_Y2(13) = 1949
    VSMVariable_X(14) = 2.2 : VSMVariable_Y1(14) = 1558 : VSMVariable_Y2(14) = 1999
    VSMVariable_X(15) = 2.3 : VSMVariable_Y1(15) = 1590 : VSMVariable_Y2(15) = 2054
    VSMVariable_X(16) = 2.4 : VSMVariable_Y1(16) = 1617 : VSMVariable_Y2(16) = 2103
    VSMVariable_X(17) = 2.5 : VSMVariable_Y1(17) = 1643 : VSMVariable_Y2(17) = 2146
    VSMVariable_X(18) = 2.65 : VSMVariable_Y1(18) = 1677 : VSMVariable_Y2(18) = 2209
    VSMVariable_X(19) = 2.8 : VSMVariable_Y1(19) = 1710 : VSMVariable_Y2(19) = 2267
    VSMVariable_X(20) = 3.0 : VSMVariable_Y1(20) = 1750 : VSMVariable_Y2(20) = 2338
    VSMVariable_X(21) = 3.5 : VSMVariable_Y1(21) = 1828 : VSMVariable_Y2(21) = 2476
    VSMVariable_X(22) = 4.0 : VSMVariable_Y1(22) = 1899 : VSMVariable_Y2(22) = 2597
    VSMVariable_X(23) = 4.5 : VSMVariable_Y1(23) = 1954 : VSMVariable_Y2(23) = 2692
    VSMVariable_X(24) = 5.0 : VSMVariable_Y1(24) = 2001 : VSMVariable_Y2(24) = 2774
    VSMVariable_X(25) = 6.0 : VSMVariable_Y1(25) = 2077 : VSMVariable_Y2(25) = 2906
    VSMVariable_X(26) = 7.0 : VSMVariable_Y1(26) = 2139 : VSMVariable_Y2(26) = 3014
    VSMVariable_X(27) = 8.0 : VSMVariable_Y1(27) = 2187 : VSMVariable_Y2(27) = 3099
    VSMVariable_X(28) = 9.0 : VSMVariable_Y1(28) = 2232 : VSMVariable_Y2(28) = 3178
    VSMVariable_X(29) = 10.0 : VSMVariable_Y1(29) = 2269 : VSMVariable_Y2(29) = 3242
    VSMVariable_X(30) = 12.0 : VSMVariable_Y1(30) = 2324 : VSMVariable_Y2(30) = 3341
    VSMVariable_X(31) = 16.0 : VSMVariable_Y1(31) = 2411 : VSMVariable_Y2(31) = 3493
    VSMVariable_X(32) = 20.0 : VSMVariable_Y1(32) = 2470 : VSMVariable_Y2(32) = 3600
    'VSM Table Variable Part 2
    VSMVariable2_Y(1) = 4119
    VSMVariable2_Y(2) = 4075
    VSMVariable2_Y(3) = 4017
    VSMVariable2_Y(4) = 3935
    VSMVariable2_Y(5) = 3829
    VSMVariable2_Y(6) = 3679
    VSMVariable2_Y(7) = 3455
    VSMVariable2_Y(8) = 3287
    VSMVariable2_Y(9) = 3075
    VSMVariable2_Y(10) = 2773
    VSMVariable2_Y(11) = 2323
    VSMVariable2_Y(12) = 2203
    VSMVariable2_Y(13) = 2073
    VSMVariable2_Y(14) = 1925
    VSMVariable2_Y(15) = 1759
    VSMVariable2_Y(16) = 1569
    VSMVariable2_Y(17) = 1357
    VSMVariable2_Y(18) = 1105
    VSMVariable2_Y(19) = 815
    VSMVariable2_Y(20) = 473

    'Interpolate along the X scale for each of the variable diagrams:
    'PProduct index 1 and 2 are below and above for the Product Table:
    PProductIndex2 = FindIndexJustAfterSingle(LocalPipeDiaMeters, Par_SG_X, 36, False)
    ' An index of 1 is moved to 2 so that the bracketing pair is at least (1, 2) and index 0 is
    ' never read. The same bump follows every lookup in this function.
    If PProductIndex2 = 1 Then PProductIndex2 = 2
    PProductIndex1 = PProductIndex2 - 1
    ' The line's first point always sits at scale position 326. That constant comes back below for
    ' the SG line.
    VSM1 = CSng(326.0)
    ' The pipe diameter is looked up on the Par_SG_X scale, and its Y at that X becomes the second
    ' coordinate of the line's first point.
    VSM2 = CSng(Interpolate_Y(LocalPipeDiaMeters, Par_SG_X(PProductIndex1), Par_SG_X(PProductIndex2), Par_SG_Y1(PProductIndex1), Par_SG_Y1(PProductIndex2)))
    PProductIndex2 = FindIndexJustAfterSingle(LocalParticleSize, PDia_X, 33, False)
    If PProductIndex2 = 1 Then PProductIndex2 = 2
    PProductIndex1 = PProductIndex2 - 1
    ' The particle size is read on PDia_X against two curves. PS1 gives the X and PS2 gives the Y
    ' of the line's second point.
    PProduct1 = CSng(Interpolate_Y(LocalParticleSize, PDia_X(PProductIndex1), PDia_X(PProductIndex2), PS1_Y(PProductIndex1), PS1_Y(PProductIndex2)))
    PProduct2 = CSng(Interpolate_Y(LocalParticleSize, PDia_X(PProductIndex1), PDia_X(PProductIndex2), PS2_Y(PProductIndex1), PS2_Y(PProductIndex2)))
    ' The line runs from (326, VSM2) to (PProduct1, PProduct2) and is read at 3027. Example: with
    ' VSM2 = 2110, PProduct1 = 2316 and PProduct2 = 1906, Slope = -204/1990 ≈ -0.1025, so Product
    ' ≈ 2110 - 0.1025 × 2701 ≈ 1833.
    Slope = (PProduct2 - VSM2) / (PProduct1 - VSM1)
    PProduct = 3027.0
    'Note - 10 X 3027 = 30270
    Product = Slope * (PProduct - VSM1) + VSM2
    ' VSM_Y rises as VSM_X falls, so Product is used as the input coordinate here. In the example,
    ' 1833 falls between VSM_Y(10) = 1644 and VSM_Y(11) = 2094, so VSM is read between 2.5 and
    ' 2.0.
    PProductIndex2 = FindIndexJustAfterInteger(Product, VSM_Y, 20, False)
    If PProductIndex2 = 1 Then PProductIndex2 = 2
    PProductIndex1 = PProductIndex2 - 1
    VSM = CSng(Interpolate_Y(Product, VSM_Y(PProductIndex1), VSM_Y(PProductIndex2), VSM_X(PProductIndex1), VSM_X(PProductIndex2)))
    ' For an SG at or near 2.65, the first reading is the answer and the SG tables are skipped.
    If NearRealNumbers(LocalParticleSG, 2.65, 0.99999) Then
      FunctionReturnValue = VSM
    Else
      'Particle SG variable line:
      'PProduct index 1 and 2 are below and above:
      PProductIndex2 = FindIndexJustAfterSingle(LocalParticleSG, VSMVariable_X, 32, False)
      If PProductIndex2 = 1 Then PProductIndex2 = 2
      PProductIndex1 = PProductIndex2 - 1
      ' At the given SG, the two variable-part curves supply the X and Y of the SG line's far
      ' point.
      VSMVariable1 = CSng(Interpolate_Y(LocalParticleSG, VSMVariable_X(PProductIndex1), VSMVariable_X(PProductIndex2), VSMVariable_Y1(PProductIndex1), VSMVariable_Y1(PProductIndex2)))
      VSMVariable2 = CSng(Interpolate_Y(LocalParticleSG, VSMVariable_X(PProductIndex1), VSMVariable_X(PProductIndex2), VSMVariable_Y2(PProductIndex1), VSMVariable_Y2(PProductIndex2)))
      ' The second line runs from (326, Product) to (VSMVariable1, VSMVariable2) and is also read
      ' at 3027, the same way as the first line.
      Slope = (VSMVariable2 - Product) / (VSMVariable1 - 326.0F)
      PProductVariable = 3027.0
      VariableProduct = Slope * (PProductVariable - 326.0F) + Product
      ' VSMVariable2_Y falls from 4119 to 473, unlike VSM_Y, so the lookup is called with True
      ' here.
      PProductIndex2 = FindIndexJustAfterInteger(VariableProduct, VSMVariable2_Y, 20, True)
      If PProductIndex2 = 1 Then PProductIndex2 = 2
      PProductIndex1 = PProductIndex2 - 1
      ' VSMVariable2_Y has one entry for each VSM_X entry (20 each), so the bracket found in
      ' VSMVariable2_Y indexes VSM_X directly for the result.
      FunctionReturnValue = CSng(Interpolate_Y(VariableProduct, VSMVariable2_Y(PProductIndex1), VSMVariable2_Y(PProductIndex2), VSM_X(PProductIndex1), VSM_X(PProductIndex2)))
    End If
    Return FunctionReturnValue
  End Function

#End Region

#Region "Energy And Pressure Calculation"
  ''' <summary>
  ''' Returns the size of the flow imbalance over all legs listed at the junction, so 0 means inflow
  ''' equals outflow. JctIndex is only read.
  ''' </summary>
  Private Function SumFlowAtJct(ByRef JctIndex As Integer) As Single

    Dim LegSigned As Integer, LegIndex As Integer
    Dim NetFlow As Single
    Dim JctNumLegs As Integer, JctLegCnt As Integer

    'need to sum the flow at each region.

    NetFlow = 0.0
    JctNumLegs = JctObj(JctIndex).NumLegsAtJct
    For JctLegCnt = 1 To JctNumLegs
      ' The sign of each stored leg number gives that leg's orientation at this junction, and the
      ' absolute value is its index in SolverLegObj.
      LegSigned = JctObj(JctIndex).LegsAtJctSigned(JctLegCnt)
      LegIndex = Math.Abs(LegSigned)
      With SolverLegObj(LegIndex)
        ' A leg counts as incoming when its orientation sign matches the sign of its flow.
        ' Example: legs +3 and -4, both with FlowLeg 5, give +5 - 5 = 0.
        If Math.Sign(LegSigned) = Math.Sign(.FlowLeg) Then
          NetFlow = NetFlow + Math.Abs(.FlowLeg)     'incoming
        Else
          NetFlow = NetFlow - Math.Abs(.FlowLeg)     'outgoing
        End If
      End With
    Next JctLegCnt
    ' Only the magnitude is returned, so a caller cannot tell a surplus from a deficit.
    Return Math.Abs(NetFlow)
  End Function

  ''' <summary>
  ''' Repeatedly walks each listed isolated leg from its first junction toward its last. It gathers
  ''' consecutive ENDPIPE_OF_TRANS_SOLVED pipes into a run, picks one starting pressure for the run
  ''' and hands the run to SetIsolatedPipeRunPressure. Pipes whose reference pressures cannot be
  ''' used are collected and reported once at the end.
  ''' </summary>
  Private Sub UpdateIsolatedRefPressures(ByVal NumIsolatedLegs As Integer, ByRef IsolatedLegList() As Integer)

    ' *** GO FIND THE PRESSURE REFERENCES TO SET THE PRESSURE, JCT BY JCT AND PIPE BY PIPE

    Dim LegIndex As Integer, LegStartJctIndex As Integer
    Dim EvalPipe As Integer, EvalJct As Integer, NextJct As Integer
    Dim JctStagStartPressureStag As Double
    Dim SPipeIndex As Integer
    Dim ItemNum As Integer, Item As Integer
    Dim StagEndPipeNum As Integer   'tracks ends of the stagnation regions
    Dim JctArrData() As String
    Dim StartStagType As Integer
    Dim PressType As Integer
    Dim ArrayCnt As Integer, FoundInArray As Integer
    Dim PipeWithRefPressArray() As Integer
    Dim PipeDuplicates As Integer   'number of potential duplicate pressure references
    Dim StartStagHere As Integer
    Dim LocalPipeIndex As Integer
    Dim NewEvalPoint As Integer
    Dim PAMBJ As Single

    PipeDuplicates = 0

    ' Starting at -1 forces the first pass. Every applied run resets it to -1, so sweeps repeat
    ' until a whole pass applies nothing.
    NewEvalPoint = -1
    Do Until NewEvalPoint = 0
      NewEvalPoint = 0
      For ItemNum = 1 To NumIsolatedLegs
        LegIndex = IsolatedLegList(ItemNum)
        EvalJct = SolverLegObj(LegIndex).FirstJctIndex
        ' Item is the 1-based position of EvalPipe in the leg. SPipeIndex, StagEndPipeNum and
        ' StartStagType hold such positions, and 0 means that none is set.
        EvalPipe = SolverLegObj(LegIndex).PipeIndex(1)
        Item = 1
        ' The walk over this leg ends when it reaches this junction.
        LegStartJctIndex = SolverLegObj(LegIndex).LastJctIndex
        ' A known first junction next to a flagged first pipe opens a run at position 1. The run
        ' already has its pressure: the junction's stagnation pressure, corrected for elevation
        ' when the junction keeps per-pipe elevations.
        If JctObj(EvalJct).SolutionStatus = SolveMod.SolverSolutionStatus.KNOWN And PipeObj(EvalPipe).SolutionStatus = SolveMod.SolverSolutionStatus.ENDPIPE_OF_TRANS_SOLVED Then
          SPipeIndex = 1
          StagEndPipeNum = 1
          StartStagType = Item
          PressType = FindPipeEndpoint(EvalPipe, EvalJct)
          If JctObj(EvalJct).SpecificJunctionType.JctHasPipeValues Then
            ' The stagnation pressure is shifted by HToP times the drop from the junction
            ' elevation to this pipe's connection elevation.
            JctStagStartPressureStag = JctObj(EvalJct).OutputPressureStag + (HToP(EvalPipe, G, True, False) * (JctObj(EvalJct).JctElevation(1) - JctObj(EvalJct).PipeElevationFeet(PipeObj(EvalPipe).Number)))
          Else
            JctStagStartPressureStag = JctObj(EvalJct).OutputPressureStag
          End If
        Else
          ' Otherwise no run is open when the walk starts.
          SPipeIndex = 0
          StagEndPipeNum = 0
          StartStagType = 0
        End If
        Do
          If PipeObj(EvalPipe).SolutionStatus = SolveMod.SolverSolutionStatus.ENDPIPE_OF_TRANS_SOLVED Then   'a special solution status for isolated legs
            If SPipeIndex = 0 Then SPipeIndex = Item   'stagnation was earlier defined as no flow - but island legs have flow
            StagEndPipeNum = Item
            ' Only a pipe whose reference pressure has units can supply the run's pressure. The
            ' first such pipe wins and fixes StartStagType and PressType.
            If UnitsExist(PipeObj(EvalPipe).ReferencePressureUnits) Then
              If StartStagType = 0 Then  'first occurrence of a pressure
                StartStagType = Item
                ' Type 0 multiplies the value by a unit factor to feet and then by the pipe's
                ' HToP. Any other type converts to psia using the local ambient pressure.
                If PipeObj(EvalPipe).ReferencePressureType = 0 Then
                  JctStagStartPressureStag = PipeObj(EvalPipe).ReferencePressure * Convert_To_Feet(PipeObj(EvalPipe).ReferencePressureUnits) * PipeObj(EvalPipe).HToP
                Else
                  PAMBJ = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, EvalPipe, PipeObj(EvalPipe).ReferencePressureLocation, 0.0F, 0)
                  JctStagStartPressureStag = ConvertPressure(PipeObj(EvalPipe).ReferencePressure, PipeObj(EvalPipe).ReferencePressureUnits, "psia", PAMBJ)
                End If
                PressType = PipeObj(EvalPipe).ReferencePressureLocation    'upstream or downstream
              Else   'there are two pressures
                ' A second reference inside the same run is recorded instead of used. The list
                ' keeps each pipe once, so later sweeps over the same leg do not add it again.
                FoundInArray = 0
                For ArrayCnt = 1 To PipeDuplicates
                  If PipeWithRefPressArray(ArrayCnt) = EvalPipe Then FoundInArray = ArrayCnt : Exit For
                Next ArrayCnt
                If FoundInArray = 0 Then  'this is a duplicate pressure reference
                  PipeDuplicates = PipeDuplicates + 1
                  ReDim Preserve PipeWithRefPressArray(PipeDuplicates)
                  PipeWithRefPressArray(PipeDuplicates) = EvalPipe
                End If
              End If
            End If
          ElseIf SPipeIndex > 0 Then
            ' The run ends at an unflagged pipe and is applied only if a starting pressure was
            ' found. The run state is then cleared either way.
            If StartStagType > 0 Then
              SetIsolatedPipeRunPressure(JctStagStartPressureStag, LegIndex, StartStagType, PressType, SPipeIndex, StagEndPipeNum)
              NewEvalPoint = -1   'set a new evaluation point
            End If
            SPipeIndex = 0 : StagEndPipeNum = 0 : StartStagType = 0
          End If
          '****** handle stagnation regions within pipes of a trans isolated leg ******
          NextJct = PipeObj(EvalPipe).GetOtherJctIndex(EvalJct)
          ' A junction that flow cannot pass through ends the run at the current pipe.
          If Not CanFlowGoThroughJct(NextJct) Then
            'stagnation ends at a junction
            If StartStagType > 0 Then
              SetIsolatedPipeRunPressure(JctStagStartPressureStag, LegIndex, StartStagType, PressType, SPipeIndex, StagEndPipeNum)
              NewEvalPoint = -1
            End If
            SPipeIndex = 0 : StagEndPipeNum = 0 : StartStagType = 0
          ElseIf SPipeIndex > 0 Then
            'a stagnation start has already been detected in a previous junction
            StartStagHere = False
            ' An open run meets a solved junction when the next junction is KNOWN, or is a solved
            ' leg start or end whose first or second pipe is this one.
            If JctObj(NextJct).SolutionStatus = SolveMod.SolverSolutionStatus.KNOWN Then
              StartStagHere = True
            ElseIf JctObj(NextJct).SolutionStatus = SolveMod.SolverSolutionStatus.LEG_START_JCT_SOLVED And JctObj(NextJct).PipeIndex(1) = EvalPipe Then
              StartStagHere = True
            ElseIf JctObj(NextJct).SolutionStatus = SolveMod.SolverSolutionStatus.LEG_END_JCT_SOLVED And JctObj(NextJct).PipeIndex(2) = EvalPipe Then
              StartStagHere = True
            End If
            If StartStagHere Then
              ' That junction's pressure replaces any reference pressure already chosen for the
              ' run. The pipe that gave the replaced reference is therefore added to the duplicate
              ' list.
              If StartStagType > 0 Then
                FoundInArray = 0
                LocalPipeIndex = SolverLegObj(LegIndex).PipeIndex(StartStagType)
                For ArrayCnt = 1 To PipeDuplicates
                  If PipeWithRefPressArray(ArrayCnt) = LocalPipeIndex Then FoundInArray = ArrayCnt : Exit For
                Next ArrayCnt
                If FoundInArray = 0 Then  'this is a duplicate pressure reference
                  PipeDuplicates = PipeDuplicates + 1
                  ReDim Preserve PipeWithRefPressArray(PipeDuplicates)
                  PipeWithRefPressArray(PipeDuplicates) = LocalPipeIndex
                End If
              End If
              ' The run's pressure now comes from the junction at the current pipe's far end,
              ' corrected for elevation as at the leg start.
              StartStagType = Item
              'calc pressure at junction
              PressType = FindPipeEndpoint(EvalPipe, NextJct)
              If JctObj(NextJct).SpecificJunctionType.JctHasPipeValues Then
                JctStagStartPressureStag = JctObj(NextJct).OutputPressureStag + (HToP(EvalPipe, G, True, False) * (JctObj(NextJct).JctElevation(1) - JctObj(NextJct).PipeElevationFeet(PipeObj(EvalPipe).Number)))
              Else
                JctStagStartPressureStag = JctObj(NextJct).OutputPressureStag
              End If
              SetIsolatedPipeRunPressure(JctStagStartPressureStag, LegIndex, StartStagType, PressType, SPipeIndex, StagEndPipeNum)
              NewEvalPoint = -1
              SPipeIndex = 0 : StagEndPipeNum = 0 : StartStagType = 0
            End If
          End If
          EvalJct = NextJct
          If Not (NextJct = LegStartJctIndex) Then  'calc the next pipe in the leg
            ' At a two-pipe junction the walk continues through the other pipe.
            If JctObj(NextJct).NumberOfPipes = 2 Then
              If JctObj(NextJct).PipeIndex(1) = EvalPipe Then
                EvalPipe = JctObj(NextJct).PipeIndex(2)
              Else
                EvalPipe = JctObj(NextJct).PipeIndex(1)
              End If
            Else  'this is an isolated leg if end and is trans if jct
              ' At any other junction the walk continues only through a different pipe that
              ' belongs to this leg. If none is found, EvalPipe stays 0 and the walk ends.
              LocalPipeIndex = EvalPipe
              EvalPipe = 0
              With JctObj(NextJct)
                For ArrayCnt = 1 To .NumberOfPipes
                  If .PipeIndex(ArrayCnt) <> LocalPipeIndex Then
                    If PipeObj(.PipeIndex(ArrayCnt)).PipeInWhichLeg = LegIndex Then
                      EvalPipe = .PipeIndex(ArrayCnt)
                      Exit For
                    End If
                  End If
                Next ArrayCnt
              End With
            End If
          ElseIf StartStagType > 0 Then
            ' Reaching the leg's last junction closes any run that still has a pressure.
            SetIsolatedPipeRunPressure(JctStagStartPressureStag, LegIndex, StartStagType, PressType, SPipeIndex, StagEndPipeNum)
            NewEvalPoint = -1
            SPipeIndex = 0 : StagEndPipeNum = 0 : StartStagType = 0
          End If
          Item = Item + 1
        Loop Until NextJct = LegStartJctIndex Or EvalPipe = 0
      Next ItemNum
    Loop

    ' Message layout for N duplicates: ReDim to N + 5, header lines at 1 to 3, one line per pipe
    ' at 4 to N + 3, a blank at N + 4 and the closing request at N + 5. Element 0 is unused. For
    ' example, N = 2 fills indices 1 to 7.
    If PipeDuplicates > 0 Then
      Dim Offset As Integer = 3
      Dim SecondOffset As Integer = 2
      ReDim JctArrData(PipeDuplicates + Offset + SecondOffset)
      JctArrData(1) = "Only one pressure may be specified in a stagnant region."
      JctArrData(2) = "The following pipe(s) specify duplicate stagnant region pressures and will be ignored:"
      JctArrData(3) = ""
      For ArrayCnt = 1 To PipeDuplicates
        ' A location of 1 is labelled upstream, and every other value is labelled downstream.
        If PipeObj(PipeWithRefPressArray(ArrayCnt)).ReferencePressureLocation = 1 Then 'upstream
          JctArrData(ArrayCnt + Offset) = PipeObj(PipeWithRefPressArray(ArrayCnt)).NumberAndName(True, 1, True) + " - Pressure specified = " & PipeObj(PipeWithRefPressArray(ArrayCnt)).ReferencePressure & " " & PipeObj(PipeWithRefPressArray(ArrayCnt)).ReferencePressureUnits & " (upstream)"
        Else 'downstream
          JctArrData(ArrayCnt + Offset) = PipeObj(PipeWithRefPressArray(ArrayCnt)).NumberAndName(True, 1, True) + " - Pressure specified = " & PipeObj(PipeWithRefPressArray(ArrayCnt)).ReferencePressure & " " & PipeObj(PipeWithRefPressArray(ArrayCnt)).ReferencePressureUnits & " (downstream)"
        End If
      Next ArrayCnt
      JctArrData(PipeDuplicates + Offset + 1) = ""
      JctArrData(PipeDuplicates + Offset + 2) = "Please remove the duplicate stagnant region pressure(s) from the respective pipe(s)."
      Dim ErrForm As New General_Info_Form
      With ErrForm
        .Text = "Duplicate Stagnant Region Pressures"
        .LBL_Header.Text = ""
        .ShowDataWithArray(0, 0, JctArrData, PipeDuplicates + Offset + SecondOffset, True, True)
      End With
      ' The dialog is modal, so the solver waits for the user before SolverError is set.
      ErrForm.ShowDialog()
      ErrForm.Dispose()
      ' Setting DUPLICATE_REF_PRESSURES is this routine's only error signal. Runs applied earlier
      ' in the sweep are not undone.
      SolverError = SolveMod.SolverErrorEnum.DUPLICATE_REF_PRESSURES
    End If

  End Sub

#End Region

End Module
