''' <summary>
''' The model's parameter settings (ComponentData.ParameterData): the preferred units by unit
''' family and the defaults new junctions take.
''' </summary>
Friend Class ParameterData_Cls

    ''' <summary>Preferred display units by unit family (eUnitType): each family's US default ("None" for a family without units), then the ones set below.</summary>
    Friend PreferredUnits(49) As String
    ''' <summary>-1: tank pipe connections are entered as elevations rather than depths.</summary>
    Friend TankDefaultUseElevation As Integer
    ''' <summary>Default pressure type of new junctions: 0 head, 1 pressure.</summary>
    Friend PressureType As Integer = 1
    ''' <summary>Default flow type of new junctions: 0 volumetric, 1 mass.</summary>
    Friend FlowType As Integer

    Sub New()
        For i As Integer = 0 To PreferredUnits.GetUpperBound(0)
            PreferredUnits(i) = If(GetDefaultUnits(i, 1, False) = "", "None", GetDefaultUnits(i, 1, False))
        Next
        PreferredUnits(0) = "feet"
        PreferredUnits(6) = "psia"
        PreferredUnits(7) = "deg. F"
        PreferredUnits(8) = "lbm/ft3"
        PreferredUnits(24) = "seconds"
    End Sub

    ''' <summary>True: the spec windows highlight the inputs a junction or pipe still needs (F2 toggles).</summary>
    Friend Highlight As Boolean

    ''' <summary>
    ''' How a new junction's elevation is offered: 2 (numericStatusEnum.numericStatusReenter) offers
    ''' the last elevation entered (LastElevation, LastElevationUnits).
    ''' </summary>
    Friend ElevationSpecified As Integer = 2
    Friend LastElevation As Single
    Friend LastElevationUnits As String = "None"

    ''' <summary>Largest number of data points the model's tables (the spec windows' grids) hold.</summary>
    Friend MaxDataPointsInTablesThisModel As Integer = 50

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
