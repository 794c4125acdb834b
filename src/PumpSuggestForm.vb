''' <summary>
''' The pump suggestion list (Tools > Pump Suggestion): for a pump junction of the solved model
''' (CMB_Pump), the pumps of the component library (CustomJctObj, type 17) whose curve passes
''' through the junction's operating point, by row of GRD_Pumps (row 1 on, column 1 the pump's
''' name). A double-click on a row shows that pump's curves with the operating point
''' (PumpSuggestGraph_Form); "Apply Pump Data..." opens ApplySuggestedPumpData_Form on them.
''' </summary>
Friend Class PumpSuggestForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents CMB_Pump As New AFTComboBox
    Friend LBL_OperatingPoint As New Label
    Friend WithEvents GRD_Pumps As New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents BTN_ApplyPumpData As New Button
    Friend WithEvents BTN_Close As New Button

    ''' <summary>How far a suggested pump's head at the operating flow may lie from the operating head, as a fraction of it.</summary>
    Friend Const HeadTolerance As Single = 0.05F

    ''' <summary>The suggestions, in grid row order (index 0 is row 1).</summary>
    Private ReadOnly Suggestions As New List(Of CustomJct)
    ''' <summary>The pump junction (index in JctObj) the suggestions are for.</summary>
    Private PumpIndex As Integer

    Public Sub New()
        Text = "Pump Suggestions"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 336)

        CMB_Pump.DropDownStyle = ComboBoxStyle.DropDownList
        CMB_Pump.SetBounds(12, 12, 396, 21)
        LBL_OperatingPoint.SetBounds(12, 42, 396, 18)
        GRD_Pumps.SetBounds(12, 66, 396, 224)
        GRD_Pumps.Rows = 1
        GRD_Pumps.Cols = 2
        GRD_Pumps.FixedRows = 1
        GRD_Pumps.FixedCols = 1
        GRD_Pumps.ColWidth(0) = 40
        GRD_Pumps.ColWidth(1) = 330
        GRD_Pumps.TextMatrix(0, 1) = "Suggested Pump"
        BTN_ApplyPumpData.Text = "&Apply Pump Data..."
        BTN_ApplyPumpData.SetBounds(186, 298, 126, 27)
        BTN_Close.Text = "&Close"
        BTN_Close.DialogResult = DialogResult.Cancel
        BTN_Close.SetBounds(318, 298, 90, 27)

        Controls.AddRange(New Control() {CMB_Pump, LBL_OperatingPoint, GRD_Pumps, BTN_ApplyPumpData, BTN_Close})
        CancelButton = BTN_Close
    End Sub

    ''' <summary>
    ''' Lists the model's pump junctions and fills the suggestions for the first. False, after a
    ''' message, when the model has no pump junction or no results to take an operating point from.
    ''' </summary>
    Friend Function LoadPumps() As Boolean
        CMB_Pump.BindStart()
        For i As Integer = 1 To MaxJctIndex
            If JctObj(i).JctType = jcttypePump Then CMB_Pump.AFTListAdd(JctObj(i).NumberAndName(True, 1, True), i)
        Next
        CMB_Pump.BindEnd()
        If CMB_Pump.AFTList.Count = 0 Then
            ShowMessage("The model has no pump junction. Add a pump to get pump suggestions.", MessageBoxButtons.OK, MessageBoxIcon.Information, FORMMDI)
            Return False
        End If
        If Not OutputData.IsThereOutput Then
            ShowMessage("There are no results. Run the model to get the operating point of its pumps.", MessageBoxButtons.OK, MessageBoxIcon.Information, FORMMDI)
            Return False
        End If
        CMB_Pump.SelectedIndex = 0
        Return True
    End Function

    ''' <summary>
    ''' The operating point of pump junction JctIndex from the results (pump summary): its flow
    ''' (FlowType 1 mass, else volumetric) in FlowUnits and its rise (PressureType 1 pressure, else
    ''' head) in PressureUnits.
    ''' </summary>
    Private Shared Sub GetOperatingPoint(ByVal JctIndex As Integer, ByVal FlowType As Integer, ByVal FlowUnits As String, ByVal PressureType As Integer,
                                         ByVal PressureUnits As String, ByRef Flow As Single, ByRef Rise As Single)
        Dim RowPumpIndex() As Integer = {0, JctIndex}
        Dim Values(1) As Double
        GetPumpSumOutputVars(1, RowPumpIndex, Values, If(FlowType = 1, pumpsumOutputEnum.pumpsumMassFlow, pumpsumOutputEnum.pumpsumVolumeFlow), FlowUnits, 1, False)
        Flow = CSng(Values(1))
        GetPumpSumOutputVars(1, RowPumpIndex, Values, If(PressureType = 1, pumpsumOutputEnum.pumpsumDP, pumpsumOutputEnum.pumpsumDH), PressureUnits, 1, False)
        Rise = CSng(Values(1))
    End Sub

    ''' <summary>
    ''' Lists the library pumps whose curve passes through the operating point of pump junction
    ''' JctIndex: at the operating flow, in the library pump's own units and no more than its
    ''' runout flow where it has one, its curve lies within HeadTolerance of the operating rise.
    ''' Each library pump is read through the scratch junction JctObj(0).
    ''' </summary>
    Private Sub FillSuggestions(ByVal JctIndex As Integer)
        Dim Flow, Rise As Single, ScratchIndex As Integer
        PumpIndex = JctIndex
        Suggestions.Clear()
        GRD_Pumps.Rows = 1
        With JctObj(JctIndex).JPump
            GetOperatingPoint(JctIndex, .FlowType, .FlowUnits, .PressureType, .PressureUnits, Flow, Rise)
            LBL_OperatingPoint.Text = "Operating point: " & FormattedNumber(Flow, Flow, Flow, -1) & " " & .FlowUnits & ", " & FormattedNumber(Rise, Rise, Rise, -1) & " " & .PressureUnits
        End With
        For i As Integer = 1 To NumCustomJcts
            If CustomJctObj(i) Is Nothing OrElse CustomJctObj(i).JctType <> jcttypePump Then Continue For
            CreateJctObject("", 0, 17, False, ScratchIndex)
            JctObj(0).SetInternalToCustomJct(CustomJctObj(i))
            With JctObj(0).JPump
                GetOperatingPoint(JctIndex, .FlowType, .FlowUnits, .PressureType, .PressureUnits, Flow, Rise)
                Dim Config As PumpConfig = .PumpConfig(.CurrentConfig)
                If (Config.RunoutFlow <= 0 Or Flow <= Config.RunoutFlow) And Math.Abs(Config.HeadAt(Flow) - Rise) <= HeadTolerance * Math.Abs(Rise) Then AddSuggestedPump(CustomJctObj(i))
            End With
        Next
    End Sub

    ''' <summary>How many suggested pumps the grid lists (rows 1 to NumValidDBPumps).</summary>
    Friend ReadOnly Property NumValidDBPumps As Integer
        Get
            Return Suggestions.Count
        End Get
    End Property

    ''' <summary>Adds a suggested pump as the next grid row.</summary>
    Friend Sub AddSuggestedPump(ByVal Pump As CustomJct)
        Suggestions.Add(Pump)
        GRD_Pumps.Rows = Suggestions.Count + 1
        GRD_Pumps.TextMatrix(Suggestions.Count, 0) = ToSTR(Suggestions.Count)
        GRD_Pumps.TextMatrix(Suggestions.Count, 1) = Pump.CustomName
    End Sub

    ''' <summary>The suggestion index (for GetCustomJctsFromSuggestForm) of grid row Row; -1 for no suggestion.</summary>
    Friend Function GetTempIndexFromValidRow(ByVal Row As Integer) As Integer
        If Row < 1 Or Row > Suggestions.Count Then Return -1
        Return Row - 1
    End Function

    ''' <summary>The suggested pump of suggestion index TempIndex, as a custom component; Nothing for none.</summary>
    Friend Function GetCustomJctsFromSuggestForm(ByVal TempIndex As Integer) As CustomJct
        If TempIndex < 0 Or TempIndex >= Suggestions.Count Then Return Nothing
        Return Suggestions(TempIndex)
    End Function

    Private Sub CMB_Pump_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CMB_Pump.SelectedIndexChanged
        If CMB_Pump.AFTListSelectedValue > 0 Then FillSuggestions(CMB_Pump.AFTListSelectedValue)
    End Sub

    ''' <summary>
    ''' The curves of the suggested pump of the current row (read through the scratch junction
    ''' JctObj(0)) with the operating point: flow in the preferred flow units, rise in the pump's units.
    ''' </summary>
    Private Sub GRD_Pumps_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GRD_Pumps.DoubleClick
        Dim Pump As CustomJct = GetCustomJctsFromSuggestForm(GetTempIndexFromValidRow(GRD_Pumps.Row))
        If Pump Is Nothing Then Exit Sub
        Dim ScratchIndex As Integer
        CreateJctObject("", 0, 17, False, ScratchIndex)
        JctObj(0).SetInternalToCustomJct(Pump)
        Dim Config As PumpConfig = JctObj(0).JPump.PumpConfig(JctObj(0).JPump.CurrentConfig)
        ' A curve with no graph limit is graphed over its flow range, to where it ends.
        If Config.MaxGraphX <= 0 Then Config.MaxGraphX = Graph_Form.EndOfCurveFlow(Config)
        Using Graph As New PumpSuggestGraph_Form
            Graph.FormJctObj = JctObj(0)
            Graph.LocalCustomJctObj = Pump
            Graph.LocalPumpIndex = PumpIndex
            With JctObj(0).JPump
                GetOperatingPoint(PumpIndex, .FlowType, ComponentData.ParameterData.PreferredUnits(4), .PressureType, .PressureUnits, Graph.OperatingFlow, Graph.OperatingHead)
            End With
            Graph.ShowForm()
        End Using
    End Sub

    Private Sub BTN_ApplyPumpData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_ApplyPumpData.Click
        Using Frm As New ApplySuggestedPumpData_Form
            Frm.ShowApplyForm(Me)
            Frm.ShowDialog(Me)
        End Using
    End Sub

End Class
