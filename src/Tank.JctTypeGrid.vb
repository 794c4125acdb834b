' Fills a C1FlexGridClassic edit grid with this tank's properties as section headers followed by
' label/value rows, and each row carries a fixed numeric code as its fifth argument. It first
' removes the inherited inlet elevation rows, then adds the Model section, whose rows depend on
' the application number, the XTS flag, the tank type and which parameters are known initially.
' After that come the fixed pipe depth and K factor rows, an optional transient section, the
' common junction rows supplied by the parent, and an optional cost section. Rows appear in the
' grid in the order the calls are made. A value that has units is shown as the formatted number
' followed by its custom display unit; when the unit is not set, the row shows "Unspecified" or is
' left out entirely.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Native
Partial Friend Class Tank
	
    ''' <summary>
    ''' Rows are appended to GEGrid after any rows already in it, so the caller must have added the
    ''' common rows that contain "Inlet Elevation" before calling this.
    ''' </summary>
    Public Function FillJctTypeGrid(ByRef GEGrid As C1FlexGridClassic, ByRef Parent As JunctionCommon)

        ' In EXE_Mode a failing row call is skipped and filling carries on with the next row;
        ' otherwise the error goes back to the caller.
        If EXE_Mode Then
            On Error Resume Next
        End If

        'This function fills the type grid for the specified junction

        Const NORMAL_STRING_SUB_TITLE As String = "Unspecified"

        Dim NodeIndex As Integer
        Dim added As Boolean

		Dim CommonSuccess As Boolean

		' Used as the value of every row whose unit, or whose data, is not set.
		Dim NormalStringSubTitle As String = NORMAL_STRING_SUB_TITLE

		'Remove Inlet Invert Elevation (we do not need it for tanks)

		With GEGrid
			' Finds the first row whose column 3 reads "Inlet Elevation" and removes it along with
			' the row below it, which moves up to the same index after the first removal. Exit For
			' is needed because the loop bound was fixed before the rows shrank.
			For NodeIndex = 0 To .Rows - 1
				If .Cell(CellPropertySettings.flexcpText, NodeIndex, 3) = "Inlet Elevation" Then
					.RemoveItem(NodeIndex)
					.RemoveItem(NodeIndex)
					Exit For
				End If
			Next 
		End With
		
		CommonSuccess = AddCheckBoxGridHeaderSection(GEGrid, "Model", 0, 0, False)

		' The reservoir type and known-parameters rows appear only under XTS or application 9.
		' Graded tanks get no known-parameters row, and a value outside the three cases adds no
		' row.
		If XTSEnabled Or GetAppNumber("") = 9 Then
			added = CBool(AddCheckBoxGridRow(GEGrid, "Reservoir Type", GetTankTypeText(TankType), 0, 114, "", False, ""))

			If TankType <> TankTypes.GradedTank Then
				Select Case KnownParametersInitially
					Case KnownParameterEnums.kpBoth
						added = CBool(AddCheckBoxGridRow(GEGrid, "Known Parameters Initially", "Liquid Level and Surface Pressure", 0, 116, "", False, ""))

					Case KnownParameterEnums.kpElev
						added = CBool(AddCheckBoxGridRow(GEGrid, "Known Parameters Initially", "Liquid Level Known, Surface Pressure To Be Calculated", 0, 116, "", False, ""))

					Case KnownParameterEnums.kpSurfPress
						added = CBool(AddCheckBoxGridRow(GEGrid, "Known Parameters Initially", "Surface Pressure Known, Liquid Level To Be Calculated", 0, 116, "", False, ""))

				End Select

			End If
		End If

		' This filter applies even when the known-parameters row above is hidden. The level row is
		' left out only for a non-graded tank whose surface pressure is known and whose level is
		' calculated; for example, kpSurfPress on a cylindrical tank shows only the pressure row.
		If TankType = TankTypes.GradedTank Or KnownParametersInitially <> KnownParameterEnums.kpSurfPress Then
			' Both labels show the same LiquidElevation value under code 115; only the label
			' depends on LiquidSurfaceType.
			If LiquidSurfaceType = LiquidSurfaceTypes.SurfaceElevation Then
				If UnitsExist(LiquidElevationUnits) Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Liquid Surface Elevation", CStr(ToSTR(LiquidElevation)) & " " & GetCustomDisplayUnit(UnitTypes.ULength, LiquidElevationUnits), 0, 115, "", False, ""))
				Else
					added = CBool(AddCheckBoxGridRow(GEGrid, "Liquid Surface Elevation", NormalStringSubTitle, 0, 115, "", False, ""))
				End If
			Else
				If UnitsExist(LiquidElevationUnits) Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Liquid Height", CStr(ToSTR(LiquidElevation)) & " " & GetCustomDisplayUnit(UnitTypes.ULength, LiquidElevationUnits), 0, 115, "", False, ""))
				Else
					added = CBool(AddCheckBoxGridRow(GEGrid, "Liquid Height", NormalStringSubTitle, 0, 115, "", False, ""))
				End If
			End If
		End If
		
		' This is the mirror of the level rule: the pressure row is hidden only when a non-graded
		' tank knows its level and calculates its pressure, so kpBoth shows both rows.
		If TankType = TankTypes.GradedTank Or KnownParametersInitially <> KnownParameterEnums.kpElev Then
			If UnitsExist(SurfacePressureUnits) Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Surface Pressure", CStr(ToSTR(SurfacePressure)) & " " & GetCustomDisplayUnit(UnitTypes.UPressNoVac, SurfacePressureUnits), 0, 103, "", False, ""))
			Else
				added = CBool(AddCheckBoxGridRow(GEGrid, "Surface Pressure", NormalStringSubTitle, 0, 103, "", False, ""))
			End If
		End If

		' Without a density unit, the row appears as "Unspecified" only when VariableProperties is
		' 1 or more; otherwise it is omitted.
		If UnitsExist(DensityUnits) Then
			added = CBool(AddCheckBoxGridRow(GEGrid, "Density", CStr(ToSTR(Density)) & " " & GetCustomDisplayUnit(UnitTypes.UMassDensity, DensityUnits), 0, 104, "", False, ""))
		Else
			If ComponentData.SystemData.VariableProperties >= 1 Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Density", NormalStringSubTitle, 0, 104, "", False, ""))
			End If
		End If

		' Yes/No follows the UpdateDensityWithTemperature flag and is shown only when heat
		' transfer is modeled.
		If IsHeatTransferModeled() = True Then
			added = CBool(AddCheckBoxGridRow(GEGrid, "Update Density with Temperature", If(UpdateDensityWithTemperature, "Yes", "No"), 0, 134, "", False, ""))
		End If
		
		' Without a temperature unit, the row appears only when heat transfer is modeled.
		If UnitsExist(TemperatureUnits) Then
			added = CBool(AddCheckBoxGridRow(GEGrid, "Temperature", CStr(ToSTR(Temperature)) & " " & GetCustomDisplayUnit(UnitTypes.UTemperature, TemperatureUnits), 0, 105, "", False, ""))
		Else
			If IsHeatTransferModeled() = True Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Temperature", NormalStringSubTitle, 0, 105, "", False, ""))
			End If
		End If

		' Finite-tank volume and thermodynamics rows appear for application 20, or for application
		' 6 with XTS.
		If GetAppNumber("") = 20 OrElse (GetAppNumber("") = 6 AndAlso XTSEnabled = True) Then
			If TankType = TankTypes.FiniteTank Then
				If UnitsExist(InitialTankVolume_Units) Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Volume", CStr(ToSTR(InitialTankVolume)) & " " & GetCustomDisplayUnit(UnitTypes.UVolume, InitialTankVolume_Units), 0, 132, "", False, ""))
				Else
					added = CBool(AddCheckBoxGridRow(GEGrid, "Volume", NormalStringSubTitle, 0, 132, "", False, ""))
				End If
				
				Select Case FiniteTankThermodynamics
					Case FiniteTankThermodynamicType.Adiabatic
						added = CBool(AddCheckBoxGridRow(GEGrid, "Thermodynamics", "Adiabatic", 0, 133, "", False, ""))
						
					Case FiniteTankThermodynamicType.Isothermal
						added = CBool(AddCheckBoxGridRow(GEGrid, "Thermodynamics", "Isothermal", 0, 133, "", False, ""))
						
					Case FiniteTankThermodynamicType.KnownHeatAndVolume
						added = CBool(AddCheckBoxGridRow(GEGrid, "Thermodynamics", "Known Heat and Volume", 0, 133, "", False, ""))
						
				End Select
				
				' This row shows only the unit name with no number, since no heat value is
				' displayed here.
				If UnitsExist(FiniteTankHeat_Units) Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Heat Units", GetCustomDisplayUnit(UnitTypes.UHeat, FiniteTankHeat_Units), 0, 135, "", False, ""))
				Else
					added = CBool(AddCheckBoxGridRow(GEGrid, "Heat Units", NormalStringSubTitle, 0, 135, "", False, ""))
				End If
				
				' Shows "Known" or "Calculated" depending on the KnownInitialConditions flag.
				added = CBool(AddCheckBoxGridRow(GEGrid, "Initial Conditions", If(KnownInitialConditions, "Known", "Calculated"), 0, 136, "", False, ""))
			End If
		End If

		' Geometry rows appear under XTS or application 9, but never under application 6. So
		' application 6 with XTS gets the finite-tank rows above but not these.
		If (XTSEnabled Or GetAppNumber("") = 9) And Not (GetAppNumber("") = 6) Then
			If UnitsExist(TankElevationBottomUnits) Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Tank Bottom Elevation", CStr(ToSTR(TankElevationBottom)) & " " & GetCustomDisplayUnit(UnitTypes.ULength, TankElevationBottomUnits), 0, 117, "", False, ""))
			Else
				' The check relies on the order of the tank type values: types ordered below
				' CylindricalTank get no "Unspecified" geometry rows.
				If TankType >= TankTypes.CylindricalTank Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Tank Bottom Elevation", NormalStringSubTitle, 0, 117, "", False, ""))
				End If
			End If
			
			If UnitsExist(TankHeightUnits) Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Tank Height", CStr(ToSTR(TankHeight)) & " " & GetCustomDisplayUnit(UnitTypes.ULength, TankHeightUnits), 0, 118, "", False, ""))
			Else
				If TankType >= TankTypes.CylindricalTank Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Tank Height", NormalStringSubTitle, 0, 118, "", False, ""))
				End If
			End If
			
			' With volume data selected on a cylindrical or later type, the single area value is
			' replaced by a row that reports whether area data points exist. The code stays 119
			' either way.
			If (UseTankVolumeData > 0) And TankType >= TankTypes.CylindricalTank Then
				If mvarTankVolumeData.NumDataPoints > 0 Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Non-Uniform Tank Area", "Apply New Tank Area Data", 0, 119, "", False, ""))
				Else
					added = CBool(AddCheckBoxGridRow(GEGrid, "Non-Uniform Tank Area", "Tank Area Data Does Not Exist", 0, 119, "", False, ""))
				End If
			Else
				If UnitsExist(TankAreaUnits) Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Tank Area", CStr(ToSTR(TankArea)) & " " & GetCustomDisplayUnit(UnitTypes.UArea, TankAreaUnits), 0, 119, "", False, ""))
				Else
					If TankType >= TankTypes.CylindricalTank Then
						added = CBool(AddCheckBoxGridRow(GEGrid, "Tank Area", NormalStringSubTitle, 0, 119, "", False, ""))
					End If
				End If
			End If
			
			' A finite tank shows its polytropic constant with no unit, or "Unspecified" when it is not above 0.
			If TankType = TankTypes.FiniteTank And PolytropicConstant > 0 Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Polytropic Constant", ToSTR(PolytropicConstant), 0, 120, "", False, ""))
			Else
				If TankType = TankTypes.FiniteTank Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Polytropic Constant", NormalStringSubTitle, 0, 120, "", False, ""))
				End If
			End If
			
			' Pressure limits are shown whenever their units are set, whatever the tank type, but
			' "Unspecified" rows appear only for finite tanks.
			If UnitsExist(PressureMaxUnits) Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Maximum Pressure", CStr(ToSTR(PressureMax)) & " " & GetCustomDisplayUnit(UnitTypes.UPressNoVac, PressureMaxUnits), 0, 130, "", False, ""))
			Else
				If TankType = TankTypes.FiniteTank Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Maximum Pressure", NormalStringSubTitle, 0, 130, "", False, ""))
				End If
			End If
			
			' Same rule as the maximum pressure row above.
			If UnitsExist(PressureMinUnits) Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Minimum Pressure", CStr(ToSTR(PressureMin)) & " " & GetCustomDisplayUnit(UnitTypes.UPressNoVac, PressureMinUnits), 0, 131, "", False, ""))
			Else
				If TankType = TankTypes.FiniteTank Then
					added = CBool(AddCheckBoxGridRow(GEGrid, "Minimum Pressure", NormalStringSubTitle, 0, 131, "", False, ""))
				End If
			End If
		End If
        
		' The energy balance row needs heat transfer to be modeled and is left out for application
		' 6 with XTS.
		If IsHeatTransferModeled() = True And Not (GetAppNumber("") = 6 And XTSEnabled = True) Then
			If BalanceEnergy = True Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Energy Balance", "On", 0, 106, "", False, ""))
			Else
				added = CBool(AddCheckBoxGridRow(GEGrid, "Energy Balance", "Off", 0, 106, "", False, ""))
			End If
		End If
		
		' These two rows are always added, with a fixed prompt instead of a current value.
		CommonSuccess = AddCheckBoxGridHeaderSection(GEGrid, "Pipe Depth & Loss Coefficients", 0, 0, False)
		added = CBool(AddCheckBoxGridRow(GEGrid, "Pipe Depth Data", "Apply New Pipe Depth Data", 0, 109, "", False, ""))
		added = CBool(AddCheckBoxGridRow(GEGrid, "K Factor Data", "Apply New K Factor Data", 0, 108, "", False, ""))

		' The transient section appears only when ShowTransientFeatures allows it. A transient
		' model value outside the four cases adds no row.
		If ComponentData.ShowTransientFeatures() = True Then
			CommonSuccess = AddCheckBoxGridHeaderSection(GEGrid, "Transient Data", 0, 0, False)
			
			Select Case TransientModel
				Case TransientModels.None
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Model", "None", 0, 121, "", False, ""))
				Case TransientModels.LiquidLevel
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Model", "Liquid Elevation", 0, 121, "", False, ""))
				Case TransientModels.SurfacePressure
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Model", "Surface Pressure", 0, 121, "", False, ""))
				Case TransientModels.ReliefPressure
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Model", "Relief Pressure", 0, 121, "", False, ""))
			End Select
			
			' A negative index marks the event as undefined. Otherwise the label comes from
			' GetEventText on the EventParameter property, while the check reads the
			' mvarEventParameter field.
			If mvarEventParameter(0) < 0 Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "First Event", "Undefined", 0, 128, "", False, ""))
			Else
				added = CBool(AddCheckBoxGridRow(GEGrid, "First Event", GetEventText(EventParameter(0), False), 0, 128, "", False, ""))
			End If
			' Same rule as the first event, using index 1.
			If mvarEventParameter(1) < 0 Then
				added = CBool(AddCheckBoxGridRow(GEGrid, "Second Event", "Undefined", 0, 129, "", False, ""))
			Else
				added = CBool(AddCheckBoxGridRow(GEGrid, "Second Event", GetEventText(EventParameter(1), False), 0, 129, "", False, ""))
			End If
			
			' An initiation type outside the four listed cases adds no row.
			Select Case AbsoluteTime
				Case AbsoluteTimeType.StartTime
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Initiation", "Start Time", 0, 127, "", False, ""))
				Case AbsoluteTimeType.SingleEvent
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Initiation", "Single Event", 0, 127, "", False, ""))
				Case AbsoluteTimeType.CyclicDualEvent
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Initiation", "Cyclic Dual Events", 0, 127, "", False, ""))
				Case AbsoluteTimeType.SequentialDualEvent
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Initiation", "Sequential Dual Events", 0, 127, "", False, ""))
			End Select
			
			'RepeatTransient is UT level
			If mvarRepeatTransient(0) Or mvarRepeatTransient(1) Then
				' The row shows "Yes" when either of the two repeat entries is set.
				added = CBool(AddCheckBoxGridRow(GEGrid, "Repeat Transient", "Yes", 0, 126, "", False, ""))
			Else
				added = CBool(AddCheckBoxGridRow(GEGrid, "Repeat Transient", "No", 0, 126, "", False, ""))
			End If
			
			' A special condition value other than the two listed adds no row.
			Select Case TransientSpecialCondition
				Case TransientSpecialConditionType.None
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Special Condition", "None", 0, 125, "", False, ""))
				Case TransientSpecialConditionType.IgnoreTransientData
					added = CBool(AddCheckBoxGridRow(GEGrid, "Transient Special Condition", "Ignore Transient Data", 0, 125, "", False, ""))
			End Select
		End If

		' The header must be added before the parent's rows so that those rows fall under
		' "Optional". The parent is passed both as the object whose method is called and as its
		' argument.
		CommonSuccess = AddCheckBoxGridHeaderSection(GEGrid, "Optional", 0, 0, False)
		Call Parent.FillEditGridJctCommon(GEGrid, Parent, False)

		'COST
		If ShowFullCostInfo() Then
			' The cost section is added last and only when ShowFullCostInfo allows it.
			CommonSuccess = AddCheckBoxGridHeaderSection(GEGrid, "Cost", 0, 0, False)
			' "Included" only for flag 2 (cost report), as in the pop-up. Any other flag gives "Not Included".
			Select Case mvarOptimizeFlag
				Case OptimizeFlagEnum.optflagReportOnly
					added = CBool(AddCheckBoxGridRow(GEGrid, "Cost Report", "Included", 0, 112, "", False, ""))
				Case Else
					added = CBool(AddCheckBoxGridRow(GEGrid, "Cost Report", "Not Included", 0, 112, "", False, ""))
			End Select
		End If

	End Function
End Class
