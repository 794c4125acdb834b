''' <summary>
''' The members of the system, solution, transient, preference, parameter and output data and
''' of the workspace groups that the solver, the output and the graphs use.
''' </summary>
Partial Friend Module ComponentDataStructure

    Partial Friend Class SystemDataStruct

        ''' <summary>Codes of VariableProperties.</summary>
        Friend Enum GlobalEnum
            PROPERTIES_CONSTANT = 0
            PROPERTIES_VARIABLE = 1
        End Enum

        ''' <summary>Gravity as a multiple of standard gravity (1 on earth).</summary>
        Friend Gravity As Single = 1.0F
        ''' <summary>Reynolds numbers below which flow is laminar and above which it is turbulent.</summary>
        Friend ReTransLam As Single = 2300.0F
        Friend ReTransTurb As Single = 4000.0F
        ''' <summary>Fittings' K method (ComponentData.ATKFMethodEnum); set at the first run when undefined.</summary>
        Friend ATKFMethod As Integer
        Friend UseATKFInTurbulent As Boolean
        ''' <summary>How the ambient pressure varies with elevation (AmbientPressureVariationEnum) and its table.</summary>
        Friend AmbientPressureVariation As Integer = AmbientPressureVariationEnum.ConstantPressure
        Friend AmbientPressureTable As New RawDataSet
        ''' <summary>Ambient pressure as entered (PAmbientPSIA holds it in psia), and the air density below zero elevation.</summary>
        Friend AmbientPressure As Single = 14.696F
        Friend AmbientPressureUnits As String = "psia"
        Friend AmbientPressSubZeroDensity As Single = 0.0765F
        Friend AmbientPressSubZeroDensityUnits As String = "lbm/ft3"

        ''' <summary>The sub-zero elevation density in lbm/ft3.</summary>
        Friend ReadOnly Property AmbientPressSubZeroDenity_Lbm_p_ft3 As Single
            Get
                Return AmbientPressSubZeroDensity * Convert_To_lbm_ft3(AmbientPressSubZeroDensityUnits)
            End Get
        End Property
        Friend FractionUnitsType As Integer
        Friend InterpolationAccuracy As Integer
        ''' <summary>Bit set of the corrections for non-Newtonian K (by bit), the method, and the junctions they apply to.</summary>
        Friend KCorrectForNonnewtonian As Integer
        Friend KCorrectForNonnewtonianApplied As Boolean
        Friend KCorrectForNonnewtonianJctsUsed As Integer
        Friend KCorrectForNonnewtonianMethod As Integer
        Friend SlurryCalcMethod As Integer
        Friend SlurryType As Integer
        ''' <summary>The system viscosity model (Newtonian unless a non-Newtonian model is chosen).</summary>
        Friend ViscosityData As New clsViscosityModel

    End Class

End Module

Partial Friend Class SolutionData_Cls
    ''' <summary>Temperature/enthalpy tolerance: type 0 relative, 1 absolute; with its units.</summary>
    Friend TemperatureEnthalpyType As Integer
    Friend AbsTemperatureEnthalpy As Single = 0.0001F
    Friend RelTemperatureEnthalpy As Single = 0.0001F
    Friend TemperatureEnthalpyUnits As String = "deg. R"
    ''' <summary>Pressure and temperature limits of the run (below -9999 none).</summary>
    Friend MaxPressureLimit As Single = -99999.0F
    Friend MinPressureLimit As Single = -99999.0F
    Friend MaxMinPressureLimitUnits As String = "psia"
    Friend MaxTemperatureLimit As Single = -99999.0F
    Friend MinTemperatureLimit As Single = -99999.0F
    Friend MaxMinTemperatureLimitUnits As String = "deg. F"
    Friend MaxIterBetweenFlowChangeLowering As Integer = 1000
    Friend UseAutoRelaxWhenFixed As Boolean
    Friend UseExhaustivePressureTolerance As Boolean
    ''' <summary>Multiplier on the settling velocity for the initial flow guess of slurries.</summary>
    Friend VsmMultiplier As Single = 2.0F
    Friend NumHEXThermSections As Integer = 10
End Class

Partial Friend Class TransientControl_Cls
    Friend StopTimeSeconds As Single
    ''' <summary>Time step as entered and in seconds; TotalTimeSteps of the run; output every Frequency steps.</summary>
    Friend TimeStep As Single = 1.0F
    Friend TimeStepUnits As String = "seconds"
    Friend TimeStepSeconds As Single = 1.0F
    Friend TotalTimeSteps As Integer
    Friend Frequency As Integer = 1
    Friend TimeUnits As String = "seconds"
    Friend MaxIterations As Integer = 100
    Friend RelativeTolerance As Single = 0.0001F
    Friend AbsoluteTolerance As Single = 0.001F
    Friend AbsoluteToleranceUnits As String = "feet"
    Friend AbsoluteToleranceFt As Single
End Class

Partial Friend Class GeneralPref_Cls
    ''' <summary>True: transient data tables are extrapolated beyond their last point.</summary>
    Friend ExtrapolateData As Boolean
