' Part of the pump-datasheet transfer form. Loading styles the form, fills the pump combo, clears
' the datasheet-loaded and max-suction flags, runs SetControls and applies US engineering default
' units. In export mode with output present, changing the pump selection calls GetRatedModelData.
' That method reads head, power, NPSHA and suction pressure for the chosen pump into the Rated*
' fields and shows them in blue labels. Two radio-button handlers switch which label groups are
' enabled.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes


Partial Friend Class TransferAEX_Form
    Inherits System.Windows.Forms.Form

    '========================================================================================
    ' PRIVATE VARIABLES:
    '========================================================================================

    '------------------------------------------------------------------------
    ' Rated Operating Condition Variables
    '------------------------------------------------------------------------

    '------------------------------------------------------------------------
    ' Controls
    '------------------------------------------------------------------------

    '========================================================================================
    ' ENUMERATIONS:
    '========================================================================================

    Private Enum AEXUnitTypesEnum
        ''' <summary>
        ''' Members take implicit values 0 to 6 in declared order, so reordering them changes any
        ''' stored or compared integer.
        ''' </summary>
        AEX_DENSITY_UNITS
        AEX_VOLUMETRICFLOW_UNITS
        AEX_LENGTH_UNITS
        AEX_PRESSURE_UNITS
        AEX_POWER_UNITS
        AEX_TEMPERATURE_UNITS
        AEX_VISCOSITY_UNITS
    End Enum

    ''' <summary>
    ''' Load passes USENGINEERING_UNITS to SetDefaultAEXUnits.
    ''' </summary>
    Private Enum UnitSetEnum
        SI_UNITS
        METRIC_UNITS
        USENGINEERING_UNITS
    End Enum

    Private Enum PressureBasisEnum
        PRESS_ABSOLUTE
        PRESS_GAUGE
    End Enum

    Private Enum analysisTypeEnum
        rated
        MAX_SUCTION
        VERIFICATION
    End Enum

    ''' <summary>
    ''' Only EXPORT_PUMP_AEX lets a pump-selection change refresh the rated data.
    ''' </summary>
    Private Enum AEXPumpTransferEnum
        IMPORT_PUMP_AEX
        EXPORT_PUMP_AEX
    End Enum


#Region "PumpDatasheet Backend Procedures"

    Private Sub GetRatedModelData()

        '-----------------------------------------------------------------------
        ' Populate Rated Model Control Variables
        '-----------------------------------------------------------------------

        Dim I As Integer
        ' Only idx(1) is set and read here; it carries the selected pump value into both output
        ' calls.
        Dim idx(1) As Integer
        Dim objcode() As GlobalDeclarations.pumpsumOutputEnum
        Dim val() As Double
        Dim unit() As String
        Dim element() As Double
        Dim maxelement As Integer

        ' Slots 1 to 4 of each array are used and slot 0 is left empty; the loop fills 1 to 3, and
        ' slot 4 comes from the junction call.
        maxelement = 4

        ReDim objcode(maxelement)
        ReDim val(maxelement)
        ReDim unit(maxelement)

        ' element is sized from the selected value so that element(idx(1)) stays in range; a value
        ' of 5 gives element(0 To 5).
        idx(1) = CMB_SelectPump.AFTListSelectedValue()
        ReDim element(idx(1))


        objcode(1) = GlobalDeclarations.pumpsumOutputEnum.pumpsumDH
        ' PreferredUnits index 0 serves both head and NPSHA, 9 serves power and 6 serves suction
        ' pressure.
        unit(1) = ComponentData.ParameterData.PreferredUnits(0)

        objcode(2) = GlobalDeclarations.pumpsumOutputEnum.pumpsumOverallPower
        unit(2) = ComponentData.ParameterData.PreferredUnits(9)

        objcode(3) = GlobalDeclarations.pumpsumOutputEnum.pumpsumNPSHA
        unit(3) = ComponentData.ParameterData.PreferredUnits(0)
        For I = 1 To maxelement - 1
            ' Every pass writes its result into element(1), so it is copied to val(I) before the
            ' next pass overwrites it.
            Call GetPumpSumOutputVars(1, idx, element, objcode(I), unit(I), 0, False, True, -1, False)

            val(I) = element(1)
        Next

        unit(4) = ComponentData.ParameterData.PreferredUnits(6)
        ' Unlike the loop above, this result is read back at element(idx(1)) rather than
        ' element(1).
        Call GetJctOutputVars(element, 1, unit(4), idx(1), True, -1, False, Jct_Mod.JctSummaryEnum.JctSuctPress, True)
        val(4) = element(idx(1)) 'renvevia_computed_inlet_pressure


        RatedDifferentialHead = val(1)
        RatedDifferentialHeadUnits = unit(1)

        ' The "#0.0000" format keeps at least one integer digit and four decimals, so 12.5 shows
        ' as "12.5000" before the unit text.
        LBL_RatedDifferentialHeadData.Text = Format(RatedDifferentialHead, "#0.0000") & " " & RatedDifferentialHeadUnits
        LBL_RatedDifferentialHeadData.ForeColor = System.Drawing.Color.Blue

        RatedHydraulicPower = val(2)
        RatedHydraulicPowerUnits = unit(2)

        LBL_RatedHydraulicPowerData.Text = Format(RatedHydraulicPower, "#0.0000") & " " & RatedHydraulicPowerUnits
        LBL_RatedHydraulicPowerData.ForeColor = System.Drawing.Color.Blue

        RatedNPSHA = val(3)
        RatedNPSHAUnits = unit(3)

        LBL_RatedNPSHAData.Text = Format(RatedNPSHA, "#0.0000") & " " & RatedNPSHAUnits
        LBL_RatedNPSHAData.ForeColor = System.Drawing.Color.Blue

        RatedSuctionPressure = val(4)
        RatedSuctionPressureUnits = unit(4)

        LBL_RatedSuctionPressureData.Text = Format(RatedSuctionPressure, "#0.0000") & " " & RatedSuctionPressureUnits
        LBL_RatedSuctionPressureData.ForeColor = System.Drawing.Color.Blue

    End Sub

