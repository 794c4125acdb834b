' Builds the text lines that describe a tank junction's type-specific settings, either for a popup
' or, when TypeFlag is 2, for the design data sheets in the output report. A single function walks
' the tank's fields in a fixed order. For each line it shows, it advances a shared counter, stores
' a type code and stores the label text. At the end it saves the count in NumJctTypePopUpLines and
' returns the string array. In report mode, most items whose units or data are missing are still
' written, usually with "Unspecified", so the sheet lists them all; the popup leaves them out.
Partial Friend Class Tank

#Region "Variables Dependent on Tank Type"
    'Variables Dependent on Tank Type
    'TypeFlag= 2 is printing Design data sheets to output report
    Function FillJctTypePopUp(ByVal TypeFlag As Integer, ByRef Parent As JunctionCommon) As Object
        ' str1 and str2 are passed to GenerateTransientEventStrings further down and are later
        ' joined into the first and second event lines.
        Dim str1 As String
        Dim str2 As String
        ' When EXE_Mode is set, a statement that raises an error is skipped and the function goes
        ' on building the remaining lines rather than failing.
        If EXE_Mode Then
            On Error Resume Next
        End If
        Const DefaultStr As String = "Unspecified"
        Const MaxLines As Integer = 40
        Dim PopLines(MaxLines) As String
        Dim PopLineTypes(MaxLines) As Integer

        Dim I As Integer
        I = 0

        'Reservoir Type
        If XTSEnabled Then
            ' Both Reservoir Type and Known Parameters appear only when XTSEnabled is set, and
            ' they have no "Unspecified" form even in report mode.
            I = I + 1
            PopLineTypes(I) = 114
            PopLines(I) = "Reservoir Type: " & GetTankTypeText(TankType)
        End If

        'Known parameters initially
        If XTSEnabled Then
            I = I + 1
            PopLineTypes(I) = 116
            PopLines(I) = "Known Parameters Initially: "
            ' The cases are not in numeric order: 1 means pressure known and 2 means level known.
            ' Any other value leaves only the "Known Parameters Initially: " prefix on the line.
            Select Case KnownParametersInitially
                Case 0
                    PopLines(I) = PopLines(I) & "Liquid Level and Surface Pressure"
                Case 2
                    PopLines(I) = PopLines(I) & "Liquid Level Known, Surface Pressure To Be Calculated"
                Case 1
                    PopLines(I) = PopLines(I) & "Surface Pressure Known, Liquid Level To Be Calculated"
            End Select
        End If

        'Liquid surface level
        If LiquidSurfaceType = 0 Then
            ' LiquidSurfaceType only picks the label, elevation for 0 and height for anything
            ' else. Both labels show the same LiquidElevation value and units. The units check
            ' decides whether the number is shown at all.
            If UnitsExist(LiquidElevationUnits) Then
                I = I + 1
                PopLineTypes(I) = 115
                ' Display-unit category 0 is used here for elevation and height, and again below
                ' for tank bottom elevation and tank height.
                PopLines(I) = "Liquid Surface Elevation= " & ToSTR(LiquidElevation) & " " & GetCustomDisplayUnit(0, LiquidElevationUnits)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 115
                    PopLines(I) = "Liquid Surface Elevation= " & DefaultStr
                End If
            End If
        Else
            If UnitsExist(LiquidElevationUnits) Then
                I = I + 1
                PopLineTypes(I) = 115
                PopLines(I) = "Liquid Height= " & ToSTR(LiquidElevation) & " " & GetCustomDisplayUnit(0, LiquidElevationUnits)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 115
                    PopLines(I) = "Liquid Height= " & DefaultStr
                End If
            End If
        End If

        'Surface Pressure
        If UnitsExist(SurfacePressureUnits) Then
            I = I + 1
            PopLineTypes(I) = 103
            ' Category 6 is shared by surface pressure and by the maximum and minimum pressures
            ' below.
            PopLines(I) = "Surface Pressure= " & ToSTR(SurfacePressure) & " " & GetCustomDisplayUnit(6, SurfacePressureUnits)
        Else
            If TypeFlag = 2 Then
                I = I + 1
                PopLineTypes(I) = 103
                PopLines(I) = "Surface Pressure= " & DefaultStr
            End If
        End If

        'Density and related variables
        If (IsHeatTransferModeled() And UnitsExist(DensityUnits)) Then
            I = I + 1
            PopLineTypes(I) = 104
            PopLines(I) = "Density= " & ToSTR(Density) & " " & GetCustomDisplayUnit(8, DensityUnits)
        Else
            If TypeFlag = 2 Then
                I = I + 1
                PopLineTypes(I) = 104
                PopLines(I) = "Density= " & DefaultStr
            End If
        End If
        'Update Density With Temperature
        If IsHeatTransferModeled() Then
            ' This line depends only on heat transfer being modeled; TypeFlag has no effect here.
            I = I + 1
            PopLineTypes(I) = 134
            If UpdateDensityWithTemperature = True Then
                PopLines(I) = "Update Density With Temperature= Yes"
            Else
                PopLines(I) = "Update Density With Temperature= No"
            End If
        End If

        'Temperature
        If UnitsExist(TemperatureUnits) Then
            I = I + 1
            PopLineTypes(I) = 105
            PopLines(I) = "Temperature= " & ToSTR(Temperature) & " " & GetCustomDisplayUnit(7, TemperatureUnits)
        Else
            ' Unlike the other fallbacks, the "Unspecified" temperature also requires heat
            ' transfer to be modeled. A report for a model without heat transfer and without
            ' temperature units therefore has no temperature line.
            If TypeFlag = 2 And IsHeatTransferModeled() Then
                I = I + 1
                PopLineTypes(I) = 105
                PopLines(I) = "Temperature= " & DefaultStr
            End If
        End If

        'Tank Model
        If GetAppNumber() = 20 OrElse (GetAppNumber() = 6 AndAlso XTSEnabled) Then
            ' This block runs for application 20, or for application 6 with XTS. TankType 0 reads
            ' Infinite and every other value reads Finite. The finite details below need TankType
            ' 2, so a TankType of 1 shows only "Tank Model= Finite".
            I = I + 1
            PopLineTypes(I) = 114
            If TankType = 0 Then
                PopLines(I) = "Tank Model= Infinite"
            Else
                PopLines(I) = "Tank Model= Finite"
            End If

            If TankType = 2 Then
                'Finite Tank Volume
                If UnitsExist(InitialTankVolume_Units) Then
                    I = I + 1
                    PopLineTypes(I) = 132
                    PopLines(I) = "Volume= " & ToSTR(InitialTankVolume) & " " & GetCustomDisplayUnit(2, InitialTankVolume_Units)
                Else
                    If TypeFlag = 2 Then
                        I = I + 1
                        PopLineTypes(I) = 132
                        PopLines(I) = "Volume= " & DefaultStr
                    End If
                End If
                'Finite Tank Isothermal
                I = I + 1
                PopLineTypes(I) = 133
                Select Case FiniteTankThermodynamics
                    Case FiniteTankThermodynamicType.Adiabatic
                        PopLines(I) = "Thermodynamics= Adiabatic"
                    Case FiniteTankThermodynamicType.Isothermal
                        PopLines(I) = "Thermodynamics= Isothermal"
                    Case FiniteTankThermodynamicType.KnownHeatAndVolume
                        PopLines(I) = "Thermodynamics= Known Heat and Volume"
                End Select
                'Finite Tank Heat and Volume Known
                If UnitsExist(FiniteTankHeat_Units) Then
                    I = I + 1
                    PopLineTypes(I) = 135
                    PopLines(I) = "Heat Units= " & GetCustomDisplayUnit(25, FiniteTankHeat_Units)
                Else
                    If TypeFlag = 2 Then
                        I = I + 1
                        PopLineTypes(I) = 135
                        PopLines(I) = "Heat Units= " & DefaultStr
                    End If
                End If
                'Finite Tank Known Initial Conditions
                I = I + 1
                PopLineTypes(I) = 136
                PopLines(I) = "Initial Conditions= " & If(KnownInitialConditions, "Known", "Calculated")
            End If
        End If

        'Energy Balance
        'Finite Tank Energy Balance
        If (IsHeatTransferModeled() Or TypeFlag = 2) And Not (GetAppNumber() = 6 And XTSEnabled) Then
            I = I + 1
            PopLineTypes(I) = 106
            ' Only the value -1 reads ON; 0, 1 or any other value reads OFF.
            If BalanceEnergy = -1 Then
                PopLines(I) = "Energy Balance= ON"
            Else
                PopLines(I) = "Energy Balance= OFF"
            End If
        End If

        If XTSEnabled Then
            'Tank Bottom Elevation
            'Height
            'Area
            'Polytropic Constant
            'Pressure Max
            'Pressure Min
            If UnitsExist(TankElevationBottomUnits) And TankType >= 1 Then
                ' Geometry values are shown only for a non-infinite tank (TankType >= 1) that has
                ' units. For TankType 0 in report mode, the line reads "Unspecified" even when the
                ' units exist.
                I = I + 1
                PopLineTypes(I) = 117
                PopLines(I) = "Tank Bottom Elevation= " & ToSTR(TankElevationBottom) & " " & GetCustomDisplayUnit(0, TankElevationBottomUnits)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 117
                    PopLines(I) = "Tank Bottom Elevation= " & DefaultStr
                End If
            End If

            If UnitsExist(TankHeightUnits) And TankType >= 1 Then
                I = I + 1
                PopLineTypes(I) = 118
                PopLines(I) = "Tank Height= " & ToSTR(TankHeight) & " " & GetCustomDisplayUnit(0, TankHeightUnits)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 118
                    PopLines(I) = "Tank Height= " & DefaultStr
                End If
            End If

            If UseTankVolumeData > 0 And TankType >= 1 Then
                ' With non-uniform area data on a finite tank, two lines take the place of the
                ' area value: a heading and a line saying whether any data points exist. Both
                ' reuse the area code 119, and the NumDataPoints check decides which second line
                ' appears.
                I = I + 1
                PopLineTypes(I) = 119 'Defined same as Tank Area
                PopLines(I) = "Non-Uniform Tank Area"
                If mvarTankVolumeData.NumDataPoints > 0 Then
                    I = I + 1
                    PopLineTypes(I) = 119 'Defined same as Tank Area
                    PopLines(I) = "Tank Area Data Exists"
                Else
                    I = I + 1
                    PopLineTypes(I) = 119 'Defined same as Tank Area
                    PopLines(I) = "Tank Area Data Does Not Exist"
                End If
            Else
                If UnitsExist(TankAreaUnits) And TankType >= 1 Then
                    I = I + 1
                    PopLineTypes(I) = 119
                    PopLines(I) = "Tank Area= " & ToSTR(TankArea) & " " & GetCustomDisplayUnit(1, TankAreaUnits)
                Else
                    If TypeFlag = 2 Then
                        I = I + 1
                        PopLineTypes(I) = 119
                        ' The report fallback here reads "None" rather than DefaultStr.
                        PopLines(I) = "Tank Area = None"
                    End If
                End If
            End If

            ' The polytropic constant has no units check, so it is shown for every TankType 2
            ' tank. In report mode, any other type reads "Unspecified".
            If TankType = 2 Then
                I = I + 1
                PopLineTypes(I) = 120
                PopLines(I) = "Polytropic Constant= " & ToSTR(PolytropicConstant)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 120
                    PopLines(I) = "Polytropic Constant= " & DefaultStr
                End If
            End If

            ' The pressure limits apply only to TankType 2. A TankType 1 tank gets them only as
            ' "Unspecified" lines in report mode.
            If UnitsExist(PressureMaxUnits) And TankType = 2 Then
                I = I + 1
                PopLineTypes(I) = 130
                PopLines(I) = "Maximum Pressure= " & ToSTR(PressureMax) & " " & GetCustomDisplayUnit(6, PressureMaxUnits)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 130
                    PopLines(I) = "Maximum Pressure= " & DefaultStr
                End If
            End If

            If UnitsExist(PressureMinUnits) And TankType = 2 Then
                I = I + 1
                PopLineTypes(I) = 131
                PopLines(I) = "Minimum Pressure= " & ToSTR(PressureMin) & " " & GetCustomDisplayUnit(6, PressureMinUnits)
            Else
                If TypeFlag = 2 Then
                    I = I + 1
                    PopLineTypes(I) = 131
                    PopLines(I) = "Minimum Pressure= " & DefaultStr
                End If
            End If
        End If

        'Elevations
        If TypeFlag = 2 Then
            ' These report-only headings appear without values and act as labels for the pipe
            ' depth and K factor sections of the data sheet.
            I = I + 1
            PopLineTypes(I) = 109
            PopLines(I) = "Pipe Depth Data"
        End If

        'Minor Losses
        If TypeFlag = 2 Then
            I = I + 1
            PopLineTypes(I) = 108
            PopLines(I) = "K Factor Data"
        End If

        ' The event text is built every time, before the test below decides whether any event line
        ' is needed.
        GenerateTransientEventStrings(mvarEventParameter, mvarEventOperator, mvarEventValue, mvarEventValueUnits, mvarEventFirstLocation, mvarEventFirstObject, mvarEventSecondLocation, mvarEventSecondObject, str1, str2)

        'Transient: Event Control
        If TypeFlag = 2 Or (AbsoluteTime >= 1 And (mvarEventParameter(0) >= 0 Or mvarEventParameter(1) >= 0)) Then
            If mvarEventParameter(0) >= 0 Or TypeFlag = 2 Then
                I = I + 1
                PopLineTypes(I) = 128
                If mvarEventParameter(0) < 0 Then
                    ' Outside report mode this slot always has a parameter >= 0, so only report
                    ' mode can reach the "Unspecified" text.
                    If TypeFlag = 2 Then PopLines(I) = "First Event = Unspecified"
                Else
                    PopLines(I) = "First Event = " & str1
                End If
            End If

            If (AbsoluteTime >= 2 And mvarEventParameter(1) >= 0) Or TypeFlag = 2 Then
                I = I + 1
                PopLineTypes(I) = 129
                If mvarEventParameter(1) < 0 Then
                    If TypeFlag = 2 Then PopLines(I) = "Second Event = Unspecified"
                Else
                    PopLines(I) = "Second Event = " & str2
                End If
            End If
        End If

        'Transients:
        'Curves
        'Initiation
        If mvarTransientData(0).YDataVaries(1) Or mvarTransientData(1).YDataVaries(1) Or TypeFlag = 2 Then

            ' The transient section opens when either transient curve's YDataVaries(1) is set, or
            ' in report mode. The Transient Model line is then left out for applications 6 and 20.
            If Not GetAppNumber() = 6 And Not GetAppNumber() = 20 Then
                I = I + 1
                PopLineTypes(I) = 121
                PopLines(I) = "Transient Model: "
                ' A TransientModel outside 0 to 3 leaves only the "Transient Model: " prefix on
                ' the line.
                Select Case TransientModel
                    Case 0
                        PopLines(I) = PopLines(I) & "None"
                    Case 1
                        PopLines(I) = PopLines(I) & "Liquid Surface Elevation"
                    Case 2
                        PopLines(I) = PopLines(I) & "Surface Pressure"
                    Case 3
                        PopLines(I) = PopLines(I) & "Relief Pressure"
                End Select
            End If

            I = I + 1
            PopLineTypes(I) = 127
            ' An AbsoluteTime outside 0 to 3 leaves this counted slot without text.
            Select Case AbsoluteTime
                Case 0
                    PopLines(I) = "Transient Initiation: Start Time"
                Case 1
                    PopLines(I) = "Transient Initiation: Single Event"
                Case 2
                    PopLines(I) = "Transient Initiation: Cyclic Dual Events"
                Case 3
                    PopLines(I) = "Transient Initiation: Sequential Dual Events"
            End Select

            I = I + 1
            PopLineTypes(I) = 122
            PopLines(I) = "First Transient Data"
            If mvarTransientData(0).YDataVaries(1) Then
                PopLines(I) = PopLines(I) & " = Exists"
            Else
                PopLines(I) = PopLines(I) & " = " & DefaultStr
            End If

            'Modified to use absolute time instead of flag
            If AbsoluteTime >= 2 Or TypeFlag = 2 Then
                I = I + 1
                PopLineTypes(I) = 123
                PopLines(I) = "Second Transient Data"
                If mvarTransientData(1).YDataVaries(1) Then
                    PopLines(I) = PopLines(I) & " = Exists"
                Else
                    PopLines(I) = PopLines(I) & " = " & DefaultStr
                End If
            End If

            If TypeFlag = 2 Then
                I = I + 1
                PopLineTypes(I) = 126
                PopLines(I) = "Repeat Transient= "
                ' The line reads "Yes" if either of the two transients repeats.
                If (mvarRepeatTransient(0) Or mvarRepeatTransient(1)) Then
                    PopLines(I) = PopLines(I) & "Yes"
                Else
                    PopLines(I) = PopLines(I) & "No"
                End If
            End If

            ' Condition 0 is written only in report mode, and 1 is always written. Any other value
            ' adds no line.
            Select Case TransientSpecialCondition
                Case 0
                    If TypeFlag = 2 Then
                        I = I + 1
                        PopLineTypes(I) = 125
                        PopLines(I) = "Transient Special Condition: None"
                    End If
                Case 1
                    I = I + 1
                    PopLineTypes(I) = 125
                    PopLines(I) = "Transient Special Condition: Ignore Data"
            End Select
        End If 'transient

        ' When automated sizing is used anywhere, the flag maps as follows: 5 gives Sized, 3 gives
        ' cost used in sizing, 2 gives cost report only, and any other value gives None. Otherwise
        ' the cost line appears only when full cost information is shown. Then flag 2 reads
        ' Included and anything else reads Not Included.
        If IsAutomatedSizingUsedAny() Then
            Select Case mvarOptimizeFlag
                Case 5
                    I = I + 1
                    PopLineTypes(I) = 112
                    PopLines(I) = "Sizing Level= Sized"
                Case 2, 3
                    I = I + 1
                    PopLineTypes(I) = 112
                    If mvarOptimizeFlag = 3 Then
                        PopLines(I) = "Sizing Level= CostUsed in Sizing"
                    Else
                        PopLines(I) = "Sizing Level= Cost Report Only"
                    End If
                Case Else
                    I = I + 1
                    PopLineTypes(I) = 112
                    PopLines(I) = "Sizing Level= None"
            End Select
        Else
            If ShowFullCostInfo() Then
                Select Case mvarOptimizeFlag
                    Case 2
                        I = I + 1
                        PopLineTypes(I) = 112
                        PopLines(I) = "Cost Report= Included"
                    Case Else
                        I = I + 1
                        PopLineTypes(I) = 112
                        PopLines(I) = "Cost Report= Not Included"
                End Select
            End If
        End If

        ' The returned array always has 41 slots, so callers must use this count to know how many
        ' lines were filled. The count runs from slot 1.
        NumJctTypePopUpLines = I

        ' The string array is returned wrapped as Object. Slot 0 and every slot after
        ' NumJctTypePopUpLines are left unset.
        FillJctTypePopUp = PopLines

    End Function

#End Region

End Class
