''' <summary>
''' Analysis Setup, opened on one section. The fluid section picks a pipe's fluid from the project
''' fluids (or keeps its own) and sets its temperature and pressure: the pipe given to SetFluidPropertiesPipe is
''' changed only when the user presses OK (DialogResult OK); Cancel leaves it as it was.
''' </summary>
Friend Class AnalysisSetup_Form
    Inherits System.Windows.Forms.Form

    Private FluidPipe As Pipe_Cls

    Friend WithEvents LBL_Fluid As New Label
    Friend WithEvents CMB_Fluid As New ComboBox
    Friend WithEvents LBL_Temperature As New Label
    Friend WithEvents TXT_Temperature As New TextBox
    Friend WithEvents CMB_TemperatureUnits As New ComboBox
    Friend WithEvents LBL_Pressure As New Label
    Friend WithEvents TXT_Pressure As New TextBox
    Friend WithEvents CMB_PressureUnits As New ComboBox
    Friend WithEvents BTN_OK As New Button
    Friend WithEvents BTN_Cancel As New Button

    ''' <summary>
    ''' Opens on Section. With ShowAllSections False the window is about that section alone;
    ''' the fluid section is the one this window offers.
    ''' </summary>
    Friend Sub New(ByVal Section As AnalysisSetup.Section, ByVal ShowAllSections As Boolean)
        Text = If(ShowAllSections, "Analysis Setup", "Analysis Setup - Fluid")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 150)

        LBL_Fluid.Text = "&Fluid:"
        LBL_Fluid.SetBounds(12, 15, 90, 20)
        CMB_Fluid.DropDownStyle = ComboBoxStyle.DropDownList
        CMB_Fluid.SetBounds(110, 12, 298, 21)

        LBL_Temperature.Text = "&Temperature:"
        LBL_Temperature.SetBounds(12, 45, 90, 20)
        TXT_Temperature.SetBounds(110, 42, 100, 20)
        TXT_Temperature.TextAlign = HorizontalAlignment.Right
        CMB_TemperatureUnits.DropDownStyle = ComboBoxStyle.DropDownList
        CMB_TemperatureUnits.SetBounds(218, 42, 110, 21)

        LBL_Pressure.Text = "&Pressure:"
        LBL_Pressure.SetBounds(12, 75, 90, 20)
        TXT_Pressure.SetBounds(110, 72, 100, 20)
        TXT_Pressure.TextAlign = HorizontalAlignment.Right
        CMB_PressureUnits.DropDownStyle = ComboBoxStyle.DropDownList
        CMB_PressureUnits.SetBounds(218, 72, 110, 21)

        BTN_OK.Text = "O&K"
        BTN_OK.SetBounds(222, 112, 90, 27)
        BTN_Cancel.Text = "Cancel"
        BTN_Cancel.DialogResult = DialogResult.Cancel
        BTN_Cancel.SetBounds(318, 112, 90, 27)

        Controls.AddRange(New Control() {LBL_Fluid, CMB_Fluid, LBL_Temperature, TXT_Temperature, CMB_TemperatureUnits,
                                         LBL_Pressure, TXT_Pressure, CMB_PressureUnits, BTN_OK, BTN_Cancel})
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
    End Sub

    ''' <summary>
    ''' The pipe whose fluid, temperature and pressure the fluid section shows and, on OK, sets.
    ''' GroupFluid True marks it as a fluid group's work pipe (the caption names the group).
    ''' </summary>
    Friend Sub SetFluidPropertiesPipe(ByVal Pipe As Pipe_Cls, ByVal GroupFluid As Boolean)
        FluidPipe = Pipe
        If GroupFluid And Pipe IsNot Nothing Then Text = "Fluid for Group '" & Pipe.Name & "'"
    End Sub

    Private Sub AnalysisSetup_Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim I As Integer
        Dim Selected As Integer = -1

        SetFonts(Me)
        If FluidPipe Is Nothing Then FluidPipe = New Pipe_Cls With {.ThisIsATempObj = True}

        ' Project fluids: shown by alias when there is one; the list index is the fluid index - 1.
        CMB_Fluid.Items.Clear()
        With ComponentData.SystemData
            For I = 1 To .NumberOfProjectFluids
                If EmptyString(.ProjectFluid(I).FluidNameAlias) Then
                    CMB_Fluid.Items.Add(.ProjectFluid(I).FluidName)
                Else
                    CMB_Fluid.Items.Add(.ProjectFluid(I).FluidNameAlias & " " & AddParen(.ProjectFluid(I).FluidName, False))
                End If
                If Selected < 0 And .ProjectFluid(I).FluidName = FluidPipe.FluidName Then Selected = I - 1
            Next I
            ' A fluid that is not a project fluid (a group's own) is listed after them.
            If Selected < 0 And Not EmptyString(FluidPipe.FluidName) Then Selected = CMB_Fluid.Items.Add(FluidPipe.FluidName)
        End With
        If Selected < 0 And CMB_Fluid.Items.Count > 0 Then Selected = 0
        CMB_Fluid.SelectedIndex = Selected

        FillUnits(CMB_TemperatureUnits, UnitTypes.UTemperature, FluidPipe.FluidTemperatureUnits)
        FillUnits(CMB_PressureUnits, UnitTypes.UPressNoVac, FluidPipe.FluidPressureUnits)
        TXT_Temperature.Text = If(UnitsExist(FluidPipe.FluidTemperatureUnits), ToSTR(FluidPipe.FluidTemperature), "")
        TXT_Pressure.Text = If(UnitsExist(FluidPipe.FluidPressureUnits), ToSTR(FluidPipe.FluidPressure), "")
    End Sub

    ''' <summary>Lists the units of a family and selects Units (the first unit when Units is not one of them).</summary>
    Private Sub FillUnits(ByVal Combo As ComboBox, ByVal Family As UnitTypes, ByVal Units As String)
        Combo.Items.Clear()
        For Each UnitName As String In UnitFamily(Family).Units
            Combo.Items.Add(UnitName)
        Next
        Combo.SelectedIndex = Combo.Items.IndexOf(Units)
        If Combo.SelectedIndex < 0 And Combo.Items.Count > 0 Then Combo.SelectedIndex = 0
    End Sub

    ''' <summary>Checks the entries and writes them to the pipe; a fluid and both numbers are needed.</summary>
    Private Sub BTN_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_OK.Click
        Dim FluidIdx As Integer = CMB_Fluid.SelectedIndex + 1

        If FluidIdx < 1 Then
            ShowMessage("Choose a fluid.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
            Exit Sub
        End If
        If Not IsNumeric(TXT_Temperature.Text) Or Not IsNumeric(TXT_Pressure.Text) Then
            ShowMessage("Enter a number for the temperature and for the pressure.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
            Exit Sub
        End If

        With FluidPipe
            If FluidIdx <= ComponentData.SystemData.NumberOfProjectFluids Then
                .FluidIndex = FluidIdx
                .FluidName = ComponentData.SystemData.ProjectFluid(FluidIdx).FluidName
                .FluidType = ComponentData.SystemData.ProjectFluid(FluidIdx).FluidType
            End If
            .FluidTemperature = CSng(TXT_Temperature.Text)
            .FluidTemperatureUnits = CStr(CMB_TemperatureUnits.SelectedItem)
            .FluidPressure = CSng(TXT_Pressure.Text)
            .FluidPressureUnits = CStr(CMB_PressureUnits.SelectedItem)
        End With

        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
