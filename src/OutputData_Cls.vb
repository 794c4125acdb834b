''' <summary>
''' The output settings (ComponentData.OutputData). Its members come with the output window.
''' </summary>
Friend Class OutputData_Cls

    ' The columns each table shows, 1 to Num…ParamsUsed (element 0 unused).
    Friend DisplayOrderPipe() As OutputDisplayStruct = {}
    Friend DisplayOrderJct() As OutputDisplayStruct = {}
    Friend DisplayOrderPipeTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderJctTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderPumpSum() As OutputDisplayStruct = {}
    Friend DisplayOrderPumpTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderValveSum() As OutputDisplayStruct = {}
    Friend DisplayOrderValveTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderHexSum() As OutputDisplayStruct = {}
    Friend DisplayOrderHexTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderTankSum() As OutputDisplayStruct = {}
    Friend DisplayOrderTankTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderPipeOpt() As OutputDisplayStruct = {}
    Friend DisplayOrderPipeHT() As OutputDisplayStruct = {}
    Friend DisplayOrderCostReport() As OutputDisplayStruct = {}
    Friend DisplayOrderSlurry() As OutputDisplayStruct = {}
    Friend DisplayOrderSlurryTrans() As OutputDisplayStruct = {}
    Friend DisplayOrderForceSum() As OutputDisplayStruct = {}
    Friend DisplayOrderPipeInternal() As OutputDisplayStruct = {}

    Friend NumPipeParamsUsed As Integer
    Friend NumJctParamsUsed As Integer
    Friend NumPipeTransParamsUsed As Integer
    Friend NumJctTransParamsUsed As Integer
    Friend NumPumpSumParamsUsed As Integer
    Friend NumPumpTransSumParamsUsed As Integer
    Friend NumValveSumParamsUsed As Integer
    Friend NumValveTransSumParamsUsed As Integer
    Friend NumHexSumParamsUsed As Integer
    Friend NumHexTransSumParamsUsed As Integer
    Friend NumTankSumParamsUsed As Integer
    Friend NumTankTransSumParamsUsed As Integer
    Friend NumPipeOptParamsUsed As Integer
    Friend NumPipeHTParamsUsed As Integer
    Friend NumCostReportParamsUsed As Integer
    Friend NumSlurryParamsUsed As Integer
    Friend NumSlurryTransParamsUsed As Integer
    Friend NumForceSumParamsUsed As Integer
    Friend NumPipeInternalParamsUsed As Integer

    ''' <summary>Significant digits of the numbers in the results tables.</summary>
    Friend Digits As Integer = 5
    ''' <summary>The units times are shown in.</summary>
    Friend TimeFormat As String = "seconds"
    ''' <summary>How times are written (decimal fraction or clock style).</summary>
    Friend TimeFormatIndex As NumberFormatEnum = NumberFormatEnum.decimalfraction
    ''' <summary>Column headers on one line (headwrapNO_WRAP) or wrapped onto up to three.</summary>
    Friend WrapHeaders As HeaderWrapEnum = HeaderWrapEnum.headwrapWRAP
    ''' <summary>The colour that marks a value outside a design alert's limits.</summary>
    Friend DesignAlertBackColor As Color = Color.Red
    ''' <summary>Marked values are drawn in reverse colours (light text on the alert colour).</summary>
    Friend DesignAlertReverseColors As Boolean
    ''' <summary>The user's reference text printed with the output (Model Reference Information).</summary>
    Friend OutputReference As String = ""
    ''' <summary>The output title.</summary>
    Friend Title As String = ""
    ''' <summary>Cost report: 0 whole units, 1 thousands, 2 millions.</summary>
    Friend UnitStyle As Integer
    ''' <summary>Cost report: decimals of the item costs and of the subtotals.</summary>
    Friend ItemsNumDecimal As Integer
    Friend SubtotalNumDecimal As Integer
    ''' <summary>The summary tables get an extra column for the results-diagram marker (Tabbed, 1) or none (0).</summary>
    Friend ShowResultsDiagCol As DrawingResultsEnum = DrawingResultsEnum.DoNotShowResults

    ''' <summary>Name of the general workspace group the NFPA report follows ("" none chosen).</summary>
    Friend NFPAGroupName As String = ""

    ''' <summary>Junction output parameter IDs (GetJctOutputVars): 14 the inlet temperature, 15 the outlet temperature.</summary>
    Friend Enum Vars
        JctTemperature = 14
        JctTemperatureOut = 15
    End Enum

    ''' <summary>How a value is read: ABSOLUTE in absolute units, as the solver holds it.</summary>
    Friend Enum UnitType
        ABSOLUTE = 0
        GAUGE = 1
    End Enum

    ''' <summary>True once a run has produced output.</summary>
    Friend IsThereOutput As Boolean
    ''' <summary>1: results become the initial guesses after a run.</summary>
    Friend AutoTransfer As Integer
    ''' <summary>1: output goes to the printer / to a file after a run.</summary>
    Friend OutputToPrinter As Integer
    Friend OutputToFile As Integer
    ''' <summary>0 single scenario, otherwise the multi-scenario display.</summary>
    Friend MultiScenDisplay As Integer
    ''' <summary>-1: the mass and energy balance is shown in detail.</summary>
    Friend BalanceDetail As Integer
    ''' <summary>1: the model is saved with the initial guesses taken from the results.</summary>
    Friend SaveModel As Integer
    Friend DetailedOptControls As Boolean
    Friend ShowOptOnly As Boolean
    Friend HighlightOpt As Boolean
    Friend DontShowZeroCost As Boolean
    Friend GroupPipeCosts As Boolean
    Friend ShowSubTotalsOnly As Boolean

End Class
