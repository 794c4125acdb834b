Option Strict Off
Option Explicit On

Partial Module SolveMod

    ' Everything in this part is common to the two Solve procedures: LoopSolve and NewtonSolve



    '*****************************************************************************************************************
    '******** Principal subprograms and calling structure for the steady-state energy and hydraulic solvers ******
    '*****************************************************************************************************************
    '                                              LoopSolve or NewtonSolve
    '                                              (Called from EngrUnits)
    '                              ___________________|_________________________________
    '                              |              |              |                       |
    '                           SetTees       SetDefaults      LoopFlow             CumulatePressures  ' added 2/2/96
    '                              |                                                     |
    '                                                                                 FillTotalHeads <--------------
    '                              |                                                     |              |         |
    '                           LoopUpdate                                             FillPresHds -----------------
    '                              |                                                                    |  ?          |
    '                          UpdateBalance                                                          Old code  |  New code      
    '                              |                                                                            |          |
    '                          UpdateTees                                                               Fill_Pd2Head-----
    '                                                                                                           |
    '                                                                                                 Calculate_Pressure[3]  ' new code - at end of AdrData
    '                                                                                                           |
    '                                                                                                 SwitchEngrUnits[3]
    '
    '                                                                                                     [Old code at end of AdrData]
    '                                                                                                     ALL HEADLOSS CALCULATIONS FROM "HEATLOSS"
    '*****************************************************************************************************************


    '**********************************************************************************************************
    ' Set Welch and Forest Flow values (WFFlags) based on pressures
    ' Set system attributes (Flag_HydSystem) and global default pressures for system
    ' Generalized pressure jump pointers to hydraulic grade line for all nodes
    '**********************************************************************************************************
    Private Sub CheckPressures(ByRef PConvergenceFlag As Boolean, ByRef PIterations As Integer,
                               ByRef THIterations As Integer, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True, Optional ByRef CheckType As Integer = 0)
        ' Pconvergence flag reflects a significant change in pressure
        ' UpdateIterations - optional

    End Sub
    '+++++++++++++ Section 6: Hydraulic network and steady-state loop equations  +++++++++++++++++++++++++++++++
    Friend Sub ReduceEquations()

    End Sub

    ''' <summary>
    ''' Writes the solver matrix to the clipboard as tab-separated text. Each row holds NEQNS
    ''' coefficients, a "|" column, then that row's right-hand value. DF and FVctr are read from
    ''' index 1 to NEQNS.
    ''' </summary>
    Private Sub DbgPrintMatrix(ByRef DF(,) As Double, ByRef FVctr() As Double, Optional ByRef SepChar As String = "" & vbTab)
        ' Used only if in DUT mode and Stop is inserted to audit solver input.  Clipboard cannot be read in EXE.

        If EXE_Mode Then Exit Sub

        Dim TstStr As String
        Dim i, j As Integer

        TstStr = ""
        For i = 1 To NEQNS
            For j = 1 To NEQNS
                ' Scientific format keeps the columns a similar width. For example, 1234.5 becomes
                ' "1.235E+03".
                TstStr = TstStr & Format(DF(i, j), "0.000E+00") & SepChar
            Next j
            ' vbCr ends each matrix row so a pasted copy keeps one equation per line.
            TstStr = TstStr & "|" & SepChar & Format(FVctr(i), "0.000E+00") & vbCr
        Next i

        ' Clearing first means no earlier clipboard data is left beside the text.
        My.Computer.Clipboard.Clear()
        My.Computer.Clipboard.SetText(TstStr)

    End Sub


    Friend Sub SortOutputByTag()

        ' Moved here from EngrUnits because it is part of the solution protocol, not the English unit translation.

        ' November 8, 2022 Bugfix:  MaxPipes incorrectly sized for pipes alone - real cause for sort failure

        ReDim PipeIndexFromRow(MaxPipeIndex)    ' Move initialization here to allow caller to delete existing pressures 
        ' ReDim drops any earlier contents, so both maps are rebuilt from scratch on every call.
        ReDim JctIndexFromRow(MaxJctIndex)
        ' Set up arrays and sort to list pipe and friction factor outputs by pipe number.  Moved here from EngrUnits because it 
        ' is part of the solution protocol, not the English unit translation.
        ' The result is a pointer giving the row in EngrData for each level in the arrays
        ReDim PipeTagArray(MaxPipeIndex)
        ReDim JctTagArray(MaxJctIndex)

        ' Objects are stored from index 1, so element 0 of each array stays unused.
        For i As Integer = 1 To MaxPipeIndex
            PipeTagArray(i) = PipeObj(i).Number
            ' Starting with identity values lets the sort carry each object's own index along with
            ' its tag. If tags 30, 10, 20 are ordered as 10, 20, 30, this array becomes 2, 3, 1.
            PipeIndexFromRow(i) = i   ' used to sort by array index
        Next
        ' The tag array and the index array are passed together with the same count, so both are
        ' reordered in step.
        Sort_Integer_Array_With_IntegerData(PipeTagArray, PipeIndexFromRow, MaxPipeIndex, False)   ' sort by tag number

        ' Junctions follow the same scheme as pipes, giving the output pressure list its tag
        ' order.
        For i As Integer = 1 To MaxJctIndex
            JctTagArray(i) = JctObj(i).Number
            JctIndexFromRow(i) = i  ' used to sort by array index
        Next
        Sort_Integer_Array_With_IntegerData(JctTagArray, JctIndexFromRow, MaxJctIndex, False) ' sort by tag number

    End Sub


End Module
