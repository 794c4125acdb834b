''' <summary>The smaller dialogs: the NFPA group the report follows, the NFPA page of the user options, and a suggested pump applied to a pump junction.</summary>
Public Class FormsTests

    Private Shared ReadOnly Examples As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "examples"))

    Sub New()
        StartBehindTheGate()
        ProjectPathName = IO.Path.Combine(Examples, "Jet Pump.fth")
        Assert.True(OpenNamedBuildFile(False))
    End Sub

    ''' <summary>Adds a general workspace group holding the pipes of the given numbers.</summary>
    Private Shared Sub AddGroup(Name As String, ParamArray PipeNumbers() As Integer)
        Dim Group As Group_Cls = WkspGroups.Item(WkspGroups.AddGroup(Name))
        For Each Number As Integer In PipeNumbers
            Group.AddPipeTag(Number)
        Next
    End Sub

    ''' <summary>Opens the NFPA group window, selects the group Name and presses OK.</summary>
    Private Shared Function SelectNFPAGroup(Name As String) As NFPAGroupSelect_Form
        Dim Window As New NFPAGroupSelect_Form
        Window.Show()
        Application.DoEvents()
        Window.AFTLST_NFPAGroupSelect.SelectedIndex = Window.AFTLST_NFPAGroupSelect.FindStringExact(Name)
        Window.BTN_Ok.PerformClick()
        Return Window
    End Function

    <Fact>
    Public Sub NFPAGroupSelect_OKKeepsTheChosenFlowPathGroup()
        AddGroup("Sprinkler Path", 1, 2)
        Using Dialogs As New DialogWatcher
            Dim Window As NFPAGroupSelect_Form = SelectNFPAGroup("Sprinkler Path")
            Assert.Empty(Dialogs.Shown)
            Assert.Equal(DialogResult.OK, Window.DialogResult)
        End Using
        Assert.Equal("Sprinkler Path", OutputData.NFPAGroupName)
    End Sub

    <Fact>
    Public Sub NFPAGroupSelect_RefusesAGroupWithoutPipes()
        AddGroup("Empty Group")
        Using Dialogs As New DialogWatcher
            Dim Window As NFPAGroupSelect_Form = SelectNFPAGroup("Empty Group")
            Assert.Contains("The group Empty Group holds no pipes.", Assert.Single(Dialogs.Shown))
            Assert.True(Window.Visible)
            Window.Close()
        End Using
        Assert.Equal("", OutputData.NFPAGroupName)
    End Sub

    ''' <summary>
    ''' Options > User Options with NFPA on in the model: the page opens on the stored Hazen-Williams
    ''' value and ambient pressure with its units, and OK stores a changed value in GeneralPref.
    ''' </summary>
    <Fact>
    Public Sub UserOptions_NFPAPageShowsTheStoredValuesAndOKStoresAChange()
        GeneralPref.NFPAAccessMode = NFPAmodeEnum.NFPAmodeExhaustive
        GeneralPref.NFPAHWValue = 120
        GeneralPref.NFPAAmbientPressure = 1
        GeneralPref.NFPAAmbientPressureUnits = "atm"
        Dim Shown() As String = Nothing
        Dim Driver As New Timer With {.Interval = 200}
        AddHandler Driver.Tick, Sub()
                                    Driver.Stop()
                                    Dim Page As OptionsInterfaceNFPA_UC = Global.CodeBase.My.MyProject.Forms.UserOptions_Form.NFPAPage
                                    Shown = {Page.TXT_HWValue.Text, Page.TXT_AmbientPressure.Text, Page.CMB_AmbientPressureUnits.Text}
                                    Page.TXT_HWValue.Text = "130"
                                    Global.CodeBase.My.MyProject.Forms.UserOptions_Form.BTN_OK.PerformClick()
                                End Sub
        Try
            Driver.Start()
            Assert.Equal(DialogResult.OK, Global.CodeBase.My.MyProject.Forms.UserOptions_Form.ShowOptions(Nothing))
            Assert.Equal({"120", "1", "atm"}, Shown)
            Assert.Equal(130.0F, GeneralPref.NFPAHWValue)
            Assert.Equal(NFPAmodeEnum.NFPAmodeExhaustive, GeneralPref.NFPAAccessMode)
        Finally
            Driver.Dispose()
            GeneralPref.NFPAAccessMode = NFPAmodeEnum.NFPAmodeNONE
            GeneralPref.NFPAHWValue = 120
        End Try
    End Sub

    ''' <summary>
    ''' Opens the pump model of tests/data and the apply window on one suggested pump (the pump's record with
    ''' shutoff head 200) from the pump suggestion list, with "Change Junctions" ticked. The pump's junction index.
    ''' </summary>
    Private Shared Function OpenApplyWindow(ByRef Window As ApplySuggestedPumpData_Form) As Integer
        ProjectPathName = IO.Path.Combine(Examples, "..", "tests", "data", "Pump Line.fth")
        Assert.True(OpenNamedBuildFile(False))
        Dim Pump As Integer = Array.FindIndex(JctObj, Function(J) J IsNot Nothing AndAlso J.JctIndex > 0 AndAlso J.JctType = 17)
        Dim Config As PumpConfig = JctObj(Pump).JPump.PumpConfig(1)
        Config.CurveFitConstant(0) = 200
        Dim Suggested As New CustomJct With {.JctType = 17, .CustomName = "Pump B", .JctData = JctObj(Pump).BuildData(True)}
        Config.CurveFitConstant(0) = 150
        Dim Suggestions As New PumpSuggestForm
        Suggestions.AddSuggestedPump(Suggested)
        Window = New ApplySuggestedPumpData_Form
        Window.ShowApplyForm(Suggestions)
        Window.Show()
        Application.DoEvents()
        Window.CHK_Model.CheckState = CheckState.Checked      ' as a click sets it (Mono raises CheckStateChanged only then)
        Return Pump
    End Function

    <Fact>
    Public Sub ApplySuggestedPump_OKGivesTheTickedPumpTheSuggestedCurve()
        Dim Window As ApplySuggestedPumpData_Form = Nothing
        Dim Pump As Integer = OpenApplyWindow(Window)
        Window.LST_PumpsInModel.SetItemChecked(0, True)
        Using Dialogs As New DialogWatcher With {.Answer = DialogResult.Yes}
            Window.BTN_OK.PerformClick()
            Assert.Contains("changed to the suggested pump", Dialogs.Shown(0))
            Assert.Contains("Workspace pump changes complete.", Dialogs.Shown(1))
        End Using
        Assert.Equal(200.0F, JctObj(Pump).JPump.PumpConfig(1).CurveFitConstant(0))
        Assert.Equal("None", JctObj(Pump).CustomName)
        Assert.Equal(0, NumCustomJcts)
    End Sub

    <Fact>
    Public Sub ApplySuggestedPump_RefusesWhenNoPumpIsTicked()
        Dim Window As ApplySuggestedPumpData_Form = Nothing
        Dim Pump As Integer = OpenApplyWindow(Window)
        Using Dialogs As New DialogWatcher With {.Answer = DialogResult.Yes}
            Window.BTN_Apply.PerformClick()
            Assert.Contains("No pump in the model was selected.", Dialogs.Shown(1))
        End Using
        Assert.Equal(150.0F, JctObj(Pump).JPump.PumpConfig(1).CurveFitConstant(0))
        Window.Close()
    End Sub

End Class
