#Region "Imports"
Imports System.IO
Imports System.Text
Imports C1.Win.C1FlexGrid
Imports Northwoods.Go
Imports VKDefines.vkDefines

#End Region

Partial Module SolveMod

#Region "variables"

	'Pipe Solution Sequence Information

	'Pressure Summary Information
	'Leg Object Information

	'New variables for 13.0 output modification.  Not using this capability in v13.0 input (12.1).  Will be accessed if using results file instead of .comp file .

#End Region

#Region "UI Display"
	''' <summary>
	''' Builds the pipe heat-transfer grid. Column 0 holds the pipe tag, column 1 holds the
	''' results-diagram column when it is on, and data columns follow. Only pipes with ShowInOutput
	''' set get a row, in PipeIndexFromRow order.
	''' </summary>
	Private Sub DispPipeHTOutput(Optional ByRef SetupTables As Boolean = True)
		'9/23/05.
		'Uses custom pipe heat transfer results table and custom display function.
		'Calls corresponding function for pipe hydraulic results table display.

		Dim ColData() As Double
		Dim i, j, Index, LoopEnd As Integer
		Dim MaxAbsValue As Double = Nothing
		Dim MinAbsValue As Double = Nothing
		Dim PipeNum(GlobalDeclarations.MaxPipeIndex) As Integer
		Dim PipeTag(GlobalDeclarations.MaxPipeIndex) As String
		Dim ColNum As Integer
		Dim ColParams() As Integer
		Dim ColHeaderUnits() As String
		Dim NumZeroPipes As Integer
		Dim ZeroPipeIndex() As Integer
		Dim NumPipesDisp As Integer
		Dim RowNum As Integer
		Dim TempNameArray() As String
		Dim CorrectEmptyGridBug As Boolean = False
		Dim k As Integer
		' One builder per display row, holding tab-separated cell text. Each builder is indexed by
		' display position (RowNum), not by pipe index, so row i of the grid matches RowData(i).
		Dim RowData As System.Collections.Generic.List(Of System.Text.StringBuilder) = New System.Collections.Generic.List(Of System.Text.StringBuilder)

		'For sequential access of the desired data items, store in simple list of pipeindexes
		'2/2/2015 changed TO to MaxPipeIndex
		For i = 0 To GlobalDeclarations.MaxPipeIndex
			RowData.Add(New System.Text.StringBuilder)
		Next


		If UseOutputFileOnly Then
			CorrectEmptyGridBug = True
		End If

		ColNum = 0

		' Used as a 0 or 1 column offset. Data column j sits at grid column j + k.
		k = ComponentData.OutputData.ShowResultsDiagCol

		GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer.ShowButtons = ShowButtonsEnum.Always
		GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse

		'Load column parameters into array
		ReDim ColParams(ComponentData.OutputData.NumPipeHTParamsUsed)
		ReDim ColHeaderUnits(ComponentData.OutputData.NumPipeHTParamsUsed)
		' ColParams and ColHeaderUnits are 1-based, so index 0 is unused.
		For i = 1 To ComponentData.OutputData.NumPipeHTParamsUsed
			ColNum = ColNum + 1
			'column parameter is indicated by numerical parameter code, not number in list
			'list numbers are based on whether parameter is visible to user
			ColParams(ColNum) = ComponentData.OutputData.DisplayOrderPipeHT(i).ParamID
			ColHeaderUnits(ColNum) = ComponentData.OutputData.DisplayOrderPipeHT(i).OutputDisplayUnits
			ComponentData.OutputData.DisplayOrderPipeHT(i).GridColumn = ColNum
		Next

		NumPipesDisp = 0
		NumZeroPipes = 0
		' Pipes not shown are kept in ZeroPipeIndex so their values can be masked in each numeric
		' column.
		For i = 1 To GlobalDeclarations.MaxPipeIndex
			Index = PipeIndexFromRow(i)

			If GlobalDeclarations.PipeObj(Index).ShowInOutput Then
				NumPipesDisp = NumPipesDisp + 1
				PipeNum(NumPipesDisp) = GlobalDeclarations.PipeObj(Index).Number
				PipeTag(NumPipesDisp) = Format(PipeNum(NumPipesDisp), "###0")
				If GlobalDeclarations.PipeObj(Index).SpecialConditionSolver = PipeData.CloseConditionEnum.SolverClosed Then PipeTag(NumPipesDisp) = ComponentData.WorkspacePref.ClosedJctSymbol.ToString.Trim & PipeTag(NumPipesDisp)
			Else
				NumZeroPipes = NumZeroPipes + 1
				ReDim Preserve ZeroPipeIndex(NumZeroPipes)
				ZeroPipeIndex(NumZeroPipes) = Index
			End If
		Next
		' The count now includes the header row. A value of 1 means no pipe is shown, and the
		' loops below run to NumPipesDisp - 1.
		NumPipesDisp = NumPipesDisp + 1
		'2/4/2015 Move this down to be closer to detailed settings section

		'display table data if there are columns to display
		If ColNum <> 0 Then
			GlobalDeclarations.FORMMDI.displayStatus("Preparing Output -- Pipe Heat Transfer Results")
			Application.DoEvents()

			With GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer
				.Visible = False

				.Rows = 1

				'can't display just one row--either no solution won in this scenario or problem isn't setup correctly
				'all values in a column blank--no data at all.
				If NumPipesDisp = 1 Then
					.Height = 15
					.Enabled = False
					Exit Sub
				End If

				'regular grid setup now
				.Cols = ColNum + 1 + k
				.Tag = GlobalDeclarations.FORMOutput.GridTagPipeHeatTransfer

				'initialize grid here, so can resize form later
				.InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)

				.Enabled = True
			End With

			If SetupTables Then
				'add pressure template summary tab

				With GlobalDeclarations.FORMOutput.TAB_PipeOutput
					Dim NewPage As New AFTTabPage
					With NewPage
						.Name = "Pipe_Heat_Transfer_Table"
						.Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Heat Transfer", "", "", "", "", "", "")
						.Tag = CommonStrings.ToSTR(-6)

						.Controls.Add(GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer)
						.BackColor = SystemColors.Control
					End With
					GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer.Dock = DockStyle.Fill
					.TabPages.Add(NewPage)

				End With
			End If

			' This leaves an empty cell after the tag for column 1, which is later filled with
			' "Show".
			If k = 1 Then
				'need to add a subcol here to act as a spacer between the results diagram col and the data
				'First fill in the spacing column
				For i = 1 To GlobalDeclarations.MaxPipeIndex
					RowData(i).Append(vbTab)
				Next
			End If

			'Now get the data
			For j = 1 To ColNum

				' TempNameArray is indexed by pipe index but appended in display-row order, the
				' same as the numeric columns.
				If ComponentData.PipeHTOutputParams(ColParams(j)).TextOnlyOutput Then
					ReDim TempNameArray(GlobalDeclarations.MaxPipeIndex) 'branch array
					GetPipeHTInputVars(TempNameArray, ColParams(j), 0)
					'fill in text-only data here
					RowNum = 0
					For i = 1 To GlobalDeclarations.MaxPipeIndex
						Index = PipeIndexFromRow(i)
						If GlobalDeclarations.PipeObj(Index).ShowInOutput Then
							RowNum = RowNum + 1

							RowData(RowNum).Append(TempNameArray(Index)).Append(vbTab)
						End If
					Next
				Else 'regular numeric data
					ReDim ColData(GlobalDeclarations.MaxPipeIndex)
					GetPipeHTOutputVars(ColData, ColParams(j), ColHeaderUnits(j), 0, CorrectEmptyGridBug, True)

					'5/5/11 ->moved operation back up here so that any zero pipes are handled within the ->Find_MAx... function 
					'also handles any Closed pipes that might be in here (they have an extreme negative value that needs to be removed from output)
					For i = 1 To NumZeroPipes
						' Hidden pipes get a large negative value before the min/max scan. Their
						' rows are never appended, so the value is not displayed.
						ColData(ZeroPipeIndex(i)) = -1.0E+30
					Next

					'Don't remove traces of closed pipes
					CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(ColData, GlobalDeclarations.MaxPipeIndex, MinAbsValue, MaxAbsValue)

					RowNum = 0
					For i = 1 To GlobalDeclarations.MaxPipeIndex
						Index = PipeIndexFromRow(i)
						If GlobalDeclarations.PipeObj(Index).ShowInOutput Then
							RowNum = RowNum + 1
							' Parameter 89 always uses scientific format with Digits significant
							' digits. For example, Digits = 4 gives "0.000E+00", and 0.0001234
							' shows as 1.234E-04. Special-flag values go to the check below.
							If ColParams(j) = 89 AndAlso ColData(Index) > Common_Mod.GetSpecialOutputFlags(0, True) Then 'Jan, 2019.  Exit Temp PLF.  All digits in E format.  All digits meaningful in small number.
								Dim fs As String = "0." & New String("0"c, ComponentData.OutputData.Digits - 1) & "E+00"
								RowData(RowNum).Append(Format(ColData(Index), fs)).Append(vbTab)
							Else
								' Values above the special-output threshold are real results.
								' Values at or below it are flags shown as text: "No Solution"
								' when SolutionStatus is True, otherwise the flag's own text.
								If ColData(Index) > Common_Mod.GetSpecialOutputFlags(0, True) Then
									RowData(RowNum).Append(CommonNumbers.FormattedNumber(ColData(Index), MinAbsValue, MaxAbsValue, ComponentData.OutputData.Digits)).Append(vbTab)
								Else
									If GlobalDeclarations.PipeObj(Index).SolutionStatus Then
										RowData(RowNum).Append(GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append(vbTab)
									Else
										RowData(RowNum).Append(Common_Mod.GetSpecialOutputText(ColData(Index))).Append(vbTab)
									End If
								End If
							End If
						End If
					Next
				End If
			Next

			Err.Clear()

			With GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer

				'fill in all data from array into grid in one fell swoop
				For i = 1 To (NumPipesDisp - 1)
					' RowData on the grid row stores the pipe index recovered from the pipe
					' number, so later row lookups do not depend on sort order.
					.AddItem(PipeTag(i) & vbTab & RowData(i).ToString)
					.InitCellDataStructForRow(i)
					.RowData(i) = Workspace_Mod.PipeIndexFromTag(PipeNum(i))
				Next

				For j = 1 To ColNum	'set column data values for formatting grid columns
					.Col = j + k
					.Row = 0
					If ComponentData.OutputData.WrapHeaders = 0 Then
						.Text = ComponentData.PipeHTOutputParams(ColParams(j)).HeaderText(ColHeaderUnits(j))
					Else
						.Text = ComponentData.PipeHTOutputParams(ColParams(j)).HeaderText3Lines(ColHeaderUnits(j))
					End If

					.AutoSizeCol(.Col)

					If Not ComponentData.PipeHTOutputParams(ColParams(j)).TextOnlyOutput Then
						CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.RightBottom, .Col, 1, TextAlignEnum.CenterTop)
					Else
						CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.LeftBottom, .Col, 1, TextAlignEnum.CenterTop)
					End If

					With ComponentData.PipeHTOutputParams(ColParams(j))
						If .UnitType >= 0 Then
							Index = Units_Mod.GetUnitIndex(.UnitType, ColHeaderUnits(j))
						Else
							Index = -1
						End If
					End With

					' The unit index is used for column formatting. It is -1 when the parameter
					' has no unit type.
					.ColData(.Col) = Index
				Next

				'Now display the Results Diagram col if turned on
				'shared data structure for p/j/p
				If k Then
					.Col = 1
					.Row = 0
					If ComponentData.OutputData.WrapHeaders = 0 Then
						.Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Results Diagram", "", "", "", "", "", "")
					Else
						.Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Results", "", "", "", "", "", "") & vbNewLine & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Diagram", "", "", "", "", "", "")
					End If
					For i = 1 To (NumPipesDisp - 1)
						.TextMatrix(i, .Col) = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Show", "", "", "", "", "", "")
					Next
					CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.CenterCenter, .Col, 1, TextAlignEnum.CenterCenter)
					.ColData(.Col) = -1
					.AutoSizeCol(.Col)
					.ColWidth(.Col) = .ColWidth(.Col) + 10
					.ShowButtons = ShowButtonsEnum.Always
				End If

				.Row = 0
				.Col = 0

				.ColData(0) = 0
				.Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "")
				.AutoSizeCol(0)

				CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeHeatTransfer, TextAlignEnum.CenterCenter, 0, 1, TextAlignEnum.CenterCenter)

				For j = 1 To ColNum
				Next
				' Row and Col of -1 clear the current cell selection once setup is done.
				.Row = -1
				.Col = -1
				.TopRow = 1
				.LeftCol = 1


				'END of grid configuration


			End With
		End If
	End Sub


	''' <summary>
	''' Finds single-pipe pressure-set or vented junctions whose connected cluster is isolated, and
	''' appends them to ToppingJctIndex. NumToppingJcts is not reset here, so results add to any
	''' count already present.
	''' </summary>
	Private Sub FindToppingJcts()
		'2/25/2015 adapted from VB6 code on VSS
		'Rewrite as is function 4/30/02
		'Find topping junctions for this iteration
		Dim PresJctIndex, LegIndex As Integer
		Dim IsolatedJct, VentJct As Boolean
		Dim i, j As Integer

		For i = 1 To GlobalDeclarations.MaxJctIndex
			' Every junction starts each call as not done.
			GlobalDeclarations.JctObj(i).JctDoneStatus = 0 'Only topping junction done status (initialized to false in object) is used in this function.
		Next

		For PresJctIndex = 1 To GlobalDeclarations.MaxJctIndex
			'Topping junctions are single-connection boundary pressure/vent junctions

			VentJct = False 'True if junction is a vent junction, false otherwise

			' Only single-pipe junctions can be topping junctions.
			If GlobalDeclarations.JctObj(PresJctIndex).NumberOfPipes <> 1 Then
				'it is not a boundary pressure or vent junction; no need to check for isolation
				GoTo NextJunction
			End If

			'If Junction is already found to be contained in another sequence, or it already has its pressure set, get another junction
			If GlobalDeclarations.JctObj(PresJctIndex).JctDoneStatus Then GoTo NextJunction

			' Fixed-flow system-curve junctions are never topping junctions.
			If GlobalDeclarations.JctObj(PresJctIndex).SystemCurveIsFixedFlow Then GoTo NextJunction

			'Determine if the junction is a user-spec bndry press or a vent junction
			If GlobalDeclarations.JctObj(PresJctIndex).JctType = JctType.PresSet Then	 'Set pressure junction
				' Pressure-set junctions take the same path as vented ones, so VentJct is True for
				' both types.
				VentJct = True
			ElseIf GlobalDeclarations.JctObj(PresJctIndex).JctType = JctType.Vented Then 'Vent Junction
				VentJct = True
			End If

			If VentJct Then
				'See if junction is connected only to other isolated nodes and remaining components - By starting at the junction and working out toward the rest
				'(including finding other isolated nodes only at the end of end, zero-sum pipes and Closed pipes)

				'Initialize all leg done status values to their original values
				For j = 1 To NumSolverLegObjs
					' Leg status is reset before each junction's search so every search starts
					' from the same state. Closed legs start as done.
					With SolverLegObj(j)
						If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
							.LegDoneStatus = 1
						Else
							.LegDoneStatus = 0
						End If
					End With
				Next


				' With exactly one pipe, LegsAtJct(1) is the junction's only leg. If that leg is
				' closed, it starts as done and the junction is not isolated.
				LegIndex = GlobalDeclarations.JctObj(PresJctIndex).LegsAtJct(1)
				If SolverLegObj(LegIndex).LegDoneStatus = 0 Then 'This shouldn't ever be possible if the network is valid, but who knows...
					IsolatedJct = IsPresJctIsolated(PresJctIndex, LegIndex)	'This function recursively determines whether this cluster of legs, junctions, and pipes is isolated.
				Else
					IsolatedJct = False
				End If

				If IsolatedJct Then
					'This function transfers found topping junctions and their topping pipes to the topping junction variables and
					'sets all these SolverLegObj done status variables to true so that they aren't found again
					NumToppingJcts = NumToppingJcts + 1
					' The three arrays grow together and stay 1-based. Only ToppingJctIndex is
					' filled here.
					ReDim Preserve ToppingJctIndex(NumToppingJcts)
					ReDim Preserve SetToppingJctIndex(NumToppingJcts)
					ReDim Preserve SetToppingPres(NumToppingJcts)
					ToppingJctIndex(NumToppingJcts) = PresJctIndex
				End If
			End If
NextJunction:
		Next
	End Sub


	''' <summary>
	''' Fills pipe names into TempStrArray by pipe index. Index &gt; 0 fills one pipe, otherwise all
	''' pipes from 1 to MaxPipeIndex. Only InputType 1 is handled, and any other type leaves the
	''' array untouched. The array must hold at least MaxPipeIndex + 1 entries.
	''' </summary>
	Friend Sub GetPipeHTInputVars(ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer)
		'Called only with index = 0 currently
		Dim BegIndex, EndIndex As Integer
		Dim IndexVar As Integer

		If Index > 0 Then
			BegIndex = Index
			EndIndex = Index
		Else
			BegIndex = 1
			EndIndex = GlobalDeclarations.MaxPipeIndex
		End If
		Select Case InputType
			Case 1
				For IndexVar = BegIndex To EndIndex
					TempStrArray(IndexVar) = GlobalDeclarations.PipeObj(IndexVar).Name
				Next
		End Select
	End Sub

#End Region


End Module