#End Region

#Region "Control Procedures"

    Private Sub CMB_SelectPump_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_SelectPump.SelectedIndexChanged
        ' VB's And evaluates both operands; the refresh runs only when the form is in export mode
        ' and IsThereOutput equals -1.
        If AEXPumpTransferFormUsage = AEXPumpTransferEnum.EXPORT_PUMP_AEX And _
            ComponentData.OutputData.IsThereOutput = -1 Then
            Call GetRatedModelData()
        End If
    End Sub

    Private Sub AEXDataTransferForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        '---------------------------------------------------------------------------
        ' Sets the Font of the Form's Controls
        '===========================================================================

        CommonControls.SetFonts(Me)

        '---------------------------------------------------------------------------
        ' Finish forms setup and control looks
        '===========================================================================

        Call CommonControls.SetFormStyles(Me, 0)
        Call CommonControls.CenterForm(Me)

        ' Each load starts with the red prompt and the not-loaded flag until a datasheet is
        ' loaded.
        LBL_PumpDatasheetFilename.Text = "A Pump datasheet must be loaded in order to transfer datasheet information."
        LBL_PumpDatasheetFilename.ForeColor = System.Drawing.Color.Red
        PumpDatasheetIsLoaded = False

        SpecifiedMaxSuctionScenario = False

        Call Junction_Mod.LoadJctsIntoCombo(CMB_SelectPump, 17, False, 0, False, False, True, False)

        ' Setting SelectedIndex to a new value can raise SelectedIndexChanged, so
        ' GetRatedModelData may run here before SetControls and the default units are set.
        CMB_SelectPump.SelectedIndex = 0

        Dim ControlsAreSet As Boolean = SetControls()

        ' Defaults are applied after SetControls has run.
        Call SetDefaultAEXUnits(UnitSetEnum.USENGINEERING_UNITS)

    End Sub

    Private Sub AEXDataTransferForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

#End Region

#Region "Code Used for Future Enhancements"
    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, and this handler sets the same states
    ''' either way. With both radio buttons wired, the handler that fires last decides which label
    ''' group stays enabled.
    ''' </summary>
    Private Sub OPT_AnalysisCase_Rated_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_AnalysisCase_Rated.CheckedChanged

        LBL_PerformanceData.Enabled = False
        LBL_RatedHeadCurveData.Enabled = False
        LBL_RatedHeadCurveDataAvailable.Enabled = False
        LBL_RatedEffCurveData.Enabled = False
        LBL_RatedEffCurveDataAvailable.Enabled = False
        LBL_RatedNPSHCurveData.Enabled = False
        LBL_RatedNPSHCurveDataAvailable.Enabled = False

        LBL_RatedOperatingConditionData.Enabled = True
        LBL_RatedCapacity.Enabled = True
        LBL_RatedCapacityData.Enabled = True

    End Sub

    ''' <summary>
    ''' This handler mirrors the rated handler: it enables the curve-data labels and disables the
    ''' rated operating-condition labels, whatever the button's Checked value.
    ''' </summary>
    Private Sub OPT_AnalysisCase_Verification_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_AnalysisCase_Verification.CheckedChanged

        LBL_PerformanceData.Enabled = True
        LBL_RatedHeadCurveData.Enabled = True
        LBL_RatedHeadCurveDataAvailable.Enabled = True
        LBL_RatedEffCurveData.Enabled = True
        LBL_RatedEffCurveDataAvailable.Enabled = True
        LBL_RatedNPSHCurveData.Enabled = True
        LBL_RatedNPSHCurveDataAvailable.Enabled = True

        LBL_RatedOperatingConditionData.Enabled = False
        LBL_RatedCapacity.Enabled = False
        LBL_RatedCapacityData.Enabled = False

    End Sub

#End Region

End Class
