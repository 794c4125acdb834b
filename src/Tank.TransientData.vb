#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Data.SqlClient

#End Region

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Text

Partial Friend Class Tank


	'event list

	'-----------------------------------------------------------------------------------------------------------------------------------
	'desc:   This procedure checks the consistency of data when Transient Analysis capabilities active
	'inputs: ParentObj (or the steady and transient models)
	'returns: True if data is consistent, ErrorMessage contents and False if data is inconsistent
	'-----------------------------------------------------------------------------------------------------------------------------------
	Public Function SteadyTransientConsistent(ByRef ParentObj As JunctionCommon, ByRef ErrorMessage As String, Optional ReturnIssuesOnly As Boolean = False) As Boolean

		' With transient features hidden or a steady analysis, nothing is checked at all,
		' including the liquid level.
		If ComponentData.ShowTransientFeatures = False Then
			Return True
		ElseIf FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
			Return True
		End If

		Dim IsPctDep As Boolean, XTS As Boolean
		Dim SteadyPressure As Single
		Dim SteadyPressureUnits As String  'stores units from the junction information
		Dim SteadySurfaceName As String
		Dim SteadyTemperature As Single
		Dim SteadyTemperatureUnitName As String, SteadyTemperatureName As String
		Dim PreferredTime As Single			'initial time to test transient Pressure and temperature
		Dim PressureUnits As String			'this should equal the unit string from the junction information above
		Dim TransientTemperatureUnits As String		'transient units of the second dependent value
		Dim TimeNote As String				'note added when the initial value is extrapolated to the start time
		Dim InitialTime As Single			'time of the first data point
		Dim FirstTransientPresInitValue As Single		'first pressure value of the first event
		Dim FirstTransientPresStartValue As Single		'pressure of the first event at the start time
		Dim FirstTransientPresFinalValue As Single		'final pressure value of the first event
		Dim FirstTransientTempInitValue As Single		'first temperature value of the first event
		Dim FirstTransientTempStartValue As Single		'temperature of the first event at the start time
		Dim FirstTransientTempFinalValue As Single		'final temperature value of the first event
		Dim SecondTransientPresInitValue As Single		'first pressure value of the second event
		Dim SecondTransientPresStartValue As Single	'pressure of the second event at the start time
		Dim SecondTransientPresFinalValue As Single	'final pressure value of the second event
		Dim SecondTransientTempInitValue As Single		'first temperature value of the second event
		Dim SecondTransientTempStartValue As Single	'temperature of the second event at the start time
		Dim SecondTransientTempFinalValue As Single	'final temperature value of the second event
		Dim PreferredString As String

		Dim ValueList As List(Of String)

		ErrorMessage = ""
		ValueList = New List(Of String)

		' The level check writes its text into ErrorMessage, so that text is also copied into
		' the list as the first issue.
		If InitialLiquidLevelOK(ErrorMessage) = False Then
			ValueList.Add(ErrorMessage)
		End If

		'set to skip repeated transients
		If TransientSpecialCondition = 0 And Me.TransientData(0).NumDataPoints > 0 Then
			IsPctDep = (Me.PctDependentValues = 1)
			XTS = False
			' Temperature checks run only when XTS is set: app number 20, or app number 6 with
			' XTSEnabled.
			If GetAppNumber("") <> 20 Then
				If GetAppNumber("") = 6 AndAlso XTSEnabled Then
					XTS = True
				End If
			Else
				XTS = True
			End If

			SteadyTemperature = Temperature
			SteadyTemperatureUnitName = TemperatureUnits
			SteadyTemperatureName = "temperature"

			'find the steady pressure value with steady pressure units
			If ((TankType = 0) AndAlso (TransientModel = 2)) OrElse (TankType = 1) Then
				SteadyPressure = SurfacePressure 'pressure from junction information
				SteadyPressureUnits = SurfacePressureUnits  'units from the junction information
				SteadySurfaceName = "pressure"
				SteadyTemperature = Temperature
				SteadyTemperatureUnitName = TemperatureUnits
				SteadyTemperatureName = "temperature"
			ElseIf (TankType = 0) AndAlso (TransientModel = 1) Then
				SteadyPressure = LiquidElevation
				SteadyPressureUnits = LiquidElevationUnits
				SteadySurfaceName = "liquid surface elevation"
			ElseIf (TankType = 2) AndAlso (FiniteTankThermodynamics <> FiniteTankThermodynamicType.KnownHeatAndVolume) Then
				SteadyPressure = PressureMax
				SteadyPressureUnits = PressureMaxUnits
				SteadySurfaceName = "relief pressure"
			ElseIf (TankType = 2) AndAlso (FiniteTankThermodynamics = FiniteTankThermodynamicType.KnownHeatAndVolume) Then
				'allow zero heat addition to be consistent; volume is simple...compare to steady volume
				SteadyPressure = 0
				SteadyPressureUnits = FiniteTankHeat_Units
				SteadySurfaceName = "external heat added"
				SteadyTemperature = InitialTankVolume
				SteadyTemperatureUnitName = InitialTankVolume_Units
				SteadyTemperatureName = "tank volume"
			End If

			PressureUnits = Me.TransientData(0).YUnits(1)
			TransientTemperatureUnits = Me.TransientData(0).YUnits(2)

			'find the time at which the initial values are tested
			PreferredString = ComponentData.ParameterData.PreferredUnits(24)
			' Time transients are tested at the simulation start time in the preferred time
			' unit, and event transients at zero.
			If AbsoluteTime = 0 Then
				PreferredTime = (ComponentData.TransientControl.StartTimeSeconds * Convert_From_seconds(PreferredString))
			Else
				PreferredTime = 0
			End If

			InitialTime = Me.TransientData(0).XValue(1)	'initial time
			' TimeNote stays Nothing when the first point already sits at the test time, and
			' VB treats Nothing as an empty string when concatenating, so the messages end
			' cleanly.
			If NearRealNumbers(InitialTime, PreferredTime, 0.999) = False Then
				TimeNote = " Note: Initial value was determined by extrapolation to " & PreferredTime.ToString & " " & PreferredString
				If (AbsoluteTime = 0) Then
					TimeNote = TimeNote & " (Simulation Start Time)."
				Else
					TimeNote = TimeNote & "."
				End If
			End If

			'find the first event values of pressure and temperature
			FirstTransientPresInitValue = Me.TransientData(0).YValue(1, 1)
			' The Start values are interpolated at PreferredTime, while the Init and Final
			' values are the first and last stored rows. Column 1 holds pressure, or heat for
			' a tank with known heat and volume, and column 2 holds temperature or volume.
			FirstTransientPresStartValue = Me.TransientData(0).GetInterpolatedValue(PreferredTime, 1, True, False, 0)		'initial pressure
			FirstTransientPresFinalValue = TransientData(0).YValue(Me.TransientData(0).NumDataPoints, 1)	'final pressure
			FirstTransientTempInitValue = TransientData(0).YValue(1, 2)
			FirstTransientTempStartValue = TransientData(0).GetInterpolatedValue(PreferredTime, 2, True, False, 0)	 'initial temperature
			FirstTransientTempFinalValue = TransientData(0).YValue(TransientData(0).NumDataPoints, 2)	  'final temperature

			'find the second event values of pressure and temperature
			SecondTransientPresInitValue = TransientData(1).YValue(1, 1)
			SecondTransientPresStartValue = TransientData(1).GetInterpolatedValue(PreferredTime, 1, True, False, 0)	'initial pressure
			SecondTransientPresFinalValue = TransientData(1).YValue(TransientData(1).NumDataPoints, 1)	'final pressure
			SecondTransientTempInitValue = TransientData(1).YValue(1, 2)
			SecondTransientTempStartValue = TransientData(1).GetInterpolatedValue(PreferredTime, 2, True, False, 0)	'initial temperature
			SecondTransientTempFinalValue = TransientData(1).YValue(TransientData(1).NumDataPoints, 2)	 'final temperature

			If IsPctDep = True Then
				'initial pressure must equal 100%
				If FirstTransientPresStartValue <> 100 Then
					ValueList.Add("The transient is specified as Relative to Steady-State, so the initial transient " & SteadySurfaceName & " (" & FormatStandard(FirstTransientPresStartValue, True) & "%) must equal 100%." & TimeNote)
				End If
				If XTS Then
					If FirstTransientTempStartValue <> 100 Then
						ValueList.Add("The transient is specified as Relative to Steady-State, so the initial transient " & SteadyTemperatureName & " (" & FormatStandard(FirstTransientTempStartValue, True) & "%) must equal 100%." & TimeNote)
					End If
				End If
			Else
				'initial pressure must equal steady pressure
				If NearRealNumbers(FirstTransientPresStartValue, SteadyPressure, 0.999) = False Then
					ValueList.Add("The initial transient " & SteadySurfaceName & " (" & FormatStandard(FirstTransientPresStartValue, True) & " " & PressureUnits & ") must equal the steady " & SteadySurfaceName & " (" & FormatStandard(SteadyPressure, True) & " " & SteadyPressureUnits & ")." & TimeNote)
				End If
				If XTS Then
					If NearRealNumbers(FirstTransientTempStartValue, SteadyTemperature, 0.999) = False Then
						ValueList.Add("The initial transient " & SteadyTemperatureName & " (" & FormatStandard(FirstTransientTempStartValue, True) & " " & TransientTemperatureUnits & ") must equal the steady " & SteadyTemperatureName & " (" & FormatStandard(SteadyTemperature, True) & " " & SteadyTemperatureUnitName & ")." & TimeNote)
					End If

				End If
			End If

			'next check that the units match
			If IsPctDep = False Then
				' Units are compared only in absolute mode, because percent values carry no
				' units.
				If SteadyPressureUnits <> PressureUnits Then
					ValueList.Add("The transient " & SteadySurfaceName & " units (" & PressureUnits & ") are not the same as the steady " & SteadySurfaceName & " units (" & SteadyPressureUnits & ").")
				End If
			End If

			If IsPctDep = False Then
				If XTS = True Then
					If SteadyTemperatureUnitName <> TransientTemperatureUnits Then
						ValueList.Add("The transient " & SteadyTemperatureName & " units (" & TransientTemperatureUnits & ") are not the same as the steady " & SteadyTemperatureName & " units (" & SteadyTemperatureUnitName & ").")
					End If
				End If
			End If

			'check to see if the first event repeats.  If so check to see if the initial and final values are the same
			'for pressure and temperature
			If (RepeatTransient(0) = True) Then

				'check that the initial value equals the final value
				If NearRealNumbers(FirstTransientPresInitValue, FirstTransientPresFinalValue, 0.999) = False Then
					ValueList.Add("The first transient is set to repeat. The first " & SteadySurfaceName & " value (" & FormatStandard(FirstTransientPresInitValue, True) & " " & PressureUnits & ") must equal the final " & SteadySurfaceName & " value (" & FormatStandard(FirstTransientPresFinalValue, True) & " " & PressureUnits & ").")
				End If
				If XTS = True Then
					If NearRealNumbers(FirstTransientTempInitValue, FirstTransientTempFinalValue, 0.999) = False Then
						ValueList.Add("The first transient is set to repeat. The first " & SteadyTemperatureName & " value (" & FormatStandard(FirstTransientTempInitValue, True) & " " & TransientTemperatureUnits & ") must equal the final " & SteadyTemperatureName & " value (" & FormatStandard(FirstTransientTempFinalValue, True) & " " & TransientTemperatureUnits & ").")
					End If
				End If
			End If

			'check the second event of dual event transients
			If AbsoluteTime = 2 Or AbsoluteTime = 3 Then
				'check that the initial and final values are the same for pressure and temperature for RepeatTransient(1)
				If RepeatTransient(1) = True Then

					'check that the initial value equals the final value
					If NearRealNumbers(SecondTransientPresInitValue, SecondTransientPresFinalValue, 0.999) = False Then
						ValueList.Add("The second transient is set to repeat. The first " & SteadySurfaceName & " value (" & FormatStandard(SecondTransientPresInitValue, True) & " " & PressureUnits & ") must equal the final " & SteadySurfaceName & " value (" & FormatStandard(SecondTransientPresFinalValue, True) & " " & PressureUnits & ").")
					End If
					If XTS = True Then
						If NearRealNumbers(SecondTransientTempInitValue, SecondTransientTempFinalValue, 0.999) = False Then
							ValueList.Add("The second transient is set to repeat. The first " & SteadyTemperatureName & " value (" & FormatStandard(SecondTransientTempInitValue, True) & " " & TransientTemperatureUnits & ") must equal the final " & SteadyTemperatureName & " value (" & FormatStandard(SecondTransientTempFinalValue, True) & " " & TransientTemperatureUnits & ").")
						End If
					End If
				End If
			End If
		End If

		If ValueList.Count = 0 Then
			Return True
		End If

		If ReturnIssuesOnly = False Then
			ErrorMessage = "Transient input has one or more inconsistencies:" & vbCrLf
		Else
			ErrorMessage = ""
		End If
		ErrorMessage = ErrorMessage & vbCrLf
		For Each Row As String In ValueList
			' Each issue becomes a bullet line followed by a blank line (Chr(149) is the
			' bullet in the Windows-1252 code page). With ReturnIssuesOnly set there is no
			' header or closing question, so two issues give a leading blank line and then two
			' bullet lines.
			ErrorMessage = ErrorMessage & Chr(149) & " " & Row & vbCrLf & vbCrLf
		Next
		If ReturnIssuesOnly = False Then
			ErrorMessage = ErrorMessage & vbCrLf & "The transient cannot run until these problems are addressed." & vbCrLf & "Would you like to return to the property window?"
		End If
		Return False

	End Function

	Public Function GetTransientTextData() As String
		Dim i As Integer, j As Integer, FirstIndex As Integer, LastIndex As Integer
		Dim sb As New StringBuilder

		' Only the first dependent column is tested for variation. If neither event varies
		' there, the result is an empty string.
		If mvarTransientData(0).YDataVaries(1) Or mvarTransientData(1).YDataVaries(1) Then
			'have changes so want to proceed
			sb.Append(JctObj(ParentJctIndex).NumberAndName(True, 1, False) & " Transient Data:")
			If TransientSpecialCondition = 1 Then
				sb.Append(vbCrLf & vbTab & "Transient Special Condition set - transient data will be ignored")
			End If
			If PctDependentValues = 1 Then
				sb.Append(vbCrLf & vbTab & "Dependent values are a percent of steady-state values")
			End If

			FirstIndex = 0
			LastIndex = 0
			' Time and single event transients list only event 0; dual event types also list
			' event 1.
			Select Case AbsoluteTime
				Case 0 'This is time data
					sb.Append(vbCrLf & vbTab & "Time Data")
				Case 1 ' single absolute event so only use first event
					sb.Append(vbCrLf & vbTab & "Single Event Transient Data")
				Case 2 'cyclic dual event transient
					sb.Append(vbCrLf & vbTab & "First Event of Cyclic Dual Event Transient Data")
					LastIndex = 1
				Case 3 ' dual absolute events alternate in time, so test for two events
					sb.Append(vbCrLf & vbTab & "First Event of Sequential Dual Event Transient Data")
					LastIndex = 1
			End Select

			For i = FirstIndex To LastIndex
				' An event whose first column does not vary is skipped, along with its
				' heading.
				If mvarTransientData(i).YDataVaries(1) Then
					If i = 1 Then
						sb.Append(vbCrLf)
						Select Case AbsoluteTime
							Case 2 'cyclic dual event transient
								sb.Append(vbCrLf & vbTab & "Second Event of Cyclic Dual Event Transient Data")
							Case 3 'sequential dual event transient
								sb.Append(vbCrLf & vbTab & "Second Event of Sequential Dual Event Transient Data")
						End Select
					End If

					If AbsoluteTime >= 1 Then 'include event information
						'this is an absolute event or dual absolute event transient so add event info

						sb.Append(vbCrLf & vbTab & "Event Parameter: " & GetEventText(mvarEventParameter(i), False))
						' Parameter types 1 to 3 are junction events, -1 is one pipe end, and
						' -2 is two pipe ends. A location of 1 means inlet and any other value
						' means outlet.
						Select Case EventParameterType(mvarEventParameter(i))
							Case 1, 2, 3
								sb.Append(vbCrLf & vbTab & "Event Location: Junction " & ToSTR(mvarEventFirstObject(i)))
							Case -1
								sb.Append(vbCrLf & vbTab & "Event Location: Pipe " & ToSTR(mvarEventFirstObject(i)))
								If mvarEventFirstLocation(i) = 1 Then
									sb.Append(" inlet")
								Else
									sb.Append(" outlet")
								End If
							Case -2 'pipe to pipe
								sb.Append(vbCrLf & vbTab & "Event First Location: Pipe " & ToSTR(mvarEventFirstObject(i)))
								If mvarEventFirstLocation(i) = 1 Then
									sb.Append(" inlet")
								Else
									sb.Append(" outlet")
								End If
								sb.Append(vbCrLf & vbTab & "Event Second Location: Pipe " & ToSTR(mvarEventSecondObject(i)))
								If mvarEventSecondLocation(i) = 1 Then
									sb.Append(" inlet")
								Else
									sb.Append(" outlet")
								End If
						End Select

						' For parameter 31 the operator holds a multi-condition number keyed
						' as "M" plus three digits, so operator 7 looks up "M007". The 0 To 7,
						' 11 To 32 case below never sees 31.
						If Not (mvarEventParameter(i) = 31) Then 'not a multiple condition
							sb.Append(vbCrLf & vbTab & "Event Criteria: ")

							Select Case mvarEventParameter(i)
								Case 0 To 7, 11 To 32
									sb.Append(GetOperatorText(mvarEventOperator(i)) & " " & ToSTR(mvarEventValue(i)) & " " & mvarEventValueUnits(i))
								Case 8, 9
									sb.Append(GetValveStateText(mvarEventOperator(i), False))
								Case 10
									sb.Append(GetValveStateText(mvarEventOperator(i), True))
							End Select
						Else
							'drill inside multi-condition to get simple event data so this is readable
							sb.Append(TransientEventMod.GetMultiConditionEventInfo(TransientEventMod.TransientEventMultiConditionList("M" & Format(mvarEventOperator(i), "000")), 5, TransientEventMod.TransientEventSimpleList, TransientEventMod.TransientEventMultiConditionList))
						End If
					End If

					' App 6 or 20 headings name two dependent columns. Any TankType other than
					' 0 gets the heat and volume headings.
					If GetAppNumber("") = 6 Or GetAppNumber("") = 20 Then 'FTM or XTS
						sb.Append(vbCrLf & vbTab & "Time" & vbTab)
						If TankType = 0 Then
							sb.Append("Tank Pressure" & vbTab)
							' False turns into 0, so only a PctDependentValues of exactly 0
							' prints real units; any other value prints the percent label.
							If PctDependentValues = False Then
								sb.Append(AddParen(SurfacePressureUnits, False))
							Else
								sb.Append(AddParen("Percent of Steady Value", False))
							End If
							sb.Append(vbTab & "Tank Temperature" & vbTab)
							If PctDependentValues = False Then
								sb.Append(AddParen(TemperatureUnits, False))
							Else
								sb.Append(AddParen("Percent of Steady Value", False))
							End If
						Else
							sb.Append("External Heat Added" & vbTab)
							If PctDependentValues = False Then
								sb.Append(AddParen(FiniteTankHeat_Units, False))
							Else
								sb.Append(AddParen("Percent of Steady Value", False))
							End If
							sb.Append(vbTab & "Volume" & vbTab)
							If PctDependentValues = False Then
								sb.Append(AddParen(InitialTankVolume_Units, False))
							Else
								sb.Append(AddParen("Percent of Steady Value", False))
							End If
						End If
					Else
						' TransientModel values outside 0 to 3 get no column heading.
						Select Case TransientModel
							Case 0
								sb.Append(vbCrLf & vbTab & "Time" & vbTab & "None ")
							Case 1
								sb.Append(vbCrLf & vbTab & "Time" & vbTab & "Surface Elev. ")
							Case 2
								sb.Append(vbCrLf & vbTab & "Time" & vbTab & "Surface Pressure ")
							Case 3
								sb.Append(vbCrLf & vbTab & "Time" & vbTab & "Relief Pressure ")
						End Select
						If PctDependentValues = False Then
							Select Case TransientModel
								Case 0
									sb.Append("(None)")
								Case 1
									sb.Append(AddParen(JctObj(ParentJctIndex).ElevationUnits, False))
								Case 2
									sb.Append(AddParen(SurfacePressureUnits, False))
								Case 3
									sb.Append(AddParen(PressureMaxUnits, False))
							End Select
						Else
							sb.Append(AddParen("Percent of Steady Value", False))
						End If
					End If

					' Rows are 1-based, and only time and the first dependent column are
					' written.
					For j = 1 To mvarTransientData(i).NumDataPoints
						sb.Append(vbCrLf & vbTab & ToSTR(mvarTransientData(i).XValue(j)) & vbTab & ToSTR(mvarTransientData(i).YValue(j, 1)))
					Next j

					' The Integer is compared with True, which VB turns into -1, so only -1
					' prints the repeat line.
					If mvarRepeatTransient(i) = True Then
						sb.Append(vbCrLf & vbTab & "Repeat data at end")
					End If
				End If
			Next
			Return sb.ToString
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' This only acts for the All or GSC value types. The ByRef arguments are only read, and a
	''' GSCParameter outside 0 to 2 changes nothing.
	''' </summary>
	Public Sub TransferXTSAndGSCValuesToSolver(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = 0, Optional ByRef ValueToSet As Single = 0)
		If solverValueType = solverValueTypeEnum.solverValueTypeAll Or solverValueType = solverValueTypeEnum.solverValueTypeGSC Then
			Select Case GSCParameter
				' LiquidSurfaceType 0 stores the value as elevation and 1 stores it as height.
				' Any other type leaves both unchanged.
				Case 0
					'tank level or tank surface elevation
					If Me.LiquidSurfaceType = 0 Then
						'tank surface elevation
						Me.mvarLiquidElevationFt = ValueToSet
					ElseIf Me.LiquidSurfaceType = 1 Then
						'liquid level or head over pipe
						Me.mvarLiquidHeightFt = ValueToSet
					End If
				Case 1
					SurfacePressureSolver = ValueToSet
				Case 2
					TemperatureSolver = ValueToSet
			End Select
		End If
	End Sub

	''' <summary>
	''' This is the default property, so tank(i) returns TransientData(i) with no range check.
	''' </summary>
	Default Public Property TransientData(ByVal Index As Integer) As RawDataSet
		Get
			TransientData = mvarTransientData(Index)
		End Get
		Set(value As RawDataSet)
			mvarTransientData(Index) = value
		End Set
	End Property

	''' <summary>
	''' Negative values are stored as 0, so -1 becomes 0. A parent junction index above zero
	''' also receives the stored value.
	''' </summary>
	Public Property TransientSpecialCondition() As Integer
		'when this is set, then all transient values are considered inconsistent
		Get
			TransientSpecialCondition = mvarTransientSpecialCondition
		End Get
		Set(ByVal Value As Integer)
			mvarTransientSpecialCondition = Value
			If mvarTransientSpecialCondition < 0 Then mvarTransientSpecialCondition = 0
			If ParentJctIndex > 0 Then
				JctObj(ParentJctIndex).TransientSpecialCondition = mvarTransientSpecialCondition
			End If
		End Set
	End Property

	''' <summary>
	''' Every pipe is compared exactly with pipe 1, so zero or one pipe yields True.
	''' </summary>
	Public ReadOnly Property AllPipesSameDepth() As Boolean
		Get
			Dim i As Integer
			AllPipesSameDepth = True
			For i = 2 To NumJctTypePipes
				If mvarPipeDepthElev(i) <> mvarPipeDepthElev(1) Then
					AllPipesSameDepth = False
					Exit For
				End If
			Next i
		End Get
	End Property

	Public ReadOnly Property NumMDParams() As Integer
		Get
			NumMDParams = mvarNumMDParameters
		End Get
	End Property
	''' <summary>
	''' Parameters are 1-based; an index outside 1 to NumMDParams returns 0.
	''' </summary>
	Public ReadOnly Property MDParam(ByVal Index As Integer) As Integer
		Get
			' In EXE mode, runtime errors in these accessors are skipped, and the getter
			' returns the type default.
			If EXE_Mode = True Then On Error Resume Next

			If (Index > 0) And (Index <= mvarNumMDParameters) Then
				MDParam = mvarMDParameters(Index)
			End If
		End Get
	End Property
	''' <summary>
	''' An out of range connection returns 0, and negative stored pressures are also returned as
	''' 0.
	''' </summary>
	Public ReadOnly Property HydroPressAtPipe(ByVal ConnectionIndex As Integer) As Single
		Get
			If EXE_Mode = True Then On Error Resume Next

			If (ConnectionIndex >= 1) And (ConnectionIndex <= NumJctTypePipes) Then
				HydroPressAtPipe = mvarPipeHydroPressurePsid(ConnectionIndex)
			End If
			If HydroPressAtPipe < 0 Then HydroPressAtPipe = 0 'prevent negative head pressure
		End Get
	End Property
	''' <summary>
	''' The per-pipe properties accept indexes 1 to NumJctTypePipes only. Out of range sets are
	''' ignored and gets return 0.
	''' </summary>
	Public Property K_In(ByVal Index As Integer) As Single
		Get
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				K_In = mvarK_In(Index)
			End If
		End Get
		Set(ByVal Value As Single)
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				mvarK_In(Index) = Value
			End If
		End Set
	End Property

	Public Property LossType(ByVal Index As Integer) As Integer
		Get
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				LossType = mvarLossType(Index)
			End If
		End Get
		Set(ByVal Value As Integer)
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				mvarLossType(Index) = Value
			End If
		End Set
	End Property

	Public Property R_D(ByVal Index As Integer) As Single
		Get
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				R_D = mvarR_D(Index)
			End If
		End Get
		Set(ByVal Value As Single)
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				mvarR_D(Index) = Value
			End If
		End Set

	End Property
	Public Property PipeDepthElev(ByVal Index As Integer) As Single
		Get
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				PipeDepthElev = mvarPipeDepthElev(Index)
			End If
		End Get
		Set(ByVal Value As Single)
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				mvarPipeDepthElev(Index) = Value
			End If
		End Set
	End Property
	Public Property K_Out(ByVal Index As Integer) As Single
		Get
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				K_Out = mvarK_Out(Index)
			End If
		End Get
		Set(ByVal Value As Single)
			If EXE_Mode = True Then On Error Resume Next
			If (Index >= 1) And (Index <= NumJctTypePipes) Then
				mvarK_Out(Index) = Value
			End If
		End Set

	End Property
	Public ReadOnly Property PipeDepth(ByVal Index As Integer) As Single
		Get
			Dim Temp As Single
			If EXE_Mode = True Then On Error Resume Next

			' With unknown depth units or an out of range index, the depth is 0.
			If (Index >= 1) And (Index <= NumJctTypePipes) And (UnitsExist(DepthUnits) = True) Then
				Temp = (Convert_To_Feet(DepthUnits) * mvarPipeDepthElev(Index))

				'calculate depth of pipe below surface pressure node
				'this makes sure that the hydrostatic pressure calculations are consistent

				If (UsePipeElevation = True) Then
					'calculate depth of pipe below node
					If (ParentJctIndex > 0) Then
						' Depth is measured down from the liquid surface. For example, a
						' surface at 50 ft and a converted pipe value of 10 ft give a depth of
						' 40 ft.
						PipeDepth = (mvarLiquidElevationFt - Temp)
					Else
						PipeDepth = Temp
					End If
				Else
					PipeDepth = Temp
				End If
			Else
				PipeDepth = 0
			End If
		End Get

	End Property

	Public ReadOnly Property PipeElevFt(ByVal ConnectionIndex As Integer, Optional ByVal PipeIndex As Integer = -1, Optional ByVal UpdateElevations As Boolean = False) As Single
		'when requesting the updated pipe elevation from the parent object,
		'auto update before returning this information
		Get
			If EXE_Mode = True Then On Error Resume Next

			' The refresh reads JctObj(ParentJctIndex) without checking it, so
			' UpdateElevations needs a parent junction. The parent pipe index map is rebuilt
			' before any lookup uses it.
			If UpdateElevations = True Then SetInitialElevationData()
			If (UpdateElevations) Then
				With JctObj(ParentJctIndex)
					For count As Integer = 1 To .NumberOfPipes
						.PipeIndex(count) = PipeIndexFromTag(.PipeNumber(count))
					Next
				End With
			End If
			' A PipeIndex of zero or below selects by connection position. A positive
			' PipeIndex is matched against the parent's pipe list, and no match returns 0.
			If PipeIndex <= 0 Then
				'return value based on known connection index
				If (ConnectionIndex >= 1) And (ConnectionIndex <= NumJctTypePipes) Then PipeElevFt = mvarPipeElevFt(ConnectionIndex)
			Else
				'use the parent index to get the index from the system which will also be the same as the order added if done using the workspace order
				If ParentJctIndex > 0 Then
					With JctObj(ParentJctIndex)
						For count As Integer = 1 To .NumberOfPipes
							If .PipeIndex(count) = PipeIndex Then
								Return mvarPipeElevFt(count)
							End If
						Next
					End With
				End If

			End If
		End Get
	End Property

	Public Property OptimizeFlag() As Integer
		Get
			OptimizeFlag = mvarOptimizeFlag
		End Get
		Set(ByVal Value As Integer)
			If EXE_Mode = True Then On Error Resume Next

			mvarOptimizeFlag = Value
		End Set
	End Property


End Class
