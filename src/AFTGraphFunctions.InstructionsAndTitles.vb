' Holds the instruction objects that say what a graph should plot, plus data holders for
' pump-versus-system and slurry work, and builds a graph's main title and axis titles from an
' instruction. GetGraphMainTitleAndAxesTitles branches on GraphType. Pump-versus-system and slurry
' system curves are read as AFTGraphInstruction_PumpvSystem; profile, transient and force graphs
' are read as AFTGraphInstruction_Standard and take their titles from its Parameters. For profile,
' transient and force graphs the title builder also calls FORMGraphData.SetupScenarios, so
' building titles changes scenario setup. Text is localized through LanguageObj.GetLangString, and
' unit labels come from GetCustomDisplayUnit.
Imports System.Management
Imports DevExpress.DataAccess.Native.Json
Imports DevExpress.Utils.Extensions
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraSpreadsheet.Model
Imports System.IO

Partial Module AFTGraphFunctions

#Region "Graph Declarations"

#Region "AFTGraphInstruction Classes"

  ''' <summary>
  ''' Base instruction type. GraphType decides which cast GetGraphMainTitleAndAxesTitles applies, so
  ''' it must match the subclass. PumpVsSystemCurve and SlurrySystemCurve need an
  ''' AFTGraphInstruction_PumpvSystem, and other types need an AFTGraphInstruction_Standard, or
  ''' DirectCast throws InvalidCastException.
  ''' </summary>
  Friend Class AFTGraphInstruction
    Friend GraphType As GraphTypeEnum

  End Class

  Partial Friend Class AFTGraphInstruction_Standard
    Inherits AFTGraphInstruction

    'Parameters to plot y value from
    Friend PipeStationsByIndex As New Dictionary(Of Integer, List(Of Integer)) 'Pipe Index to the location objects on that pipe, location index = 0 is start of pipe, -1 is last location in list
    Friend JctIndices As New List(Of Integer) 'Junction objects for plotting.  For steady state and transient plots (TransientJct and TransientXTS only)
    Friend TimeStepRangeByScenario As New Dictionary(Of Integer, TimeRangeInfo) 'For transient plots, dictionary of scenario index to TimeRangeInfo 

    Friend Parameters As New List(Of AFTGraphParameterInfo) 'All parameters other than Force CHV and related max and min plots
    Friend ForceSetInfo As AFTGraphForceInfo 'Force CHV and related max and min plots

    'For composite graphs
    Friend ProfilePlotFlowPathByGroupName As New Dictionary(Of String, FlowPathSimple)

    Friend TransientXTSObjType As ComponentData.objtypesEnum

    ''' <summary>
    ''' Starts as None, so an instruction is not animated unless the caller sets a mode.
    ''' </summary>
    Friend AnimateMode As AnimationMode = AnimationMode.None
    Friend AnimationUnits As String

#Region "Functions AFTGraphInstruction_Standard"

    ''' <summary>
    ''' Counts one plot per pipe location and one per junction; Parameters is not counted. For
    ''' example, pipes holding 3 and 2 station entries plus 4 junction indices give 9. With both
    ''' collections empty the result is 0.
    ''' </summary>
    Public Function NumPlots() As Integer

      NumPlots = 0
      For Each Index In PipeStationsByIndex.Keys
        NumPlots += PipeStationsByIndex(Index).Count
      Next
      NumPlots += JctIndices.Count

    End Function

#End Region

  End Class

#End Region

