' Builds and maintains the output parameter lists. It relabels slurry parameters to match the
' slurry type and resets display units that do not fit a parameter's unit family. It also fills
' list and combo controls with the parameters chosen for display, and writes grids, trees and
' lists to files. The module-level parameter arrays and the display-order arrays in OutputData are
' read here and, in the unit check and slurry relabelling, modified in place. The export routines
' write through VB file numbers, so the caller must open the file before calling them and close it
' afterwards.
Option Strict Off
Option Explicit On

Imports CodeBase.ComponentData
Imports CodeBase.CurveFunctions
Imports CodeBase.UnitsDeclarations

Partial Module Output_Mod

    ''' <summary>
    ''' Writes the parameter tables to OutputParameters.txt, resolved against the current working
    ''' directory. The StreamWriter constructor used here overwrites any existing file rather than
    ''' appending, and the text is flushed to disk at the Close call.
    ''' </summary>
    Private Sub PrintParametersToFile()
        'Used for internal testing purposes

        Dim f1 As New System.IO.StreamWriter("OutputParameters.txt")
        Dim i As Integer 'loop
        Dim OutputObjTemp As OutputParameter
        Dim OutputObj As OutputParameter()

        ' Groups are written in the order of this array literal. A group that is Nothing still
        ' produces its separator line, so there is one separator for every group listed.
        For Each OutputObj In {PipeOutputParams, JctOutputParams, PipeInternalParams, PipeOptOutputParams, PumpSumOutputParams, ValveSumOutputParams, HexSumOutputParams, TankSumOutputParams, CostReportOutputParams, PipeHTOutputParams, SlurryOutputParams, ForceSumOutputParams}

            f1.WriteLine("====================")

            If OutputObj IsNot Nothing Then
                For Each OutputObjTemp In OutputObj
                    ' Each parameter becomes one tab-separated line holding control name,
                    ' description and VRText; slots holding Nothing are skipped without leaving a
                    ' blank line.
                    If OutputObjTemp IsNot Nothing Then f1.WriteLine(OutputObjTemp.OutputCtrlName & vbTab & OutputObjTemp.Description & vbTab & OutputObjTemp.VRText)
                Next
            End If
        Next

        f1.Close()

    End Sub

    ''' <summary>
    ''' Relabels fixed slots of the passed array to match SystemData.SlurryType. The simple type
    ''' names the carrier with a w subscript (Iw, Sw); every other type uses f (If, Sf). The array
    ''' must reach at least index 47, because slots 7, 36, 37 and 44 to 47 are addressed directly
    ''' and their meaning is tied to those positions.
    ''' </summary>
    Friend Sub ChangeSlurryOutputParameters(LocalOutputParams() As OutputParameter)

        ' Slot 7 changes name, header and description together, so all three name the same
        ' carrier.
        With LocalOutputParams(7)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Iw"
                .SetHeaderText("Iw")
                .Description = "Head loss of clear water only per length of pipe - does not include the added head gradient due to slurry"
            Else

                .OutputCtrlName = "If"
                .SetHeaderText("If")
                .Description = "Head loss of clear fluid only per length of pipe - does not include the added head gradient due to slurry"
            End If

        End With

        ' Slots 36 and 37 change only the control name and header text; their descriptions are
        ' left as they were.
        With LocalOutputParams(36)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Im - Iw / Sm - Sw"
                .SetHeaderText("(Im - Iw) / (Sm - Sw)")
            Else

                .OutputCtrlName = "Im - If / Sm - Sf"
                .SetHeaderText("(Im - If) / (Sm - Sf)")
            End If

        End With

        With LocalOutputParams(37)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Im - Iw"
                .SetHeaderText("Im - Iw")
            Else

                .OutputCtrlName = "Im - If"
                .SetHeaderText("Im - If")
            End If

        End With

        ' Slots 44 to 47 change control name and description but leave their header text
        ' untouched.
        With LocalOutputParams(44)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Velocity Standard (at Jm equals Iw)"
                .Description = "Mean velocity of slurry based on entire pipe diameter when Jm = Iw with horizontal orientation"
            Else

                .OutputCtrlName = "Velocity Standard (at Jm equals If)"
                .Description = "Mean velocity of slurry based on entire pipe diameter when Jm = If with horizontal orientation"
            End If

        End With

        With LocalOutputParams(45)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Jm Standard (at Jm equals Iw)"
                .Description = "Value of head loss of slurry mixture per length of pipe which equals Iw with horizontal orientation"
            Else

                .OutputCtrlName = "Jm Standard (at Jm equals If)"
                .Description = "Value of head loss of slurry mixture per length of pipe which equals If with horizontal orientation"
            End If

        End With

        With LocalOutputParams(46)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Volumetric Flow Standard (at Jm equals Iw)"
                .Description = "Volumetric flow rate of slurry when Jm = Iw with horizontal orientation"
            Else

                .OutputCtrlName = "Volumetric Flow Standard (at Jm equals If)"
                .Description = "Volumetric flow rate of slurry when Jm = If with horizontal orientation"
            End If

        End With

        With LocalOutputParams(47)

            If SystemData.SlurryType = slrSlurryTypeEnum.slurrytypeSimple Then

                .OutputCtrlName = "Mass Flow Standard (at Jm equals Iw)"
                .Description = "Mass flow rate of slurry when Jm = Iw with horizontal orientation"
            Else

                .OutputCtrlName = "Mass Flow Standard (at Jm equals If)"
                .Description = "Mass flow rate of slurry when Jm = If with horizontal orientation"
            End If

        End With

        ' Called once, after every slot has been relabelled, rather than once per slot.
        LanguageObj.UpdateLanguage(False, False)

    End Sub
    ''' <summary>
    ''' Each call pairs a parameter array with its own display-order array and count of shown
    ''' parameters from OutputData. Pairing an array with another group's order would check units
    ''' against the wrong parameters.
    ''' </summary>
    Friend Sub CheckOutputUnits()
        'For each parameter that can have different units, 
        'check that the preferred units are compatible with the parameter's unit type

        With OutputData

            CheckAndResetOutputUnits(PipeOutputParams, .DisplayOrderPipe, .NumPipeParamsUsed)
            CheckAndResetOutputUnits(JctOutputParams, .DisplayOrderJct, .NumJctParamsUsed)

            CheckAndResetOutputUnits(PipeTransOutputParams, .DisplayOrderPipeTrans, .NumPipeTransParamsUsed)
            CheckAndResetOutputUnits(JctTransOutputParams, .DisplayOrderJctTrans, .NumJctTransParamsUsed)

            CheckAndResetOutputUnits(PumpSumOutputParams, .DisplayOrderPumpSum, .NumPumpSumParamsUsed)
            CheckAndResetOutputUnits(HexSumOutputParams, .DisplayOrderHexSum, .NumHexSumParamsUsed)
            CheckAndResetOutputUnits(ValveSumOutputParams, .DisplayOrderValveSum, .NumValveSumParamsUsed)
            CheckAndResetOutputUnits(TankSumOutputParams, .DisplayOrderTankSum, .NumTankSumParamsUsed)
            CheckAndResetOutputUnits(PumpTransSumOutputParams, .DisplayOrderPumpTrans, .NumPumpTransSumParamsUsed)

            CheckAndResetOutputUnits(HexTransSumOutputParams, .DisplayOrderHexTrans, .NumHexTransSumParamsUsed)
            CheckAndResetOutputUnits(ValveTransSumOutputParams, .DisplayOrderValveTrans, .NumValveTransSumParamsUsed)
            CheckAndResetOutputUnits(TankTransSumOutputParams, .DisplayOrderTankTrans, .NumTankTransSumParamsUsed)

            CheckAndResetOutputUnits(PipeOptOutputParams, .DisplayOrderPipeOpt, .NumPipeOptParamsUsed)
            CheckAndResetOutputUnits(CostReportOutputParams, .DisplayOrderCostReport, .NumCostReportParamsUsed)

            CheckAndResetOutputUnits(PipeHTOutputParams, .DisplayOrderPipeHT, .NumPipeHTParamsUsed)

            CheckAndResetOutputUnits(SlurryOutputParams, .DisplayOrderSlurry, .NumSlurryParamsUsed)
            CheckAndResetOutputUnits(SlurryTransOutputParams, .DisplayOrderSlurryTrans, .NumSlurryTransParamsUsed)
        End With

    End Sub
    ''' <summary>
    ''' Checks each shown entry's display unit against the unit type of the parameter it points to,
    ''' and replaces the unit in place when it does not fit. Entries past NumShown are not examined.
    ''' </summary>
    Private Sub CheckAndResetOutputUnits(ByRef LocalOutputObj() As OutputParameter, ByRef OutputOrder() As OutputDisplayStruct, ByRef NumShown As Integer)
        Dim ParamID As Integer
        Dim i As Integer

        ' OutputOrder is read from index 1 through NumShown, so a count of 0 checks nothing. Each
        ' ParamID taken from it must be a valid index into LocalOutputObj.
        For i = 1 To NumShown

            ParamID = OutputOrder(i).ParamID

            If LocalOutputObj(ParamID) IsNot Nothing Then
                With LocalOutputObj(ParamID)

                    ' Parameters that use no units, or whose UnitType is -1, keep whatever display
                    ' unit string they carry.
                    If (.UsesUnits = True) And (.UnitType <> -1) Then
                        ' A unit that UnitsExist rejects, or one that exists but fails
                        ' IsUnitsInFamily for this unit type, is replaced by the preferred unit
                        ' for the type. For example, a pressure-type parameter whose stored unit
                        ' belongs to a length family falls back to the preferred pressure unit.
                        If UnitsExist(OutputOrder(i).OutputDisplayUnits) = False Then
                            ' This writes into the caller's display-order array itself, so the
                            ' reset persists in OutputData after the call.
                            OutputOrder(i).OutputDisplayUnits = ParameterData.PreferredUnits(.UnitType)
                        Else
                            If IsUnitsInFamily(.UnitType, OutputOrder(i).OutputDisplayUnits) = False Then
                                OutputOrder(i).OutputDisplayUnits = ParameterData.PreferredUnits(.UnitType)
                            End If
                        End If
                    End If
                End With
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills a list box with the output parameters of one object type. Parameters go in
    ''' source-array order, filtered by display status, transient archiving and text-only flag. Each
    ''' item carries its position in the source array as item data.
    ''' </summary>
    Friend Sub LoadOutputParametersIntoList(ByRef List1 As AFTListBox, ByRef ObjType As objtypesEnum, Optional ByRef AllParameters As Boolean = False, Optional ByRef ShowTextParameters As Boolean = False)

        ' When EXE_Mode is true, any run-time error in this routine is skipped and execution
        ' continues with the next statement. Otherwise errors propagate to the caller.
        If EXE_Mode Then On Error Resume Next

        Dim OutputObj() As OutputParameter
        Dim i As Integer
        Dim NumParams As Integer
        Dim TransParam As Boolean

        Select Case ObjType
            Case objtypesEnum.objtypePipe

                ' Counts are fixed per object type: 196 pipe, 69 junction, 55 pump, 26 valve, 22
                ' heat exchanger, 16 tank. Each source array must reach at least that index.
                NumParams = 196
                ' ReDim to NumParams allocates indices 0 to NumParams; index 0 stays empty and
                ' every loop below starts at 1.
                ReDim OutputObj(NumParams)
                For i = 1 To NumParams
                    OutputObj(i) = PipeOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypePipeTransient
                NumParams = 196
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = PipeTransOutputParams(i)
                Next i
                TransParam = True


            Case objtypesEnum.objtypeJct
                NumParams = 69
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = JctOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeJctTransient
                NumParams = 69
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = JctTransOutputParams(i)
                Next i
                TransParam = True

            Case objtypesEnum.objtypePumpSummary
                NumParams = 55
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = PumpSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypePumpTransient
                NumParams = 55
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = PumpTransSumOutputParams(i)
                Next i
                TransParam = True

            Case objtypesEnum.objtypeValveSummary
                NumParams = 26
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = ValveSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeValveTransient
                NumParams = 26
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = ValveTransSumOutputParams(i)
                Next i
                TransParam = True


            Case objtypesEnum.objtypeHexSummary
                NumParams = 22
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = HexSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeHexTransient
                NumParams = 22
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = HexTransSumOutputParams(i)
                Next i
                TransParam = True

            Case objtypesEnum.objtypeTankSummary
                NumParams = 16
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = TankSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeTankTransient
                NumParams = 16
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = TankTransSumOutputParams(i)
                Next i
                TransParam = True

            ' For these types NumParams stays 0 and OutputObj is never allocated, so the loops
            ' below do not run and no items are added.
            Case objtypesEnum.objtypeCostReport

            Case objtypesEnum.objtypeForceSummary

            Case objtypesEnum.objtypeSlurryOutput

            Case objtypesEnum.objtypeSlurryTransOutput

            Case objtypesEnum.objtypeTableLookup

            Case objtypesEnum.objtypePipeHTOutput

        End Select


        With List1

            .BindStart()

            .BindEnd()
        End With

        Dim ParamID As Integer

        For ParamID = 1 To NumParams
            With OutputObj(ParamID)

                ' Filters apply in sequence. For example, a parameter with DisplayStatus 0 is
                ' listed only when AllParameters is True, and any negative status excludes it even
                ' then.
                If .DisplayStatus >= 0 Then 'parameter is not deleted

                    If AllParameters Or (.DisplayStatus > 0) Then 'Parameter is selected to display or  all parameters are being displayed
                        ' For transient types only parameters flagged ArchiveTransient are listed;
                        ' for steady-state types that flag is not consulted.
                        If (TransParam = False) Or (TransParam And (.ArchiveTransient = True)) Then 'This checks if a transient model is running
                            If ShowTextParameters = True Or .TextOnlyOutput = False Then
                                ' The item data is ParamID, the position in the source array. This
                                ' matches the source slot because this overload copies every entry
                                ' without compacting.
                                List1.AFTListAdd(.OutputCtrlName, ParamID)

                            End If
                        End If
                    End If
                End If

            End With
        Next ParamID

        ' Clearing the local array's slots leaves the module's parameter arrays untouched.
        For ParamID = 1 To NumParams
            OutputObj(ParamID) = Nothing
        Next ParamID

    End Sub
    ''' <summary>
    ''' Same filtering as the list box overload, but some transient types drop entries by ID while
    ''' copying, which compacts the local array. Each item therefore carries the parameter's ID, not
    ''' its position.
    ''' </summary>
    Friend Sub LoadOutputParametersIntoList(ByRef List1 As AFTComboBox, ByRef ObjType As objtypesEnum, Optional ByRef AllParameters As Boolean = False, Optional ByRef ShowTextParameters As Boolean = False)

        If EXE_Mode Then On Error Resume Next

        Dim OutputObj() As OutputParameter
        Dim i As Integer
        Dim NumParams As Integer
        Dim TransParam As Boolean

        Select Case ObjType
            Case objtypesEnum.objtypePipe

                NumParams = 196
                ReDim OutputObj(NumParams)
                For i = 1 To NumParams
                    OutputObj(i) = PipeOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypePipeTransient
                NumParams = 196
                ReDim OutputObj(NumParams)
                ' Entries whose ID is 56, 57 or 58 are left out. Later entries shift down, so
                ' positions no longer match source indices.
                Dim NewNumParams As Integer = 0
                For i = 1 To NumParams
                    Select Case PipeTransOutputParams(i).ID
                        Case 56, 57, 58
                        Case Else
                            NewNumParams += 1
                            OutputObj(NewNumParams) = PipeTransOutputParams(i)
                    End Select
                Next i
                ' NumParams shrinks to the count kept, e.g. 196 - 3 = 193 when exactly three
                ' entries carry those IDs. The display loop then stops before the unfilled tail of
                ' the array.
                NumParams = NewNumParams
                TransParam = True


            Case objtypesEnum.objtypeJct
                NumParams = 69
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = JctOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeJctTransient
                NumParams = 69
                ReDim OutputObj(NumParams)
                Dim NewNumParams As Integer = 0
                For i = 1 To NumParams
                    ' Junction transient entries with ID 31, 32 or 33 are left out in the same
                    ' way, shrinking NumParams accordingly.
                    Select Case JctTransOutputParams(i).ID
                        Case 31, 32, 33
                        Case Else
                            NewNumParams += 1
                            OutputObj(NewNumParams) = JctTransOutputParams(i)
                    End Select
                Next i
                NumParams = NewNumParams
                TransParam = True

            Case objtypesEnum.objtypePumpSummary
                NumParams = 55
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = PumpSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypePumpTransient
                NumParams = 55
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = PumpTransSumOutputParams(i)
                Next i
                TransParam = True

            Case objtypesEnum.objtypeValveSummary
                NumParams = 26
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = ValveSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeValveTransient
                NumParams = 26
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = ValveTransSumOutputParams(i)
                Next i
                TransParam = True


            Case objtypesEnum.objtypeHexSummary
                NumParams = 22
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = HexSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeHexTransient
                NumParams = 22
                ReDim OutputObj(NumParams)
                Dim k As Integer = 0

                ' Entries with IDs 5, 6, 7, 10, 14, 15 and 17 are kept only when
                ' IsHeatTransferModeled returns True; all others are always kept. With 22 entries
                ' each carrying a distinct ID, k ends at 15 without heat transfer modelling and 22
                ' with it.
                For i = 1 To NumParams
                    Select Case HexTransSumOutputParams(i).ID
                        Case 5, 6, 7, 10, 14, 15, 17
                            ' IsHeatTransferModeled is evaluated again for each matching entry
                            ' rather than once before the loop.
                            If IsHeatTransferModeled() Then
                                k += 1
                                OutputObj(k) = HexTransSumOutputParams(i)
                            End If
                        Case Else
                            k += 1
                            OutputObj(k) = HexTransSumOutputParams(i)
                    End Select
                Next i
                NumParams = k
                TransParam = True

            Case objtypesEnum.objtypeTankSummary
                NumParams = 16
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = TankSumOutputParams(i)
                Next i
                TransParam = False

            Case objtypesEnum.objtypeTankTransient
                NumParams = 16
                ReDim OutputObj(NumParams)

                For i = 1 To NumParams
                    OutputObj(i) = TankTransSumOutputParams(i)
                Next i
                TransParam = True

            Case objtypesEnum.objtypeCostReport

            Case objtypesEnum.objtypeForceSummary

            Case objtypesEnum.objtypeSlurryOutput

            Case objtypesEnum.objtypeSlurryTransOutput

            Case objtypesEnum.objtypeTableLookup

            Case objtypesEnum.objtypePipeHTOutput

        End Select


        With List1

            .BindStart()

            .BindEnd()
        End With

        Dim ParamID As Integer

        For ParamID = 1 To NumParams
            With OutputObj(ParamID)

                If .DisplayStatus >= 0 Then 'parameter is not deleted

                    If AllParameters Or (.DisplayStatus > 0) Then 'Parameter is selected to display or  all parameters are being displayed
                        If (TransParam = False) Or (TransParam And (.ArchiveTransient = True)) Then 'This checks if a transient model is running
                            If ShowTextParameters = True Or .TextOnlyOutput = False Then
                                ' The ID is used because the compacted array no longer lines up
                                ' with source positions. If IDs equal source indices, dropping 56
                                ' to 58 puts ID 59 at position 56.
                                List1.AFTListAdd(.OutputCtrlName, .ID)

                            End If
                        End If
                    End If
                End If

            End With
        Next ParamID

        For ParamID = 1 To NumParams
            OutputObj(ParamID) = Nothing
        Next ParamID

    End Sub

    ' ======================================================
    '   Export Modules
    ' ======================================================

    Friend Sub ExportGrid(ByRef FileNum As Integer, ByRef Grid1 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Separator As String, ByVal Quote As String)

        ' Writes each grid row, header row 0 included, as one line of the open file. Every column
        ' but the last is followed by Separator, and the last column ends the line.
        Dim iRow As Integer
        Dim iCol As Integer

        Dim GridText As String

        With Grid1
            For iRow = 0 To .Rows - 1
                For iCol = 0 To .Cols - 2

                    ' Commas are stripped before IsText decides whether the cell is a number, so
                    ' "1,234.5" is treated as numeric and written unquoted as 1234.5.
                    GridText = .get_TextMatrix(iRow, iCol).Replace(",", "")
                    If Not IsText(GridText) Then
                        'Numbers
                        Print(FileNum, GridText & Separator)
                    Else
                        ' Text cells are written from the raw cell text passed through
                        ' Non_vbCrLf_String and wrapped in Quote, so commas inside text are kept.
                        Print(FileNum, Quote & Non_vbCrLf_String(.get_TextMatrix(iRow, iCol)) & Quote & Separator)

                    End If
                Next

                'The last column
                GridText = .get_TextMatrix(iRow, .Cols - 1).Replace(",", "")
                ' The last column uses PrintLine, so the row ends without a trailing separator.
                If Not IsText(GridText) Then
                    'Numbers
                    PrintLine(FileNum, GridText)
                Else
                    PrintLine(FileNum, Quote & Non_vbCrLf_String(.get_TextMatrix(iRow, .Cols - 1)) & Quote)

                End If

            Next

        End With


    End Sub
    ''' <summary>
    ''' Writes a tree to the open file starting from each top-level node in order, one quoted line
    ''' per node with no indentation.
    ''' </summary>
    Friend Sub ExportTree(ByVal FileNum As Integer, ByVal Tree As DevExpress.XtraTreeList.TreeList, ByVal Quote As String)
        Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode

        For Each node In Tree.Nodes
            ExportNode(FileNum, node, Quote)
        Next

    End Sub
    ''' <summary>
    ''' Writes this node's first-column display text, then recurses into each child before
    ''' returning. The result is a depth-first, parent-before-children listing, and recursion depth
    ''' equals tree depth.
    ''' </summary>
    Friend Sub ExportNode(ByVal FileNum As Integer, ByVal Node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal Quote As String)

        PrintLine(FileNum, Quote & Node.GetDisplayText(0) & Quote)
        Dim nodeIn As DevExpress.XtraTreeList.Nodes.TreeListNode

        For Each nodeIn In Node.Nodes
            'check for leaves on the node
            ExportNode(FileNum, nodeIn, Quote)
        Next

    End Sub

    ''' <summary>
    ''' Writes each list item on its own line, wrapped in Quote.
    ''' </summary>
    Private Sub ExportList(ByRef FileNum As Integer, ByRef List1 As ListBox, ByVal Separator As String, ByVal Quote As String)

        Dim iRow As Integer

        With List1
            For iRow = 0 To .Items.Count - 1
                ' Items that are Nothing or empty are skipped rather than written as empty quoted
                ' lines.
                If String.IsNullOrEmpty(List1.Items(iRow)) = False Then
                    PrintLine(FileNum, Quote & List1.Items(iRow) & Quote)
                End If
            Next

        End With

    End Sub


End Module
