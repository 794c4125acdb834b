''' <summary>The fluid's viscosity model (SystemData.ViscosityData, Pipe_Cls.ViscosityData).</summary>
Partial Friend Class clsViscosityModel

    Private mvarConstantUnits(10) As String

    ''' <summary>Units of ViscosityConstant(Index) ("" when the constant has none, e.g. n).</summary>
    Friend Property ViscosityConstantUnits(ByVal Index As Integer) As String
        Get
            If mvarConstantUnits(Index) Is Nothing Then Return ""
            Return mvarConstantUnits(Index)
        End Get
        Set(ByVal Value As String)
            mvarConstantUnits(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The non-Newtonian constants in solver units, from ViscosityConstant(1 to 3) by the model
    ''' (adh): Bingham plastic the plastic viscosity (slot 1) and yield stress (slot 2); power law
    ''' K (slot 1, a viscosity unit with sec^n for sec) and n (slot 2); Herschel-Bulkley K, n and
    ''' the yield stress (slot 3, its units in slot 2). Viscosities and K in lbm/(ft·sec^(2−n)),
    ''' stresses in lbm/(ft·sec²) (psi × 144 × 32.174).
    ''' </summary>
    Friend Sub SetSolverValues()
        Dim KFactor As Double = Convert_To_lbm_p_sec_ft(ViscosityConstantUnits(1).Replace("^n", ""))
        Select Case adh
            Case ViscosityIndexEnum.BINGHAM_PLASTIC
                RcBinghamSolver = ViscosityConstant(1) * KFactor
                SyBinghamSolver = ViscosityConstant(2) * Convert_To_psid(ViscosityConstantUnits(2)) * 144.0# * 32.174
            Case ViscosityIndexEnum.POWER_LAW
                KPowerLawSolver = ViscosityConstant(1) * KFactor
                nPowerLawSolver = ViscosityConstant(2)
            Case ViscosityIndexEnum.HERSCHEL_BULKHEY
                KHerschelBulkleySolver = ViscosityConstant(1) * KFactor
                nHerschelBulkleySolver = ViscosityConstant(2)
                SyHerschelBulkleySolver = ViscosityConstant(3) * Convert_To_psid(ViscosityConstantUnits(2)) * 144.0# * 32.174
        End Select
    End Sub

    ''' <summary>Name of viscosity model Index (ViscosityMethodEnum code); "" for a code with no model.</summary>
    Friend Function GetViscText(ByVal Index As Integer) As String
        Select Case Index
            Case ViscosityMethodEnum.vmNone : Return "Newtonian"
            Case ViscosityMethodEnum.vmDuffy : Return "Duffy (Pulp and Paper Stock)"
            Case ViscosityMethodEnum.vmBrazilHydrotransport : Return "Brecht and Heller (Pulp and Paper Stock)"
            Case ViscosityMethodEnum.vmPowerModel : Return "Power Law"
            Case ViscosityMethodEnum.vmBinghamPlastic : Return "Bingham Plastic"
            Case ViscosityMethodEnum.vmArbitraryFixed : Return "Arbitrary Fixed"
            Case ViscosityMethodEnum.vmSlurryDarbyChhabra : Return "Slurry (Darby and Chhabra)"
            Case ViscosityMethodEnum.vmHerschelBulkley : Return "Herschel-Bulkley"
            Case ViscosityMethodEnum.vmWaterAir : Return "Water and Air"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>Label of pulp stock PulpType of the Duffy data (the stock number; the stock names are not in this program's data).</summary>
    Friend Function StockTextDuffy(ByVal PulpType As Integer) As String
        Return "Duffy Stock " & CStr(PulpType)
    End Function

    ''' <summary>Label of pulp stock PulpType of the Brecht and Heller data.</summary>
    Friend Function StockTextBH(ByVal PulpType As Integer) As String
        Return "Brecht and Heller Stock " & CStr(PulpType)
    End Function

    ''' <summary>The pulp (stock) models among the viscosity models.</summary>
    Friend Enum PipeModel
        Newtonian = 0
        DuffyHendricks = 4
        BrechtHeller = 6
    End Enum
    ''' <summary>The model (ViscosityIndexEnum), 0 Newtonian.</summary>
    Friend adh As Integer = ViscosityIndexEnum.NEWTONIAN
    Friend ViscosityModel As Integer
    Friend ViscosityMethod As Integer
    Friend PulpType As Integer
    Friend C1 As Single
    Friend C2 As Single
    Friend NonNewtNum As Single
    Friend KPowerLawSolver, nPowerLawSolver As Double
    Friend KHerschelBulkleySolver, nHerschelBulkleySolver, SyHerschelBulkleySolver As Double
    Friend SyBinghamSolver, RcBinghamSolver As Double
    Private mvarConstants(10) As Single
    Friend Property ViscosityConstant(ByVal Index As Integer) As Single
        Get
            Return mvarConstants(Index)
        End Get
        Set(ByVal Value As Single)
            mvarConstants(Index) = Value
        End Set
    End Property

End Class