#Region "Generic Helper Classes"

  ''' <summary>
  ''' Holds the X and Y values of one profile series as two separate lists of Single.
  ''' </summary>
  Private Class ProfileSeriesRawData
    Friend XData As New List(Of Single)
    Friend YData As New List(Of Single)
  End Class

  ''' <summary>
  ''' Per-pump working values for pump-versus-system curve calculations: conversion factors, the
  ''' current operating point, curve-end status and the values carried between iterations.
  ''' </summary>
  Private Class PvS_PumpWorkingData

    Friend PumpIndex As Integer
    Friend PumpObj As JunctionCommon
    Friend PumpConfig As PumpConfig

    Friend FactorFlow As Single
    Friend FactorDp As Single

    Friend HToP As Single 'Used in the Pump Curve tab
    Friend FactorFlowToMDot As Single
    Friend FactorDPFromPSID As Single
    Friend FactorDPFromFeet As Single

    Friend Speed As Single
    Friend DP As Single
    Friend FlowSplitFactor As Single

    'Set a copy of the pump station info for the pump.  For parallel pumps stations set the station for the first pump.
    Friend PumpStationInfo As PumpStationClass

    Friend EndOfCurve As Single
    Friend PumpAtEndOfCurve As Boolean 'Gets set in SetDPForPumpCurve()
    Friend ShowCorrection As Boolean
    Friend PumpRunningAtThisFlow As Boolean

    'Values for the affinity law
    Friend RhoLocal As Single

    Friend DoesPumpNeedCurve As Boolean

    'These are set in GetDPCurveForPumpAndCorrectedCurve() (In the point loop before looping through both bypass and regular curves)
    Friend FlowToUse As Single
    Friend Efficiency As Single
    Friend LastEff As Single 'Track how many cycles the pump hase been stopped at max efficiency
    Friend LastFlow As Single 'Track how many cycles the pump hase been stopped at max flow
    Friend DoesPumpNeedCatalogCurve As Boolean = False
    Friend DoesPumpNeedCorrectedCurve As Boolean = False
    Friend DPMod As Single
    Friend LastDP As Single

  End Class

#End Region

#Region "Pump v System Calcs"

  ''' <summary>
  ''' Groups the slurry values (velocity, flow, diameter, density and related figures) used by
  ''' slurry system curves, plus a flag for whether pumps exist and all have curves.
  ''' </summary>
  Friend Class SlurryInfo
    Friend SlurryVsm As Single
    Friend SlurryMdot As Single
    Friend SlurryV As Single
    Friend SlurryQ As Single
    Friend SlurryID As Single
    Friend SlurryRho As Single
    Friend SlurryPumpsExistAllHaveCurves As Boolean
    Friend SlurrySs As Single
    Friend SlurryCvd As Single
  End Class

#End Region

#Region "Graph Main Axes Labels"

  ''' <summary>
  ''' Returns the four strings in the order listed below. Title starts empty, but Y2Title is set
  ''' only when a standard track has linked parameters, so otherwise it comes back as Nothing.
  ''' </summary>
  Public Function GetGraphMainTitleAndAxesTitles(Instruction As AFTGraphInstruction) As Tuple(Of String, String, String, String)
    ' 0: Title
    ' 1: X Axis
    ' 2: Y1 Axis
    ' 3: Y2 Axis

    Dim Title As String = ""
    Dim XTitle As String
    Dim YTitle As String
    Dim Y2Title As String

    'Adjust Axes Titles Based on the graph type
    If Instruction.GraphType = GraphTypeEnum.PumpVsSystemCurve Then

      Dim PumpVSystemInstruction As AFTGraphInstruction_PumpvSystem = DirectCast(Instruction, AFTGraphInstruction_PumpvSystem)

      ' Builds a comma-separated list of curve-set tags for the title, skipping the key 99999999.
      ' For example, keys 5, 99999999 and 7 give "5, 7". AddComma turns True once a second tag is
      ' added and later switches the wording to the plural form.
      Dim yaxisname As String = ""
      Dim AddComma As Boolean = False
      Dim FirstPass As Boolean = True
      For Each PumpIndexKey In PumpVSystemInstruction.PumpCurveSetByTag.Keys
        If PumpIndexKey = 99999999 Then
          'Do nothing
        Else
          If Not FirstPass Then
            yaxisname = yaxisname & ", "
            AddComma = True
          End If
          yaxisname = yaxisname & CStr(PumpIndexKey)
          FirstPass = False
        End If
      Next

      ' An interstage bleed curve or a single curve set gets a title for one pump; two or more
      ' curve sets take the composite branch.
      If PumpVSystemInstruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.InterstageBleed OrElse PumpVSystemInstruction.PumpCurveSetByTag.Count = 1 Then

        ' The curve-versus prefix is added only when the first tag resolves to a junction (index
        ' above 0) whose PumpType is 0 or below. Otherwise the title starts straight with the
        ' system curve text.
        Dim PJNum As Integer = JctIndexFromTag(PumpVSystemInstruction.GetFirstCurveSetPumpTag)
        If PJNum > 0 AndAlso JctObj(PJNum).JPump.PumpType <= 0 Then
          ' App number 1 uses pump wording; every other app number uses compressor/fan wording.
          If (GetAppNumber = 1) Then
            If PumpVSystemInstruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.InterstageBleed Then
              Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Interstage Bleed Pump Curve")
            Else
              Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Pump Curve")
            End If
          Else
            Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Compressor/Fan Curve")
          End If
          Title = Title & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "vs.") & " "
        End If

        If (GetAppNumber = 1) Then
          If PumpVSystemInstruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.InterstageBleed Then
            Title = Title & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Flow")
            ' Takes only the first key of the curve-set dictionary, so the title names just that
            ' pump and, when it is set and resolves, its downstream takeoff junction.
            Dim FirstPumpTag As Integer = 0
            For Each PumpTagKey In PumpVSystemInstruction.PumpCurveSetByTag.Keys
              FirstPumpTag = PumpTagKey
              Exit For
            Next
            Dim JctNumber As Integer = JctIndexFromTag(FirstPumpTag)
            If JctNumber > 0 Then
              Title = Title & " - " & JctObj(JctNumber).NumberAndName(True)
              If JctObj(JctNumber).JPump.DownstreamJctForTakeoffCalcs > 0 Then
                Dim JCTIdx As Integer = JctIndexFromTag(JctObj(JctNumber).JPump.DownstreamJctForTakeoffCalcs)
                If JCTIdx > 0 Then
                  Title = Title & "/" & JctObj(JCTIdx).NumberAndName(True)
                End If
              End If
            End If
          Else
            ' The tag list is passed as the extra argument that fills the xxxx marker in the
            ' localized text.
            Title = Title & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "System Curve for Pump xxxx", yaxisname)
          End If
        Else
          Title = Title & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "System Curve for Compressor/Fan xxxx", yaxisname)
        End If
      Else
        ' The composite prefix is added only when no tag resolves to a junction with PumpType
        ' above 0. If any tag does, the title begins with "System Curve".
        Dim FoundPump As Boolean = False
        For Each Tag In PumpVSystemInstruction.PumpCurveSetByTag.Keys
          Dim JNum As Integer = JctIndexFromTag(Tag)
          If JNum > 0 AndAlso JctObj(JNum).JPump.PumpType > 0 Then
            FoundPump = True
          End If
        Next
        If Not FoundPump Then
          If (GetAppNumber = 1) Then
            Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Composite Pump Curve")
          Else
            Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Composite Compressor/Fan Curve")
          End If
          Title = Title & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "vs.") & " "
        End If
        Title = Title & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "System Curve") 'Composite curve or mixed pumps and compressors
        If (GetAppNumber = 1) Then
          ' With two or more tags the lookup key becomes "Pumps xxxx" instead of "Pump xxxx".
          Title = Title & " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Pump" & If(AddComma, "s", "") & " xxxx", yaxisname)
        Else
          Title = Title & " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Compressor/Fan" & If(AddComma, "s", "") & " xxxx", yaxisname)
        End If
      End If

      ' Axis titles name the chosen flow and pressure parameter and put its display unit in
      ' parentheses.
      XTitle = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, FlowParameterText(PumpVSystemInstruction.FlowType)) & " (" & GetCustomDisplayUnit(PumpVSystemInstruction.FlowUnits) & ")"
      'X Axis Title
      'Y Axis Title
      YTitle = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, PressureParameterText(PumpVSystemInstruction.PressureType, 2)) & " (" & GetCustomDisplayUnit(PumpVSystemInstruction.PressureUnits) & ")"

    ElseIf Instruction.GraphType = GraphTypeEnum.SlurrySystemCurve Then

      Dim SlurryVsSystemInstruction As AFTGraphInstruction_PumpvSystem = DirectCast(Instruction, AFTGraphInstruction_PumpvSystem)

      Title = ""
      ' The pump or compressor/fan prefix appears only when the slurry instruction asks for the
      ' pump curve to be shown.
      If SlurryVsSystemInstruction.SlurryShowPumpCurve Then
        If GetAppNumber = 1 Then
          Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Pump")
        Else
          Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Compressor/Fan")
        End If
        Title = Title & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "vs.") & " "
      End If
      Title = Title & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "System Curve")
      XTitle = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, SlurryVsSystemInstruction.SlurryFlowParamName) & " (" & GetCustomDisplayUnit(SlurryVsSystemInstruction.FlowUnits) & ")"
      YTitle = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, SlurryVsSystemInstruction.SlurryPressureParamName) & " (" & GetCustomDisplayUnit(SlurryVsSystemInstruction.PressureUnits) & ")"

    Else
      ' Only the Profile, transient and Forces cases assign this name, so any other graph type
      ' reaching this branch leaves it unset.
      Dim XParamName As String
      Select Case Instruction.GraphType
        Case GraphTypeEnum.Profile
          ' App numbers 1 and 6 and steady-state analyses label the profile axis "Flow Length";
          ' other cases use the general "Length".
          If CInt(GetAppNumber) = 1 Or CInt(GetAppNumber) = 6 OrElse FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            XParamName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Flow Length")
          Else
            XParamName = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Length")
          End If
          FORMGraphData.SetupScenarios(False, False)
        Case GraphTypeEnum.TransientPipe, GraphTypeEnum.TransientJct, GraphTypeEnum.TransientXTS
          XParamName = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time")
          ' Only the three transient types pass True as the second SetupScenarios argument;
          ' Profile and Forces pass False.
          FORMGraphData.SetupScenarios(False, True)
        Case GraphTypeEnum.Forces
          XParamName = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time")
          FORMGraphData.SetupScenarios(False, False)
      End Select

      Dim Instruction_Std As AFTGraphInstruction_Standard = DirectCast(Instruction, AFTGraphInstruction_Standard)

      'Main Title
      For Each track In Instruction_Std.Parameters

        ' Each track overwrites Title, XTitle, YTitle and Y2Title, so the last entry in Parameters
        ' decides what is returned. With an empty list the titles stay at their starting values.
        Dim paramName As String = track.ParameterName

        'Building Main Title
        If Instruction.GraphType = GraphTypeEnum.Forces Then

          ' Force graphs get a fixed title that does not depend on the parameter name.
          Title = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Force") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "vs.") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time")

        Else

          If Instruction.GraphType = GraphTypeEnum.Profile Then
            'add maximum and minimum label if in the "profile" graph type
            If (track.ShowMax Or track.ShowMin) And Not track.ShowSteadyState Then
              If track.ShowMax And track.ShowMin Then
                paramName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Maximum") & " / " & LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Minimum") & " " & paramName
              Else
                If track.ShowMax Then
                  paramName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Maximum") & " " & paramName
                ElseIf track.ShowMin Then
                  paramName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Minimum") & " " & paramName
                End If
              End If
            End If
          End If

          ' Linked parameters join the main title: "Pressure" with a linked "Velocity" becomes
          ' "Pressure, Velocity vs. …".
          For Each LinkedParameter In track.LinkedParameters
            paramName = paramName & ", " & LinkedParameter.ParameterName
          Next

          ' The text from ProfilePipeString is appended straight after the X parameter name, with
          ' no separator added here.
          Title = paramName & " vs. " & XParamName & Instruction_Std.ProfilePipeString() ' vs. Time or Distance

        End If

        ' The X unit comes from the track's own unit family, so each track's X units decide the
        ' label.
        XTitle = XParamName & " " & AddParen(GetCustomDisplayUnit(track.XUnitFamily, track.XUnits))

        'Make the Y title from the main track
        YTitle = track.ParameterName
        ' A unit suffix is added only when UnitsExist reports units, which keeps unitless
        ' parameters free of empty parentheses.
        If UnitsExist(track.YUnits) Then
          YTitle = YTitle & " " & AddParen(GetCustomDisplayUnit(track.YUnitFamily, track.YUnits))
        End If

        ' Each linked parameter overwrites Y2Title, so the secondary axis is labelled from the
        ' last linked parameter only.
        For Each LinkedParameter In track.LinkedParameters
          Y2Title = LinkedParameter.ParameterName
          If UnitsExist(LinkedParameter.YUnits) Then
            Y2Title = Y2Title & " " & AddParen(GetCustomDisplayUnit(LinkedParameter.YUnitFamily, LinkedParameter.YUnits))
          End If
        Next

      Next

    End If

    Return Tuple.Create(Title, XTitle, YTitle, Y2Title)

  End Function

#End Region

#End Region

End Module
