Option Compare Text
Option Strict Off
Option Explicit On

Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports C1.Win.C1Report
Imports DevExpress.XtraEditors
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window

Partial Module Output_Mod


#Region "Unit System Change Control"
    ''' <summary>
    ''' Applies or tests a unit-system change across every output table, one display-order row at a
    ''' time. Returns False when the form is cancelled or any step throws, and True otherwise.
    ''' CheckResult is 0 when every unit-using row shows its default for
    ''' UnitSystemToCheck/CheckMetric. It is 1 when at least one row differs but those units are
    ''' still available, and 2 when at least one row's units are not available. The form is shown
    ''' only when ShowUnitConfirm is set and not in CheckUnitsOnly mode. Outside CheckUnitsOnly the
    ''' time format is reset at the end, whatever is ticked.
    ''' </summary>
    Friend Function ChangeOutputControl(Optional ByVal ShowUnitConfirm As Boolean = True, Optional ByVal TryToKeepCurrentUnits As Boolean = False, Optional ByVal CheckUnitsOnly As Boolean = False, Optional ByVal UnitSystemToCheck As Integer = 0, Optional ByVal CheckMetric As Boolean = False, Optional ByRef CheckResult As Integer = 0) As Boolean

        'Set Return Value
        ChangeOutputControl = True

        'Initialize Check Result
        CheckResult = 0 'Flag for using default units

        'Initialize the local Parameter ID
        Dim ParamID As Integer

        'Initialize the local counter
        Dim ListCount As Integer

        'Open a form that asks
        Dim frmApply As New CodeBase.ApplyUnits_Form
        'Load the local datagrid
        frmApply.LoadPreferredUnits()
        'Display it modally
        If ShowUnitConfirm And Not CheckUnitsOnly Then frmApply.ShowDialog() Else frmApply.DialogResult = Windows.Forms.DialogResult.OK

        'Set the return value 
        If FormWasCancelled(frmApply) Then
            ' Cancel returns before any row is touched. CheckResult is left at 0, so a caller in
            ' check mode must read the return value before trusting CheckResult.
            ChangeOutputControl = False
            frmApply.Dispose()
            ' Exit Function here keeps the ticked list of a cancelled form from ever being
            ' applied.
            Exit Function
        End If

        ' One Try covers every table and the time format. A failure in any table stops all tables
        ' after it and skips the time format reset.
        Try
            'Loop thru the DisplayOrder Arrays to change the units 
            'Note By doing it this way, can take care of reordering, removing or adding new parameters between versions
            'Contains the logic to keep the current units if vailable else dumps to Preferred
            '-TRUE  - Current units kept 
            '-FALSE - Preferred Units

            '******************************************************************************
            'PIPE PARAMETERS
            With ComponentData.OutputData
                ' Display-order slots are 1-based up to the used count. A count of zero skips the
                ' table. Order in the list does not matter because each row is looked up by its
                ' own ParamID.
                For ListCount = 1 To .NumPipeParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderPipe(ListCount).ParamID

                    'Check for position unused
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.PipeOutputParams(ParamID)
                        ' Rows whose parameter has no units are left untouched in both modes. If
                        ' the units are strings, Option Compare Text makes the = comparisons below
                        ' case-insensitive.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    ' A row on its default leaves CheckResult unchanged. Continue
                                    ' For just moves to the next row, since nothing follows in the
                                    ' body.
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1, so a 2 set by an earlier row or
                                    ' table is never lowered. For example, with rows
                                    ' non-default-available, then unavailable, then
                                    ' non-default-available, the result goes 0 to 1, then 2, and
                                    ' stays 2.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    ' Nothing later in the call lowers 2. The remaining rows and
                                    ' tables are still walked, but they cannot change the outcome.
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' TryToKeepCurrentUnits only matters in apply mode, and only
                                    ' for unit types the user ticked. Unticked types keep their
                                    ' current units in every table except the time format.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A row still on the default is moved to the preferred
                                            ' units even when that default is also available. This
                                            ' is what separates "kept" from "following the
                                            ' change". For example, a row showing the default for
                                            ' UnitSystemToCheck becomes PreferredUnits(.UnitType).
                                            ' A row the user set to some other available unit
                                            ' stays as it is.
                                            ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderPipe(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next

                '******************************************************************************
                'PIPE TRAN PARAMETERS
                For ListCount = 1 To .NumPipeTransParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).ParamID
                    ' Non-positive IDs mark empty slots. Positive IDs index PipeTransOutputParams
                    ' directly, so an ID past its bounds throws and ends the call with False.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.PipeTransOutputParams(ParamID)
                        ' The same two modes and the same CheckResult rules as the pipe table
                        ' apply to this transient table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits) Then
                                    ' This is the same rule as the pipe table: only 0 becomes 1,
                                    ' so an earlier 2 survives.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' The same keep-or-prefer choice as the pipe table, limited to
                                    ' ticked unit types.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A PipeTrans row on the old default follows the
                                            ' preferred units even if that default is still
                                            ' available.
                                            ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderPipeTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'PIPE HT PARAMETERS
                For ListCount = 1 To .NumPipeHTParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderPipeHT(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' PipeHTOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.PipeHTOutputParams(ParamID)
                        ' Non-unit PipeHT parameters keep their display setting in both modes.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits) Then
                                    ' An earlier 2 from the pipe tables is preserved here.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here. Unticked PipeHT rows keep
                                    ' their current units.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default PipeHT row is re-pointed to PreferredUnits
                                            ' rather than kept.
                                            ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderPipeHT(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'JCT PARAMETERS
                For ListCount = 1 To .NumJctParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderJct(ListCount).ParamID
                    ' Empty Jct slots are skipped. A positive ID must be within the bounds of
                    ' JctOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.JctOutputParams(ParamID)
                        ' Jct rows follow the same check-then-apply rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1, whatever table set an earlier
                                    ' value.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Keep mode replaces only defaults and unavailable units.
                                    ' Anything else already chosen stays.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default Jct row moves to the preferred units.
                                            ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderJct(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'JCT TRANS PARAMETERS
                For ListCount = 1 To .NumJctTransParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderJctTrans(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' JctTransOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.JctTransOutputParams(ParamID)
                        ' JctTrans rows without units are untouched.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits) Then
                                    ' An earlier 2 stays 2.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default JctTrans row is replaced by the preferred
                                            ' units.
                                            ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderJctTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'PumpSum PARAMETERS
                For ListCount = 1 To .NumPumpSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderPumpSum(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' PumpSumOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.PumpSumOutputParams(ParamID)
                        ' PumpSum rows follow the same rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Keep mode for PumpSum keeps non-default units that are still
                                    ' available.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default PumpSum row follows the preferred units.
                                            ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderPumpSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'PumpTransSum PARAMETERS
                For ListCount = 1 To .NumPumpTransSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).ParamID
                    ' NumPumpTransSumParamsUsed bounds the index into DisplayOrderPumpTrans, so
                    ' the two must cover the same slots. Empty slots are skipped.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.PumpTransSumOutputParams(ParamID)
                        ' PumpTrans rows without units are untouched.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits) Then
                                    ' An earlier 2 is preserved.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default PumpTrans row moves to the preferred
                                            ' units.
                                            ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderPumpTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'ValveSum PARAMETERS
                For ListCount = 1 To .NumValveSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderValveSum(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' ValveSumOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.ValveSumOutputParams(ParamID)
                        ' ValveSum rows follow the same rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Keep mode replaces only defaults and units no longer
                                    ' available.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default ValveSum row follows the preferred units.
                                            ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderValveSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'VALVETRANSSum PARAMETERS
                For ListCount = 1 To .NumValveTransSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderValveTrans(ListCount).ParamID
                    ' NumValveTransSumParamsUsed bounds the index into DisplayOrderValveTrans.
                    ' Empty slots are skipped.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.ValveTransSumOutputParams(ParamID)
                        ' ValveTrans rows without units are untouched.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits) Then
                                    ' An earlier 2 is preserved.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default ValveTrans row moves to the preferred
                                            ' units.
                                            ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderValveTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'HexSum PARAMETERS
                For ListCount = 1 To .NumHexSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderHexSum(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' HexSumOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.HexSumOutputParams(ParamID)
                        ' HexSum rows follow the same rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Keep mode keeps non-default HexSum units that are still
                                    ' available.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default HexSum row follows the preferred units.
                                            ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderHexSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'HexTransSum PARAMETERS
                For ListCount = 1 To .NumHexTransSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderHexTrans(ListCount).ParamID
                    ' NumHexTransSumParamsUsed bounds the index into DisplayOrderHexTrans. Empty
                    ' slots are skipped.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.HexTransSumOutputParams(ParamID)
                        ' HexTrans rows without units are untouched.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits) Then
                                    ' An earlier 2 is preserved.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default HexTrans row moves to the preferred units.
                                            ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderHexTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'TankSum PARAMETERS
                For ListCount = 1 To .NumTankSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderTankSum(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' TankSumOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.TankSumOutputParams(ParamID)
                        ' TankSum rows follow the same rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Keep mode replaces only defaults and units no longer
                                    ' available.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default TankSum row follows the preferred units.
                                            ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderTankSum(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'TankTransSum PARAMETERS
                For ListCount = 1 To .NumTankTransSumParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderTankTrans(ListCount).ParamID
                    ' NumTankTransSumParamsUsed bounds the index into DisplayOrderTankTrans. Empty
                    ' slots are skipped.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.TankTransSumOutputParams(ParamID)
                        ' TankTrans rows without units are untouched.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits) Then
                                    ' An earlier 2 is preserved.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default TankTrans row moves to the preferred
                                            ' units.
                                            ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderTankTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'PIPE OPT PARAMETERS
                If IsAutomatedSizingUsedAny() Then
                    ' The whole table is skipped unless IsAutomatedSizingUsedAny() is true. In
                    ' that case its rows are neither checked nor reset and keep whatever units
                    ' they already had, even across a system change.
                    For ListCount = 1 To .NumPipeOptParamsUsed
                        'Get the Unique Parameter ID
                        ParamID = ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).ParamID
                        ' Empty slots are skipped. A positive ID must be within the bounds of
                        ' PipeOptOutputParams.
                        If ParamID <= 0 Then Continue For

                        '***Do work
                        'Does it use units
                        With ComponentData.PipeOptOutputParams(ParamID)
                            ' Unlike every other table, the tick test here comes before the
                            ' CheckUnitsOnly branch. So in check mode, unticked unit types in this
                            ' table never raise CheckResult. In the other tables, check mode looks
                            ' at every unit-using row regardless of ticks.
                            If .UsesUnits Then
                                'Just Check the units
                                'Can only deal with units that are currently visible for this case
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    If CheckUnitsOnly Then
                                        'Is units system we are checking, check to see if units are default
                                        If ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' In this table a default row is reached only when its
                                            ' unit type is ticked.
                                            Continue For
                                        ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits) Then
                                            ' This only raises 0 to 1, as in the other tables.
                                            If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                        Else
                                            ' Only ticked PipeOpt unit types can raise the result
                                            ' to 2.
                                            CheckResult = 2 'Fathom units no longer available in new system
                                        End If
                                    Else 'Not Just Checking (We are Actually trying to reset the units
                                        ' Here the tick test has already been made above, so both
                                        ' modes share it.
                                        If TryToKeepCurrentUnits Then
                                            'Convert to Preferred Units, if default units currently checked
                                            'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                            '      its checking against the current control units (which we are in the procoss
                                            '       of changing)
                                            If ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                                ' A default PipeOpt row follows the preferred units.
                                                ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            Else
                                                'Check for the current units in new unit Control/system
                                                If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits) Then
                                                    'Keep the current units
                                                Else
                                                    'Not avaiable set to the Preferred
                                                    ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                                End If
                                            End If
                                        Else
                                            'Just convert all to Preferred Units
                                            ComponentData.OutputData.DisplayOrderPipeOpt(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    Next
                End If
                '******************************************************************************

                '******************************************************************************
                'COSTREPORT PARAMETERS
                For ListCount = 1 To .NumCostReportParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderCostReport(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' CostReportOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.CostReportOutputParams(ParamID)
                        ' CostReport rows follow the same rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Only ticked unit types reach here.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default CostReport row follows the preferred
                                            ' units.
                                            ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderCostReport(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************

                '******************************************************************************
                'SLURRY PARAMETERS
                For ListCount = 1 To .NumSlurryParamsUsed
                    'Get the Unique Parameter ID
                    ParamID = ComponentData.OutputData.DisplayOrderSlurry(ListCount).ParamID
                    ' Empty slots are skipped. A positive ID must be within the bounds of
                    ' SlurryOutputParams.
                    If ParamID <= 0 Then Continue For

                    '***Do work
                    'Does it use units
                    With ComponentData.SlurryOutputParams(ParamID)
                        ' Slurry rows follow the same rules as the pipe table.
                        If .UsesUnits Then
                            'Just Check the units
                            If CheckUnitsOnly Then
                                'Is units system we are checking, check to see if units are default
                                If ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                    Continue For 'Fathom units are default
                                ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits) Then
                                    ' This only raises 0 to 1.
                                    If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                                Else
                                    CheckResult = 2 'Fathom units no longer available in new system
                                End If
                            Else 'Not Just Checking (We are Actually trying to reset the units
                                'Check to see if has been checked by the user 
                                If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                    ' Keep mode keeps non-default Slurry units that are still
                                    ' available.
                                    If TryToKeepCurrentUnits Then
                                        'Convert to Preferred Units, if default units currently checked
                                        'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                        '      its checking against the current control units (which we are in the procoss
                                        '       of changing)
                                        If ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                            ' A default Slurry row follows the preferred units.
                                            ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        Else
                                            'Check for the current units in new unit Control/system
                                            If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits) Then
                                                'Keep the current units
                                            Else
                                                'Not avaiable set to the Preferred
                                                ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                            End If
                                        End If
                                    Else
                                        'Just convert all to Preferred Units
                                        ComponentData.OutputData.DisplayOrderSlurry(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                '******************************************************************************
            End With
            '******************************************************************************
            'SLURRY Trans PARAMETERS
            For ListCount = 1 To ComponentData.OutputData.NumSlurryTransParamsUsed
                'Get the Unique Parameter ID
                ParamID = ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).ParamID
                ' This table sits outside the OutputData With block, so its count is named in
                ' full. Empty slots are skipped, and a positive ID must be within the bounds of
                ' SlurryTransOutputParams.
                If ParamID <= 0 Then Continue For

                '***Do work
                'Does it use units
                With ComponentData.SlurryTransOutputParams(ParamID)
                    ' SlurryTrans rows follow the same rules as the pipe table.
                    If .UsesUnits Then
                        'Just Check the units
                        If CheckUnitsOnly Then
                            'Is units system we are checking, check to see if units are default
                            If ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                Continue For 'Fathom units are default
                            ElseIf IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits) Then
                                ' This only raises 0 to 1. It is the last table, so CheckResult is
                                ' final after this loop.
                                If CheckResult = 0 Then CheckResult = 1 '(Fathom units not default but available in new system)
                            Else
                                CheckResult = 2 'Fathom units no longer available in new system
                            End If
                        Else 'Not Just Checking (We are Actually trying to reset the units
                            'Check to see if has been checked by the user 
                            If frmApply.LST_Units.AFTListItemDataIsChecked(.UnitType) Then
                                ' Only ticked unit types reach here.
                                If TryToKeepCurrentUnits Then
                                    'Convert to Preferred Units, if default units currently checked
                                    'Note: Do not use the ComponentData.OutputData.DisplayUnitsisDefault function because
                                    '      its checking against the current control units (which we are in the procoss
                                    '       of changing)
                                    If ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits = GetDefaultUnits(.UnitType, UnitSystemToCheck, CheckMetric) Then
                                        ' A default SlurryTrans row follows the preferred units.
                                        ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                    Else
                                        'Check for the current units in new unit Control/system
                                        If IsUnitsCurrentlyAvaiable(.UnitType, ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits) Then
                                            'Keep the current units
                                        Else
                                            'Not avaiable set to the Preferred
                                            ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                        End If
                                    End If
                                Else
                                    'Just convert all to Preferred Units
                                    ComponentData.OutputData.DisplayOrderSlurryTrans(ListCount).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(.UnitType)
                                End If
                            End If
                        End If
                    End If
                End With
            Next

            '******************************************************************************

            'Change the Time Units (a check changes nothing)
            If Not CheckUnitsOnly Then ComponentData.OutputData.TimeFormat = ComponentData.ParameterData.PreferredUnits(UnitTypes.ttTime)

        Catch ex As Exception
            ' Rows already changed in earlier tables stay changed, because nothing is rolled back.
            ' CheckResult holds whatever had been reached before the throw. An out-of-range
            ' ParamID or UnitType index lands here too.
            ChangeOutputControl = False
        Finally
            frmApply.Dispose()
        End Try

    End Function
#End Region

End Module
