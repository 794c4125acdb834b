''' <summary>The model: fluid, tank and jet pump records, fluid properties, and the model file.</summary>
Public Class ModelTests

    ''' <summary>
    ''' The examples folder is found by climbing four levels up from the test binary's base
    ''' directory; GetFullPath resolves the ".." parts, so the model paths handed to the reader are
    ''' absolute.
    ''' </summary>
    Private Shared ReadOnly Examples As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "examples"))

    Sub New()
        ' These globals are set again in each test's constructor, because every test opens a model
        ' through the same shared state.
        EXE_Mode = False
        SetVersionInfo()
    End Sub

    ''' <summary>Opens a model file as File > Open does; returns the reader's error text.</summary>
    Private Shared Function Open(PathName As String) As String
        Dim ErrorText As String = ""
        ' The reader takes the file to open from the global ProjectPathName, so it must be set
        ' before OpenNamedBuildFile runs. Any problem comes back in ErrorText, and the tests
        ' assert on that text.
        ProjectPathName = PathName
        OpenNamedBuildFile(False, ErrorText)
        Return ErrorText
    End Function

    <Fact>
    Public Sub ModelFile_SurvivesOpenSaveOpen()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Two Tanks.fth")))
        Assert.Equal(1, MaxPipeIndex)
        Assert.Equal(2, MaxJctIndex)
        Assert.Equal("Two Tanks.fth", ProjectName)
        Assert.Equal(2, JctObj(1).JctType)
        Assert.Equal("Upper Tank", JctObj(1).Name)
        Assert.Equal(2, NumberOfComponentTypes(2))

        ' The round trip compares two files written by SaveBuildFile rather than comparing against
        ' the example. The check therefore holds even if the writer lays out the file differently
        ' from the hand-made example.
        Dim First As String = IO.Path.Combine(IO.Path.GetTempPath(), "model-first.fth")
        Dim Second As String = IO.Path.Combine(IO.Path.GetTempPath(), "model-second.fth")
        Assert.True(SaveBuildFile(0, 0, True, False, True, First))
        Assert.Equal("", Open(First))
        Assert.True(SaveBuildFile(0, 0, True, False, True, Second))
        Assert.Equal(IO.File.ReadAllText(First), IO.File.ReadAllText(Second))
        ' These checks run after the second open, so they read the model that came back from the
        ' first save.
        Assert.Equal("Lower Tank", JctObj(2).Name)
        Assert.Equal(1, WkspGroups.NumGroups)
    End Sub

    ''' <summary>A group keeps its pipes and junctions through Save and Open; the NFPA path follows the pipes read back.</summary>
    <Fact>
    Public Sub GroupMembers_SurviveSaveAndOpen()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Jet Pump.fth")))
        ' Junction 2 is added to group 1 before saving; IsJctInGroup(2) after the reopen shows the
        ' tag was written and read back.
        WkspGroups(1).AddJctTag(2)
        Dim Saved As String = IO.Path.Combine(IO.Path.GetTempPath(), "model-group.fth")
        Assert.True(SaveBuildFile(0, 0, True, False, True, Saved))
        Assert.Equal("", Open(Saved))
        Dim PathPipes() As Integer = Nothing
        Dim NumPathPipes As Integer
        With WkspGroups(1)
            .BuildNFPAFlowPipeList(.NumPipes, PathPipes, NumPathPipes)
            ' The path list is filled from index 1, so Skip(1) drops slot 0 and Take(NumPathPipes)
            ' ignores any spare slots beyond the count.
            Assert.Equal({1, 2}, PathPipes.Skip(1).Take(NumPathPipes))
            Assert.Equal(2, .NumPipes)
            Assert.True(.IsJctInGroup(2))
        End With
    End Sub

    <Fact>
    Public Sub ModelFile_ReportsAMalformedRecordAndLeavesTheModelEmpty()
        Dim Bad As String = IO.Path.Combine(IO.Path.GetTempPath(), "model-bad.fth")
        Dim Lines As List(Of String) = IO.File.ReadAllLines(IO.Path.Combine(Examples, "Two Tanks.fth")).ToList()
        Dim PipeLine As Integer = Lines.FindIndex(Function(L) L.StartsWith("PIPE,"))
        ' A non-numeric field is put into the first pipe record so that the reader fails on that
        ' exact line.
        Lines(PipeLine) = "PIPE,1,Connecting Pipe,one,2"
        IO.File.WriteAllLines(Bad, Lines)

        Dim ErrorText As String = Open(Bad)
        Assert.Contains("Line " & (PipeLine + 1), ErrorText)
        ' After a failed open neither pipes nor junctions are left, so no part of the bad file
        ' stays loaded.
        Assert.Equal(0, MaxPipeIndex)
        Assert.Equal(0, MaxJctIndex)
    End Sub

    <Fact>
    Public Sub JetPumpRecord_IsReadFromTheModelFileAndWrittenBackUnchanged()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Jet Pump.fth")))
        Assert.Equal(18, JctObj(2).JctType)
        ' The record is rebuilt from the fields read in and compared with the expected record
        ' text. A field lost or changed by the parse would show up as a different string.
        Assert.Equal(",3,1.2,0.5,0,10,gal/min,0,50,feet,70,deg. F,0,NA", JctObj(2).JJetPump.BuildJctTypeData())
    End Sub

    <Fact>
    Public Sub Tank_GivesTheHydrostaticPressureAtItsPipe()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Two Tanks.fth")))
        ' PipeElevFt and HydroPressAtPipe are called here outside a run, so G is first given the
        ' value the solver's set-up computes.
        G = CSng(32.17404 * SystemData.Gravity)     ' as the solver's set-up gives it
        With JctObj(1).JTank
            .TankType = 0
            .LiquidElevation = 100
            .LiquidElevationUnits = "feet"
            .DepthUnits = "feet"
            .UsePipeElevation = 0
            .PipeDepthElev(1) = 10
            .TankDensity = 62.4
            ' The liquid surface is at 100 ft and the pipe is 10 ft below it, giving a pipe
            ' elevation of 90 ft. The hydrostatic pressure is 62.4 × 10 / 144 = 4.333 psi.
            Assert.Equal(90.0F, .PipeElevFt(1, -1, True), 3)
            Assert.Equal(62.4 * 10 / 144, .HydroPressAtPipe(1), 3)
        End With
    End Sub

    <Fact>
    Public Sub Tank_StartsTheSolverAtItsKnownSurfacePressure()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Two Tanks.fth")))
        With JctObj(1).JTank
            ' With KnownParametersInitially 1, the steady set-up carries the 30 psia surface
            ' pressure into SurfacePressureSolver; psia input comes back as 30.
            .KnownParametersInitially = 1
            .SurfacePressure = 30
            .SurfacePressureUnits = "psia"
            .SetupInitialSolverData(analysisTypeEnum.analysisTypeSteady)
            Assert.Equal(30.0F, .SurfacePressureSolver, 3)
        End With
    End Sub

    <Fact>
    Public Sub FluidRecord_SurvivesBuildThenParse()
        Dim Original As New Fluid
        ' Negative values are used so the test catches a sign lost between BuildData and
        ' ParseData.
        Original.DensityConstant(1) = -0.5
        Original.ViscosityCurveFitType = -6
        Dim Copy As New Fluid
        Copy.ParseData(Original.BuildData())
        Assert.Equal(Original.BuildData(), Copy.BuildData())
        Assert.Equal(-0.5F, Copy.DensityConstant(1))
    End Sub

    <Fact>
    Public Sub FluidRecord_KeepsACommaInTheFluidName()
        Dim Original As New Fluid
        ' The record is comma-separated, so a comma inside the name must not split it into two
        ' fields.
        Original.FluidName = "Water, 20 C"
        Dim Copy As New Fluid
        Copy.ParseData(Original.BuildData())
        Assert.Equal("Water, 20 C", Copy.FluidName)
        Assert.Equal(Original.BuildData(), Copy.BuildData())
    End Sub

    <Fact>
    Public Sub FluidProperties_FollowTheCurveFitType()
        Dim Water As New Fluid
        Water.TemperatureUnits = "deg. C"
        Water.DensityUnits = "kg/m3"
        Water.DensityConstant(0) = 1000
        Water.DensityConstant(1) = -0.5
        ' With the fit type left at its default, the density is a straight line in the given
        ' units: 1000 − 0.5 × 20 = 990 kg/m3 at 20 deg. C.
        Assert.Equal(990.0F, Water.GetDensityValue(20), 3)

        Water.DensityCurveFitType = -7
        Water.DensityConstant(0) = 3
        Assert.Equal(1000.0F, Water.GetDensityValue(20), 2)

        Water.ViscosityCurveFitType = -6
        Water.ViscosityConstant(0) = 0
        Assert.Equal(1.0F, Water.GetViscosityValue(20), 4)
    End Sub

    <Fact>
    Public Sub JetPumpCheckList_CountsTheUndefinedItemsWhenTheLastIsDefined()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Jet Pump.fth")))
        With JctObj(2).JJetPump
            ' Clearing this ratio leaves exactly one item undefined. The calls then run in this
            ' order: the -2 call, the connection and property checks, and the call that returns
            ' the count in Count.
            .PRatioZeroFlowRatio = 0
            .GetPropertyDefinedString(-2, 0, False, "")
            .JctConnectionsOK(JctObj(2))
            .JctPropertiesOK(JctObj(2), False)
            Dim Count As Integer = -1
            .GetPropertyDefinedString(Count, 0, False, "")
            Assert.Equal(1, Count)
        End With
    End Sub

    <Fact>
    Public Sub TankCheckList_CountsTheUndefinedItemsWhenTheLastIsDefined()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Two Tanks.fth")))
        With JctObj(1).JTank
            ' Depth units of "None" leave one tank item undefined; the steps after it follow the
            ' same order as the jet pump check list above.
            .DepthUnits = "None"
            .GetPropertyDefinedString(-2, 0, False, "")
            .JctConnectionsOK(JctObj(1))
            .JctPropertiesOK(JctObj(1), False)
            Dim Count As Integer = -1
            .GetPropertyDefinedString(Count, 0, False, "")
            Assert.Equal(1, Count)
        End With
    End Sub

    <Fact>
    Public Sub TankModelDataRow_WritesTheInfinitePipeSpecialCondition()
        Assert.Equal("", Open(IO.Path.Combine(Examples, "Two Tanks.fth")))
        ' The transient flag is turned on only for building the row and is switched off in
        ' Finally. A failed assert therefore cannot leave it on for the other tests that share
        ' this global.
        XTSEnabled = True
        Try
            Dim Row As New System.Text.StringBuilder
            JctObj(1).JTank.TransientSpecialCondition = TransientSpecialConditionEnums.tscInfinitePipeProtection
            JctObj(1).JTank.FillJctTypeMDGrid(JctObj(1), 125, Row)
            Assert.Equal(vbTab & "Infinite Pipe", Row.ToString())
        Finally
            XTSEnabled = False
        End Try
    End Sub

End Class
