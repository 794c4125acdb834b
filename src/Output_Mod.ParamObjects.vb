Partial Module Output_Mod


    ''' <summary>
    ''' Builds every output-parameter table in one pass. The tables cover pipes, junctions, pipe
    ''' sizing, pumps, valves, heat exchangers, tanks, costs, pipe heat transfer, slurry and the
    ''' workspace labels, and most have a transient twin. Each table is recreated by ReDim, so
    ''' calling this again drops the objects built by any earlier call, along with anything later
    ''' stored in them. Some labels and visibility depend on ComplexityLevel, XTSEnabled or
    ''' IsAutomatedSizingUsedAny(). Those are read only at the moment of the call, so this method
    ''' has to run again after any of them changes.
    ''' </summary>
    Friend Sub SetUpOutputParamObjects()

        ' One counter serves every loop below. Each For resets it, so no loop depends on the value
        ' the previous loop left behind.
        Dim N As Integer

        ' In EXE_Mode a failing statement is skipped and execution continues with the next one. A
        ' bad entry then leaves one field at its earlier value instead of aborting the setup.
        ' Outside EXE_Mode the first error leaves the method, and every table after that point is
        ' not rebuilt.
        If EXE_Mode Then On Error Resume Next

        ' The upper bound is also the highest ID. Element 0 is never filled and stays Nothing, so
        ' every reader indexes from 1.
        ReDim PipeOutputParams(196)
        ' The loop bound and the ReDim bound are written as separate numbers and must change
        ' together. If only the ReDim is raised, the new slots stay Nothing. If a Case is numbered
        ' above the loop bound, it is never reached: a Case 197 would match no N, because the loop
        ' stops at 196, and the table would also have no slot for it.
        For N = 1 To 196
            ' Each pass creates its own object, so settings made for one ID never leak into
            ' another. The transient pipe table later reads these objects back by the same index,
            ' so every slot from 1 to 196 must exist before that loop starts.
            PipeOutputParams(N) = New OutputParameter

            ' The With block binds PipeOutputParams(N) once. Every dotted assignment down to End
            ' With, including those inside the Select, writes to this one object.
            With PipeOutputParams(N)
                ' ID equals the array index and is the key other code relies on. The AppDefault
                ' assignments after the loop and the ID tests in the transient table use these
                ' numbers, so renumbering a Case moves its settings onto another output.
                .ID = N
                ' Every row of this table gets ObjType 2, the same value the pipe workspace label
                ' table uses at the end of the method. The junction tables use 1. The transient
                ' pipe table further down never assigns ObjType.
                .ObjType = 2
                ' DisplayStatus 0 with AppDefault 0 means the row can be shown but is not among
                ' the default columns until AppDefault is raised after the loop.
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                ' Sorting is on unless a Case turns it off. The heat transfer area, the roughness,
                ' the text rows, the submergence and depth rows, the original size rows and the
                ' placeholders switch it off. The pipe name row sets it back to True explicitly
                ' even though it is text.
                .CanBeSorted = True
                ' By default a row is not an input. Geometry, design factors, the ambient
                ' temperature, the heat transfer area, the model, fluid, junction list, material,
                ' size, schedule, name and status rows turn this on, and so does every
                ' placeholder.
                .InputType = False
                ' By default a row holds a number. The rows that switch this on are the names,
                ' model, fluid, material, size, schedule, status, the connected-junction list, the
                ' correction state and the hidden status numbers 143 to 145.
                .TextOnlyOutput = False
                ' Every Case inherits these defaults and sets only what differs. A Case that does
                ' not touch ArchiveTransient keeps Always, which means the transient copy test
                ' treats it like any other Always row.
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                ' The case numbers are sparse. Any ID from 1 to 196 without its own Case falls to
                ' Case Else and becomes a hidden placeholder. Select Case matches by value, so the
                ' order of the blocks has no effect: 168, listed between 80 and 81, still sets
                ' index 168.
                Select Case N
                    Case 3
                        ' ID 3 later receives AppDefault 2, so volumetric flow becomes the second
                        ' default column, right after the pipe name.
                        .OutputCtrlName = "Volumetric Flow Rate"
                        ' Each defined row carries four labels: the control name, the column
                        ' header passed to SetHeaderText, the short VRText prefix and the long
                        ' Description. After the Select, all four are copied into the ...ENGLISH
                        ' fields.
                        .SetHeaderText("Vol. Flow Rate")
                        .VRText = "Q = "
                        .Description = "Volumetric flow rate in pipe"
                        ' UsesUnits and UnitType normally travel together. Rows with units set
                        ' UsesUnits True and a UnitType of zero or more. Unitless rows set
                        ' UsesUnits False with UnitType -1. The hidden gage pressure rows 160 and
                        ' 161 are the pipe rows that break this pairing.
                        .UsesUnits = True
                        .UnitType = 4
                        ' OutputGroup 2 collects the pipe flow rows: volumetric flow, mass flow,
                        ' velocity and the accumulated flows 138 and 139. Every other pipe row is
                        ' spread over groups 1, 3, 5, 7, 8, 9, 10, 11 and 12.
                        .OutputGroup = 2

                    Case 4
                        .OutputCtrlName = "Mass Flow Rate"
                        .SetHeaderText("Mass Flow Rate")
                        ' The apostrophe is part of the literal text, so the label reads m' =
                        ' followed by the value.
                        .VRText = "m' = "
                        .Description = "Mass flow rate in pipe"
                        .UsesUnits = True
                        ' UnitType 5 is also used by the mass flow rows of the junction, pump,
                        ' valve, heat exchanger, tank and slurry tables. The accumulated mass flow
                        ' at ID 139 uses 28 instead.
                        .UnitType = 5
                        .OutputGroup = 2

                    Case 7
                        .OutputCtrlName = "Velocity"
                        .SetHeaderText("Velocity")
                        .VRText = "V = "
                        .Description = "Average velocity in pipe"
                        .UsesUnits = True
                        ' Velocity uses UnitType 3. The slurry table reuses 3 for its velocity
                        ' rows, such as V50, terminal velocity and the settling velocities.
                        .UnitType = 3
                        .OutputGroup = 2

                    Case 8
                        ' Inlet and outlet static pressures are IDs 8 and 9. After the loop they
                        ' receive AppDefault 12 and 13, so they sit near the end of the default
                        ' column list rather than near the front.
                        .OutputCtrlName = "Pressure Static Inlet"
                        .SetHeaderText("P Static In")
                        .VRText = "P In = "
                        .Description = "Static pressure at pipe inlet"
                        .UsesUnits = True
                        ' UnitType 6 is used by every absolute pressure row of this table: the
                        ' static and stagnation inlet, outlet and average values, the static
                        ' maximum and minimum, the minimum vapor pressure and the hidden gage
                        ' pressures. The pressure differences use 11 instead.
                        .UnitType = 6
                        ' OutputGroup 1 holds the pressures, pressure losses, gradients, heads and
                        ' gradelines. The ambient pressures 157 and 158, the minimum vapor
                        ' pressure and the vapor pressure margin join the same group.
                        .OutputGroup = 1

                    Case 9
                        .OutputCtrlName = "Pressure Static Outlet"
                        .SetHeaderText("P Static Out")
                        .VRText = "P Out = "
                        .Description = "Static pressure at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 10
                        ' Hidden only. The archive level stays Always from the defaults, so the
                        ' value is still treated as archived even though it is not displayed.
                        .DisplayStatus = -1 'Do Not Display
                        ' The hidden row still gets full labels. These are copied into the English
                        ' fields and carried into the transient pipe table along with its other
                        ' fields whenever its archive level passes the copy test there.
                        .OutputCtrlName = "Pressure Static Average"
                        .SetHeaderText("P Static Avg")
                        .VRText = "P Avg = "
                        .Description = "Average static pressure in pipe"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 11
                        ' Stagnation inlet and outlet, IDs 11 and 12, become default columns 14
                        ' and 15, the last two of the fifteen pipe defaults.
                        .OutputCtrlName = "Pressure Stagnation Inlet"
                        .SetHeaderText("P Stag. In")
                        .VRText = "Po In = "
                        .Description = "Stagnation (total) pressure at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 12
                        .OutputCtrlName = "Pressure Stagnation Outlet"
                        .SetHeaderText("P Stag. Out")
                        .VRText = "Po Out = "
                        .Description = "Stagnation (total) pressure at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 13
                        .DisplayStatus = -1 'Do Not Display
                        ' Like the static average at ID 10, the stagnation average is only hidden.
                        ' It keeps every other field, including archive level Always.
                        .OutputCtrlName = "Pressure Stagnation Average"
                        .SetHeaderText("P Stag. Avg")
                        .VRText = "Po Avg = "
                        .Description = "Average (total) stagnation pressure in pipe"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 14
                        ' Maximum and minimum static pressure, IDs 14 and 15, become default
                        ' columns 4 and 5, ahead of the elevations and well ahead of the inlet and
                        ' outlet pressures.
                        .OutputCtrlName = "Pressure Static Maximum"
                        .SetHeaderText("P Static Max")
                        .VRText = "P Max = "
                        .Description = "Maximum static pressure in pipe"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 15
                        .OutputCtrlName = "Pressure Static Minimum"
                        .SetHeaderText("P Static Min")
                        .VRText = "P Min = "
                        .Description = "Minimum static pressure in pipe"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 16
                        ' The dynamic pressure uses UnitType 11, the same value as the pressure
                        ' differences 17, 18, 19, 21 and 22, not the 6 used by the absolute
                        ' pressures above it.
                        .OutputCtrlName = "Pressure Dynamic"
                        .SetHeaderText("Dyn. Pres.")
                        .VRText = "P Dyn = "
                        .Description = "Dynamic pressure in pipe"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 17
                        ' ID 17 becomes default column 9 and the stagnation total at ID 22 becomes
                        ' column 8, so the stagnation loss is listed before the static loss in the
                        ' default columns.
                        .OutputCtrlName = "Pressure Loss Static Total"
                        .SetHeaderText("dP Static Total")
                        .VRText = "dPtot = "
                        .Description = "Static pressure difference from pipe inlet to outlet"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 18
                        ' Wall friction (18), component loss (19) and their combined total (142)
                        ' are three separate IDs. ID 142 sits far from the other two in the
                        ' numbering, but the Select matches by value, so it still fills slot 142.
                        .OutputCtrlName = "Pressure Loss Static Friction Wall"
                        .SetHeaderText("dP Static Friction Wall")
                        .VRText = "dPfctw = "
                        ' The line continuations join three literals into one description before
                        ' the English copy is taken after the Select, so the copy holds the joined
                        ' text.
                        .Description = "Static pressure drop along pipe due to pipe wall friction " & _
                                       "but not components in the pipe (e.g. fittings). Equal to stagnation " & _
                                       "loss due to pipe wall friction because velocity is constant."
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 19
                        .OutputCtrlName = "Pressure Loss Static Friction Component"
                        .SetHeaderText("dP Static Component")
                        .VRText = "dPcom = "
                        .Description = "Static pressure drop of components (fittings & losses) in the pipe. " & _
                                       "Excludes pipe wall friction."
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 21
                        ' No Case exists for ID 20, so that slot falls to Case Else and becomes a
                        ' hidden placeholder between 19 and 21. IDs 1, 2, 5 and 6 at the start of
                        ' the table become placeholders in the same way.
                        .OutputCtrlName = "Pressure Loss Gravity"
                        .SetHeaderText("dP Gravity")
                        .VRText = "dPgrv = "
                        .Description = "Pressure drop along pipe due to gravity (pipe elevation changes)"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 22
                        ' ID 22 becomes default column 8, the first of the pressure loss columns
                        ' in the default set. It is followed by the static loss at 17 and the
                        ' gravity loss at 21.
                        .OutputCtrlName = "Pressure Loss Stag. Total"
                        .SetHeaderText("dP Stag. Total")
                        .VRText = "dPo = "
                        .Description = "Stagnation pressure difference from pipe inlet to outlet"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 23
                        ' The three per-length pressure rows 23 to 25 share UnitType 13. The head
                        ' gradient at ID 26 uses 30, the value the slurry head-gradient rows also
                        ' use.
                        .OutputCtrlName = "Pressure Gradient Stag. Total"
                        .SetHeaderText("dP/dx")
                        .VRText = "dP/dx = "
                        .Description = "Stagnation (total) pressure drop per unit length along pipe"
                        .UsesUnits = True
                        .UnitType = 13
                        .OutputGroup = 1

                    Case 24
                        .OutputCtrlName = "Pressure Gradient Friction Wall"
                        .SetHeaderText("dPfw/dx")
                        .VRText = "dPfw/dx = "
                        .Description = "Pressure drop per unit length along pipe due to wall friction only " & _
                                       "but not components in the pipe (e.g. fittings)."
                        .UsesUnits = True
                        .UnitType = 13
                        .OutputGroup = 1

                    Case 25
                        .OutputCtrlName = "Pressure Gradient Gravity"
                        .SetHeaderText("dPg/dx")
                        .VRText = "dPg/dx = "
                        .Description = "Pressure drop per unit length along pipe due to gravity only"
                        .UsesUnits = True
                        .UnitType = 13
                        .OutputGroup = 1

                    Case 26
                        ' UnitType 30 also appears in the slurry table, on Iw, Im, Jm, the minimum
                        ' Im and the standard Jm rows.
                        .OutputCtrlName = "Head Gradient"
                        .SetHeaderText("dH/dx")
                        .VRText = "dH/dx = "
                        .Description = "Head loss per unit length along pipe due to pipe wall friction only " & _
                                       "but not components in the pipe (e.g. fittings)."
                        .UsesUnits = True
                        .UnitType = 30
                        .OutputGroup = 1

                    Case 27
                        ' The gradelines 27 to 30 use UnitType 0. So do the head loss 31, the
                        ' length 102, the dynamic head 127, the equivalent length 129, the
                        ' elevations 130 and 131, the hidden averages 140 and 141, and the
                        ' submergence and depth rows 146 to 151.
                        .OutputCtrlName = "Gradeline Hydraulic Inlet (HGL)"
                        .SetHeaderText("HGL Inlet")
                        ' Here Description is assigned before VRText. The order of assignments
                        ' inside a Case has no effect, because each field is written once.
                        .Description = "Hydraulic gradeline (HGL) at pipe inlet"
                        .VRText = "HGL In = "
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                    Case 28
                        .OutputCtrlName = "Gradeline Hydraulic Outlet (HGL)"
                        .SetHeaderText("HGL Outlet")
                        .VRText = "HGL Out = "
                        .Description = "Hydraulic gradeline (HGL) at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                    Case 29
                        .OutputCtrlName = "Gradeline Energy Inlet (EGL)"
                        .SetHeaderText("EGL Inlet")
                        .VRText = "EGL In = "
                        .Description = "Energy gradeline (EGL) at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                    Case 30
                        .OutputCtrlName = "Gradeline Energy Outlet (EGL)"
                        .SetHeaderText("EGL Outlet")
                        .VRText = "EGL Out = "
                        .Description = "Energy gradeline (EGL) at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                    Case 31
                        ' ID 31 receives AppDefault 11 after the loop. This places head loss
                        ' between the gravity loss (column 10) and the inlet static pressure
                        ' (column 12) in the default columns.
                        .OutputCtrlName = "Head Loss (dH)"
                        .SetHeaderText("dH")
                        .VRText = "dH = "
                        .Description = "Head loss in pipe. Includes losses due to friction and fittings & losses."
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1

                    Case 35
                        ' OutputGroup 3 gathers the pipe temperature rows: inlet, outlet, average
                        ' and loss, the inner wall temperatures, the ambient temperature and the
                        ' outer surface temperatures 165 to 167.
                        .OutputCtrlName = "Temperature Inlet"
                        .SetHeaderText("T Inlet")
                        .VRText = "Tin = "
                        .Description = "Stagnation (total) temperature at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 36
                        .OutputCtrlName = "Temperature Outlet"
                        .SetHeaderText("T Outlet")
                        .VRText = "Tout = "
                        .Description = "Stagnation (total) temperature at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 37
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Temperature Stagnation Average"
                        .SetHeaderText("T Stag. Avg")
                        .VRText = "To Avg = "
                        .Description = "Average stagnation (total) temperature in pipe"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 38
                        ' The temperature loss uses UnitType 26, distinct from the 7 used by
                        ' absolute temperatures. The junction temperature loss, the heat exchanger
                        ' temperature drop and the heat exchanger LMTD use 26 as well.
                        .OutputCtrlName = "Temperature Loss"
                        .SetHeaderText("dT")
                        .VRText = "dT = "
                        .Description = "Stagnation temperature loss along pipe"
                        .UsesUnits = True
                        .UnitType = 26
                        .OutputGroup = 3

                    Case 52

                        ' Density and specific volume (ID 137) are the only pipe rows in
                        ' OutputGroup 5. Density keeps archive level Always and is never hidden by
                        ' any test in this Case.
                        .OutputCtrlName = "Density of Fluid Average"
                        .SetHeaderText("Density Avg")
                        .VRText = "Rho Avg = "
                        .Description = "Average static density of fluid in pipe"
                        .UsesUnits = True
                        .UnitType = 8
                        .OutputGroup = 5

                    Case 61
                        ' OutputGroup 7 holds the averaged fluid properties: viscosity here,
                        ' conductivity at ID 64 and specific heat at ID 67. Viscosity alone has no
                        ' complexity test and keeps archive level Always.
                        .OutputCtrlName = "Viscosity of Fluid Average"
                        .SetHeaderText("Viscosity Avg")
                        .VRText = "Mu Avg = "
                        .Description = "Average dynamic viscosity of fluid in pipe. If a non-Netownian model is used, this is the apparent, Newtonian viscosity."
                        .UsesUnits = True
                        .UnitType = 19
                        .OutputGroup = 7

                    Case 64
                        ' Conductivity and specific heat, IDs 64 and 67, combine the heat transfer
                        ' archive level with the complexity display test that follows in each
                        ' Case.
                        .OutputCtrlName = "Conductivity of Fluid Average"
                        .SetHeaderText("k Average")
                        .VRText = "k Avg = "
                        .Description = "Average thermal conductivity of fluid in pipe"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 7
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        ' Hidden when ComplexityLevel is 100 or more and shown below that. At 99
                        ' the column is offered, at 100 it is not. The archive level is set on the
                        ' line above, independent of this display test.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 67
                        .OutputCtrlName = "Specific Heat of Fluid Average"
                        .SetHeaderText("cp Average")
                        .VRText = "cp Avg = "
                        .Description = "Average specific heat (heat capacity) at constant pressure of fluid in pipe"
                        .UsesUnits = True
                        .UnitType = 16
                        .OutputGroup = 7
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        ' Same display test: hidden at ComplexityLevel 100 and above, while the
                        ' heat transfer archive level still applies.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 68

                        ' The minimum vapor pressure uses UnitType 6 like the absolute pressures.
                        ' The vapor pressure margin at ID 164 uses 11 like the pressure
                        ' differences.
                        .OutputCtrlName = "Vapor Pressure Minimum"
                        .SetHeaderText("Vapor Pressure Min")
                        .VRText = "Pv Min = "
                        .Description = "Minimum fluid vapor pressure in pipe"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 69
                        ' Heat rate and heat flux (69, 70) carry the heat transfer archive level.
                        ' Unlike conductivity and specific heat, they have no complexity test and
                        ' are offered at every level.
                        .OutputCtrlName = "Heat Rate"
                        .SetHeaderText("Heat Rate")
                        .VRText = "q = "
                        .Description = "Rate of heat flow into pipe"
                        .UsesUnits = True
                        .UnitType = 25
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 70
                        .OutputCtrlName = "Heat Flux"
                        .SetHeaderText("Heat Flux")
                        .VRText = "q' = "
                        .Description = "Heat flux into pipe based on the pipe inner wall area"
                        .UsesUnits = True
                        .UnitType = 14
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 71
                        ' Wall inlet and outlet temperatures (71, 72) stay visible at every
                        ' complexity level. Only the wall average at ID 73 is hidden from level
                        ' 100 up.
                        .OutputCtrlName = "Temperature Wall Inlet"
                        .SetHeaderText("Twall In")
                        .VRText = "Tw In = "
                        .Description = "Inside wall temperature at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 72
                        .OutputCtrlName = "Temperature Wall Outlet"
                        .SetHeaderText("Twall Out")
                        .VRText = "Tw Out = "
                        .Description = "Inside wall temperature at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 73
                        .OutputCtrlName = "Temperature Wall Average"
                        .SetHeaderText("Twall Avg")
                        .VRText = "Tw Avg = "
                        .Description = "Average inside wall temperature along pipe"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        ' The display test and the archive level are independent. The row can be
                        ' hidden yet still carry the heat transfer archive level.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 74
                        ' The wall resistance here and the total resistance at ID 172 share
                        ' UnitType 18 and OutputGroup 12, and both keep archive level Always.
                        .OutputCtrlName = "Resistance Wall"
                        .SetHeaderText("Resistance Wall")
                        .VRText = "Rwall = "
                        .Description = "Hydraulic resistance along pipe due to pipe wall friction but not components in the pipe (e.g. fittings) (= DHwall/Q^2)"
                        .UsesUnits = True
                        .UnitType = 18
                        .OutputGroup = 12

                    Case 78
                        .OutputCtrlName = "Flow Energy Inlet"
                        .SetHeaderText("Energy In")
                        .VRText = "E In = "
                        .Description = "Flow energy at pipe inlet (mass flow rate times inlet stagnation enthalpy)"
                        .UsesUnits = True
                        .UnitType = 25
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        ' Hidden from ComplexityLevel 100 up, like the outlet flow energy below.
                        ' Both keep the heat transfer archive level.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 79
                        .OutputCtrlName = "Flow Energy Outlet"
                        .SetHeaderText("Energy Out")
                        .VRText = "E Out = "
                        .Description = "Flow energy at pipe outlet (mass flow rate times outlet stagnation enthalpy)"
                        .UsesUnits = True
                        .UnitType = 25
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 80
                        ' The internal (80), external (168) and overall (81) convection
                        ' coefficients share UnitType 17, OutputGroup 10 and the heat transfer
                        ' archive level. None of them has a complexity test.
                        .OutputCtrlName = "Convection Coef. Internal"
                        .SetHeaderText("Int. Conv. Coef.")
                        .VRText = "h Int. = "
                        .Description = "Average heat transfer convection coefficient between the fluid and the inner pipe wall referenced to pipe inner wall area"
                        .UsesUnits = True
                        .UnitType = 17
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 168
                        .OutputCtrlName = "Convection Coef. External"
                        .SetHeaderText("Ext. Conv. Coef.")
                        .VRText = "h Ext. = "
                        .Description = "Average heat transfer convection coefficient between the outer pipe wall and the ambient referenced to outer-most surface area"
                        .UsesUnits = True
                        .UnitType = 17
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 81
                        .OutputCtrlName = "Convection Coef. Overall"
                        .SetHeaderText("Overall Conv. Coef.")
                        .VRText = "U = "
                        .Description = "Average heat transfer convection coefficient between the fluid and the ambient temperature referenced to pipe inner wall area"
                        .UsesUnits = True
                        .UnitType = 17
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 82
                        .OutputCtrlName = "Heat Transfer Area"
                        .SetHeaderText("Heat Transfer Area")
                        .VRText = "HT Area = "
                        .Description = "The total heat transfer area of the pipe referenced to pipe inner wall area"
                        .UsesUnits = True
                        .UnitType = 1
                        ' Marked as an input and excluded from sorting, unlike the computed heat
                        ' transfer values around it.
                        .CanBeSorted = False
                        .InputType = True
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 86
                        ' The friction factor, Reynolds number and Prandtl number set UsesUnits
                        ' False with UnitType -1. They stay sortable, because CanBeSorted keeps
                        ' its default True, and they keep archive level Always.
                        .OutputCtrlName = "Friction Factor"
                        .SetHeaderText("f")
                        .VRText = "f = "
                        .Description = "Average friction factor in pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12
                    Case 89
                        .OutputCtrlName = "Reynolds Number"
                        .SetHeaderText("Reynolds No.")
                        .VRText = "Re = "
                        .Description = "Average Reynolds number in pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12
                    Case 92
                        .OutputCtrlName = "Prandtl Number"
                        .SetHeaderText("Prandtl No.")
                        .VRText = "Pr = "
                        .Description = "Average Prandtl number in pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12
                        ' Only this dimensionless number is subject to the complexity test.
                        ' Friction factor and Reynolds number above stay visible at every level.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 99

                        ' OutputGroup 9 holds the loss factors 99 to 101, the geometry rows and
                        ' the descriptive text rows: model, junction list, material, size,
                        ' schedule, name and status. The fluid name alone uses group 8.
                        .OutputCtrlName = "Loss Factor Friction (fL/D)"
                        .SetHeaderText("fL/D")
                        .VRText = "Kf = "
                        .Description = "Friction factor times length divided by diameter"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 9

                    Case 100

                        .OutputCtrlName = "Loss Factor Components (K)"
                        .SetHeaderText("K")
                        .VRText = "Kc = "
                        .Description = "K loss factor in pipe due to fittings (additional losses)"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 9

                    Case 101

                        .OutputCtrlName = "Loss Factor Total (fL/D + K)"
                        .SetHeaderText("fL/D + K")
                        .VRText = "Kt = "
                        .Description = "Total pipe friction and K factor due to fittings"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 9
                        ' The sum row is set to Never, while its two parts above keep the default
                        ' Always.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 102
                        ' Length, hydraulic diameter and flow area (102 to 104) are marked as
                        ' inputs but stay sortable, unlike the text input rows that follow them.
                        .OutputCtrlName = "Length"
                        .SetHeaderText("Length")
                        .VRText = "L = "
                        .Description = "Pipe length"
                        .UsesUnits = True
                        .UnitType = 0
                        .InputType = True
                        .OutputGroup = 9
                        ' Geometry inputs use the static-area archive level rather than Always.
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 103
                        .OutputCtrlName = "Diameter Hydraulic"
                        .SetHeaderText("Hyd. Diameter")
                        .VRText = "Dh = "
                        .Description = "Pipe hydraulic diameter"
                        .UsesUnits = True
                        .UnitType = 10
                        .InputType = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 104
                        .OutputCtrlName = "Area Flow"
                        .SetHeaderText("Flow Area")
                        .VRText = "A = "
                        .Description = "Pipe cross-sectional flow area"
                        .UsesUnits = True
                        .UnitType = 1
                        .InputType = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 105

                        ' Roughness is an input with UsesUnits False and UnitType -1. Like the
                        ' other text input rows, it is set to archive level Never a few lines
                        ' down.
                        .OutputCtrlName = "Roughness Parameter"
                        .SetHeaderText("Roughness")
                        .VRText = "eps = "
                        .Description = "Roughness parameter for friction model"
                        .UsesUnits = False
                        .UnitType = -1
                        .CanBeSorted = False
                        .InputType = True
                        ' Text-only and unsortable, because the roughness is reported as text
                        ' rather than as a number with units.
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 107
                        ' The ambient temperature is an input that stays sortable. It uses the
                        ' heat transfer archive level rather than the static-area level that the
                        ' geometry inputs use.
                        .OutputCtrlName = "Temperature Ambient"
                        .SetHeaderText("T Ambient")
                        .VRText = "T Amb = "
                        .Description = "Ambient temperature outside of pipe"
                        .UsesUnits = True
                        .UnitType = 7
                        .InputType = True
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                    Case 108
                        .OutputCtrlName = "Heat Transfer Model"
                        .SetHeaderText("Heat Transfer Model")
                        .VRText = "HT Model = "
                        .Description = "Heat transfer model in pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        ' Combines the text-only input flags with the complexity test, so at
                        ' ComplexityLevel 100 and above the model name is hidden as well.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 109
                        ' The fluid name is the only pipe row in OutputGroup 8. Otherwise it
                        ' shares the text input flags and archive level Never with the rows around
                        ' it.
                        .OutputCtrlName = "Fluid Name"
                        .SetHeaderText("Fluid")
                        .VRText = "Fluid = "
                        .Description = "Name of fluid in pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 8
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 110
                        ' The connected junction IDs form one text value, which is why the row is
                        ' both unsortable and text-only. The junction table reports the matching
                        ' list of pipes at its ID 39.
                        .OutputCtrlName = "Junctions Connected"
                        .SetHeaderText("Junctions (Up, Down)")
                        .VRText = "Jct = "
                        .Description = "ID Numbers of junctions connected to pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 111
                        ' Material, nominal size, schedule, name and status (111 to 115) share the
                        ' same text input flags and archive level Never. Only the name at ID 114
                        ' re-enables sorting.
                        .OutputCtrlName = "Material"
                        .SetHeaderText("Pipe Material")
                        .VRText = ""
                        .Description = "Material of pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 112
                        ' The label is chosen here, once. If automated sizing is switched on or
                        ' off later, this entry keeps the old wording until this method runs
                        ' again. Both branches share the fields set after End If.
                        If IsAutomatedSizingUsedAny() Then
                            .OutputCtrlName = "Sized Pipe Nominal Size"
                            .SetHeaderText("Sized - Nominal Size")
                            .VRText = "Sized = "
                            .Description = "Nominal pipe size after the automated sizing process"
                        Else
                            .OutputCtrlName = "Nominal Size"
                            .SetHeaderText("Pipe Nominal Size")
                            .VRText = ""
                            .Description = "Nominal size of pipe"
                        End If
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 113
                        ' Same switch as ID 112: the schedule label follows the sizing state at
                        ' the time of this call.
                        If IsAutomatedSizingUsedAny() Then
                            .OutputCtrlName = "Sized Pipe Schedule/Type"
                            .SetHeaderText("Sized - Schedule/Type")
                            .VRText = "Sized = "
                            .Description = "Pipe schedule/type after the automated sizing process"
                        Else
                            .OutputCtrlName = "Schedule/Type"
                            .SetHeaderText("Pipe Schedule/Type")
                            .VRText = ""
                            .Description = "Schedule or type of material for pipe"
                        End If
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 114
                        ' The name is text but sortable. Its archive level is Never, so the
                        ' transient pipe loop carries ID 114 across by an explicit ID test rather
                        ' than through the archive test.
                        .OutputCtrlName = "Name of Pipe"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 115
                        ' Status is a text input that is neither sortable nor archived, like the
                        ' material, size and schedule rows before it.
                        .OutputCtrlName = "Status of Pipe"
                        .SetHeaderText("Status")
                        .VRText = "Status = "
                        .Description = "Indicator of whether the pipe is open or closed"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 121
                        ' The sizing state also moves the cost between output groups. The same ID
                        ' sits in group 11 under sizing and in group 12 otherwise.
                        If IsAutomatedSizingUsedAny() Then
                            .OutputCtrlName = "Sized Pipe Cost/Value Total"
                            .SetHeaderText("Sized - Cost/Value")
                            .VRText = "Cost = "
                            .Description = "Cost or value of the pipe based on the automated sizing parameter. Preferred units will be used."
                            .OutputGroup = 11
                        Else
                            .OutputCtrlName = "Pipe Cost/Value Total"
                            .SetHeaderText("Cost/Value")
                            .VRText = "Cost = "
                            .Description = "Cost or value of the pipe. Preferred units will be used."
                            .OutputGroup = 12
                        End If
                        .UsesUnits = True
                        .UnitType = 20
                        ' Hidden at ComplexityLevel 100 and above, whichever label branch was
                        ' taken.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 127
                        ' The dynamic head mirrors the dynamic pressure at ID 16, but uses
                        ' UnitType 0 instead of 11.
                        .OutputCtrlName = "Head Dynamic"
                        .SetHeaderText("Dyn. Head")
                        .VRText = "H Dyn = "
                        .Description = "Dynamic head in pipe"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1

                    Case 128
                        ' The residence time is the only pipe row that uses UnitType 24.
                        .OutputCtrlName = "Residence Time"
                        .SetHeaderText("Res. Time")
                        .VRText = "R Time = "
                        .Description = "Residence time of fluid in pipe - equal to pipe length divided by fluid velocity"
                        .UsesUnits = True
                        .UnitType = 24
                        .OutputGroup = 12

                    Case 129
                        ' The equivalent length uses UnitType 0 like the pipe length, but sits in
                        ' OutputGroup 12 rather than the geometry group 9 and is not an input.
                        .OutputCtrlName = "Equivalent Length"
                        .SetHeaderText("Equiv. Length")
                        .VRText = "Eq. Len. = "
                        .Description = "Equivalent length of pipe which includes fitting losses"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 12

                    Case 130
                        ' Inlet and outlet elevations become default columns 6 and 7 after the
                        ' loop. Like length and diameter, they use the static-area archive level.
                        .OutputCtrlName = "Elevation Inlet"
                        .SetHeaderText("Elevation Inlet")
                        .VRText = "El_in = "
                        .Description = "Elevation at the pipe inlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .InputType = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 131
                        .OutputCtrlName = "Elevation Outlet"
                        .SetHeaderText("Elevation Outlet")
                        .VRText = "El_out = "
                        .Description = "Elevation at the pipe outlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .InputType = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 132
                        ' The three design factors (132 to 134) are unitless inputs in OutputGroup
                        ' 12 with the static-area archive level. Only the heat transfer factor at
                        ' ID 134 is hidden at ComplexityLevel 100 and above.
                        .OutputCtrlName = "Design Factor"
                        .SetHeaderText("Design Factor")
                        .VRText = "Dsgn Fct = "
                        .Description = "Design Factor for the pipe friction loss"
                        .UsesUnits = False
                        .UnitType = -1
                        .InputType = True
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 133
                        .OutputCtrlName = "Design Factor Fittings & Losses"
                        .SetHeaderText("Dsgn Fct Fitting Loss")
                        .VRText = "Dsgn Fct Ftg = "
                        .Description = "Design Factor for the pipe fittings & losses"
                        .UsesUnits = False
                        .UnitType = -1
                        .InputType = True
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 134
                        .OutputCtrlName = "Design Factor Heat Transfer"
                        .SetHeaderText("Dsgn Fct Heat Xfer")
                        .VRText = "Dsgn Fct HT = "
                        .Description = "Design Factor for the pipe heat transfer"
                        .UsesUnits = False
                        .UnitType = -1
                        .InputType = True
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display


                    Case 137
                        ' Specific volume uses UnitType 34 and carries archive level Never, while
                        ' density at ID 52, in the same group, keeps Always.
                        .OutputCtrlName = "Specific Volume Average"
                        .SetHeaderText("Spec. Vol. Avg")
                        .VRText = "s.v. Avg = "
                        .Description = "Average static specific volume in pipe"
                        .UsesUnits = True
                        .UnitType = 34
                        .OutputGroup = 5
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 138
                        .OutputCtrlName = "Volumetric Flow Rate Accumulated"
                        .SetHeaderText("Vol. Flow Rate Acc.")
                        .VRText = "QAcc = "
                        .Description = "Cumulative volumetric flow rate in a pipe up to current time"
                        .UsesUnits = True
                        .UnitType = 2
                        .OutputGroup = 2
                        ' Hidden unless XTSEnabled, but the XTS archive level on the next line is
                        ' set either way.
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS

                    Case 139
                        .OutputCtrlName = "Mass Flow Rate Accumulated"
                        .SetHeaderText("Mass Flow Rate Acc.")
                        .VRText = "m'Acc = "
                        .Description = "Cumulative mass flow rate in a pipe up to current time"
                        .UsesUnits = True
                        .UnitType = 28
                        .OutputGroup = 2
                        ' Same pairing as ID 138: visibility follows XTSEnabled, the archive level
                        ' does not.
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS

                    Case 140
                        .DisplayStatus = -1 'Do Not Display
                        ' EGL Average and HGL Average (140, 141) are hidden and use UnitType 0
                        ' like the other gradelines. Their header is Undefined even though their
                        ' control name, VRText and description are filled in.
                        .OutputCtrlName = "EGL Average"
                        .SetHeaderText("Undefined")
                        .VRText = "EGL Avg. = "
                        .Description = "Average EGL in pipe"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                        ' Hidden and set to Never, so this average only exists as a
                        ' placeholder-like entry with a real description.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 141
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "HGL Average"
                        .SetHeaderText("Undefined")
                        .VRText = "HGL Avg. = "
                        .Description = "Average HGL in pipe"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 142
                        ' The total friction loss combines the wall and component losses of IDs 18
                        ' and 19 in one row, with the same UnitType 11 and OutputGroup 1.
                        .OutputCtrlName = "Pressure Loss Static Friction Total"
                        .SetHeaderText("dP Static Friction Total")
                        .VRText = "dPftot = "
                        .Description = "Overall static pressure drop due to wall friction and components " & _
                                       "(fittings & losses) in the pipe. Equal to stagnation loss due " & _
                                       "to friction because velocity is constant."
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 143
                        ' These status rows (143 to 145) are hidden and text-only, yet they keep
                        ' the default archive level Always. The transient copy therefore treats
                        ' them as archived rows.
                        .DisplayStatus = -1 'Do Not Display
                        ' These hidden rows get no control name, and their header and VRText read
                        ' Undefined. Only the Description states what each one holds.
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the model status"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12

                    Case 144
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the solution status"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12

                    Case 145
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the special condition"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12

                    Case 146
                        ' Submergence inlet and outlet (146, 147) use UnitType 0 and OutputGroup
                        ' 12. They set no archive level, so they keep Always from the defaults.
                        .OutputCtrlName = "Submergence Inlet"
                        .SetHeaderText("Submergence In")
                        .VRText = "Submg In = "
                        .Description = "The minimum required distance of the pipe inlet centerline below a liquid surface to prevent vortexing (HI Standard 9.8.7 1998)"
                        .UsesUnits = True
                        .CanBeSorted = False
                        .UnitType = 0
                        .OutputGroup = 12
                        ' Hidden from ComplexityLevel 100 up and never sortable. The same pair of
                        ' settings is repeated for the depth and margin rows that follow.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 147
                        .OutputCtrlName = "Submergence Outlet"
                        .SetHeaderText("Submergence Out")
                        .VRText = "Submg Out = "
                        .Description = "The minimum required distance of the pipe outlet centerline below a liquid surface to prevent vortexing (HI Standard 9.8.7 1998)"
                        .UsesUnits = True
                        .CanBeSorted = False
                        .UnitType = 0
                        .OutputGroup = 12
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 148
                        ' Depth inlet and outlet (148, 149) share the flags of the submergence
                        ' rows: UnitType 0, unsortable, and hidden from ComplexityLevel 100 up.
                        .OutputCtrlName = "Depth Inlet"
                        .SetHeaderText("Depth In")
                        .VRText = "Dpth In = "
                        .Description = "The distance of the pipe inlet centerline below the liquid surface if connected to a reservoir junction"
                        .UsesUnits = True
                        .CanBeSorted = False
                        .UnitType = 0
                        .OutputGroup = 12
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 149
                        .OutputCtrlName = "Depth Outlet"
                        .SetHeaderText("Depth Out")
                        .VRText = "Dpth Out = "
                        .Description = "The distance of the pipe outlet centerline below the liquid surface if connected to a reservoir junction"
                        .UsesUnits = True
                        .CanBeSorted = False
                        .UnitType = 0
                        .OutputGroup = 12
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 150
                        ' The margins 150 and 151 complete the submergence set. Like IDs 146 to
                        ' 149, they keep archive level Always.
                        .OutputCtrlName = "Submergence Inlet Margin"
                        .SetHeaderText("Submergence In Margin")
                        .VRText = "Submg In Mgn = "
                        .Description = "The difference between the minimum required submergence and the actual submergence at the pipe inlet if connected to a reservoir junction"
                        .UsesUnits = True
                        .CanBeSorted = False
                        .UnitType = 0
                        .OutputGroup = 12
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 151
                        .OutputCtrlName = "Submergence Outlet Margin"
                        .SetHeaderText("Submergence Out Margin")
                        .VRText = "Submg Out Mgn = "
                        .Description = "The difference between the minimum required submergence and the actual submergence at the pipe outlet if connected to a reservoir junction"
                        .UsesUnits = True
                        .CanBeSorted = False
                        .UnitType = 0
                        .OutputGroup = 12
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 153
                        ' The scale factor uses UnitType 22, the value the pump efficiency rows
                        ' also use, and sits in the geometry group 9. It keeps archive level
                        ' Always.
                        .OutputCtrlName = "Scale Factor"
                        .SetHeaderText("Scale Factor")
                        .VRText = "Scl Fct = "
                        .Description = "Scaling factor applied to the pipe as a percentage of diameter. This is also referred to as the ID reduction."
                        .UsesUnits = True
                        .UnitType = 22
                        .OutputGroup = 9
                        ' The scale factor is shown only below ComplexityLevel 100.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 154
                        ' Fluid volume (154) and fluid mass (174) are listed together although
                        ' their IDs differ by 20. Because the Select matches by value, each still
                        ' fills its own slot.
                        .OutputCtrlName = "Volume Fluid"
                        .SetHeaderText("Fluid Volume")
                        .VRText = "Fluid Vol = "
                        .Description = "The total volume of the fluid in the pipe"
                        .UsesUnits = True
                        .CanBeSorted = True
                        .UnitType = 2
                        .OutputGroup = 12

                    Case 174
                        ' Fluid mass uses UnitType 28. This value is shared with the accumulated
                        ' mass flows and with the tank liquid mass.
                        .OutputCtrlName = "Mass Fluid"
                        .SetHeaderText("Fluid Mass")
                        .VRText = "Fluid Mass = "
                        .Description = "The total mass of the fluid in the pipe"
                        .UsesUnits = True
                        .CanBeSorted = True
                        .UnitType = 28
                        .OutputGroup = 12

                    Case 157
                        .OutputCtrlName = "Pressure Ambient Inlet"
                        .SetHeaderText("P Ambient In")
                        .VRText = "P Amb In = "
                        .Description = "The ambient pressure at the inlet of the pipe"
                        .UsesUnits = True
                        .CanBeSorted = True
                        .UnitType = 12
                        .OutputGroup = 1
                        ' Ambient pressures use the same complexity test. They remain sortable,
                        ' unlike the submergence rows.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 158
                        .OutputCtrlName = "Pressure Ambient Outlet"
                        .SetHeaderText("P Ambient Out")
                        .VRText = "P Amb Out = "
                        .Description = "The ambient pressure at the outlet of the pipe"
                        .UsesUnits = True
                        .CanBeSorted = True
                        .UnitType = 12
                        .OutputGroup = 1
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 160
                        ' Hidden, with UsesUnits False even though a UnitType is set. The row
                        ' keeps archive level Always from the defaults.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The maximum gage pressure"
                        .UsesUnits = False
                        .UnitType = 6
                        .OutputGroup = 12

                    Case 161
                        ' ID 161 mirrors ID 160 for the minimum: hidden, UsesUnits False with
                        ' UnitType 6, and archive level Always.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The minimum gage pressure"
                        .UsesUnits = False
                        .UnitType = 6
                        .OutputGroup = 12

                    Case 163
                        ' The effective Hazen-Williams factor is unitless, keeps archive level
                        ' Always and stays visible at every complexity level.
                        .OutputCtrlName = "Effective Hazen-Williams Factor"
                        .SetHeaderText("Effective Hazen-Williams")
                        .VRText = "Chw = "
                        .Description = "The effective Hazen-Williams factor for the pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12

                    Case 164
                        ' Per its description, the vapor pressure margin is the minimum over inlet
                        ' and outlet. It uses the pressure-difference UnitType 11.
                        .OutputCtrlName = "Vapor Pressure Margin Minimum"
                        .SetHeaderText("Vapor Pressure Margin Min")
                        .VRText = "Pv Margin Min = "
                        .Description = "Minimum margin between static pressure and fluid vapor pressure in pipe (inlet or outlet)"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1


                    Case 165
                        ' The outer surface temperatures 165 to 167 share UnitType 7, OutputGroup
                        ' 3 and the heat transfer archive level. None of them has a complexity
                        ' test, unlike the inner wall average at ID 73.
                        .OutputCtrlName = "Temperature Outer Surface Inlet"
                        .SetHeaderText("T Outer Surf In")
                        .VRText = "Ts In = "
                        .Description = "Temperature of the outer-most surface (pipe wall if no insulation)e at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer


                    Case 166
                        .OutputCtrlName = "Temperature Outer Surface Outlet"
                        .SetHeaderText("T Outer Surf Out")
                        .VRText = "Ts Out = "
                        .Description = "Temperature of the outer-most surface (pipe wall if no insulation) at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 167
                        .OutputCtrlName = "Temperature Outer Surface Average"
                        .SetHeaderText("T Outer Surf Avg")
                        .VRText = "Ts Avg = "
                        .Description = "Average temperature of the outer-most surface (pipe wall if no insulation) along pipe"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 169
                        .OutputCtrlName = "Original Pipe Nominal Size"
                        .SetHeaderText("Original - Nominal Size")
                        .VRText = "Original = "
                        .Description = "Nominal pipe size initially before automated sizing"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11
                        ' This row only means something alongside automated sizing, so it is
                        ' hidden otherwise. It keeps archive level Always from the defaults.
                        If Not IsAutomatedSizingUsedAny() Then
                            .DisplayStatus = -1 'Do Not Display
                        End If

                    Case 170
                        ' This row uses the same sizing test as ID 169 to decide visibility. Like
                        ' ID 169, it keeps archive level Always even when hidden.
                        .OutputCtrlName = "Original Pipe Type/Schedule"
                        .SetHeaderText("Original - Type/Schedule")
                        .VRText = "Original = "
                        .Description = "Pipe type/schedule initially before automated sizing"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11
                        If Not IsAutomatedSizingUsedAny() Then
                            .DisplayStatus = -1 ' Don't Display
                        End If

                    Case 171
                        .OutputCtrlName = "Original Pipe Cost/Value"
                        .SetHeaderText("Original - Cost/Value")
                        .VRText = "Orig. Cost = "
                        .Description = "Cost or value of the pipe based on the sizing parameter initially before automated sizing. Preferred units will be used."
                        .UsesUnits = True
                        .UnitType = 20
                        .OutputGroup = 11
                        ' Always is set explicitly so the branch below has a value to replace.
                        ' With sizing unused, the row is hidden and the transient copy test sees
                        ' Never instead of Always.
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways
                        If Not IsAutomatedSizingUsedAny() Then
                            .DisplayStatus = -1 ' Don't Display
                            .ArchiveTransient = archivelevelEnum.archivelevelNever
                        End If

                    Case 172
                        ' Total resistance pairs with the wall resistance at ID 74. Both use
                        ' UnitType 18 and OutputGroup 12.
                        .OutputCtrlName = "Resistance Total"
                        .SetHeaderText("Resistance Total")
                        .VRText = "Rtot = "
                        .Description = "Hydraulic resistance along pipe due to pipe wall friction and components in the pipe (= DH/Q^2)"
                        .UsesUnits = True
                        .UnitType = 18
                        .OutputGroup = 12


                    Case 173
                        ' The critical Reynolds number is unitless, sortable and keeps the default
                        ' archive level Always.
                        .OutputCtrlName = "Reynolds Number Critical"
                        .SetHeaderText("Critical Reynolds No.")
                        .VRText = "Re_Cr = "
                        .Description = "Average Critical Reynolds number in pipe for Non-Newtonian Herschel-Bulkley fluids"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12

                    Case 175
                        ' Pipe rows 175 and 176 repeat the labels of junction rows 67 and 68. Row
                        ' 176 is text-only and row 175 stays numeric.
                        .OutputCtrlName = "Laminar and Non-Newtonian Correction Strength"
                        .SetHeaderText("Lam/NonNewt Crr Strength")
                        .VRText = "Lam Crr Strength = "
                        .Description = "The theoretical corrected loss factor divided by the uncorrected loss factor"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12

                    Case 176
                        .OutputCtrlName = "Laminar and Non-Newtonian Correction State"
                        .SetHeaderText("Lam/NonNewt Crr Applied?")
                        .VRText = "Lam Crr Applied = "
                        .Description = "Whether or not the Laminar/Non-Newtonian correction was applied to this junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 12
                        ' Text-only because the value is a yes/no state rather than a number.
                        .TextOnlyOutput = True

                    Case 179
                        ' The Nusselt, Prandtl, Grashof and Rayleigh rows 179 to 188 are all
                        ' unitless. Each sets the heat transfer archive level and OutputGroup 10.
                        .OutputCtrlName = "Nusselt Number Inlet"
                        .SetHeaderText("Nusselt No. In")
                        .VRText = "Nu# In = "
                        .Description = "Nusselt number at pipe inlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 180
                        .OutputCtrlName = "Nusselt Number Outlet"
                        .SetHeaderText("Nusselt No. Out")
                        .VRText = "Nu# Out = "
                        .Description = "Nusselt number at pipe outlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 181
                        .OutputCtrlName = "Nusselt Number Exterior Inlet"
                        .SetHeaderText("Nusselt No. External In")
                        .VRText = "Nu# Ext In = "
                        .Description = "Nusselt number for exterior heat transfer at pipe inlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 182
                        .OutputCtrlName = "Nusselt Number Exterior Outlet"
                        .SetHeaderText("Nusselt No. External Out")
                        .VRText = "Nu# Ext Out = "
                        .Description = "Nusselt number for exterior heat transfer at pipe outlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 183
                        .OutputCtrlName = "Prandtl Number Exterior Inlet"
                        .SetHeaderText("Prandtl No. External In")
                        .VRText = "Pr# Ext In = "
                        .Description = "Prandtl number for exterior heat transfer at pipe inlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 184
                        .OutputCtrlName = "Prandtl Number Exterior Outlet"
                        .SetHeaderText("Prandtl No. External Out")
                        .VRText = "Pr# Ext Out = "
                        .Description = "Prandtl number for exterior heat transfer at pipe outlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 185
                        .OutputCtrlName = "Grashof Number Exterior Inlet"
                        .SetHeaderText("Grashof No. External In")
                        .VRText = "Gr# Ext In = "
                        .Description = "Grashof number for exterior heat transfer at pipe inlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 186
                        .OutputCtrlName = "Grashof Number Exterior Outlet"
                        .SetHeaderText("Grashof No. External Out")
                        .VRText = "Gr# Ext Out = "
                        .Description = "Grashof number for exterior heat transfer at pipe outlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 187
                        .OutputCtrlName = "Rayleigh Number Exterior Inlet"
                        .SetHeaderText("Rayleigh No. External In")
                        .VRText = "Ra# Ext In = "
                        .Description = "Rayleigh number for exterior heat transfer at pipe inlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 188
                        .OutputCtrlName = "Rayleigh Number Exterior Outlet"
                        .SetHeaderText("Rayleigh No. External Out")
                        .VRText = "Ra# Ext Out = "
                        .Description = "Rayleigh number for exterior heat transfer at pipe outlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        .OutputGroup = 10

                    Case 189
                        ' The exterior Reynolds numbers 189 and 190 set no archive level, so they
                        ' keep Always. The rows 179 to 188 just above them use the heat transfer
                        ' level.
                        .OutputCtrlName = "Reynolds Number Exterior Inlet"
                        .SetHeaderText("Reynolds No. External In")
                        .VRText = "Rn# Ext In = "
                        .Description = "Reynolds number for exterior heat transfer at pipe inlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 10

                    Case 190
                        .OutputCtrlName = "Reynolds Number Exterior Outlet"
                        .SetHeaderText("Reynolds No. External Out")
                        .VRText = "Rn# Ext Out = "
                        .Description = "Reynolds number for exterior heat transfer at pipe outlet"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .OutputGroup = 10

                    Case 191
                        ' The loss terms 191 to 194 are hidden and unlabeled but keep archive
                        ' level Always from the defaults.
                        .DisplayStatus = -1 ' Don't Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Value of DP_In used for losses between a pipe and junction"
                        .UsesUnits = False
                        .UnitType = -1
                        .OutputGroup = 12

                    Case 192
                        .DisplayStatus = -1 ' Don't Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Value of DP_Out used for losses between a pipe and junction"
                        .UsesUnits = False
                        .UnitType = -1
                        .OutputGroup = 12

                    Case 193
                        .DisplayStatus = -1 ' Don't Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Value of KPipe_In used for losses between a pipe and junction"
                        .UsesUnits = False
                        .UnitType = -1
                        .OutputGroup = 12

                    Case 194
                        .DisplayStatus = -1 ' Don't Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Value of KPipe_Out used for losses between a pipe and junction"
                        .UsesUnits = False
                        .UnitType = -1
                        .OutputGroup = 12

                    ' Fills every unused ID, so no element between 1 and 196 is Nothing. Each
                    ' placeholder is hidden, unsorted, text-only and never archived. Code that
                    ' walks the whole table can handle these like any other entry.
                    Case Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                End Select

                ' These run after the Select so the English copies capture the final values of
                ' this entry, placeholders included. The translation step at the end of the method
                ' runs only after every table has its English copies.
                .OutputCtrlNameENGLISH = .OutputCtrlName
                ' The English header is read through HeaderNoUnits rather than from the string
                ' passed to SetHeaderText, so it holds whatever that property returns after the
                ' Case has run.
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With 'PipeOutputParams(N)
        Next N

        ' These run after the loop, so they overwrite the 0 every entry got by default. The
        ' numbers give the default column order: 1 is the pipe name (ID 114), 2 the volumetric
        ' flow, 3 the velocity, and so on up to 15. Rows not listed keep 0 and stay out of the
        ' default set. These assignments must come before PipeTransOutputParams is built, because
        ' that table copies AppDefault from here.
        PipeOutputParams(114).AppDefault = 1
        ' After the pipe name, the defaults continue with volumetric flow (3) and velocity (7).
        ' Mass flow at ID 4 gets no AppDefault and stays out of the default set.
        PipeOutputParams(3).AppDefault = 2
        PipeOutputParams(7).AppDefault = 3
        PipeOutputParams(14).AppDefault = 4
        PipeOutputParams(15).AppDefault = 5
        ' Elevations take default columns 6 and 7, between the pressure extremes and the
        ' stagnation loss.
        PipeOutputParams(130).AppDefault = 6
        PipeOutputParams(131).AppDefault = 7
        PipeOutputParams(22).AppDefault = 8
        PipeOutputParams(17).AppDefault = 9
        PipeOutputParams(21).AppDefault = 10
        PipeOutputParams(31).AppDefault = 11
        PipeOutputParams(8).AppDefault = 12
        PipeOutputParams(9).AppDefault = 13
        PipeOutputParams(11).AppDefault = 14
        PipeOutputParams(12).AppDefault = 15

        '=============================================

        ReDim JctOutputParams(69)
        ' The junction table follows the same pattern as the pipe table with bound 69.
        ' JctTransOutputParams below is read with the same N, so both bounds must match.
        For N = 1 To 69
            ' Junction slots are filled the same way as pipe slots: one new object per ID from 1
            ' to 69, with element 0 left Nothing.
            JctOutputParams(N) = New OutputParameter

            With JctOutputParams(N)
                .ID = N
                ' ObjType 1 is shared with the junction workspace label table at the end of the
                ' method.
                .ObjType = 1
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .ArchiveTransient = archivelevelEnum.archivelevelAlways
                ' Case blocks here are matched by value too. Case 43 appears after 53 and still
                ' sets index 43.
                Select Case N
                    ' IDs 1 to 4 hold the junction inlet and outlet static and stagnation
                    ' pressures. After the loop they become default columns 2 to 5.
                    Case 1
                        .OutputCtrlName = "Pressure Static Inlet"
                        .SetHeaderText("P Static In")
                        .VRText = "P In = "
                        .Description = "Static pressure at junction inlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 2
                        .OutputCtrlName = "Pressure Static Outlet"
                        .SetHeaderText("P Static Out")
                        .VRText = "P Out = "
                        .Description = "Static pressure at junction outlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 3
                        .OutputCtrlName = "Pressure Stagnation Inlet"
                        .SetHeaderText("P Stag. In")
                        .VRText = "Po In = "
                        .Description = "Stagnation (total) pressure at junction inlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 4
                        .OutputCtrlName = "Pressure Stagnation Outlet"
                        .SetHeaderText("P Stag. Out")
                        .VRText = "Po Out = "
                        .Description = "Stagnation (total) pressure at junction outlet"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1

                    Case 5
                        ' Here OutputGroup is assigned before UnitType. The order inside a Case
                        ' does not matter, because each field is set once.
                        .OutputCtrlName = "Pressure Loss Static Total"
                        .SetHeaderText("dP Static Total")
                        .VRText = "dP = "
                        .Description = "Total static pressure loss across junction"
                        .UsesUnits = True
                        .OutputGroup = 1
                        .UnitType = 11

                    Case 6
                        .OutputCtrlName = "Pressure Loss Stagnation Total"
                        .SetHeaderText("dP Stag. Total")
                        .VRText = "dPo = "
                        .Description = "Total stagnation pressure loss across junction"
                        .UsesUnits = True
                        .OutputGroup = 1
                        .UnitType = 11

                    Case 7
                        ' Junction gradelines 7 to 10 and the head loss at ID 11 use UnitType 0,
                        ' matching the pipe gradelines.
                        .OutputCtrlName = "Gradeline Hydraulic Inlet (HGL)"
                        .SetHeaderText("HGL Inlet")
                        .VRText = "HGL_in = "
                        .Description = "Hydraulic gradeline (HGL) at junction inlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1

                    Case 8
                        .OutputCtrlName = "Gradeline Hydraulic Outlet (HGL)"
                        .SetHeaderText("HGL Outlet")
                        .VRText = "HGL_out = "
                        .Description = "Hydraulic gradeline (HGL) at junction outlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1
                    Case 9
                        .OutputCtrlName = "Gradeline Energy Inlet (EGL)"
                        .SetHeaderText("EGL Inlet")
                        .VRText = "EGL_in = "
                        .Description = "Energy gradeline (EGL) at junction inlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1

                    Case 10
                        .OutputCtrlName = "Gradeline Energy Outlet (EGL)"
                        .SetHeaderText("EGL Outlet")
                        .VRText = "EGL_out = "
                        .Description = "Energy gradeline (EGL) at junction outlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 1

                    Case 11
                        .OutputCtrlName = "Head Loss Across Junction"
                        .SetHeaderText("dH")
                        .VRText = "dH = "
                        .Description = "Head loss across junction due to friction"
                        .UsesUnits = True
                        .OutputGroup = 1
                        .UnitType = 0

                    Case 14
                        ' IDs 12 and 13 have no Case, so they become hidden placeholders between
                        ' the head loss and the temperatures.
                        .OutputCtrlName = "Temperature Inlet"
                        .SetHeaderText("T Inlet")
                        .VRText = "Tin = "
                        .Description = "Stagnation (total) temperature at junction inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 15
                        .OutputCtrlName = "Temperature Outlet"
                        .SetHeaderText("T Outlet")
                        .VRText = "Tout = "
                        .Description = "Stagnation (total) temperature at junction outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 16
                        .OutputCtrlName = "Temperature Loss"
                        .SetHeaderText("dT")
                        .VRText = "dT = "
                        .Description = "Stagnation temperature loss across junction"
                        .UsesUnits = True
                        .UnitType = 26
                        .OutputGroup = 3

                    Case 27
                        ' IDs 17 to 26 have no Case, so ten consecutive placeholders come before
                        ' the junction flow rows.
                        .OutputCtrlName = "Mass Flow Rate Net At Junction"
                        .SetHeaderText("Mass Flow Rate Jct Net")
                        .VRText = "m'net = "
                        .Description = "Net mass flow rate into the junction"
                        .UsesUnits = True
                        .UnitType = 5
                        .OutputGroup = 2

                    Case 28
                        .OutputCtrlName = "Vol. Flow Rate Net At Junction"
                        .SetHeaderText("Vol. Flow Rate Jct Net")
                        .VRText = "Qnet = "
                        .Description = "Net volumetric flow rate into the junction"
                        .UsesUnits = True
                        .UnitType = 4
                        .OutputGroup = 2
                    Case 29
                        ' The through flows follow the net flows. Volume through (30) and mass
                        ' through (29) become default columns 6 and 7, in that order.
                        .OutputCtrlName = "Mass Flow Rate Through Junction"
                        .SetHeaderText("Mass Flow Rate Thru Jct")
                        .VRText = "m'thru = "
                        .Description = "Mass flow rate through the junction"
                        .UsesUnits = True
                        .UnitType = 5
                        .OutputGroup = 2
                    Case 30
                        .OutputCtrlName = "Vol. Flow Rate Through Junction"
                        .SetHeaderText("Vol. Flow Rate Thru Jct")
                        .VRText = "Qthru = "
                        .Description = "Volumetric flow rate through the junction"
                        .UsesUnits = True
                        .UnitType = 4
                        .OutputGroup = 2

                    Case 35
                        ' IDs 31 to 34 are placeholders. The net heat rate uses the heat transfer
                        ' archive level and OutputGroup 10, like the pipe heat rows.
                        .OutputCtrlName = "Heat Rate Net Into System"
                        .SetHeaderText("Heat Rate Net Into System")
                        .VRText = "Heat in net = "
                        .Description = "Net heat that enters the system at the junction"
                        .UsesUnits = True
                        .UnitType = 25
                        .OutputGroup = 10
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 36
                        ' Junction elevations (36 and 51) are inputs but keep archive level
                        ' Always, whereas the pipe elevations use the static-area level.
                        .OutputCtrlName = "Elevation Inlet"
                        .SetHeaderText("Elevation Inlet")
                        .VRText = "El_in = "
                        .Description = "Elevation at junction inlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .InputType = True
                        .OutputGroup = 9
                    Case 37
                        ' Junction type is an unsortable text input that is never archived. The
                        ' transient junction loop makes its ID exception only for the name at ID
                        ' 40, not for this row.
                        .OutputCtrlName = "Type of Junction"
                        .SetHeaderText("Junction Type")
                        .VRText = ""
                        .Description = "Type of junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever


                    Case 38

                        ' The junction K factor becomes the eighth and last default column. It is
                        ' unitless and unsortable but stays numeric.
                        .OutputCtrlName = "Loss Factor (K)"
                        .SetHeaderText("Loss Factor (K)")
                        .VRText = "K = "
                        .Description = "Loss factor (K) at junction referenced to upstream pipe area. " & _
                                       "Area is after reductions due to scaling or internal insulation are applied."
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        ' Set to False explicitly, although that is already the default, so this
                        ' numeric K row is not treated as text.
                        .TextOnlyOutput = False
                        .OutputGroup = 9


                    Case 39
                        ' The list of connected pipe IDs is a text value, like the pipe's list of
                        ' junctions at ID 110.
                        .OutputCtrlName = "Pipes Connected"
                        .SetHeaderText("Pipes")
                        .VRText = "Pipes = "
                        .Description = "ID Numbers of pipes connected to junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 40
                        ' The junction name becomes default column 1 after the loop. It is the row
                        ' the transient junction table carries across by its ID.
                        .OutputCtrlName = "Name of Junction"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 41
                        ' Status shares the text input flags of the name and type rows around it.
                        .OutputCtrlName = "Status of Junction"
                        .SetHeaderText("Status")
                        .VRText = ""
                        .Description = "Indicator of junction status with respect to open, closure or special state by user"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        ' No archive level is set here, so the status keeps the default Always,
                        ' unlike the junction type and name rows around it.
                        .OutputGroup = 9

                    Case 45

                        ' IDs 42 and 44 have no Case and become placeholders. ID 43 is handled
                        ' further down, after 53.
                        .OutputCtrlName = "Pressure Static Restriction"
                        .SetHeaderText("P Static Rest.")
                        .VRText = "Prest = "
                        .Description = "Static pressure at junction restriction"
                        .UsesUnits = True
                        .UnitType = 6
                        .OutputGroup = 1
                    Case 51
                        ' IDs 46 to 50 are placeholders. The outlet elevation pairs with the inlet
                        ' elevation at ID 36 and has the same flags.
                        .OutputCtrlName = "Elevation Outlet"
                        .SetHeaderText("Elevation Outlet")
                        .VRText = "El_out = "
                        .Description = "Elevation at junction outlet"
                        .UsesUnits = True
                        .UnitType = 0
                        .InputType = True
                        .OutputGroup = 9
                    Case 52

                        ' Friction and gravity losses (52, 53) use UnitType 11 and OutputGroup 1,
                        ' like the other junction pressure differences.
                        .OutputCtrlName = "Pressure Loss Friction"
                        .SetHeaderText("dP Static Friction")
                        .VRText = "dPfct = "
                        .Description = "Pressure drop through junction due to friction"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 53
                        .OutputCtrlName = "Pressure Loss Gravity"
                        .SetHeaderText("dP Gravity")
                        .VRText = "dPgrv = "
                        .Description = "Pressure drop through junction due to gravity (jct elevation changes)"
                        .UsesUnits = True
                        .UnitType = 11
                        .OutputGroup = 1

                    Case 43
                        ' The junction cost follows the same pattern as pipe ID 121. The sizing
                        ' state, read at this moment, picks the label and moves the row between
                        ' groups 11 and 12.
                        If IsAutomatedSizingUsedAny() Then
                            .OutputCtrlName = "Sized Jct Cost/Value Total"
                            .SetHeaderText("Sized Cost/Value")
                            .VRText = "Cost = "
                            .Description = "Cost or value of the component based on the automated sizing parameter. Preferred units will be used."
                            .OutputGroup = 11
                        Else
                            .OutputCtrlName = "Jct Cost/Value Total"
                            .SetHeaderText("Cost/Value")
                            .VRText = "Cost = "
                            .Description = "Cost or value of the component. Preferred units will be used."
                            .OutputGroup = 12
                        End If
                        .UsesUnits = True
                        .UnitType = 20
                        ' Hidden at ComplexityLevel 100 and above, whichever sizing branch was
                        ' taken.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 54

                        ' The junction design factor matches the pipe design factor at ID 132: a
                        ' unitless input in group 12 with the static-area archive level.
                        .OutputCtrlName = "Design Factor"
                        .SetHeaderText("Design Factor")
                        .VRText = "Dsgn Fct = "
                        .Description = "Design Factor for the junction friction loss"
                        .UsesUnits = False
                        .UnitType = -1
                        .InputType = True
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 55

                        ' IDs 55 to 58 are the accumulated counterparts of the net and through
                        ' flows 27 to 30. They use UnitType 28 for mass and 2 for volume.
                        .OutputCtrlName = "Mass Flow Net At Junction Accumulated"
                        .SetHeaderText("Mass Flow Jct Net Acc.")
                        .VRText = "m'in Acc = "
                        .Description = "Net cumulative mass flow that enters the junction up to current time"
                        .UsesUnits = True
                        .UnitType = 28
                        .OutputGroup = 2
                        ' The accumulated junction flows (55 to 58) are shown only with XTSEnabled
                        ' but always carry the XTS archive level.
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS

                    Case 56
                        .OutputCtrlName = "Vol. Flow Net At Junction Accumulated"
                        .SetHeaderText("Vol. Flow Into System Acc.")
                        .VRText = "Qin Acc = "
                        .Description = "Cumulative volumetric flow that enters the system at the junction up to current time"
                        .UsesUnits = True
                        .UnitType = 2
                        .OutputGroup = 2
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS

                    Case 57
                        .OutputCtrlName = "Mass Flow Thru Junction Accumulated"
                        .SetHeaderText("Mass Flow Thru Junction Acc.")
                        .VRText = "Mthru Acc = "
                        .Description = "Cumulative mass in the system flowing through the junction up to current time"
                        .UsesUnits = True
                        .UnitType = 28
                        .OutputGroup = 2
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS

                    Case 58
                        .OutputCtrlName = "Vol. Flow Thru Junction Accumulated"
                        .SetHeaderText("Vol. Flow Thru Junction Acc.")
                        .VRText = "Qthru Acc = "
                        .Description = "Cumulative volumetric flow in the system flowing through the junction up to current time"
                        .UsesUnits = True
                        .UnitType = 2
                        .OutputGroup = 2
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS


                    Case 59

                        ' Hidden status rows 59 to 62 keep the default archive level Always. Row
                        ' 63 below is set to the static-area level instead.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the model status"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12

                    Case 60

                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the solution status"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12

                    Case 61

                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the special condition"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12

                    Case 62

                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the junction state (only for pumps and valves)"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12
                    Case 63

                        ' ID 63 matches the hidden status rows above it in every field except its
                        ' archive level.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = ""
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "The numerical value of the sub type of the junction (like PRV for control valves) this is junction type specific"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 12
                        .ArchiveTransient = archivelevelEnum.archivelevelStaticArea

                    Case 64
                        ' Junction ambient pressures 64 and 65 mirror pipe IDs 157 and 158:
                        ' UnitType 12, sortable, and hidden from ComplexityLevel 100 up.
                        .OutputCtrlName = "Pressure Ambient Inlet"
                        .SetHeaderText("P Ambient In")
                        .VRText = "P Amb In = "
                        .Description = "The ambient pressure at the inlet of the junction"
                        .UsesUnits = True
                        .CanBeSorted = True
                        .UnitType = 12
                        .OutputGroup = 1
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 65
                        .OutputCtrlName = "Pressure Ambient Outlet"
                        .SetHeaderText("P Ambient Out")
                        .VRText = "P Amb Out = "
                        .Description = "The ambient pressure at the outlet of the junction"
                        .UsesUnits = True
                        .CanBeSorted = True
                        .UnitType = 12
                        .OutputGroup = 1
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level
                    Case 66
                        ' The junction equivalent length uses UnitType 0 and keeps archive level
                        ' Always.
                        .OutputCtrlName = "Equivalent Length"
                        .SetHeaderText("Equivalent Length")
                        .VRText = "Eq Ln = "
                        .Description = "Equivalent length of junction K factor"
                        .UsesUnits = True
                        .UnitType = 0
                        .OutputGroup = 12

                    Case 67
                        ' IDs 67 and 68 carry the same labels as pipe IDs 175 and 176. ID 68 is
                        ' text-only and ID 67 is numeric.
                        .OutputCtrlName = "Laminar and Non-Newtonian Correction Strength"
                        .SetHeaderText("Lam/NonNewt Crr Strength")
                        .VRText = "Lam Crr Strength = "
                        .Description = "The theoretical corrected loss factor divided by the uncorrected loss factor"
                        .UsesUnits = False
                        .UnitType = -1
                        .OutputGroup = 12

                    Case 68
                        .OutputCtrlName = "Laminar and Non-Newtonian Correction State"
                        .SetHeaderText("Lam/NonNewt Crr Applied?")
                        .VRText = "Lam Crr Applied = "
                        .Description = "Whether or not the Laminar/Non-Newtonian correction was applied to this junction"
                        .UsesUnits = False
                        .UnitType = -1
                        .OutputGroup = 12
                        .TextOnlyOutput = True

                    Case 69
                        ' Hidden at every complexity level, with units and archive level Always
                        ' from the defaults.
                        .DisplayStatus = -1 ' Don't Display
                        .OutputCtrlName = "Sound Power Level"
                        .SetHeaderText("Sound Power Level")
                        .VRText = "SPL = "
                        .Description = "Sound Power Level as calculated by Energy Institute 'Guidelines for the avoidance of vibration induced fatigue failure in process pipework, second edition; T2.7'."
                        .UsesUnits = True
                        .UnitType = 44
                        .OutputGroup = 12

                    Case Else
                        ' Junction placeholders get no Description in this branch, unlike the pipe
                        ' placeholders.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                End Select

                ' English copies are taken after the Select so they hold this entry's final text.
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With 'JctOutputParams(N)
        Next N

        ' Default junction column order 1 to 8, starting with the name (ID 40). These must precede
        ' JctTransOutputParams, which copies AppDefault from here.
        JctOutputParams(40).AppDefault = 1
        ' Inlet and outlet static pressures, then inlet and outlet stagnation pressures, follow
        ' the name as default columns 2 to 5.
        JctOutputParams(1).AppDefault = 2
        JctOutputParams(2).AppDefault = 3
        JctOutputParams(3).AppDefault = 4
        JctOutputParams(4).AppDefault = 5
        ' The through flows come next, volume before mass, and the K factor closes the list at
        ' column 8.
        JctOutputParams(30).AppDefault = 6
        JctOutputParams(29).AppDefault = 7
        JctOutputParams(38).AppDefault = 8

        ' The transient pipe table is read with the same N as PipeOutputParams, so its bound must
        ' stay equal to that table's bound. PipeOutputParams, including the AppDefault values
        ' above, must be final before this loop runs.
        ReDim PipeTransOutputParams(196)
        For N = 1 To 196
            ' Each slot gets a fresh object, so nothing from an earlier transient table survives
            ' this ReDim.
            PipeTransOutputParams(N) = New OutputParameter

            With PipeTransOutputParams(N)
                ' No ObjType is assigned anywhere in this loop, unlike the steady pipe table.
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                ' Sorting is off by default in the transient table. Copied rows take CanBeSorted
                ' from the steady entry.
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                ' Every branch below assigns VRText, Description, UsesUnits, CanBeSorted,
                ' InputType and TextOnlyOutput, so the defaults set here for those fields never
                ' reach a finished row. Only ID, DisplayStatus, AppDefault and ArchiveTransient
                ' can keep their default values.
                .VRText = "N/A"
                .Description = ""
                .ArchiveTransient = archivelevelEnum.archivelevelNever

                ' The enum is tested as a Boolean, so the row is copied whenever its archive level
                ' converts to True. All labels, units, group, sort and input flags and AppDefault
                ' come from the steady-state entry. A steady row hidden with -1 stays hidden here,
                ' and a shown one keeps the DisplayStatus 0 set above.
                If PipeOutputParams(N).ArchiveTransient Then
                    .OutputCtrlName = PipeOutputParams(N).OutputCtrlName
                    ' The header is rebuilt from the steady row's HeaderNoUnits. The transient
                    ' header therefore starts from the same text the steady English header was
                    ' taken from.
                    .SetHeaderText(PipeOutputParams(N).HeaderNoUnits)
                    .VRText = PipeOutputParams(N).VRText
                    .Description = PipeOutputParams(N).Description
                    .UsesUnits = PipeOutputParams(N).UsesUnits
                    ' UnitType and OutputGroup come across unchanged, so a copied row carries the
                    ' same unit type and group as its steady twin.
                    .UnitType = PipeOutputParams(N).UnitType
                    .CanBeSorted = PipeOutputParams(N).CanBeSorted
                    .OutputGroup = PipeOutputParams(N).OutputGroup
                    .InputType = PipeOutputParams(N).InputType
                    .TextOnlyOutput = PipeOutputParams(N).TextOnlyOutput
                    .AppDefault = PipeOutputParams(N).AppDefault
                    ' This only forces hidden. A shown steady row keeps the DisplayStatus 0 set
                    ' above.
                    If PipeOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1
                    ' The copied row keeps the steady archive level, so a row that passes the test
                    ' ends with that level rather than the Never default set above.
                    .ArchiveTransient = PipeOutputParams(N).ArchiveTransient
                Else
                    ' Reaching this branch means the steady archive level failed the test above.
                    ' The pipe name (ID 114) is still carried over so transient rows can be
                    ' labeled per pipe. Unlike the branch above, its ArchiveTransient stays at the
                    ' default set for this table and is not copied.
                    If PipeOutputParams(N).ID = 114 Then
                        ' The name keeps DisplayStatus 0 from the defaults above, because this
                        ' branch never hides it.
                        .OutputCtrlName = PipeOutputParams(N).OutputCtrlName
                        .SetHeaderText(PipeOutputParams(N).HeaderNoUnits)
                        .VRText = PipeOutputParams(N).VRText
                        .Description = PipeOutputParams(N).Description
                        .UsesUnits = PipeOutputParams(N).UsesUnits
                        .UnitType = PipeOutputParams(N).UnitType
                        .CanBeSorted = PipeOutputParams(N).CanBeSorted
                        .OutputGroup = PipeOutputParams(N).OutputGroup
                        .InputType = PipeOutputParams(N).InputType
                        .TextOnlyOutput = PipeOutputParams(N).TextOnlyOutput
                        ' The name brings its AppDefault of 1 with it, so it stays the first
                        ' default column in transient output.
                        .AppDefault = PipeOutputParams(N).AppDefault
                    Else
                        ' Every other row becomes a hidden placeholder with AppDefault 0. This
                        ' opens holes in the AppDefault sequence. If the steady row holding
                        ' AppDefault 6 lands here, the transient values read 1 to 5 and then 7
                        ' onward.
                        .DisplayStatus = -1 'Do Not Display
                        ' A placeholder keeps AppDefault 0 and archive level Never from the loop
                        ' defaults. OutputGroup is not assigned in this branch.
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                ' The English copies are taken after both branches so placeholders get "Undefined"
                ' as their English text as well.
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'PipeTransOutputParams(N)
        Next

        ' The count passed must equal the bound used in the ReDim above. A smaller number would
        ' leave the last rows unchecked.
        Call RemoveAppDefaultGaps(196, PipeTransOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"

        ' Pipe sizing table. All 19 IDs have a Case, so there is no Case Else and no placeholder.
        ' No transient twin is built for it.
        ReDim PipeOptOutputParams(19)
        For N = 1 To 19
            ' Parentheses after New make no difference. The sizing table is built like the others,
            ' one object per slot.
            PipeOptOutputParams(N) = New OutputParameter()

            With PipeOptOutputParams(N)
                .ID = N
                ' The sizing rows use ObjType 12, and every Case below places its row in
                ' OutputGroup 11.
                .ObjType = 12
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Not included on main output display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""
                ' Rows that hold sized numbers are raised to Always below. Text rows such as
                ' material and group stay at Never.
                .ArchiveTransient = archivelevelEnum.archivelevelNever

                Select Case N
                    Case 1
                        ' Material, nominal size and schedule (1 to 3) are unsortable text rows
                        ' that stay at archive level Never. They take default columns 2 to 4.
                        .OutputCtrlName = "Sized Pipe Material"
                        .SetHeaderText("Sized - Material")
                        .VRText = "Sized = "
                        .Description = "Pipe material after the automated sizing process"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11
                        ' Here AppDefault is set inside each Case rather than after the loop. The
                        ' name (case 8) is 1, followed by material, nominal size, schedule and
                        ' hydraulic diameter.
                        .AppDefault = 2 'Display first on main output display

                    Case 2
                        .OutputCtrlName = "Sized Pipe Nominal Size"
                        .SetHeaderText("Sized - Nominal Size")
                        .VRText = "Sized = "
                        .Description = "Nominal pipe size after the automated sizing process"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11
                        .AppDefault = 3 'Display second on main output display

                    Case 3
                        .OutputCtrlName = "Sized Pipe Type/Schedule"
                        .SetHeaderText("Sized - Type/Schedule")
                        .VRText = "Sized = "
                        .Description = "Pipe type/schedule after the automated sizing process"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11
                        .AppDefault = 4 'Display third on main output display

                    Case 4
                        ' Hydraulic diameter is the last default column, 5, and the first row in
                        ' this table raised to Always.
                        .OutputCtrlName = "Sized Hyd. Diameter"
                        .SetHeaderText("Sized - Hyd. Diameter")
                        .VRText = "Sized Dh = "
                        .Description = "Pipe hydraulic diameter after the automated sizing process"
                        .UsesUnits = True
                        .UnitType = 10
                        .OutputGroup = 11
                        .AppDefault = 5
                        ' Sized numeric values are archived, unlike the sized text rows above
                        ' them.
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 5
                        .OutputCtrlName = "Sized Flow Area"
                        .SetHeaderText("Sized - Flow Area")
                        .VRText = "Sized A = "
                        .Description = "Pipe cross-sectional flow area after the automated sizing process"
                        .UsesUnits = True
                        .UnitType = 1
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 6
                        ' The sized cost mirrors pipe ID 121 under automated sizing, with the same
                        ' header, UnitType 20 and group 11. Here, though, no test hides it.
                        .OutputCtrlName = "Sized Pipe Cost/Value"
                        .SetHeaderText("Sized - Cost/Value")
                        .VRText = "Cost = "
                        .Description = "Cost or value of the pipe based on the automated sizing parameter. Preferred units will be used."
                        .UsesUnits = True
                        .UnitType = 20
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 7
                        ' The common size group name is an unsortable text row left at archive
                        ' level Never, with no default column.
                        .OutputCtrlName = "Common Size Group"
                        .SetHeaderText("Common Size Group")
                        .VRText = "Group = "
                        .Description = "Common Size Group name"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11

                    Case 8
                        ' The pipe name takes AppDefault 1 here and keeps archive level Never. No
                        ' transient sizing table is built, so no ID exception is needed for it.
                        .OutputCtrlName = "Pipe Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 11
                        .AppDefault = 1

                    Case 9
                        ' Duct width and height (9, 10) and the continuous sizes 11 to 13 all use
                        ' UnitType 10, like the hydraulic diameter, and all are raised to Always.
                        .OutputCtrlName = "Sized Duct Width"
                        .SetHeaderText("Sized Duct Width")
                        .VRText = "Sized W = "
                        .Description = "Duct width after it is sized, neglecting internal insulation (if it exists)"
                        .UsesUnits = True
                        .UnitType = 10
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 10
                        .OutputCtrlName = "Sized Duct Height"
                        .SetHeaderText("Sized Duct Height")
                        .VRText = "Sized H = "
                        .Description = "Duct height after it is sized, neglecting internal insulation (if it exists)"
                        .UsesUnits = True
                        .UnitType = 10
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 11
                        .OutputCtrlName = "Continuous Hyd. Diameter"
                        .SetHeaderText("Cont. Hyd. Diameter")
                        .VRText = "Cont H = "
                        .Description = "Continuous automated sized pipe hydraulic diameter"
                        .UsesUnits = True
                        .UnitType = 10
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 12
                        .OutputCtrlName = "Continuous Duct Width"
                        .SetHeaderText("Cont. Duct Width")
                        .VRText = "Cont W = "
                        .Description = "Continuous automated sized duct width"
                        .UsesUnits = True
                        .UnitType = 10
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 13
                        .OutputCtrlName = "Continuous Duct Height"
                        .SetHeaderText("Cont. Duct Height")
                        .VRText = "Cont H = "
                        .Description = "Continuous automated sized duct Height"
                        .UsesUnits = True
                        .UnitType = 10
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                    Case 14
                        .OutputCtrlName = "Discrete Diameters from Continuous"
                        .SetHeaderText("Discr. Diam. from Cont.")
                        .VRText = "Num Discr Diam = "
                        .Description = "Number of discrete common size group values that discrete automated size is above or below continuous automated size"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        ' A count of discrete steps is reported as text, so it carries no unit and
                        ' no sort.
                        .TextOnlyOutput = True
                        .OutputGroup = 11

                    Case 15
                        ' CanBeSorted is not changed in cases 14 to 16, so these count rows keep
                        ' the loop default True.
                        .OutputCtrlName = "Discrete Duct Widths from Continuous"
                        .SetHeaderText("Discr. Width from Cont.")
                        .VRText = "Discr Duct W = "
                        .Description = "Number of discrete common size group duct width values that discrete automated size is above or below continuous automated size"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 11

                    Case 16
                        .OutputCtrlName = "Discrete Duct Heights from Continuous"
                        .SetHeaderText("Discr. Height from Cont.")
                        .VRText = "Discr Duct H = "
                        .Description = "Number of discrete common size group duct height values that discrete automated size is above or below continuous automated size"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .OutputGroup = 11

                    Case 17
                        ' The original size and schedule rows 17 and 18 stay at Never and
                        ' unsortable. The original cost at ID 19 is raised to Always.
                        .OutputCtrlName = "Original Pipe Nominal Size"
                        .SetHeaderText("Original - Nominal Size")
                        .VRText = "Original = "
                        .Description = "Nominal pipe size initially before automated sizing"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11

                    Case 18
                        .OutputCtrlName = "Original Pipe Type/Schedule"
                        .SetHeaderText("Original - Type/Schedule")
                        .VRText = "Original = "
                        .Description = "Pipe type/schedule initially before automated sizing"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        .OutputGroup = 11

                    Case 19
                        .OutputCtrlName = "Original Pipe Cost/Value"
                        .SetHeaderText("Original - Cost/Value")
                        .VRText = "Orig. Cost = "
                        .Description = "Cost or value of the pipe based on the sizing parameter initially before automated sizing. Preferred units will be used."
                        .UsesUnits = True
                        .UnitType = 20
                        .OutputGroup = 11
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways

                End Select

                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With

        Next N

        ' Transient junction table, built the same way as the transient pipe table.
        ' JctOutputParams and its AppDefault values must be final by now.
        ReDim JctTransOutputParams(69)
        For N = 1 To 69
            ' This table is built one slot at a time from JctOutputParams by the same index, so
            ' that table must be complete at this point.
            JctTransOutputParams(N) = New OutputParameter()
            With JctTransOutputParams(N)
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                ' This loop defaults CanBeSorted to True, where the other transient tables use
                ' False. Every branch below overwrites it, so the default never reaches a finished
                ' row.
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                ' VRText starts blank here rather than N/A. Either way, each branch below replaces
                ' it.
                .VRText = ""
                .Description = ""
                .AppDefault = 0

                .ArchiveTransient = archivelevelEnum.archivelevelNever

                ' Same Boolean test of the archive level as for pipes: rows that pass take
                ' everything from the steady junction entry.
                If JctOutputParams(N).ArchiveTransient Then

                    .OutputCtrlName = JctOutputParams(N).OutputCtrlName
                    .SetHeaderText(JctOutputParams(N).HeaderNoUnits)
                    .VRText = JctOutputParams(N).VRText
                    .Description = JctOutputParams(N).Description
                    .UsesUnits = JctOutputParams(N).UsesUnits
                    .UnitType = JctOutputParams(N).UnitType
                    .CanBeSorted = JctOutputParams(N).CanBeSorted
                    .OutputGroup = JctOutputParams(N).OutputGroup
                    .InputType = JctOutputParams(N).InputType
                    .TextOnlyOutput = JctOutputParams(N).TextOnlyOutput
                    .AppDefault = JctOutputParams(N).AppDefault
                    If JctOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1 'Do Not Display
                    .ArchiveTransient = JctOutputParams(N).ArchiveTransient
                Else
                    ' The junction name (ID 40) is carried over even when its archive level fails
                    ' the test, so transient rows stay labeled.
                    If JctOutputParams(N).ID = 40 Then
                        ' The name row keeps DisplayStatus 0 and archive level Never from this
                        ' loop's defaults.
                        .OutputCtrlName = JctOutputParams(N).OutputCtrlName
                        .SetHeaderText(JctOutputParams(N).HeaderNoUnits)
                        .VRText = JctOutputParams(N).VRText
                        .Description = JctOutputParams(N).Description
                        .UsesUnits = JctOutputParams(N).UsesUnits
                        .UnitType = JctOutputParams(N).UnitType
                        .CanBeSorted = JctOutputParams(N).CanBeSorted
                        .OutputGroup = JctOutputParams(N).OutputGroup
                        .InputType = JctOutputParams(N).InputType
                        .TextOnlyOutput = JctOutputParams(N).TextOnlyOutput
                        .AppDefault = JctOutputParams(N).AppDefault
                    Else
                        ' Placeholders keep AppDefault 0 and get no OutputGroup.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'JctTransOutputParams(N)
        Next

        ' The count 69 must match the bound of JctTransOutputParams.
        Call RemoveAppDefaultGaps(69, JctTransOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"

        ' PumpName is placed into several descriptions. With "pump", case 1 reads "Volumetric flow
        ' rate through pump".
        Dim PumpName As String

        ' Pump table bound 55. IDs 32 to 35 have no Case and become placeholders, while ID 46 has
        ' a Case that only hides it.
        ReDim PumpSumOutputParams(55)
        ' PumpName is assigned once, before the loop. Only the descriptions of IDs 1, 2, 5 and 6
        ' read it.
        PumpName = "pump"
        For N = 1 To 55
            PumpSumOutputParams(N) = New OutputParameter()

            With PumpSumOutputParams(N)
                .ID = N
                ' ObjType 21 marks every pump row. No Case in this table assigns OutputGroup.
                .ObjType = 21
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Do Not Display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""
                ' Rows default to archive level Always and UsesUnits True. Cases that set only
                ' UnitType inherit both.
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                Select Case N
                    Case 1
                        .OutputCtrlName = "Volumetric Flow Rate"
                        .SetHeaderText("Vol. Flow")
                        .VRText = "Q = "
                        ' With PumpName set to pump, this yields Volumetric flow rate through
                        ' pump. ID 2 builds its description the same way.
                        .Description = "Volumetric flow rate through " & PumpName
                        .UnitType = 4

                    Case 2
                        .OutputCtrlName = "Mass Flow Rate"
                        .SetHeaderText("Mass Flow")
                        .VRText = "m' = "
                        .Description = "Mass flow rate through " & PumpName
                        .UnitType = 5

                    Case 3
                        ' Unlike IDs 1, 2, 5 and 6, this description names the pump directly
                        ' rather than through PumpName.
                        .OutputCtrlName = "Pressure Rise Stagnation"
                        .SetHeaderText("dP")
                        .VRText = "dP = "
                        .Description = "Stagnation pressure rise generated by the pump"
                        .UnitType = 11

                    Case 4
                        .OutputCtrlName = "Head Rise"
                        .SetHeaderText("dH")
                        .VRText = "dH Pump = "
                        .Description = "Head rise generated by the pump"
                        .UnitType = 0

                    Case 5
                        ' With PumpName set to pump, the concatenation gives Overall pump
                        ' efficiency, including any motor and VFD efficiencies.
                        .OutputCtrlName = "Efficiency Overall"
                        .SetHeaderText("Overall Efficiency")
                        .VRText = "Eff. Overall = "
                        .Description = "Overall " & PumpName & " efficiency, " & _
                                       "including any motor and VFD efficiencies"
                        .UnitType = 22

                    Case 6
                        .OutputCtrlName = "Speed"
                        .SetHeaderText("Speed")
                        .VRText = "Speed = "
                        ' Substring(0, 1) needs PumpName to hold at least one character. With
                        ' "pump" it passes "p" to ToUpperAFT before the rest is appended.
                        .Description = CommonStrings.ToUpperAFT(PumpName.Substring(0, 1)) & _
                                       CommonStrings.RightX(PumpName, 1) & " speed"
                        .UnitType = 22

                    Case 7
                        ' Overall power becomes the eighth default column. Its breakdown rows 16
                        ' to 18 share UnitType 9.
                        .OutputCtrlName = "Power Overall"
                        .SetHeaderText("Overall Power")
                        .VRText = "Pow. Overall = "
                        .Description = "Overall power, including any motor and VFD power " & _
                                       "requirements. This is power generated for Pump as Turbine."
                        .UnitType = 9

                    Case 8
                        ' BEP uses the flow UnitType 4. Its percentage at ID 9 uses UnitType 22,
                        ' like the efficiencies.
                        .OutputCtrlName = "Best Efficiency Point (BEP)"
                        .SetHeaderText("BEP")
                        .VRText = "BEP = "
                        .Description = "Pump best efficiency point"
                        .UnitType = 4

                    Case 9
                        .OutputCtrlName = "Percent of BEP"
                        .SetHeaderText("% of BEP")
                        .VRText = "%BEP = "
                        .Description = "Percent of the best efficiency point"
                        .UnitType = 22

                    Case 10
                        ' NPSHA and NPSHR (10, 11) use UnitType 0 and become the last two default
                        ' columns, 11 and 12. Their absolute margin at ID 28 uses the same
                        ' UnitType.
                        .OutputCtrlName = "NPSHA"
                        .SetHeaderText("NPSHA")
                        .VRText = "NPSHA = "
                        .Description = "Net positive suction head available"
                        .UnitType = 0

                    Case 11
                        .OutputCtrlName = "NPSHR"
                        .SetHeaderText("NPSHR")
                        .VRText = "NPSHR = "
                        .Description = "Net positive suction head required"
                        .UnitType = 0

                    Case 12
                        ' CH, CQ and CE are unitless. They keep archive level Always even when
                        ' hidden at high complexity.
                        .OutputCtrlName = "CH"
                        .SetHeaderText("CH")
                        .VRText = "CH = "
                        .Description = "Viscosity correction/pump de-rating factor on head"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        ' The viscosity corrections CH, CQ and CE are hidden at ComplexityLevel
                        ' 100 and above.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show in early complexity level

                    Case 13
                        .OutputCtrlName = "CQ"
                        .SetHeaderText("CQ")
                        .VRText = "CQ = "
                        .Description = "Viscosity correction on flow rate"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show in early complexity level

                    Case 14
                        .OutputCtrlName = "CE"
                        .SetHeaderText("CE")
                        .VRText = "CE = "
                        .Description = "Viscosity correction/pump de-rating factor on efficiency"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show in early complexity level

                    Case 15
                        ' The junction name takes AppDefault 1 after the loop.
                        .OutputCtrlName = "Junction Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        ' The name row is never archived, so it reaches the transient pump table
                        ' only through the ID 15 exception below.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 16
                        ' The ideal isentropic power uses UnitType 9, like overall power.
                        .OutputCtrlName = "Power Ideal Isentropic"
                        .SetHeaderText("Ideal Isentropic Power")
                        .VRText = "Pow. Ideal Isen. = "
                        .Description = "Ideal power under isentropic conditions"
                        .UnitType = 9
                        ' The power breakdown rows 16 to 21 are shown only below ComplexityLevel
                        ' 100, while overall power (ID 7) is always offered.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show in early complexity level

                    Case 17
                        .OutputCtrlName = "Power Shaft"
                        .SetHeaderText("Shaft Power")
                        .VRText = "Pow. Shaft = "
                        .Description = "Power delivered to the motor shaft (also referred to " & _
                        "as Brake Horsepower)"
                        .UnitType = 9
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show in early complexity level

                    Case 18
                        .OutputCtrlName = "Power Motor Input"
                        .SetHeaderText("Motor Input Power")
                        .VRText = "Pow. Motor = "
                        .Description = "Electrical power required for the motor"
                        .UnitType = 9
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show in early complexity level

                    Case 19
                        .OutputCtrlName = "Efficiency Pump"
                        .SetHeaderText("Pump Efficiency")
                        .VRText = "Eff. Pump = "
                        .Description = "The efficiency of the pump only"
                        .UnitType = 22
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 20
                        .OutputCtrlName = "Efficiency Motor"
                        .SetHeaderText("Motor Efficiency")
                        .VRText = "Eff. Motor = "
                        .Description = "The efficiency of the motor only"
                        .UnitType = 22
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level

                    Case 21
                        .OutputCtrlName = "Efficiency VFD"
                        .SetHeaderText("VFD Efficiency")
                        .VRText = "Eff. VFD = "
                        .Description = "The efficiency of the variable frequency drive only"
                        .UnitType = 22
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level


                    Case 22
                        ' The accumulated rows 22 to 27 use UnitType 2 for volume, 28 for mass and
                        ' 29 for the four accumulated powers.
                        .OutputCtrlName = "Volumetric Flow Rate Accumulated"
                        .SetHeaderText("Vol. Flow Acc.")
                        .VRText = "Q Acc. = "
                        .Description = "Cumulative volumetric flow rate through pump up to current time"
                        .UnitType = 2
                        ' The accumulated pump values 22 to 27 always carry the XTS archive level
                        ' and are shown only with XTSEnabled.
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 23
                        .OutputCtrlName = "Mass Flow Rate Accumulated"
                        .SetHeaderText("Mass Flow Acc.")
                        .VRText = "m' Acc. = "
                        .Description = "Cumulative mass flow rate through pump up to current time"
                        .UnitType = 28
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 24
                        .OutputCtrlName = "Power Overall Accumulated"
                        .SetHeaderText("Overall Power Acc.")
                        .VRText = "Pow. Overall Acc. = "
                        .Description = "Cumulative overall power, including any motor and VFD power requirements, up to current time"
                        .UnitType = 29
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 25
                        .OutputCtrlName = "Power Ideal Accumulated"
                        .SetHeaderText("Ideal Power Acc.")
                        .VRText = "Pow. Ideal Acc. = "
                        .Description = "Cumulative ideal power up to current time"
                        .UnitType = 29
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 26
                        .OutputCtrlName = "Power Shaft Accumulated"
                        .SetHeaderText("Shaft Power Acc.")
                        .VRText = "Pow. Shaft Acc. = "
                        .Description = "Cumulative power delivered to the motor shaft (also referred to as Brake Horsepower) up to current time"
                        .UnitType = 29
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 27
                        .OutputCtrlName = "Power Motor Input Accumulated"
                        .SetHeaderText("Motor Input Power Acc.")
                        .VRText = "Pow. Motor Acc. = "
                        .Description = "Cumulative electrical power required for the motor up to current time"
                        .UnitType = 29
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 28
                        ' The absolute NPSH margin uses UnitType 0 and has no complexity test. The
                        ' ratio form is at ID 37.
                        .OutputCtrlName = "NPSH Margin Absolute"
                        .SetHeaderText("NPSH Margin")
                        .VRText = "NPSH Mgn = "
                        .Description = "Difference between NPSHA and NPSHR"
                        .UnitType = 0

                    Case 29
                        .OutputCtrlName = "Number of Pumps"
                        .SetHeaderText("Number of Pumps")
                        .VRText = "#Pumps = "
                        .Description = "Number of parallel or series pumps represented by " & _
                                       "this junction"
                        ' DisplayStatus is set before the other fields here. Order within a Case
                        ' makes no difference because each field is set once.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 ' Don't show at early complexity level
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 30
                        ' The impeller row applies the complexity test after setting its archive
                        ' level. The order has no effect on the result.
                        .OutputCtrlName = "Impeller Information"
                        .SetHeaderText("Impeller Info")
                        .VRText = "Impeller = "
                        .Description = "Information on impeller size or ratio"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 31
                        ' The pump model is a text input like the impeller row, but it stays
                        ' visible at every complexity level.
                        .OutputCtrlName = "Pump Model"
                        .SetHeaderText("Model")
                        .VRText = "Model = "
                        .Description = "Pump model (e.g. pump curve or fixed flow or fixed head)."
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 36
                        ' IDs 32 to 35 fall to Case Else. Energy cost uses UnitType 20, the value
                        ' the pipe and junction cost rows also use.
                        .OutputCtrlName = "Energy Cost"
                        .SetHeaderText("Energy Cost")
                        .VRText = "E Cost = "
                        .Description = "Total energy cost of operation"
                        .UnitType = 20


                    Case 37
                        ' The ratio of NPSHA to NPSHR is unitless and has no complexity test.
                        .OutputCtrlName = "NPSH Margin Ratio"
                        .SetHeaderText("NPSH Margin Ratio")
                        .VRText = "NPSH Ratio Mgn = "
                        .Description = "The ratio of NPSHA to NPSHR"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 38
                        ' The four reliability rows 38 to 41 share UnitType 22 and the same input,
                        ' sort, archive and complexity settings.
                        .OutputCtrlName = "Reliability Factor Speed"
                        .SetHeaderText("RF Speed")
                        .VRText = "RF Speed = "
                        .Description = "Reliability factor for operating speed of pump"
                        .UsesUnits = True
                        .UnitType = 22
                        .CanBeSorted = False
                        .InputType = True
                        ' Reliability factors are marked as inputs and never archived. They are
                        ' also hidden from ComplexityLevel 100 up.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1

                    Case 39
                        .OutputCtrlName = "Reliability BEP"
                        .SetHeaderText("RF BEP")
                        .VRText = "RF BEP = "
                        .Description = "Reliability factor for BEP proximity"
                        .UsesUnits = True
                        .UnitType = 22
                        .CanBeSorted = False
                        .InputType = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1

                    Case 40
                        .OutputCtrlName = "Reliability Factor Diameter"
                        .SetHeaderText("RF Diameter")
                        .VRText = "RF Dia = "
                        .Description = "Reliability factor for pump impeller diameter"
                        .UsesUnits = True
                        .UnitType = 22
                        .CanBeSorted = False
                        .InputType = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1

                    Case 41
                        ' The total reliability factor carries the same flags as its three parts.
                        .OutputCtrlName = "Reliability Factor Total"
                        .SetHeaderText("RF Total")
                        .VRText = "RF Tot. = "
                        .Description = "Overall reliability factor accounting for pump " & _
                        "impeller diameter and BEP proximity and speed. Equals product of " & _
                        "the three."
                        .UsesUnits = True
                        .UnitType = 22
                        .CanBeSorted = False
                        .InputType = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1

                    Case 42
                        ' Suction and discharge pressures 42 to 45 use UnitType 6 and stay visible
                        ' at every complexity level.
                        .OutputCtrlName = "Pressure Suction Static"
                        .SetHeaderText("P Static Suction")
                        .VRText = "P Sctn = "
                        .Description = "Pump suction (inlet) static pressure"
                        .UnitType = 6

                    Case 43
                        .OutputCtrlName = "Pressure Discharge Static"
                        .SetHeaderText("P Static Disc.")
                        .VRText = "P Dsch. = "
                        .Description = "Pump discharge (outlet) static pressure"
                        .UnitType = 6

                    Case 44
                        .OutputCtrlName = "Pressure Suction Stagnation"
                        .SetHeaderText("P Stag. Suction")
                        .VRText = "Po Sctn = "
                        .Description = "Pump suction (inlet) stagnation pressure"
                        .UnitType = 6

                    Case 45
                        .OutputCtrlName = "Pressure Discharge Stagnation"
                        .SetHeaderText("P Stag. Disc.")
                        .VRText = "Po Dsch. = "
                        .Description = "Pump discharge (outlet) stagnation pressure"
                        .UnitType = 6

                    Case 46
                        ' Only hidden. Every other field keeps the loop defaults, including
                        ' archive level Always, so the transient copy test treats this row like
                        ' any other Always row.
                        .DisplayStatus = -1 'Do Not Display

                    Case 47
                        ' Each of the IDs 47 to 55 is hidden from ComplexityLevel 100 up. None of
                        ' them changes the archive level.
                        .OutputCtrlName = "Acceleration Head Total"
                        .SetHeaderText("Acceleration Head")
                        .VRText = "Accel. Head = "
                        .Description = "Total Acceleration Head for a positive displacment pump"
                        .UnitType = 0
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display



                    Case 48
                        ' The AOR and POR bounds 48 to 51 use the flow UnitType 4.
                        .OutputCtrlName = "AOR Lower"
                        .SetHeaderText("AOR Lower")
                        .VRText = "AOR-L = "
                        .Description = "Lowest flow rate bounds of the AOR"
                        .UsesUnits = True
                        .UnitType = 4
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 49
                        .OutputCtrlName = "AOR Upper"
                        .SetHeaderText("AOR Upper")
                        .VRText = "AOR-U = "
                        .Description = "Highest flow rate bounds of the AOR"
                        .UsesUnits = True
                        .UnitType = 4
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 50
                        .OutputCtrlName = "POR Lower"
                        .SetHeaderText("POR Lower")
                        .VRText = "POR-L = "
                        .Description = "Lowest flow rate bounds of the POR"
                        .UsesUnits = True
                        .UnitType = 4
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display


                    Case 51
                        .OutputCtrlName = "POR Upper"
                        .SetHeaderText("POR Upper")
                        .VRText = "POR-U = "
                        .Description = "Highest flow rate bounds of the POR"
                        .UsesUnits = True
                        .UnitType = 4
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display


                    Case 52
                        ' Inlet density uses UnitType 8, the same value as the pipe average
                        ' density.
                        .OutputCtrlName = "Density Inlet"
                        .SetHeaderText("Density Inlet")
                        .VRText = "Rho-in = "
                        .Description = "Density of the fluid at the inlet of the pump/compressor"
                        .UsesUnits = True
                        .UnitType = 8
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 53
                        ' RPM and corrected speed (53, 54) are unitless. The corrected mass flow
                        ' at ID 55 uses UnitType 5.
                        .OutputCtrlName = "RPM"
                        .SetHeaderText("RPM")
                        .VRText = "RPM = "
                        .Description = "Pump/compressor RPM, including current speed. This is only for pump configurations with this specified."
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display


                    Case 54
                        .OutputCtrlName = "Corrected Speed RPM"
                        .SetHeaderText("Corrected Speed RPM")
                        .VRText = "Corrected Speed RPM = "
                        .Description = "The speed in RPM of the compressor corrected for its inlet stagnation temperature."
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 55
                        .OutputCtrlName = "Corrected Mass Flow"
                        .SetHeaderText("Corrected Mass Flow")
                        .VRText = "Corrected Mass Flow = "
                        .Description = "The mass flow rate of the compressor corrected for its inlet stagnation temperature and inlet stagnatation pressure."
                        .UsesUnits = True
                        .UnitType = 5

                        ' Hidden from ComplexityLevel 100 up, like the other compressor-related
                        ' rows 52 to 55.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1

                    ' Unused pump IDs become hidden, unsorted, text-only placeholders that are
                    ' never archived.
                    Case Else
                        ' Pump placeholders get no Description, like the junction placeholders.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                End Select

                ' English copies are taken after the Select, so the PumpName text is already in
                ' the description.
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With

        Next N

        ' Default pump column order 1 to 12: name (ID 15), flows, pressure and head rise, overall
        ' efficiency, speed, overall power, BEP, percent of BEP, NPSHA and NPSHR. These must
        ' precede PumpTransSumOutputParams.
        PumpSumOutputParams(15).AppDefault = 1
        ' Flows, pressure rise, head rise, overall efficiency and speed follow the name as default
        ' columns 2 to 7.
        PumpSumOutputParams(1).AppDefault = 2
        PumpSumOutputParams(2).AppDefault = 3
        PumpSumOutputParams(3).AppDefault = 4
        PumpSumOutputParams(4).AppDefault = 5
        PumpSumOutputParams(5).AppDefault = 6
        PumpSumOutputParams(6).AppDefault = 7
        PumpSumOutputParams(7).AppDefault = 8
        PumpSumOutputParams(8).AppDefault = 9
        PumpSumOutputParams(9).AppDefault = 10
        PumpSumOutputParams(10).AppDefault = 11
        PumpSumOutputParams(11).AppDefault = 12

        ' Transient pump table, read with the same N as PumpSumOutputParams, so both bounds must
        ' stay 55.
        ReDim PumpTransSumOutputParams(55)
        For N = 1 To 55
            ' The transient pump table mirrors the pump rows slot for slot, reading
            ' PumpSumOutputParams by the same index.
            PumpTransSumOutputParams(N) = New OutputParameter()
            With PumpTransSumOutputParams(N)
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                ' CanBeSorted False is overwritten in every branch below.
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = "N/A"
                .Description = ""
                .AppDefault = 0

                .ArchiveTransient = archivelevelEnum.archivelevelNever

                If PumpSumOutputParams(N).ArchiveTransient Then

                    .OutputCtrlName = PumpSumOutputParams(N).OutputCtrlName
                    .SetHeaderText(PumpSumOutputParams(N).HeaderNoUnits)
                    .VRText = PumpSumOutputParams(N).VRText
                    .Description = PumpSumOutputParams(N).Description
                    .UsesUnits = PumpSumOutputParams(N).UsesUnits
                    .UnitType = PumpSumOutputParams(N).UnitType
                    .CanBeSorted = PumpSumOutputParams(N).CanBeSorted
                    .OutputGroup = PumpSumOutputParams(N).OutputGroup
                    .InputType = PumpSumOutputParams(N).InputType
                    .TextOnlyOutput = PumpSumOutputParams(N).TextOnlyOutput
                    .AppDefault = PumpSumOutputParams(N).AppDefault
                    ' Only forces hidden. Shown pump rows keep the DisplayStatus 0 set above.
                    If PumpSumOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1 'Do Not Display
                    .ArchiveTransient = PumpSumOutputParams(N).ArchiveTransient
                Else
                    ' The pump name (ID 15) is kept for labeling even though it is never archived.
                    If PumpSumOutputParams(N).ID = 15 Then
                        ' This test carries across only ID 15. Any other row that reaches this
                        ' branch becomes a placeholder.
                        .OutputCtrlName = PumpSumOutputParams(N).OutputCtrlName
                        .SetHeaderText(PumpSumOutputParams(N).HeaderNoUnits)
                        .VRText = PumpSumOutputParams(N).VRText
                        .Description = PumpSumOutputParams(N).Description
                        .UsesUnits = PumpSumOutputParams(N).UsesUnits
                        .UnitType = PumpSumOutputParams(N).UnitType
                        .CanBeSorted = PumpSumOutputParams(N).CanBeSorted
                        .OutputGroup = PumpSumOutputParams(N).OutputGroup
                        .InputType = PumpSumOutputParams(N).InputType
                        .TextOnlyOutput = PumpSumOutputParams(N).TextOnlyOutput
                        .AppDefault = PumpSumOutputParams(N).AppDefault
                    Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'PumpTransSumOutputParams(N)
        Next

        ' The count 55 must match the bound of PumpTransSumOutputParams.
        Call RemoveAppDefaultGaps(55, PumpTransSumOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"

        ' Valve table bound 26. IDs 18 to 22 and 24 to 26 have no Case and become placeholders.
        ReDim ValveSumOutputParams(26)
        For N = 1 To 26
            ' One object is created per valve ID from 1 to 26.
            ValveSumOutputParams(N) = New OutputParameter()

            With ValveSumOutputParams(N)
                .ID = N
                ' ObjType 23 marks every valve row. No Case in this table assigns OutputGroup.
                .ObjType = 23
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                ' Case 17 sits between 6 and 7 and Case 23 between 7 and 8. Matching is by value,
                ' so each still sets its own ID.
                Select Case N
                    Case 1
                        .OutputCtrlName = "Valve Type"
                        .SetHeaderText("Valve Type")
                        .VRText = "Type = "
                        .Description = "Type of valve"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        ' Valve type is text and never archived. It reaches the transient table
                        ' only through the ID exception there.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 2
                        ' The flows (2, 3) become default columns 3 and 4, right after name and
                        ' type.
                        .OutputCtrlName = "Volumetric Flow Rate"
                        .SetHeaderText("Vol. Flow")
                        .VRText = "Q = "
                        .Description = "Volumetric flow rate through valve"
                        .UnitType = 4

                    Case 3
                        .OutputCtrlName = "Mass Flow Rate"
                        .SetHeaderText("Mass Flow")
                        .VRText = "m' = "
                        .Description = "Mass flow rate through valve"
                        .UnitType = 5

                    Case 4
                        ' The stagnation pressure drop uses UnitType 11 and the head loss at ID 5
                        ' uses UnitType 0, matching the pipe values.
                        .OutputCtrlName = "Pressure Drop Stagnation"
                        .SetHeaderText("dP Stag.")
                        .VRText = "dPo = "
                        .Description = "Stagnation pressure drop across valve due to friction"
                        .UnitType = 11

                    Case 5
                        .OutputCtrlName = "Head Loss"
                        .SetHeaderText("dH")
                        .VRText = "dH = "
                        .Description = "Head loss across valve due to friction"
                        .UnitType = 0

                    Case 6
                        ' Inlet static pressure is ID 6 and outlet static pressure is ID 17. Only
                        ' the inlet is in the default set, at column 7.
                        .OutputCtrlName = "Pressure Static Inlet"
                        .SetHeaderText("P Static In")
                        .VRText = "P In = "
                        .Description = "Valve inlet static pressure"
                        .UnitType = 6

                    Case 17
                        .OutputCtrlName = "Pressure Static Outlet"
                        .SetHeaderText("P Static Out")
                        .VRText = "P Out = "
                        .Description = "Valve outlet static pressure"
                        .UnitType = 6


                    Case 7
                        ' Cv (7) and Kv (23) are unitless rows with the same flags.
                        .OutputCtrlName = "Cv"
                        .SetHeaderText("Cv")
                        .VRText = "Cv = "
                        .Description = "Valve Cv"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 23
                        .OutputCtrlName = "Kv"
                        .SetHeaderText("Kv")
                        .VRText = "Kv = "
                        .Description = "Valve Kv"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 8
                        ' The valve K is unitless and becomes default column 9.
                        .OutputCtrlName = "K"
                        .SetHeaderText("K")
                        .VRText = "K = "
                        .Description = "Valve K factor referenced to upstream pipe area. Area is that after reductions due to scaling or internal insulation are applied."
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 9
                        ' Open percentage uses UnitType 22, and flow area (ID 10) uses UnitType 1.
                        .OutputCtrlName = "Open Percentage"
                        .SetHeaderText("Open Percentage")
                        .VRText = "Open % = "
                        .Description = "For Valves and Control Valves only. The percentage the valve is open based on the operating CV and the data entered."
                        .UnitType = 22

                    Case 10
                        .OutputCtrlName = "Flow Area"
                        .SetHeaderText("Flow Area")
                        .VRText = "Flow Area = "
                        .Description = "For Valves and Control Valves only. The flow area based on the operating CV and the data entered."
                        .UnitType = 1

                    Case 11
                        .OutputCtrlName = "Valve State"
                        .SetHeaderText("Valve State")
                        .VRText = "State = "
                        .Description = "Open/Closed/Failed state of the valve"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .TextOnlyOutput = True
                        ' The valve state is text and never archived, like the type. The transient
                        ' table keeps it through the same exception.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 12
                        ' The valve name becomes default column 1 and is carried into the
                        ' transient table by its ID.
                        .OutputCtrlName = "Junction Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 13
                        ' The equivalent orifice area and diameter (13, 14) use UnitType 1 and 10.
                        .OutputCtrlName = "Equivalent Orifice Area"
                        .SetHeaderText("Eq. Orifice Area")
                        .VRText = "Eq. Orfc. A = "
                        .Description = "Equivalent area for sharp-edged orifice with Cd = 0.6"
                        .UnitType = 1

                    Case 14
                        .OutputCtrlName = "Equivalent Orifice Diameter"
                        .SetHeaderText("Eq. Orifice Diameter")
                        .VRText = "Eq. Orfc. D = "
                        .Description = "Equivalent diameter for sharp-edged orifice with Cd = 0.6"
                        .UnitType = 10

                    Case 15
                        .OutputCtrlName = "Volumetric Flow Rate Accumulated"
                        .SetHeaderText("Vol. Flow Acc.")
                        .VRText = "Q Acc. = "
                        .Description = "Cumulative volumetric flow rate through valve up to current time"
                        .UnitType = 2
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        ' Accumulated valve flows carry the XTS archive level and are hidden
                        ' without XTSEnabled.
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 16
                        .OutputCtrlName = "Mass Flow Rate Accumulated"
                        .SetHeaderText("Mass Flow Acc.")
                        .VRText = "m' Acc. = "
                        .Description = "Cumulative mass flow rate through valve up to current time"
                        .UnitType = 28
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case Else
                        ' The valve placeholders, IDs 18 to 22 and 24 to 26, get no Description.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                End Select

                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With

        Next N
        ' Default valve column order begins with the name (ID 12), then type, flows, pressure
        ' drop, head loss and inlet pressure. Cv, K and state follow below.
        ValveSumOutputParams(12).AppDefault = 1
        ' Valve type is column 2, so the valve name and type open the default set.
        ValveSumOutputParams(1).AppDefault = 2
        ValveSumOutputParams(2).AppDefault = 3
        ValveSumOutputParams(3).AppDefault = 4
        ValveSumOutputParams(4).AppDefault = 5
        ValveSumOutputParams(5).AppDefault = 6
        ValveSumOutputParams(6).AppDefault = 7

        If ParameterData.UnitSystem = ValveSumOutputParams(7).AppDefault = 8 Then
            'DO nothing
        Else
            ValveSumOutputParams(7).AppDefault = 8
        End If
        ' K (ID 8) and valve state (ID 11) take columns 9 and 10.
        ValveSumOutputParams(8).AppDefault = 9
        ValveSumOutputParams(11).AppDefault = 10

        ' Transient valve table, read with the same N as ValveSumOutputParams, so both bounds must
        ' stay 26.
        ReDim ValveTransSumOutputParams(26)
        For N = 1 To 26
            ' The transient valve table follows the same three-branch pattern as the pump table.
            ValveTransSumOutputParams(N) = New OutputParameter()

            With ValveTransSumOutputParams(N)
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = "N/A"
                .Description = ""
                .AppDefault = 0

                .ArchiveTransient = archivelevelEnum.archivelevelNever

                If ValveSumOutputParams(N).ArchiveTransient Then

                    .OutputCtrlName = ValveSumOutputParams(N).OutputCtrlName
                    .SetHeaderText(ValveSumOutputParams(N).HeaderNoUnits)
                    .VRText = ValveSumOutputParams(N).VRText
                    .Description = ValveSumOutputParams(N).Description
                    .UsesUnits = ValveSumOutputParams(N).UsesUnits
                    .UnitType = ValveSumOutputParams(N).UnitType
                    .CanBeSorted = ValveSumOutputParams(N).CanBeSorted
                    .OutputGroup = ValveSumOutputParams(N).OutputGroup
                    .InputType = ValveSumOutputParams(N).InputType
                    .TextOnlyOutput = ValveSumOutputParams(N).TextOnlyOutput
                    .AppDefault = ValveSumOutputParams(N).AppDefault
                    If ValveSumOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1 'Do Not Display
                    .ArchiveTransient = ValveSumOutputParams(N).ArchiveTransient
                Else
                    ' Name, type and state (IDs 12, 1 and 11) are kept so transient valve rows
                    ' still have labels.
                    If ValveSumOutputParams(N).ID = 12 Or ValveSumOutputParams(N).ID = 1 Or ValveSumOutputParams(N).ID = 11 Then
                        ' Every defined valve row with archive level Never is one of these three
                        ' IDs, so none of the defined valve text rows becomes a placeholder here.
                        .OutputCtrlName = ValveSumOutputParams(N).OutputCtrlName
                        .SetHeaderText(ValveSumOutputParams(N).HeaderNoUnits)
                        .VRText = ValveSumOutputParams(N).VRText
                        .Description = ValveSumOutputParams(N).Description
                        .UsesUnits = ValveSumOutputParams(N).UsesUnits
                        .UnitType = ValveSumOutputParams(N).UnitType
                        .CanBeSorted = ValveSumOutputParams(N).CanBeSorted
                        .OutputGroup = ValveSumOutputParams(N).OutputGroup
                        .InputType = ValveSumOutputParams(N).InputType
                        .TextOnlyOutput = ValveSumOutputParams(N).TextOnlyOutput
                        .AppDefault = ValveSumOutputParams(N).AppDefault
                    Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'ValveTransSumOutputParams(N)
        Next

        ' The count 26 must match the bound of ValveTransSumOutputParams.
        Call RemoveAppDefaultGaps(26, ValveTransSumOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"


        ' Heat exchanger table bound 22. IDs 9 and 19 to 22 have no Case and become placeholders.
        ReDim HexSumOutputParams(22)
        For N = 1 To 22
            ' One object is created per heat exchanger ID from 1 to 22.
            HexSumOutputParams(N) = New OutputParameter()

            With HexSumOutputParams(N)
                .ID = N
                ' ObjType 22 marks every heat exchanger row. No Case assigns OutputGroup.
                .ObjType = 22
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                ' Case 14 appears before 6 and Case 10 after 15. Matching is by value, so each
                ' still sets its own ID.
                Select Case N
                    Case 1
                        ' Flows, pressure drop and head loss (1 to 4) become default columns 2 to
                        ' 5.
                        .OutputCtrlName = "Volumetric Flow Rate"
                        .SetHeaderText("Vol. Flow")
                        .VRText = "Q = "
                        .Description = "Volumetric flow rate through heat exchanger"
                        .UnitType = 4

                    Case 2
                        .OutputCtrlName = "Mass Flow Rate"
                        .SetHeaderText("Mass Flow")
                        .VRText = "m' = "
                        .Description = "Mass flow rate through heat exchanger"
                        .UnitType = 5

                    Case 3
                        .OutputCtrlName = "Pressure Drop Stagnation"
                        .SetHeaderText("dP Stag.")
                        .VRText = "dPo = "
                        .Description = "Stagnation pressure drop across heat exchanger due to friction"
                        .UnitType = 11

                    Case 4
                        .OutputCtrlName = "Head Loss"
                        .SetHeaderText("dH")
                        .VRText = "dH = "
                        .Description = "Head loss across heat exchanger due to friction"
                        .UnitType = 0

                    Case 5
                        .OutputCtrlName = "Temperature Drop"
                        .SetHeaderText("dT Loss")
                        .VRText = "dT = "
                        .Description = "Temperature drop across heat exchanger"
                        .UnitType = 26
                        ' The temperature drop and heat rate use the heat transfer archive level,
                        ' while flows and inlet and outlet temperatures keep Always.
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 14
                        ' Inlet (14) and outlet (6) temperatures use UnitType 7 and keep archive
                        ' level Always. They become default columns 8 and 9.
                        .OutputCtrlName = "Temperature Inlet"
                        .SetHeaderText("T Inlet")
                        .VRText = "T In = "
                        .Description = "Inlet fluid temperature"
                        .UnitType = 7

                    Case 6
                        .OutputCtrlName = "Temperature Outlet"
                        .SetHeaderText("T Outlet")
                        .VRText = "T Out = "
                        .Description = "Outlet fluid temperature"
                        .UnitType = 7

                    Case 7
                        ' The heat rate is default column 7, ahead of the temperatures.
                        .OutputCtrlName = "Heat Rate"
                        .SetHeaderText("Heat Rate In")
                        .VRText = "q = "
                        .Description = "Heat rate into heat exchanger"
                        .UnitType = 25
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 8
                        ' The name is the only heat exchanger row carried into the transient table
                        ' by its ID. It becomes default column 1.
                        .OutputCtrlName = "Junction Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 11
                        ' The accumulated flows 11 and 12 follow the XTS pattern used in the other
                        ' tables.
                        .OutputCtrlName = "Volumetric Flow Rate Accumulated"
                        .SetHeaderText("Vol. Flow Acc.")
                        .VRText = "Q Acc. = "
                        .Description = "Cumulative volumetric flow rate through heat exchanger up to current time"
                        .UnitType = 2
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 12
                        .OutputCtrlName = "Mass Flow Rate Accumulated"
                        .SetHeaderText("Mass Flow Acc.")
                        .VRText = "m' Acc. = "
                        .Description = "Cumulative mass flow rate through heat exchanger up to current time"
                        .UnitType = 28
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 13
                        .OutputCtrlName = "Heat Rate In Accumulated"
                        .SetHeaderText("Heat Rate Acc.")
                        .VRText = "q Acc. = "
                        .Description = "Cumulative heat rate into heat exchanger up to current time"
                        .UnitType = 29
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        ' Hidden and never archived whatever XTSEnabled is, unlike the two
                        ' accumulated flows above.
                        .DisplayStatus = -1 'Do Not Show

                    Case 15
                        ' The secondary fluid temperatures 15 and 10 become default columns 10 and
                        ' 11, the last of the defaults.
                        .OutputCtrlName = "Temperature Inlet of Secondary Fluid"
                        .SetHeaderText("T 2nd Inlet")
                        .VRText = "T 2nd In = "
                        .Description = "Inlet fluid temperature of secondary fluid when using counter or cross flow models"
                        .UnitType = 7
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer


                    Case 10
                        .OutputCtrlName = "Temperature Outlet of Secondary Fluid"
                        .SetHeaderText("T 2nd Outlet")
                        .VRText = "T 2nd Out = "
                        .Description = "Outlet fluid temperature of secondary fluid when using counter or cross flow models"
                        .UnitType = 7
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                    Case 16
                        .OutputCtrlName = "Thermal Link Junction"
                        .SetHeaderText("Thermal Link")
                        .VRText = "Thermal Link = "
                        .Description = "Heat exchanger junction to which this heat exchanger is thermally linked"
                        .InputType = True
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                        ' The thermal link is text-only and hidden from ComplexityLevel 100 up.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 17
                        ' LMTD uses UnitType 26, like the temperature drop at ID 5.
                        .OutputCtrlName = "Log Mean Temperature Difference"
                        .SetHeaderText("LMTD")
                        .VRText = "LMTD = "
                        .Description = "Log Mean Temperature Difference between two sides of heat exchanger"
                        .UnitType = 26
                        .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer
                        ' LMTD is archived with heat transfer results but shown only below
                        ' ComplexityLevel 100.
                        If Not ComplexityLevel < 100 Then .DisplayStatus = -1 'Do Not Display

                    Case 18
                        ' The model type is a text input left at Never. Only the name at ID 8 has
                        ' an ID exception in the transient table, so this row has none there.
                        .OutputCtrlName = "Type of Heat Exchanger"
                        .SetHeaderText("Type")
                        .VRText = "HX Type = "
                        .Description = "Type of heat exchanger thermal model"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case Else
                        ' IDs 9 and 19 to 22 become placeholders without a Description.
                        .DisplayStatus = -1
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                End Select

                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With

        Next N
        ' Default heat exchanger column order 1 to 11, starting with the name (ID 8). These must
        ' precede HexTransSumOutputParams.
        HexSumOutputParams(8).AppDefault = 1
        HexSumOutputParams(1).AppDefault = 2
        HexSumOutputParams(2).AppDefault = 3
        HexSumOutputParams(3).AppDefault = 4
        HexSumOutputParams(4).AppDefault = 5
        HexSumOutputParams(5).AppDefault = 6
        HexSumOutputParams(7).AppDefault = 7
        HexSumOutputParams(14).AppDefault = 8
        HexSumOutputParams(6).AppDefault = 9
        HexSumOutputParams(15).AppDefault = 10
        HexSumOutputParams(10).AppDefault = 11

        ' Transient heat exchanger table, read with the same N as HexSumOutputParams, so both
        ' bounds must stay 22.
        ReDim HexTransSumOutputParams(22)
        For N = 1 To 22
            ' One transient object is created per heat exchanger ID and filled from
            ' HexSumOutputParams by the same index.
            HexTransSumOutputParams(N) = New OutputParameter()

            With HexTransSumOutputParams(N)
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = "N/A"
                .Description = ""
                .AppDefault = 0

                .ArchiveTransient = archivelevelEnum.archivelevelNever

                If HexSumOutputParams(N).ArchiveTransient Then
                    .OutputCtrlName = HexSumOutputParams(N).OutputCtrlName
                    .SetHeaderText(HexSumOutputParams(N).HeaderNoUnits)
                    .VRText = HexSumOutputParams(N).VRText
                    .Description = HexSumOutputParams(N).Description
                    .UsesUnits = HexSumOutputParams(N).UsesUnits
                    .UnitType = HexSumOutputParams(N).UnitType
                    .CanBeSorted = HexSumOutputParams(N).CanBeSorted
                    .OutputGroup = HexSumOutputParams(N).OutputGroup
                    .InputType = HexSumOutputParams(N).InputType
                    .TextOnlyOutput = HexSumOutputParams(N).TextOnlyOutput
                    .AppDefault = HexSumOutputParams(N).AppDefault
                    If HexSumOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1 'Do Not Display
                    .ArchiveTransient = HexSumOutputParams(N).ArchiveTransient
                Else
                    ' The heat exchanger name (ID 8) is kept for labeling even though it is never
                    ' archived.
                    If HexSumOutputParams(N).ID = 8 Then
                        .OutputCtrlName = HexSumOutputParams(N).OutputCtrlName
                        .SetHeaderText(HexSumOutputParams(N).HeaderNoUnits)
                        .VRText = HexSumOutputParams(N).VRText
                        .Description = HexSumOutputParams(N).Description
                        .UsesUnits = HexSumOutputParams(N).UsesUnits
                        .UnitType = HexSumOutputParams(N).UnitType
                        .CanBeSorted = HexSumOutputParams(N).CanBeSorted
                        .OutputGroup = HexSumOutputParams(N).OutputGroup
                        .InputType = HexSumOutputParams(N).InputType
                        .TextOnlyOutput = HexSumOutputParams(N).TextOnlyOutput
                        .AppDefault = HexSumOutputParams(N).AppDefault
                    Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'HexTransSumOutputParams(N)
        Next

        ' The count 22 must match the bound of HexTransSumOutputParams.
        Call RemoveAppDefaultGaps(22, HexTransSumOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"

        ' Tank table bound 16. IDs 13 to 16 have no Case and become placeholders.
        ReDim TankSumOutputParams(16)
        For N = 1 To 16
            ' One object is created per tank ID from 1 to 16. New without parentheses here makes
            ' no difference.
            TankSumOutputParams(N) = New OutputParameter

            With TankSumOutputParams(N)
                .ID = N
                ' ObjType 26 marks every tank row. No Case assigns OutputGroup.
                .ObjType = 26
                .DisplayStatus = 0
                .AppDefault = 0
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""
                .ArchiveTransient = archivelevelEnum.archivelevelAlways
                Select Case N
                    Case 1
                        ' The name opens the default columns at 1 and keeps archive level Never.
                        .OutputCtrlName = "Junction Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 2
                        ' The reservoir type stays sortable, unlike the type rows of the valve and
                        ' heat exchanger tables.
                        .OutputCtrlName = "Reservoir Type"
                        .SetHeaderText("Type")
                        .VRText = "Res. Type = "
                        .Description = "Type of the reservoir"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        ' The reservoir type is text and never archived. The transient table keeps
                        ' it through the ID exception there.
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 3
                        ' Liquid height and surface elevation (3, 4) use UnitType 0. Surface
                        ' pressure at ID 5 uses 6.
                        .OutputCtrlName = "Liquid Height"
                        .SetHeaderText("Liq. Height")
                        .VRText = "Liq. Hgt = "
                        .Description = "Height of the liquid from the bottom in the reservoir"
                        .UnitType = 0

                    Case 4
                        .OutputCtrlName = "Liquid Surface Elevation"
                        .SetHeaderText("Liq. Elevation")
                        .VRText = "Liq. El = "
                        .Description = "Surface elevation of the liquid in the reservoir"
                        .UnitType = 0

                    Case 5
                        .OutputCtrlName = "Surface Pressure"
                        .SetHeaderText("Surface Pressure")
                        .VRText = "Surf. P = "
                        .Description = "Surface pressure above the liquid in the reservoir"
                        .UnitType = 6

                    Case 6
                        ' Gas volume and liquid volume (6, 7) share UnitType 2, but only the
                        ' liquid volume is a default column.
                        .OutputCtrlName = "Volume Gas"
                        .SetHeaderText("Gas Volume")
                        .VRText = "Gas Vol. = "
                        .Description = "Volume of gas in a closed tank"
                        .UnitType = 2

                    Case 7
                        .OutputCtrlName = "Volume of Liquid in Reservoir"
                        .SetHeaderText("Liquid Volume")
                        .VRText = "Liq. Vol = "
                        .Description = "Volume of liquid in the reservoir"
                        .UnitType = 2

                    Case 8
                        .OutputCtrlName = "Mass of Liquid in Reservoir"
                        .SetHeaderText("Liquid Mass")
                        .VRText = "Liq. Mass = "
                        .Description = "Mass of liquid in the reservoir"
                        .UnitType = 28

                    Case 9
                        ' Net flows 9 and 10 use UnitType 4 and 5. They are the last default
                        ' columns, 8 and 9.
                        .OutputCtrlName = "Net Volumetric Flow"
                        .SetHeaderText("Net Vol. Flow")
                        .VRText = "Q Net = "
                        .Description = "Net volumetric flow rate into reservoir"
                        .UnitType = 4

                    Case 10
                        .OutputCtrlName = "Net Mass Flow"
                        .SetHeaderText("Net Mass Flow")
                        .VRText = "m' Net = "
                        .Description = "Net mass flow rate into reservoir"
                        .UnitType = 5

                    Case 11
                        .OutputCtrlName = "Volumetric Flow Rate Accumulated"
                        .SetHeaderText("Vol. Flow Acc.")
                        .VRText = "Q Acc. = "
                        .Description = "Cumulative volumetric flow rate into reservoir up to current time"
                        .UnitType = 2
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        ' Accumulated tank flows carry the XTS archive level and are hidden
                        ' without XTSEnabled.
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case 12
                        .OutputCtrlName = "Mass Flow Rate Accumulated"
                        .SetHeaderText("Mass Flow Acc.")
                        .VRText = "m' Acc. = "
                        .Description = "Cumulative mass flow rate into reservoir up to current time"
                        .UnitType = 28
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display

                    Case Else
                        ' IDs 13 to 16 become placeholders without a Description.
                        .DisplayStatus = -1
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                        .ArchiveTransient = archivelevelEnum.archivelevelNever
                End Select

                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With
        Next
        ' Default tank columns are IDs 1 to 5 and 7 to 10. Gas volume (ID 6) stays out of the
        ' default set.
        TankSumOutputParams(1).AppDefault = 1
        TankSumOutputParams(2).AppDefault = 2
        TankSumOutputParams(3).AppDefault = 3
        TankSumOutputParams(4).AppDefault = 4
        TankSumOutputParams(5).AppDefault = 5
        TankSumOutputParams(7).AppDefault = 6
        TankSumOutputParams(8).AppDefault = 7
        TankSumOutputParams(9).AppDefault = 8
        TankSumOutputParams(10).AppDefault = 9

        ' Transient tank table, read with the same N as TankSumOutputParams, so both bounds must
        ' stay 16.
        ReDim TankTransSumOutputParams(16)
        For N = 1 To 16
            ' The transient tank table mirrors the tank rows slot for slot.
            TankTransSumOutputParams(N) = New OutputParameter()
            With TankTransSumOutputParams(N)
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = "N/A"
                .Description = ""
                .AppDefault = 0

                .ArchiveTransient = archivelevelEnum.archivelevelNever

                If TankSumOutputParams(N).ArchiveTransient Then
                    .OutputCtrlName = TankSumOutputParams(N).OutputCtrlName
                    .SetHeaderText(TankSumOutputParams(N).HeaderNoUnits)
                    .VRText = TankSumOutputParams(N).VRText
                    .Description = TankSumOutputParams(N).Description
                    .UsesUnits = TankSumOutputParams(N).UsesUnits
                    .UnitType = TankSumOutputParams(N).UnitType
                    .CanBeSorted = TankSumOutputParams(N).CanBeSorted
                    .OutputGroup = TankSumOutputParams(N).OutputGroup
                    .InputType = TankSumOutputParams(N).InputType
                    .TextOnlyOutput = TankSumOutputParams(N).TextOnlyOutput
                    .AppDefault = TankSumOutputParams(N).AppDefault
                    If TankSumOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1 'Do Not Display
                    .ArchiveTransient = TankSumOutputParams(N).ArchiveTransient
                Else
                    ' Name and reservoir type (IDs 1 and 2) are kept for labeling even though
                    ' neither is archived.
                    If TankSumOutputParams(N).ID = 1 Or TankSumOutputParams(N).ID = 2 Then
                        .OutputCtrlName = TankSumOutputParams(N).OutputCtrlName
                        .SetHeaderText(TankSumOutputParams(N).HeaderNoUnits)
                        .VRText = TankSumOutputParams(N).VRText
                        .Description = TankSumOutputParams(N).Description
                        .UsesUnits = TankSumOutputParams(N).UsesUnits
                        .UnitType = TankSumOutputParams(N).UnitType
                        .CanBeSorted = TankSumOutputParams(N).CanBeSorted
                        .OutputGroup = TankSumOutputParams(N).OutputGroup
                        .InputType = TankSumOutputParams(N).InputType
                        .TextOnlyOutput = TankSumOutputParams(N).TextOnlyOutput
                        .AppDefault = TankSumOutputParams(N).AppDefault
                    Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'TankTransSumOutputParams(N)
        Next

        ' The count 16 must match the bound of TankTransSumOutputParams.
        Call RemoveAppDefaultGaps(16, TankTransSumOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"


        ' Cost report table: no transient twin is built. Every row is unsortable, including type
        ' and name.
        ReDim CostReportOutputParams(23)
        For N = 1 To 23
            ' One object is created per cost report ID from 1 to 23. IDs 3 to 9, 18 and 19 fall to
            ' Case Else.
            CostReportOutputParams(N) = New OutputParameter()

            With CostReportOutputParams(N)
                .ID = N
                ' ObjType 24 marks every cost row. This loop sets no ArchiveTransient on any row.
                .ObjType = 24
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""

                Select Case N
                    Case 1
                        ' The two identifying columns use group 0. Downtime (ID 14) and the
                        ' placeholders use -1 and have no AppDefault.
                        .OutputGroup = 0
                        .OutputCtrlName = "Object Type"
                        .SetHeaderText("Type")
                        .VRText = "Type = "
                        .Description = "Type of object (e.g. Pipe, Valve, Pump, etc.)"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .AppDefault = 1

                    Case 2
                        .OutputGroup = 0
                        .OutputCtrlName = "Object Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "Name of the object"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .TextOnlyOutput = True
                        .AppDefault = 2

                    Case 10
                        ' Cost rows 10 to 17 use UnitType 20 and OutputGroup 10, except downtime
                        ' at ID 14, which uses group -1.
                        .OutputGroup = 10
                        .OutputCtrlName = "Material Costs"
                        .SetHeaderText("Material")
                        .VRText = "Cst Matl. = "
                        .Description = "Cost defined as materials"
                        .UnitType = 20
                        .AppDefault = 3

                    Case 11
                        .OutputGroup = 10
                        .OutputCtrlName = "Installation Costs"
                        .SetHeaderText("Installation")
                        .VRText = "Cst Inst. = "
                        .Description = "Cost defined as installation"
                        .UnitType = 20
                        .AppDefault = 4

                    Case 12
                        .OutputGroup = 10
                        .OutputCtrlName = "Subtotal of Non-Recurring Costs"
                        .SetHeaderText("Non-Recur Sub Total")
                        .VRText = "Cst Non-Rcr. = "
                        ' This subtotal covers only the costs that are displayed, so hiding a cost
                        ' column changes the subtotal shown.
                        .Description = "Sub total of the DISPLAYED non-recurring costs " & _
                                       "(e.g. Material and Installation)."
                        .UnitType = 20
                        .AppDefault = 5

                    Case 13
                        .OutputGroup = 10
                        ' According to their descriptions, maintenance and operation (13, 15) feed
                        ' the recurring subtotal at ID 16.
                        .OutputCtrlName = "Maintenance Costs"
                        .SetHeaderText("Maintenance")
                        .VRText = "Cst Mntn. = "
                        .Description = "Cost defined as maintenance"
                        .UnitType = 20
                        .AppDefault = 6
                    Case 14
                        ' Downtime is the only defined cost row in group -1 and the only one
                        ' without an AppDefault.
                        .OutputGroup = -1
                        .OutputCtrlName = "Downtime Costs"
                        .SetHeaderText("Downtime")
                        .VRText = "Cst Dwnt. = "
                        .Description = "Cost defined as downtime"
                        .UnitType = 20

                    Case 15
                        .OutputGroup = 10
                        .OutputCtrlName = "Operation Costs"
                        .SetHeaderText("Operation")
                        .VRText = "Cst Oprn. = "
                        .Description = "Cost defined as operation"
                        .UnitType = 20
                        .AppDefault = 7

                    Case 16
                        .OutputGroup = 10
                        .OutputCtrlName = "Subtotal of Recurring Costs"
                        .SetHeaderText("Recurring Sub Total")
                        .VRText = "Cst Rcr. = "
                        .Description = "Sub total of the DISPLAYED recurring costs " & _
                                       "(e.g. Maintenance and Operation)."
                        .UnitType = 20
                        .AppDefault = 8

                    Case 17
                        .OutputGroup = 10
                        ' The object total is default column 9, the last of the cost columns.
                        .OutputCtrlName = "Total Cost for Object"
                        .SetHeaderText("Total Cost")
                        .VRText = "Cst Tot. = "
                        .Description = "Total DISPLAYED costs for the object"
                        .UnitType = 20
                        .AppDefault = 9

                    Case 20
                        ' The pipe totals 20 to 23 sit in OutputGroup 11 and all take AppDefault
                        ' 3, the same value as the material cost at ID 10. RemoveAppDefaultGaps is
                        ' not called on this table, so the shared value remains.
                        .OutputGroup = 11
                        .OutputCtrlName = "Total Flow Volume"
                        .SetHeaderText("Flow Volume")
                        .VRText = "Flow Vol. = "
                        .Description = "Total flow volume of the pipes."
                        .UnitType = 2
                        .AppDefault = 3

                    Case 21
                        .OutputGroup = 11
                        .OutputCtrlName = "Inner Surface Area"
                        .SetHeaderText("Total Inner Surface Area")
                        .VRText = "Tot. Inner A = "
                        .Description = "Total inner surface area of the pipes."
                        .UnitType = 1
                        .AppDefault = 3

                    Case 22
                        .OutputGroup = 11
                        .OutputCtrlName = "Total Pipe Weight"
                        .SetHeaderText("Pipe Weight")
                        .VRText = "Wgt = "
                        .Description = "Total weight of the pipes."
                        .UnitType = 28
                        .AppDefault = 3

                    Case 23
                        .OutputGroup = 11
                        .OutputCtrlName = "Total Pipe and Fluid Weight"
                        .SetHeaderText("Pipe and Fluid Weight")
                        .VRText = "Pipe/Fld Wgt = "
                        .Description = "Total weight of the pipes and the fluid in the pipes."
                        .UnitType = 28
                        .AppDefault = 3

                    ' Placeholders here also get OutputGroup -1, which the pipe and junction
                    ' placeholders do not set.
                    Case Else
                        ' Placeholders get no Description.
                        .DisplayStatus = -1
                        .OutputGroup = -1
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                End Select

                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With
        Next N


        ' Pipe heat transfer table. Rows default to the heat transfer archive level. UsesUnits is
        ' not among the loop defaults, so every Case sets it and Case Else sets it False. No
        ' transient twin is built here.
        ReDim PipeHTOutputParams(30)
        For N = 1 To 30
            ' One object is created per pipe heat transfer ID from 1 to 30.
            PipeHTOutputParams(N) = New OutputParameter()
            With PipeHTOutputParams(N)
                .ID = N
                ' ObjType 30 marks every row of this table. The IDs come in inlet and outlet pairs
                ' but are listed out of order, and matching by value still puts each row in its
                ' own slot.
                .ObjType = 30
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .VRText = ""
                .ArchiveTransient = archivelevelEnum.archivelevelHeatTransfer

                Select Case N
                    Case 1
                        .OutputCtrlName = "Pipe Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = True
                        .InputType = True
                        .TextOnlyOutput = True
                        .OutputGroup = 9
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                        ' AppDefault is set inside each Case: name 1, fluid inlet and outlet 2 and
                        ' 3, inner wall 4 and 5, outer wall 6 and 7, ambient 8. Insulation and
                        ' conductivity rows are not in the default set.
                        .AppDefault = 1

                    Case 2
                        ' The fluid inlet temperature (2) and outlet temperature (8) are default
                        ' columns 2 and 3.
                        .OutputCtrlName = "Temperature Fluid Inlet"
                        .SetHeaderText("T Fluid Inlet")
                        .VRText = "To In = "
                        .Description = "Stagnation (total) temperature of fluid at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        ' The fluid temperatures are raised to Always, while wall and insulation
                        ' rows keep the heat transfer archive level.
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways
                        .AppDefault = 2

                    Case 8
                        .OutputCtrlName = "Temperature Fluid Outlet"
                        .SetHeaderText("T Fluid Outlet")
                        .VRText = "To Out = "
                        .Description = "Stagnation (total) temperature of fluid at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .ArchiveTransient = archivelevelEnum.archivelevelAlways
                        .AppDefault = 3

                    Case 3
                        ' Inner wall inlet and outlet (3, 9) are default columns 4 and 5. Outer
                        ' wall inlet and outlet (4, 10) are columns 6 and 7.
                        .OutputCtrlName = "Temperature Inlet at Wall Inner Surface"
                        .SetHeaderText("T Inlet Wall Inside")
                        .VRText = "T Inlet Inner Wall = "
                        .Description = "Temperature of pipe wall inner surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .AppDefault = 4

                    Case 9
                        .OutputCtrlName = "Temperature Outlet at Wall Inner Surface"
                        .SetHeaderText("T Outlet Wall Inside")
                        .VRText = "T Outlet Inner Wall = "
                        .Description = "Temperature of pipe wall inner surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .AppDefault = 5

                    Case 4
                        .OutputCtrlName = "Temperature Inlet at Wall Outside Surface"
                        .SetHeaderText("T Inlet Outer Wall")
                        .VRText = "T Inlet Outer Wall = "
                        .Description = "Temperature of pipe wall outer surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .AppDefault = 6

                    Case 10
                        .OutputCtrlName = "Temperature Outlet at Wall Outside Surface"
                        .SetHeaderText("T Outlet Wall Outside")
                        .VRText = "T Outlet Outer Wall = "
                        .Description = "Temperature of pipe wall outer surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .AppDefault = 7

                    Case 5
                        ' The insulation outer surface rows 5, 6, 7 and 11, 12, 13 keep AppDefault
                        ' 0 and the heat transfer archive level.
                        .OutputCtrlName = "Temperature Inlet at Insulation #1 Outer Surface"
                        .SetHeaderText("T Inlet Insulation #1 Outside")
                        .VRText = "T Inlet Outer Ins#1 = "
                        .Description = "Temperature of insulation #1 outer surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 11
                        .OutputCtrlName = "Temperature Outlet at Insulation #1 Outer Surface"
                        .SetHeaderText("T Outlet Insulation #1 Outside")
                        .VRText = "T Outlet Outer Ins#1 = "
                        .Description = "Temperature of insulation #1 outer surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 6
                        .OutputCtrlName = "Temperature Inlet at Insulation #2 Outer Surface"
                        .SetHeaderText("T Inlet Insulation #2 Outside")
                        .VRText = "T Inlet Outer Ins#2 = "
                        .Description = "Temperature of insulation #2 outer surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 12
                        .OutputCtrlName = "Temperature Outlet at Insulation #2 Outer Surface"
                        .SetHeaderText("T Outlet Insulation #2 Outside")
                        .VRText = "T Outlet Outer Ins#2 = "
                        .Description = "Temperature of insulation #2 outer surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 7
                        .OutputCtrlName = "Temperature Inlet at Insulation #3 Outer Surface"
                        .SetHeaderText("T Inlet Insulation #3 Outside")
                        .VRText = "T Inlet Outer Ins#3 = "
                        .Description = "Temperature of insulation #3 outer surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 13
                        .OutputCtrlName = "Temperature Outlet at Insulation #3 Outer Surface"
                        .SetHeaderText("T Outlet Insulation #3 Outside")
                        .VRText = "T Outlet Outer Ins#3 = "
                        .Description = "Temperature of insulation #3 outer surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 14
                        ' Ambient temperature is default column 8, the last in this table.
                        .OutputCtrlName = "Temperature Ambient"
                        .SetHeaderText("T Ambient")
                        .VRText = "T Amb. = "
                        .Description = "Ambient temperature outside of pipe"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        .AppDefault = 8

                    Case 15
                        ' The insulation inner surface rows 15 to 20 follow the same pattern as
                        ' the outer surface rows.
                        .OutputCtrlName = "Temperature Inlet at Insulation #1 Inner Surface"
                        .SetHeaderText("T Inlet Insulation #1 Inside")
                        .VRText = "T Inlet Inner Ins#1 = "
                        .Description = "Temperature of insulation #1 inner surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 18
                        .OutputCtrlName = "Temperature Outlet at Insulation #1 Inner Surface"
                        .SetHeaderText("T Outlet Insulation #1 Inside")
                        .VRText = "T Outlet Inner Ins#1 = "
                        .Description = "Temperature of insulation #1 inner surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 16
                        .OutputCtrlName = "Temperature Inlet at Insulation #2 Inner Surface"
                        .SetHeaderText("T Inlet Insulation #2 Inside")
                        .VRText = "T Inlet Inner Ins#2 = "
                        .Description = "Temperature of insulation #2 inner surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 19
                        .OutputCtrlName = "Temperature Outlet at Insulation #2 Inner Surface"
                        .SetHeaderText("T Outlet Insulation #2 Inside")
                        .VRText = "T Outlet Inner Ins#2 = "
                        .Description = "Temperature of insulation #2 inner surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 17
                        .OutputCtrlName = "Temperature Inlet at Insulation #3 Inner Surface"
                        .SetHeaderText("T Inlet Insulation #3 Inside")
                        .VRText = "T Inlet Inner Ins#3 = "
                        .Description = "Temperature of insulation #3 inner surface at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 20
                        .OutputCtrlName = "Temperature Outlet at Insulation #3 Inner Surface"
                        .SetHeaderText("T Outlet Insulation #3 Inside")
                        .VRText = "T Outlet Inner Ins#3 = "
                        .Description = "Temperature of insulation #3 inner surface at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3

                    Case 21
                        .OutputCtrlName = "Temperature Stagnation Fluid Inlet"
                        .SetHeaderText("To Fluid Inlet")
                        .VRText = "To In = "
                        .Description = "Stagnation (total) temperature of fluid at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        ' Same text as case 2 but hidden.
                        .DisplayStatus = -1 'Do Not Display

                    Case 22
                        .OutputCtrlName = "Temperature Stagnation Fluid Outlet"
                        .SetHeaderText("To Fluid Outlet")
                        .VRText = "To Out = "
                        .Description = "Stagnation (total) temperature of fluid at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 7
                        .OutputGroup = 3
                        ' Same text as case 8 but hidden.
                        .DisplayStatus = -1 'Do Not Display


                    Case 25
                        ' The conductivities of insulation layers, IDs 25 to 30, use UnitType 15
                        ' and OutputGroup 10. UnitType 15 is also what the pipe conductivity at ID
                        ' 64 uses.
                        .OutputCtrlName = "Conductivity Inlet of Insulation #1"
                        .SetHeaderText("K Inlet Insulation #1")
                        .VRText = "K Inlet Ins#1 = "
                        .Description = "Conductivity of insulation #1 at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 10

                    Case 26
                        .OutputCtrlName = "Conductivity Inlet of Insulation #2"
                        .SetHeaderText("K Inlet Insulation #2")
                        .VRText = "K Inlet Ins#2 = "
                        .Description = "Conductivity of insulation #2 at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 10

                    Case 27
                        .OutputCtrlName = "Conductivity Inlet of Insulation #3"
                        .SetHeaderText("K Inlet Insulation #3")
                        .VRText = "K Inlet Ins#3 = "
                        .Description = "Conductivity of insulation #3 at pipe inlet"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 10

                    Case 28
                        .OutputCtrlName = "Conductivity Outlet of Insulation #1"
                        .SetHeaderText("K Outlet Insulation #1")
                        .VRText = "K Outlet Ins#1 = "
                        .Description = "Conductivity of insulation #1 at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 10

                    Case 29
                        .OutputCtrlName = "Conductivity Outlet of Insulation #2"
                        .SetHeaderText("K Outlet Insulation #2")
                        .VRText = "K Outlet Ins#2 = "
                        .Description = "Conductivity of insulation #2 at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 10

                    Case 30
                        .OutputCtrlName = "Conductivity Outlet of Insulation #3"
                        .SetHeaderText("K Outlet Insulation #3")
                        .VRText = "K Outlet Ins#3 = "
                        .Description = "Conductivity of insulation #3 at pipe outlet"
                        .UsesUnits = True
                        .UnitType = 15
                        .OutputGroup = 10


                    Case 23
                        ' Heat rate (23) and heat flux (24) use UnitType 25 and 14 and keep the
                        ' heat transfer archive level.
                        .OutputCtrlName = "Heat Rate"
                        .SetHeaderText("Heat Rate")
                        .VRText = "q = "
                        .Description = "Rate of heat flow into pipe"
                        .UsesUnits = True
                        .UnitType = 25
                        ' Heat rate and flux sit in the temperature group here, while the pipe
                        ' table puts the same outputs in group 10.
                        .OutputGroup = 3

                    Case 24
                        .OutputCtrlName = "Heat Flux"
                        .SetHeaderText("Heat Flux")
                        .VRText = "q' = "
                        .Description = "Heat flux into pipe based on the pipe inner wall area"
                        .UsesUnits = True
                        .UnitType = 14
                        .OutputGroup = 3

                    Case Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                End Select

                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With

        Next N


        ' Slurry table bound 56. IDs 21 and 50 to 52 have no Case and become placeholders.
        ReDim SlurryOutputParams(56)
        For N = 1 To 56
            ' One object is created per slurry ID from 1 to 56.
            SlurryOutputParams(N) = New OutputParameter()
            With SlurryOutputParams(N)
                .ID = N
                ' ObjType 27 marks every slurry row. No Case assigns OutputGroup.
                .ObjType = 27
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Don't Display
                .CanBeSorted = True
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = ""
                ' Rows default to archive level Always. Only the name (never) and delivered solids
                ' (XTS) differ.
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                Select Case N
                    Case 1
                        ' The name does not touch CanBeSorted, so it stays sortable from the loop
                        ' default.
                        .OutputCtrlName = "Pipe Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .InputType = True
                        .TextOnlyOutput = True
                        .AppDefault = 1
                        .ArchiveTransient = archivelevelEnum.archivelevelNever

                    Case 2
                        ' Volumetric concentration takes AppDefault 2, and so does Im at ID 8, so
                        ' two rows share that column number.
                        .OutputCtrlName = "Concentration Volumetric"
                        .SetHeaderText("Cv")
                        .VRText = "Cv = "
                        .Description = "Volumetric concentration of slurry in the pipe"
                        .UnitType = 22
                        .AppDefault = 2

                    Case 3
                        ' Mass concentration and the three densities (IDs 3 to 6) are not in the
                        ' default set.
                        .OutputCtrlName = "Concentration Mass"
                        .SetHeaderText("Cm")
                        .VRText = "Cm = "
                        .Description = "Mass concentration of slurry in the pipe"
                        .UnitType = 22

                    Case 4
                        .OutputCtrlName = "Density Slurry"
                        .SetHeaderText("Density Slurry")
                        .VRText = "Rho Slry = "
                        .Description = "Density of slurry mixture in the pipe"
                        .UnitType = 8

                    Case 5
                        .OutputCtrlName = "Density Solid"
                        .SetHeaderText("Density Solid")
                        .VRText = "Rho Sld = "
                        .Description = "Density of solids in the pipe"
                        .UnitType = 8

                    Case 6
                        .OutputCtrlName = "Density Clear Fluid"
                        .SetHeaderText("Density Fluid")
                        .VRText = "Rho Fld = "
                        .Description = "Density of clear fluid in the pipe"
                        .UnitType = 8

                    Case 7
                        ' Iw, Im and Jm (7 to 9) share UnitType 30. Im and Jm are defaults 2 and
                        ' 3, and Iw is not a default.
                        .OutputCtrlName = "Iw"
                        .SetHeaderText("Iw")
                        .VRText = "Iw = "
                        .Description = "Head loss of clear water only per length of pipe - does " & _
                                       "not include the added head gradient due to slurry"
                        .UnitType = 30

                    Case 8
                        .OutputCtrlName = "Im"
                        .SetHeaderText("Im")
                        .VRText = "Im = "
                        .Description = "Head loss of slurry mixture per length of pipe. " & _
                                       "Based on clear water. This includes frictional " & _
                                       "losses only"
                        .UnitType = 30
                        .AppDefault = 2

                    Case 9
                        .OutputCtrlName = "Jm"
                        .SetHeaderText("Jm")
                        .VRText = "Jm = "
                        .Description = "Head loss of slurry mixture per length of pipe. " & _
                                       "Based on slurry mixture density. This includes " & _
                                       "frictional losses only"
                        .UnitType = 30
                        .AppDefault = 3

                    Case 10
                        ' The viscosity rows use UnitType 19, like the pipe average viscosity at
                        ' ID 61.
                        .OutputCtrlName = "Viscosity Slurry"
                        .SetHeaderText("Viscosity Slurry")
                        .VRText = "Visc. Slry = "
                        .Description = "Effective viscosity of slurry mixture in the pipe"
                        .UnitType = 19

                    Case 11
                        .OutputCtrlName = "Viscosity Clear Fluid"
                        .SetHeaderText("Viscosity Fluid")
                        .VRText = "Visc. Fld = "
                        .Description = "Viscosity of clear fluid in the pipe"
                        .UnitType = 19

                    Case 12
                        ' V50, terminal velocity and the settling velocities use UnitType 3.
                        .OutputCtrlName = "V50"
                        .SetHeaderText("V50")
                        .VRText = "V50 = "
                        .Description = "Value of mean velocity at which 50% of solids are " & _
                                       "suspended by fluid"
                        .UnitType = 3

                    Case 13
                        .OutputCtrlName = "Terminal Velocity"
                        .SetHeaderText("Vt")
                        .VRText = "Vt = "
                        .Description = "Terminal velocity of the solids (Vt)"
                        .UnitType = 3

                    Case 14
                        ' The maximum settling velocity is default column 5. The plain settling
                        ' velocity at ID 48 is not a default.
                        .OutputCtrlName = "Velocity Settling Maximum (Vsm)"
                        .SetHeaderText("Settling Velocity Maximum")
                        .VRText = "Vsm = "
                        .Description = "Settling or deposition velocity (Vsm), " & _
                                       "the maximum of Vs"
                        .UnitType = 3
                        .AppDefault = 5

                    Case 15
                        ' M is unitless and stays out of the default set.
                        .OutputCtrlName = "M"
                        .SetHeaderText("M")
                        .VRText = "M = "
                        .Description = "Coefficient relating relative excess pressure gradient " & _
                                       "(im-if)/(Sm-Sf) to mean velocity and V50"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 16
                        ' d50, d85 and the pipe diameter (16 to 18) all use UnitType 10.
                        .OutputCtrlName = "d50"
                        .SetHeaderText("d50")
                        .VRText = "d50 = "
                        .Description = "Mass-median particle diameter"
                        .UnitType = 10

                    Case 17
                        .OutputCtrlName = "d85"
                        .SetHeaderText("d85")
                        .VRText = "d85 = "
                        .Description = "Diameter for which 85% (by mass) of the particles are finer"
                        .UnitType = 10

                    Case 18
                        .OutputCtrlName = "Pipe Diameter"
                        .SetHeaderText("Pipe Diameter")
                        .VRText = "ID = "
                        .Description = "Inside diameter of the pipe"
                        .UnitType = 10

                    Case 19
                        ' The clear-fluid head loss (19) and slurry head loss (20) use UnitType 0.
                        ' Only the slurry value is a default, at column 7.
                        .OutputCtrlName = "Head Loss - Clear Fluid"
                        .SetHeaderText("dH Fluid")
                        .VRText = "dH Fld = "
                        .Description = "Total head loss based on clear fluid density (Im * Length)"
                        .UnitType = 0

                    Case 20
                        .OutputCtrlName = "Head Loss - Slurry"
                        .SetHeaderText("dH Slurry")
                        .VRText = "dH Slry = "
                        .Description = "Total head loss based on slurry mixture density (Jm * Length)"
                        .UnitType = 0
                        .AppDefault = 7

                    Case 22
                        ' ID 21 has no Case and becomes a placeholder. The total pressure drop is
                        ' default column 8, with UnitType 11.
                        .OutputCtrlName = "Pressure Drop Total"
                        .SetHeaderText("dP")
                        .VRText = "dP Slry = "
                        .Description = "Total pressure loss based on slurry mixture density"
                        .UnitType = 11
                        .AppDefault = 8

                    Case 23
                        ' Velocity is default column 4.
                        .OutputCtrlName = "Velocity"
                        .SetHeaderText("Velocity")
                        .VRText = "V = "
                        .Description = "Mean velocity of slurry based on entire pipe diameter"
                        .UnitType = 3
                        .AppDefault = 4

                    Case 24
                        ' Mass flow (24) and slurry volumetric flow (27) are defaults 9 and 10.
                        ' The solid and liquid splits 25, 26, 28 and 29 are not.
                        .OutputCtrlName = "Mass Flow Rate"
                        .SetHeaderText("Mass Flow Rate")
                        .VRText = "m' = "
                        .Description = "Mass Flow Rate"
                        .UnitType = 5
                        .AppDefault = 9

                    Case 25
                        .OutputCtrlName = "Mass Flow Rate Solids"
                        .SetHeaderText("Mass Flow Solids")
                        .VRText = "m' Sld = "
                        .Description = "Mass flow rate of solids in slurry"
                        .UnitType = 5

                    Case 26
                        .OutputCtrlName = "Mass Flow Rate Liquid"
                        .SetHeaderText("Mass Flow Liquid")
                        .VRText = "m' Liq = "
                        .Description = "Mass flow rate of liquid in slurry"
                        .UnitType = 5

                    Case 27
                        .OutputCtrlName = "Volumetric Flow Rate Slurry"
                        .SetHeaderText("Vol Flow Slurry")
                        .VRText = "Q Slry = "
                        .Description = "Volumetric flow rate of slurry mixture"
                        .UnitType = 4
                        .AppDefault = 10

                    Case 28
                        .OutputCtrlName = "Volumetric Flow Rate Solids"
                        .SetHeaderText("Vol Flow Solids")
                        .VRText = "Q Sld = "
                        .Description = "Volumetric flow rate of solids in slurry"
                        .UnitType = 4

                    Case 29
                        .OutputCtrlName = "Volumetric Flow Rate Liquid"
                        .SetHeaderText("Vol Flow Liquid")
                        .VRText = "Q Liq = "
                        .Description = "Volumetric flow rate of liquid in slurry"
                        .UnitType = 4

                    Case 30
                        ' Chw is unitless, like the pipe Hazen-Williams row at ID 163.
                        .OutputCtrlName = "Chw"
                        .SetHeaderText("Chw")
                        .VRText = "Chw = "
                        .Description = "Effective Hazen Williams factor"
                        .UsesUnits = False
                        .UnitType = -1

                    Case 31
                        ' Pipe angle is the only slurry row with UnitType 37.
                        .OutputCtrlName = "Pipe Angle"
                        .SetHeaderText("Pipe Angle")
                        .VRText = "Angle = "
                        .Description = "Angle of the pipe in the positive flow direction"
                        .UnitType = 37

                    Case 32
                        ' The Reynolds number, the friction factors and the ratio rows 36 to 38
                        ' and 49 are unitless.
                        .OutputCtrlName = "Reynolds Number"
                        .SetHeaderText("Re")
                        .VRText = "Re Slry = "
                        .Description = "Reynolds number of slurry based on effective " & _
                                       "slurry viscosity"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                    Case 33
                        .OutputCtrlName = "Delivered Solids"
                        .SetHeaderText("Delivered Solids")
                        .VRText = "Dlvd Sld = "
                        .Description = "Delivered Solids"
                        .UnitType = 28
                        ' Delivered solids is shown only with XTSEnabled but always carries the
                        ' XTS archive level.
                        If Not XTSEnabled Then .DisplayStatus = -1 'Do Not Display
                        .ArchiveTransient = archivelevelEnum.archivelevelXTS

                    Case 34
                        .OutputCtrlName = "Friction Factor Slurry"
                        .SetHeaderText("Friction Factor Slurry")
                        .VRText = "f Slry = "
                        .Description = "Effective friction factor of slurry"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 35
                        .OutputCtrlName = "Friction Factor Clear Fluid"
                        .SetHeaderText("Friction Factor Fluid")
                        .VRText = "f Fld = "
                        .Description = "Effective friction factor of fluid part of slurry"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 36
                        ' The relative excess gradient is default column 11, the highest
                        ' AppDefault in this table.
                        .OutputCtrlName = "Im - Iw / Sm - Sw"
                        .SetHeaderText("(Im - Iw) / (Sm - Sw)")
                        .VRText = "(Im-Iw)/(Sm-Sw) = "
                        .Description = "Relative excess pressure gradient"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .AppDefault = 11

                    Case 37
                        .OutputCtrlName = "Im - Iw"
                        .SetHeaderText("Im - Iw")
                        .VRText = "(Im-Iw) = "
                        .Description = "Solids effect pressure gradient"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 38
                        ' Vm/Vsm is default column 6.
                        .OutputCtrlName = "Velocity Ratio (Vm/Vsm)"
                        .SetHeaderText("Vm/Vsm")
                        .VRText = "Vm/Vsm = "
                        .Description = "Ratio of mean velocity to maximum settling velocity"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .AppDefault = 6

                    Case 39
                        ' SEC is the only slurry row with UnitType 38.
                        .OutputCtrlName = "Specific Energy Consumption (SEC)"
                        .SetHeaderText("SEC")
                        .VRText = "SEC = "
                        .Description = "Specific Energy Consumption required by a pump"
                        .UnitType = 38

                    Case 40
                        .OutputCtrlName = "Velocity at Minimum Im"
                        .SetHeaderText("V at Min Im")
                        .VRText = "V at Min Im = "
                        .Description = "Mean velocity of slurry based on entire pipe diameter " & _
                                       "at minimum Im and horizontal orientation"
                        .UnitType = 3

                    Case 41
                        ' Rows 40 to 47 describe the minimum-Im and standard operating points and
                        ' are not in the default set.
                        .OutputCtrlName = "Im Minimum"
                        .SetHeaderText("Im Min")
                        .VRText = "Im Min = "
                        .Description = "Minimum value of head loss of slurry mixture per length " & _
                                       "of pipe. Based on clear water for horizontal orientation"
                        .UnitType = 30

                    Case 42
                        .OutputCtrlName = "Volumetric Flow at Minimum Im"
                        .SetHeaderText("Vol Flow at Min Im")
                        .VRText = "Q at Min Im = "
                        .Description = "Volumetric flow rate of slurry at minimum Im and " & _
                                       "horizontal orientation"
                        .UnitType = 4

                    Case 43
                        .OutputCtrlName = "Mass Flow at Minimum Im"
                        .SetHeaderText("Mass Flow at Min Im")
                        .VRText = "m' at Min Im = "
                        .Description = "Mass flow rate of slurry at minimum Im and horizontal " & _
                            "orientation"
                        .UnitType = 5

                    Case 44
                        .OutputCtrlName = "Velocity Standard (at Jm equals If)"
                        .SetHeaderText("V Standard")
                        .VRText = "V Std = "
                        .Description = "Mean velocity of slurry based on entire pipe diameter " & _
                                       "when Jm = If with horizontal orientation"
                        .UnitType = 3

                    Case 45
                        .OutputCtrlName = "Jm Standard (at Jm equals If)"
                        .SetHeaderText("Jm Standard")
                        .VRText = "Jm Std = "
                        .Description = "Value of head loss of slurry mixture per length of pipe " & _
                                       "which equals If with horizontal orientation"
                        .UnitType = 30

                    Case 46
                        .OutputCtrlName = "Volumetric Flow Standard (at Jm equals If)"
                        .SetHeaderText("Vol Flow Standard")
                        .VRText = "Q Std = "
                        .Description = "Volumetric flow rate of slurry when Jm = If with " & _
                                       "horizontal orientation"
                        .UnitType = 4

                    Case 47
                        .OutputCtrlName = "Mass Flow Standard (at Jm equals If)"
                        .SetHeaderText("Mass Flow Standard")
                        .VRText = "m' Std = "
                        .Description = "Mass flow rate of slurry when Jm = If with horizontal " & _
                            "orientation"
                        .UnitType = 5

                    Case 48
                        .OutputCtrlName = "Velocity Settling (Vs)"
                        .SetHeaderText("Settling Velocity")
                        .VRText = "Vs = "
                        .Description = "Settling or deposition velocity (Vs)"
                        .UnitType = 3

                    Case 49
                        .OutputCtrlName = "Velocity Ratio (Vm/Vs)"
                        .SetHeaderText("Vm/Vs")
                        .VRText = "Vm/Vs = "
                        .Description = "Ratio of mean velocity to settling velocity (Vs)"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 53
                        ' IDs 50 to 52 have no Case and become placeholders. The 4-component
                        ' fractions 53 to 56 are unitless.
                        .OutputCtrlName = "4CM Carrier Fluid Fraction (Xf)"
                        .SetHeaderText("Xf")
                        .VRText = "Xf = "
                        .Description = "Ratio of solids classifed as the carrier fluid flow " & _
                                       "regime of the 4-Component Model"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 54
                        .OutputCtrlName = "4CM Pseudo-homogeneous Fraction (Xp)"
                        .SetHeaderText("Xp")
                        .VRText = "Xp = "
                        .Description = "Ratio of solids classified as the pseudo-homogeneous " & _
                                       "flow regime of the 4-Component Model"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 55
                        .OutputCtrlName = "4CM Heterogeneous Fraction (Xh)"
                        .SetHeaderText("Xh")
                        .VRText = "Xh = "
                        .Description = "Ratio of solids classified as the heterogeneous flow " & _
                                       "regime of the 4-Component Model"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 56
                        .OutputCtrlName = "4CM Fully Stratified Fraction (Xs)"
                        .SetHeaderText("Xs")
                        .VRText = "Xs = "
                        .Description = "Ratio of solids classified as the fully stratified flow " & _
                                       "regime of the 4-Component Model"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case Else
                        ' Slurry placeholders get no Description.
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                End Select
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With 'SlurryOutputParams(N)
        Next N

        ' Transient slurry table, read with the same N as SlurryOutputParams, so both bounds must
        ' stay 56.
        ReDim SlurryTransOutputParams(56)
        For N = 1 To 56
            ' The transient slurry table mirrors the slurry rows slot for slot.
            SlurryTransOutputParams(N) = New OutputParameter()

            With SlurryTransOutputParams(N)
                .ID = N
                .DisplayStatus = 0 'Display
                .AppDefault = 0
                .CanBeSorted = False
                .InputType = False
                .TextOnlyOutput = False
                .UsesUnits = True
                .VRText = "N/A"
                .Description = ""
                .AppDefault = 0

                .ArchiveTransient = archivelevelEnum.archivelevelNever

                If SlurryOutputParams(N).ArchiveTransient Then
                    .OutputCtrlName = SlurryOutputParams(N).OutputCtrlName
                    .SetHeaderText(SlurryOutputParams(N).HeaderNoUnits)
                    .VRText = SlurryOutputParams(N).VRText
                    .Description = SlurryOutputParams(N).Description
                    .UsesUnits = SlurryOutputParams(N).UsesUnits
                    .UnitType = SlurryOutputParams(N).UnitType
                    .CanBeSorted = SlurryOutputParams(N).CanBeSorted
                    .OutputGroup = SlurryOutputParams(N).OutputGroup
                    .InputType = SlurryOutputParams(N).InputType
                    .TextOnlyOutput = SlurryOutputParams(N).TextOnlyOutput
                    .AppDefault = SlurryOutputParams(N).AppDefault
                    If SlurryOutputParams(N).DisplayStatus = -1 Then .DisplayStatus = -1 'Do Not Display
                    .ArchiveTransient = SlurryOutputParams(N).ArchiveTransient
                Else
                    ' The pipe name (ID 1) is kept for labeling even though it is never archived.
                    If SlurryOutputParams(N).ID = 1 Then
                        .OutputCtrlName = SlurryOutputParams(N).OutputCtrlName
                        .SetHeaderText(SlurryOutputParams(N).HeaderNoUnits)
                        .VRText = SlurryOutputParams(N).VRText
                        .Description = SlurryOutputParams(N).Description
                        .UsesUnits = SlurryOutputParams(N).UsesUnits
                        .UnitType = SlurryOutputParams(N).UnitType
                        .CanBeSorted = SlurryOutputParams(N).CanBeSorted
                        .OutputGroup = SlurryOutputParams(N).OutputGroup
                        .InputType = SlurryOutputParams(N).InputType
                        .TextOnlyOutput = SlurryOutputParams(N).TextOnlyOutput
                        .AppDefault = SlurryOutputParams(N).AppDefault
                    Else
                        .DisplayStatus = -1 'Do Not Display
                        .OutputCtrlName = "Undefined"
                        .SetHeaderText("Undefined")
                        .VRText = "Undefined = "
                        .Description = "Undefined"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit
                        .CanBeSorted = False
                        .InputType = True
                        .TextOnlyOutput = True
                    End If
                End If
                .OutputCtrlNameENGLISH = .OutputCtrlName
                .HeaderTextENGLISH = .HeaderNoUnits
                .VRTextENGLISH = .VRText
                .DescriptionTextENGLISH = .Description

            End With  'SlurryTransOutputParams(N)
        Next

        ' The count 56 must match the bound of SlurryTransOutputParams.
        Call RemoveAppDefaultGaps(56, SlurryTransOutputParams) 'AppDefault gaps are found while DisplayStatus used to be set to "Do Not Display"

        ' Pipe workspace labels. All five rows are inputs and text-only from the loop defaults,
        ' and all five IDs have a Case, so there is no placeholder.
        ReDim PipeSpecialParams(5)
        For N = 1 To 5
            ' One object is created per pipe label ID from 1 to 5.
            PipeSpecialParams(N) = New OutputParameter()

            With PipeSpecialParams(N)
                .ID = N
                ' ObjType 2 matches the steady pipe table.
                .ObjType = 2
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = True
                .InputType = True
                .TextOnlyOutput = True
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                Select Case N
                    Case 1
                        ' Name, number, size and type/schedule (1 to 4) are text rows without
                        ' units.
                        .OutputCtrlName = "Pipe Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 2
                        .OutputCtrlName = "Pipe Number"
                        .SetHeaderText("Number")
                        .VRText = ""
                        .Description = "User assigned number for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 3
                        .OutputCtrlName = "Pipe Size"
                        .SetHeaderText("Size")
                        .VRText = ""
                        .Description = "User assigned size for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 4
                        .OutputCtrlName = "Pipe Type/Schedule"
                        .SetHeaderText("Type/Schedule")
                        .VRText = ""
                        .Description = "User assigned type/schedule for pipe"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 5
                        .OutputCtrlName = "Pipe Workspace Symbols"
                        ' The workspace symbols row has an empty header.
                        .SetHeaderText("")
                        .VRText = ""
                        .Description = "Special pipe symbols (Special Conditions, Fittings && " & _
                                       "Losses, etc.)"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                End Select

            End With

        Next N

        ' Junction workspace labels: three text-only input rows. All IDs are covered, so there is
        ' no Case Else.
        ReDim JctSpecialParams(3)
        For N = 1 To 3
            ' One object is created per junction label ID from 1 to 3. ObjType 1 matches the
            ' steady junction table.
            JctSpecialParams(N) = New OutputParameter()

            With JctSpecialParams(N)
                .ID = N
                .ObjType = 1
                .DisplayStatus = 0 'Display
                .AppDefault = 0 'Display
                .CanBeSorted = True
                .InputType = True
                .TextOnlyOutput = True
                .ArchiveTransient = archivelevelEnum.archivelevelAlways

                Select Case N
                    Case 1
                        .OutputCtrlName = "Junction Name"
                        .SetHeaderText("Name")
                        .VRText = ""
                        .Description = "User assigned name for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 2
                        .OutputCtrlName = "Junction Number"
                        .SetHeaderText("Number")
                        .VRText = ""
                        .Description = "User assigned number for junction"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                    Case 3
                        .OutputCtrlName = "Junction Workspace Symbols"
                        .SetHeaderText("")
                        .VRText = ""
                        .Description = "Special junction symbols (Special Conditions, " & _
                                       "Inflow/Outflow, etc.)"
                        .UsesUnits = False
                        .UnitType = -1 'No Unit

                End Select

            End With

        Next N

        ' Translation comes last, so every ...ENGLISH field is already set when UpdateLanguage
        ' runs. With no LanguageObj the labels stay as assigned above.
        If Not LanguageObj Is Nothing Then
            LanguageObj.UpdateLanguage(True, False)
        End If


    End Sub


End Module