End Class

Partial Friend Class ParameterData_Cls
    ''' <summary>The unit families of PreferredUnits.</summary>
    Friend Enum UnitType
        LENGTH = 0
        PRESSURE = 6
        TEMP = 7
        DENSITY = 8
        TIME = 24
    End Enum
    ''' <summary>0 engineering (US) units, 1 metric.</summary>
    Friend UnitSystem As Integer
End Class

Partial Friend Class OutputData_Cls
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

Partial Friend Class Group_Cls

    ''' <summary>Numbers (tags) of the group's pipes and junctions, 1-based; SetObjectIndices finds their indexes.</summary>
    Private mvarPipeTags As New List(Of Integer) From {0}
    Private mvarJctTags As New List(Of Integer) From {0}
    Private mvarPipeIndexes As New List(Of Integer) From {0}
    Private mvarJctIndexes As New List(Of Integer) From {0}
    ''' <summary>Names of the groups inside this one.</summary>
    Friend SubGroups As New List(Of String)

    Friend Sub AddPipeTag(ByVal Tag As Integer)
        If Not mvarPipeTags.Contains(Tag) Then mvarPipeTags.Add(Tag) : mvarPipeIndexes.Add(0)
    End Sub

    Friend Sub AddJctTag(ByVal Tag As Integer)
        If Not mvarJctTags.Contains(Tag) Then mvarJctTags.Add(Tag) : mvarJctIndexes.Add(0)
    End Sub

    Friend Function NumPipes() As Integer
        Return mvarPipeTags.Count - 1
    End Function

    Friend Function NumJcts() As Integer
        Return mvarJctTags.Count - 1
    End Function

    Friend ReadOnly Property NumSubGroups As Integer
        Get
            Return SubGroups.Count
        End Get
    End Property

    Friend ReadOnly Property PipeTag(ByVal Index As Integer) As Integer
        Get
            Return mvarPipeTags(Index)
        End Get
    End Property

    Friend ReadOnly Property JctTag(ByVal Index As Integer) As Integer
        Get
            Return mvarJctTags(Index)
        End Get
    End Property

    ''' <summary>Index in PipeObj of the group's pipe Index (0 when the pipe no longer exists).</summary>
    Friend ReadOnly Property PipeIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarPipeIndexes(Index)
        End Get
    End Property

    Friend ReadOnly Property JctIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarJctIndexes(Index)
        End Get
    End Property

    Friend Function IsPipeInGroup(ByVal Tag As Integer) As Boolean
        Return mvarPipeTags.IndexOf(Tag, 1) > 0
    End Function

    Friend Function IsJctInGroup(ByVal Tag As Integer) As Boolean
        Return mvarJctTags.IndexOf(Tag, 1) > 0
    End Function

    ''' <summary>Finds the index in PipeObj / JctObj of every pipe and junction of the group from its tag.</summary>
    Friend Sub SetObjectIndices()
        For k As Integer = 1 To NumPipes()
            mvarPipeIndexes(k) = 0
            For i As Integer = 1 To MaxPipeIndex
                If PipeObj(i).Number = mvarPipeTags(k) Then mvarPipeIndexes(k) = i : Exit For
            Next
        Next
        For k As Integer = 1 To NumJcts()
            mvarJctIndexes(k) = 0
            For j As Integer = 1 To MaxJctIndex
                If JctObj(j).Number = mvarJctTags(k) Then mvarJctIndexes(k) = j : Exit For
            Next
        Next
    End Sub

End Class

Partial Friend Class GroupManager

    ''' <summary>The index of the group named GroupName (case ignored) and, when GroupType is given (not -1), of that Group_Cls.grouptypeEnum type; 0 when there is none.</summary>
    Friend Function GetGroupNameIndex(ByVal GroupName As String, Optional ByVal GroupType As Integer = -1) As Integer
        For i As Integer = 1 To NumGroups
            If GroupType >= 0 AndAlso Item(i).GroupType <> GroupType Then Continue For
            If String.Equals(Item(i).GroupName.Trim, GroupName.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>SetObjectIndices of every group.</summary>
    Friend Sub SetObjectIndices()
        For i As Integer = 1 To NumGroups
            Item(i).SetObjectIndices()
        Next
    End Sub

End Class
