' Computes a slurry pipe's pressure drop in psid by the Wasp method and fills the pipe object's
' slurry output fields. WaspMethod_PipeDP walks the pipe's length segments. In each segment it
' picks a viscosity model, computes per-band settling velocities, and repeats until the
' band-weighted sum of those velocities settles. It then adds a homogeneous friction gradient to a
' heterogeneous gradient chosen by method, and converts the total to psid over the segment length.
' After the loop it picks a critical deposition velocity routine and writes the results into
' PipeObj. The helpers share no state and take index-aligned band lists, since Zip pairs entries
' by position and drops any excess.
Option Strict Off
Option Explicit On

Imports System.Math
Imports FathomGlobal
Imports Units_Mod

Partial Module Solver3

    '********************************************************************************************
    'Wasp Method
    '********************************************************************************************


#Region "Wasp Method"

    ''' <summary>
    ''' Returns the pressure drop summed over all length segments in psid. mdot arrives in lbm/s and
    ''' Cv as a volume fraction; densities are in kg/m3, viscosities in Pa·s and particle diameters
    ''' in micrometres. The function also writes SLROutput fields of PipeObj(pipeIndex), several of
    ''' them from the last segment only.
    ''' </summary>
    Private Function WaspMethod_PipeDP(ByVal pipeIndex As Integer, ByVal mdot As Double, ByVal Cv As Double, ByVal CarrierFluidDensity_kgm3 As Double, _
                                       ByVal CarrierFluidViscosity_Pas As Double, ByVal SolidDensity_kgm3 As Double, ByVal HomogeneousSlurryYieldStress_Pa As Double, _
                                       ByVal ApparentSlurryViscosity_Pas As Double, ByVal SolidDistributionDiameter_micrometer As List(Of Double), _
                                       ByVal SolidDistributionBandDecimal As List(Of Double), _
                                       ByVal ModifiedSlurryViscosityCalculation As Fluid_Mod.WaspViscType, ByVal UseHanksFriction As Boolean, _
                                       ByVal SedimentationVelocityCalculation As Fluid_Mod.WaspSedimentationVelocityModel, _
                                       ByVal HeterogeneousCalculationMethod As Fluid_Mod.WaspGradientCalcMethod) As Double

        '**************************************************************
        'This calculates the pressure drop of a slurry using the Wasp Method
        'Need additional inputs for multidiameter pipes - set to solver diameter for now
        '**************************************************************


        'INITIALIZE VARIABLES AND ARRAYS
        Dim IterateC1 As Boolean
        Dim F As Double
        Dim Vm As Double
        Dim fm As Double
        ' Convergence limit for the per-segment loop, compared against the gap between the current
        ' concentration and the new band-weighted sum.
        Dim Concentration_Tolerance As Double = 0.00001
        Dim IterationCounter As Integer

        Dim ParticleSizeNumber As Double
        Dim SedimentationVelocity_LiuZhong As Double
        Dim SedimentationVelocity_RubyZanke As Double
        Dim SedimentationVelocities As New List(Of Double)
        Dim SedimentationVelocities_Solid As New List(Of Double)
        Dim OmegaComponentGradients As New List(Of Double)
        Dim ModifiedSlurryViscosity As Double
        ' Declared Object, so with Option Strict Off each arithmetic use and each pass to a Double
        ' parameter converts the boxed value at run time.
        Dim ModifiedSlurryDensity As Object
        Dim [Rem] As Double
        Dim DarcyFriction As Double
        Dim DarcyFriction_SedimentCoefficient As Double
        Dim IterationCd As Double = 0.36
        Dim IterationCsv As Double = 1.0
        Dim Distribution_Velocities As New List(Of Double)
        Dim Distribution_HomogeneousGradients As New List(Of Double)
        Dim Distribution_HeterogeneousGradients As New List(Of Double)
        Dim GradientComponent As New List(Of Double)
        Dim CalculatedVelocities As New List(Of Double)
        Dim CriticalDepositionVelocity As Double

        Dim SolidsDensity As Double = SolidDensity_kgm3
        Dim ModifiedFluidViscosity As Double
        Dim ModifiedSlurryDensity_kgm3 As Double
        Dim ModifiedHomogeneousSlurryYieldStress As Double
        Dim ModifiedMdot As Double
        Dim ModifiedVm As Double
        Dim ModifiedESG As Double
        Dim Ss As Double
        Dim SedimentationVelocities_stokes As Double
        Dim InvertedBandWeight As Double
        Dim ModifiedFluidYieldStress As Double
        Dim ModifiedCv As Double
        Dim TestCalculatedGradientHomogeneous As Double
        Dim TestCalculatedGradientHeterogeneous As Double


        ' Holds the integer value of the heterogeneous method enum; the critical-velocity
        ' selection after the segment loop switches on 0, 1 and 2 rather than on named members.
        Dim FeiXiangjun_XValue As Integer = HeterogeneousCalculationMethod

        ' The area and the foot diameter come from the solver-reduced diameter, IDMeters is read
        ' without a diameter mode, and roughness comes from diaSolver; the metre diameter feeds
        ' Reynolds numbers and gradients, the foot diameter only the Darcy-Weisbach call.
        Dim PipeArea As Double = PipeObj(pipeIndex).Area(diaChangeEnum.diaSolverReduced) / 10.7639111056
        Dim PipeDiameter As Double = PipeObj(pipeIndex).IDMeters
        Dim PipeDiameter_Ft As Double = PipeObj(pipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
        ' Roughness is paired with the foot diameter in the friction call, and is converted from
        ' feet to metres before it reaches the Wasp-Durand routine.
        Dim PipeEpsilon As Double = PipeObj(pipeIndex).eps(diaChangeEnum.diaSolver)


        Dim VelocityMaxAllowable_WaspSpecification As Double = 5
        Dim VelocityMinAllowable_WaspSpecification As Double = 2

        Dim VelocityMax As Double = 8.0
        Dim ArrivalVelocity_Vx As Double = 8.0
        Dim SlurryProductVelocity_Vy As Double

        ' Converted from lbm/s to kg/s so it matches the kg/m3 densities.
        Dim MassFlowRate As Double = mdot * Units_Mod.Convert_from_lbm_s("kg/sec")

        ' Mixture density at the input Cv. Example: solids 2650, carrier 1000 and Cv 0.2 give 530
        ' + 800 = 1330 kg/m3.
        Dim OverallCarrierFluidDensity = SolidsDensity * Cv + (1 - Cv) * CarrierFluidDensity_kgm3

        Dim OverallSolidsVelocity As Double
        Dim CalculatedGradientHomogeneous As Double
        Dim CalculatedGradientHeterogeneous As Double


        ' Mean mixture velocity, fixed for every segment and every iteration. Example: 26.6 kg/s
        ' through 0.01 m² at 1330 kg/m3 gives 2 m/s.
        OverallSolidsVelocity = MassFlowRate / (OverallCarrierFluidDensity * PipeArea)

        WaspMethod_PipeDP = 0.0 'Initialize return value


        Dim CountLength As Integer
        Dim LengthAdjust As Double
        Dim LengthIncrement As Double
        Dim HeterogeneousPressureLoss As Double
        Dim HomogeneousPressureLoss As Double
        Dim PressureLoss As Double

        ' Accumulates each segment's homogeneous gradient weighted by its share of the total pipe
        ' length; when segment lengths add up to LengthTotalMeters this is a length-weighted mean.
        Dim AreaWeightedSolidConcentration As Double = 0.0

        'Loop through each reduced pipe
        Dim NumLength As Integer = PipeObj(pipeIndex).NumLengthSegments
        ' Segments are indexed from 1. With zero segments the loop is skipped, the result stays 0,
        ' and PressureLoss and the settling-velocity lists keep their initial zero or empty values
        ' for the outputs below.
        For CountLength = 1 To NumLength

            ' BEGIN ITERATION FOR CONCENTRATION IN EACH SEGMENT
            ModifiedCv = Cv
            ' Each segment restarts the iteration from the input Cv, so no segment inherits
            ' another's converged value.
            IterateC1 = True
            ' The segment length is converted from feet to metres for the pascal conversion below.
            LengthIncrement = PipeObj(pipeIndex).LengthSegmentLengthFeet(CountLength) * Units_Mod.Convert_From_Feet("meters")
            CalculatedGradientHomogeneous = 0.0 'Initialize for a segment that doesn't need to be iterated

            IterationCounter = 0

            ' Each pass recomputes viscosity, density, settling velocities and friction from
            ' ModifiedCv. It then replaces ModifiedCv with the band-weighted settling-velocity sum
            ' until two successive values agree.
            Do While IterateC1 = True

                ' Both FeiXiangjun types share one routine that receives the type to pick its
                ' constant. Any type other than those two and Thomas uses the apparent viscosity
                ' unchanged, which then does not vary with ModifiedCv.
                Select Case ModifiedSlurryViscosityCalculation

                    Case Fluid_Mod.WaspViscType.FeiXiangjunCoal, Fluid_Mod.WaspViscType.FeiXiangjunMineral

                        ModifiedSlurryViscosity = ModifiedSlurryViscosity_FeiXiangjun(ModifiedCv, CarrierFluidViscosity_Pas, ModifiedSlurryViscosityCalculation, SolidDistributionBandDecimal, SolidDistributionDiameter_micrometer)
                    Case Fluid_Mod.WaspViscType.Thomas
                        ModifiedSlurryViscosity = ModifiedSlurryViscosity_Thomas(ModifiedCv, CarrierFluidViscosity_Pas)
                    Case Else
                        ModifiedSlurryViscosity = ApparentSlurryViscosity_Pas
                End Select


                ModifiedSlurryDensity = ModifiedCv * SolidDensity_kgm3 + (1.0 - ModifiedCv) * CarrierFluidDensity_kgm3

                ' If the model is neither LiuDezhong nor RubyZanke, SedimentationVelocities keeps
                ' its previous list. For the first segment that list is empty, which makes every
                ' sum below zero.
                Select Case SedimentationVelocityCalculation
                    Case Fluid_Mod.WaspSedimentationVelocityModel.LiuDezhong
                        SedimentationVelocities = CalculateSedimentationVelocities_LiuDezhong(ModifiedSlurryViscosity, ModifiedSlurryDensity, SolidDensity_kgm3, SolidDistributionDiameter_micrometer)
                    Case Fluid_Mod.WaspSedimentationVelocityModel.RubyZanke
                        SedimentationVelocities = CalculateSedimentationVelocities_RubyZanke(ModifiedSlurryViscosity, ModifiedSlurryDensity, SolidDensity_kgm3, SolidDistributionDiameter_micrometer)
                End Select

                ' Mixture Reynolds number from the current density and viscosity. Example: 1330
                ' kg/m3, 2 m/s, 0.2 m and 0.002 Pa·s give 266000.
                [Rem] = (ModifiedSlurryDensity * OverallSolidsVelocity * PipeDiameter) / ModifiedSlurryViscosity

                ' The Hanks-Bingham path takes the input yield stress as given, not a value scaled
                ' with ModifiedCv.
                If UseHanksFriction Then
                    DarcyFriction = f_HanksBingham(HomogeneousSlurryYieldStress_Pa, ModifiedSlurryDensity, PipeDiameter, ModifiedSlurryViscosity, [Rem])
                Else
                    DarcyFriction = SolveMod.f_darcy_weisbach([Rem], PipeEpsilon, PipeDiameter_Ft)
                End If

                ' Velocity times the square root of f/8. Example: 2 m/s with f 0.02 gives 2 × 0.05
                ' = 0.1 m/s.
                DarcyFriction_SedimentCoefficient = OverallSolidsVelocity * Pow((DarcyFriction / 8), 0.5)

                ' Select with an identity lambda followed by ToList builds a separate list holding
                ' the same settling velocities.
                Distribution_Velocities = SedimentationVelocities.Select(Function(SedimentationVelocity) SedimentationVelocity).ToList
                ' Zip pairs entries by position and stops at the shorter list. Example: bands 0.6
                ' and 0.4 with velocities 0.01 and 0.02 m/s give 0.006 and 0.008, summing to
                ' 0.014.
                GradientComponent = Distribution_Velocities.Zip(SolidDistributionBandDecimal, Function(SedimentationVelocity, PipeBandDecimal) SedimentationVelocity * PipeBandDecimal).ToList

                ' Built by the same expression as GradientComponent, so both lists, and the two
                ' sums that follow, hold identical values.
                Distribution_HomogeneousGradients = Distribution_Velocities.Zip(SolidDistributionBandDecimal, Function(SedimentationVelocity, PipeBandDecimal) SedimentationVelocity * PipeBandDecimal).ToList

                TestCalculatedGradientHomogeneous = GradientComponent.Select(Function(HomogeneousGradient) HomogeneousGradient).Sum
                TestCalculatedGradientHeterogeneous = Distribution_HomogeneousGradients.Select(Function(HeterogeneousGradient) HeterogeneousGradient).Sum


                'Homogeneous But Non static Distribution
                If Abs(ModifiedCv - TestCalculatedGradientHomogeneous) < Concentration_Tolerance Or IterationCounter > 100 Then

                    IterateC1 = False
                Else
                    ModifiedCv = TestCalculatedGradientHomogeneous
                End If
                IterationCounter = IterationCounter + 1
            Loop

            ' Density is rebuilt from the final sum, while viscosity stays at the value computed
            ' from ModifiedCv in the last pass. Example: a sum of 0.014 with 2650 and 1000 kg/m3
            ' gives 37.1 + 986 = 1023.1 kg/m3.
            ModifiedSlurryDensity = (SolidDensity_kgm3 * TestCalculatedGradientHomogeneous + (1.0 - TestCalculatedGradientHomogeneous) * CarrierFluidDensity_kgm3)

            [Rem] = (ModifiedSlurryDensity * OverallSolidsVelocity * PipeDiameter) / ModifiedSlurryViscosity

            If UseHanksFriction Then
                DarcyFriction = f_HanksBingham(HomogeneousSlurryYieldStress_Pa, ModifiedSlurryDensity, PipeDiameter, ModifiedSlurryViscosity, [Rem])
            Else
                DarcyFriction = SolveMod.f_darcy_weisbach([Rem], PipeEpsilon, PipeDiameter_Ft)
            End If

            ' Homogeneous head gradient scaled by the mixture-to-carrier density ratio. Example: f
            ' 0.02, 2 m/s, a ratio of 1.2 and a 0.2 m diameter give 0.02 × 4 × 1.2 ÷ 3.924 ≈
            ' 0.0245 m/m.
            HomogeneousPressureLoss = DarcyFriction * Pow(OverallSolidsVelocity, 2.0) * (ModifiedSlurryDensity / CarrierFluidDensity_kgm3) / (19.62 * PipeDiameter)

            ' If the method matches none of the three cases, HeterogeneousPressureLoss keeps the
            ' previous segment's value, or zero on the first segment.
            Select Case HeterogeneousCalculationMethod
                Case Fluid_Mod.WaspGradientCalcMethod.WaspDurand
                    ' The two gradient lists passed here carry equal sums. The strict "greater
                    ' than" test inside the routine therefore fails, and the 82.0 coefficient is
                    ' used.
                    HeterogeneousPressureLoss = CalculateHeterogeneousDP_WaspDurand(SolidDistributionDiameter_micrometer, SolidDistributionBandDecimal, _
                             GradientComponent, Distribution_HomogeneousGradients, SedimentationVelocities, SolidDensity_kgm3, _
                             CarrierFluidDensity_kgm3, CarrierFluidViscosity_Pas, OverallSolidsVelocity, PipeDiameter, PipeEpsilon * Units_Mod.Convert_From_Feet("meters"))
                Case Fluid_Mod.WaspGradientCalcMethod.LiuDezhong
                    ' Passes band × velocity as the heterogeneous gradients and the bare settling
                    ' velocities as the concentration gradient, so the Liu factor is built from
                    ' the band-weighted velocity sum.
                    HeterogeneousPressureLoss = CalculateHeterogeneousDP_LiuDezhong(Distribution_HomogeneousGradients, SedimentationVelocities, SolidDistributionBandDecimal, _
                                                                                    Distribution_Velocities, SolidDensity_kgm3, OverallSolidsVelocity, _
                                                                                    ModifiedSlurryDensity)
                Case Fluid_Mod.WaspGradientCalcMethod.FeiXiangjun
                    ' Uses the input Cv rather than the iterated concentration, and the carrier
                    ' density in the solids ratio.
                    HeterogeneousPressureLoss = CalculateHeterogeneousDP_FeiXiangjun(SolidDistributionBandDecimal, SedimentationVelocities, OverallSolidsVelocity, _
                                                                                     Cv, SolidDensity_kgm3, CarrierFluidDensity_kgm3)
            End Select

            ' After the loop, PressureLoss holds only the last segment's total gradient, and that
            ' is the value the outputs below record.
            PressureLoss = HomogeneousPressureLoss + HeterogeneousPressureLoss
            ' Head gradient times length times g times the carrier-fluid density gives pascals,
            ' which are then converted to psid. Example: 0.0542 m/m over 10 m in water is 0.0542 ×
            ' 10 × 9.81 × 998.23 ≈ 5308 Pa ≈ 0.77 psi.
            CalculatedGradientHomogeneous = PressureLoss * LengthIncrement * 9.81 * CarrierFluidDensity_kgm3 * Units_Mod.Convert_To_psid("Pascals")
            ' Only the homogeneous part enters this weighted total; the heterogeneous part is left
            ' out of it.
            AreaWeightedSolidConcentration = AreaWeightedSolidConcentration + HomogeneousPressureLoss * (LengthIncrement / PipeObj(pipeIndex).LengthTotalMeters)
            ' Segment results in psid are added up, so at equal gradients the result grows in
            ' proportion to pipe length.
            WaspMethod_PipeDP = WaspMethod_PipeDP + CalculatedGradientHomogeneous
        Next CountLength

        ' The velocities, density and friction passed to these routines come from the last
        ' segment's final pass. Any value outside 0 to 2 uses the nomograph with SLROutput_Ss read
        ' from the pipe object.
        Select Case FeiXiangjun_XValue
            Case 0
                CriticalDepositionVelocity = CalculateCriticalVelocity_WaspDurand(SolidDistributionBandDecimal, SolidDistributionDiameter_micrometer, PipeDiameter, _
                                                                                  SolidsDensity, OverallCarrierFluidDensity, Cv)
            Case 1
                ' Distribution_Velocities goes in as the concentration gradient, so the exponent
                ' inside the routine comes from the band-weighted velocity sum.
                CriticalDepositionVelocity = CalculateCriticalVelocity_LiuDezhong(SolidDistributionBandDecimal, SedimentationVelocities, Distribution_Velocities, SolidDistributionDiameter_micrometer, _
                                                                                  CarrierFluidDensity_kgm3, CarrierFluidViscosity_Pas, PipeDiameter, _
                                                                                  SolidDensity_kgm3, ModifiedSlurryDensity, Cv)
            Case 2
                ' DarcyFriction here is the mixture friction factor from the last segment.
                CriticalDepositionVelocity = CalculateCriticalVelocity_FeiXiangjun(SolidDistributionBandDecimal, SolidDistributionDiameter_micrometer, DarcyFriction, _
                                                                                   PipeDiameter, SolidDensity_kgm3, OverallCarrierFluidDensity, Cv)
            Case Else
                CriticalDepositionVelocity = CalculateCriticalVelocity_Nomograph(SolidDistributionDiameter_micrometer, PipeDiameter, PipeObj(pipeIndex).SLROutput_Ss)
        End Select

        ' These fields are rewritten on every call, replacing any earlier results for this pipe.
        With PipeObj(pipeIndex)

            .SLROutput_if = AreaWeightedSolidConcentration
            .SLROutput_im = PressureLoss
            ' A zero SLROutput_Sm, or equal Sm and Sf in the next field, gives Infinity or NaN in
            ' Double arithmetic rather than an exception.
            .SLROutput_jm = PressureLoss / .SLROutput_Sm
            .SLROutput_imif_SmSf = (.SLROutput_im - .SLROutput_if) / (.SLROutput_Sm - .SLROutput_Sf)
            .SLROutput_Vsm50 = CriticalDepositionVelocity
            ' Each of these three fields receives the result of its own call to
            ' GetSpecialOutputFlags(3, False).
            .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
            .SLROutput_V1 = GetSpecialOutputFlags(3, False)
            .SLROutput_V2 = GetSpecialOutputFlags(3, False)
            ' This is the mixture velocity derived from the mass flow and the mixture density at
            ' the input Cv.
            .SLROutput_Vm = OverallSolidsVelocity            'm/sec

        End With

    End Function

    ''' <summary>
    ''' Returns the Wasp-Durand coefficient times the carrier Darcy gradient times the sum over
    ''' bands of gradient × settling velocity ÷ (particle size × SolidDensity).
    ''' In the nested zips below, the inner lambda receives particle size and settling velocity,
    ''' whatever its parameter names say. A zero size or settling velocity makes a term Infinity.
    ''' </summary>
    Private Function CalculateHeterogeneousDP_WaspDurand(ByVal Distribution_ParticleSize As List(Of Double), _
      ByVal Distribution_BandDecimal As List(Of Double), ByVal Distribution_HomogeneousGradient As List(Of Double), _
      ByVal Distribution_HeterogeneousGradient As List(Of Double), ByVal Distribution_SettlingVelocity As List(Of Double), _
      ByVal SolidDensity As Double, ByVal CarrierFluidDensity As Double, ByVal CarrierFluidViscosity As Double, _
      ByVal PipeVelocity As Double, ByVal pipeDiameter As Double, ByVal pipeRoughness As Double) As Double


        '******************************************************************************
        'This calculates the heterogeneous pressure drop of flowing slurry based on sediment distribution sizes 
        '(See Summary Report).
        '******************************************************************************

        Dim [Rem] As Double
        Dim DarcyFriction As Double
        Dim pressuregradient As Double
        Dim HomogeneousGradient As Double, HeterogeneousGradient As Double
        Dim WaspGradientValues As Double

        ' These two sums decide which coefficient is used below.
        HomogeneousGradient = Distribution_HomogeneousGradient.Select(Function(DistributionHomogeneousGradient) DistributionHomogeneousGradient).Sum
        HeterogeneousGradient = Distribution_HeterogeneousGradient.Select(Function(DistributionHeterogeneousGradient) DistributionHeterogeneousGradient).Sum


        'Pressure Gradient
        [Rem] = CarrierFluidDensity * PipeVelocity * pipeDiameter / CarrierFluidViscosity
        ' The Reynolds number and friction here use carrier-fluid properties, with both roughness
        ' and diameter in metres.
        DarcyFriction = SolveMod.f_darcy_weisbach([Rem], pipeRoughness, pipeDiameter)
        ' Clear-carrier head gradient. Example: f 0.02, 2 m/s and 0.2 m give 0.08 ÷ 3.924 ≈ 0.0204
        ' m/m.
        pressuregradient = DarcyFriction * Pow(PipeVelocity, 2.0) / (19.62 * pipeDiameter)


        ' Ties go to 82.0 because the test is strictly greater.
        If HomogeneousGradient > HeterogeneousGradient Then
            WaspGradientValues = 150.0
        Else
            WaspGradientValues = 82.0
        End If

        'Group HeterogeneousGradient with Distribution_ParticleSize
        'using zip function
        'Create an extension method on the IEnumerable(OF T) 
        'interface to zip two sequences together
        'use it to apply a function to the pairs of numbers
        Dim WaspHeterogeneousValues = Distribution_HeterogeneousGradient.Zip( _
          Distribution_ParticleSize.Zip( _
          Distribution_SettlingVelocity, _
          Function(HeterogeneousPressure, SedimentationVelocity) (HeterogeneousPressure / SedimentationVelocity) * SolidDensity), _
          Function(HeterogeneousGradients, ParticleSizeSelection) HeterogeneousGradients / ParticleSizeSelection)

        'Heterogeneous Pressure Drop
        Return WaspGradientValues * pressuregradient * WaspHeterogeneousValues.Select(Function(HeterogeneousPressure) HeterogeneousPressure).Sum

    End Function

    ''' <summary>
    ''' Returns the Liu pressure gradient factor times the sum of gradient × settling velocity per
    ''' band. The main routine passes band × velocity as the gradients, so the sum is of band·v².
    ''' Example: bands 0.5 and 0.5 at 0.01 and 0.02 m/s give a sum of 0.00025.
    ''' </summary>
    Private Function CalculateHeterogeneousDP_LiuDezhong(ByVal Distribution_HeterogeneousGradient As List(Of Double), _
        ByVal Distribution_SettlingVelocity As List(Of Double), ByVal Distribution_BandDecimal As List(Of Double), _
        ByVal Distribution_ConcentrationGradient As List(Of Double), ByVal SolidDensity As Double, ByVal PipeVelocity As Double, _
        ByVal HomogeneousDensity As Double) As Double


        '*****************************************************************************
        'This calculates the heterogeneous pressure drop of flowing slurry based on sediment distribution sizes 
        '(See Summary Report).
        'This Method is the Liu Method
        '*****************************************************************************

        Dim SummationConcentrationBandDecimal As Double
        Dim PressureGradient As Double
        Dim SummationHeterogeneous As Double
        Dim OmegaComponent As Double

        ' With the main routine's arguments this is Σ band × settling velocity. Example: bands 0.5
        ' and 0.5 at 0.01 and 0.02 m/s give 0.015, so the factor is 15 × 0.015 + 1.2 = 1.425, and
        ' with the summary's 0.00025 the result is about 0.000356.
        SummationConcentrationBandDecimal = Distribution_ConcentrationGradient.Zip(
              Distribution_BandDecimal,
              Function(ConcentrationGradient, BandDecimal) ConcentrationGradient * BandDecimal).Select(
              Function(ConcentrationGradient) ConcentrationGradient).Sum(
              )


        'Pressure Gradient
        'Liu Method
        PressureGradient = 15.0 * SummationConcentrationBandDecimal + 1.2

        'Gradient Component
        SummationHeterogeneous = Distribution_HeterogeneousGradient.Zip(
            Distribution_SettlingVelocity.Select(
            Function(SettlingVelocityTerm) SettlingVelocityTerm),
            Function(HeterogeneousGradient, SettlingVelocityTerm) HeterogeneousGradient * SettlingVelocityTerm).Select(
            Function(HeterogeneousPressure) HeterogeneousPressure).Sum(
            )

        'Heterogeneous Sum based on Weighted Omega Values
        CalculateHeterogeneousDP_LiuDezhong = PressureGradient * SummationHeterogeneous
    End Function

    ''' <summary>
    ''' Returns 4.07 × Σ(band × settling velocity) × Cv × (solid/carrier density − 1) ÷ pipe
    ''' velocity. Example: a sum of 0.014, Cv 0.2, a density ratio of 2.65 and 2 m/s give about
    ''' 0.0094. A zero pipe velocity gives Infinity or NaN.
    ''' </summary>
    Private Function CalculateHeterogeneousDP_FeiXiangjun(ByVal Distribution_BandDecimal As List(Of Double), _
        ByVal Distribution_SettlingVelocity As List(Of Double), ByVal PipeVelocity As Double, _
        ByVal Cv As Double, ByVal SolidDensity As Double, ByVal CarrierFluidDensity As Double) As Double


        ' Inputs: vector of band weights, settling velocities, test velocity, concentration,
        '         density of solids & density of carrier fluid
        'Outputs: Heterogeneous contribution to the pressure drop gradient
        '*****************************************************************************
        'This calculates the heterogeneous pressure drop of flowing slurry based on sediment distribution sizes 
        '(See Summary Report).
        'This Method is the FeiXiangJun Method
        '*****************************************************************************

        Dim Summation_BooreSavitskiiEquation As Double
        Dim GradientSingleNumber As Double
        Dim SummationHeterogeneous As Double
        Dim BooreSavitskiiEquation As Double


        ' Zip pairs bands with velocities by position and drops any excess entries.
        SummationHeterogeneous = Distribution_BandDecimal.Zip(
            Distribution_SettlingVelocity, Function(BandDecimal, SettlingVelocity) BandDecimal * SettlingVelocity).Select(
            Function(SettlingVelocityTerm) SettlingVelocityTerm).Sum(
            )

        'Boore/Savitskii coefficient
        GradientSingleNumber = 4.07 * SummationHeterogeneous * Cv * ((SolidDensity / CarrierFluidDensity) - 1.0)
        BooreSavitskiiEquation = GradientSingleNumber / PipeVelocity

        CalculateHeterogeneousDP_FeiXiangjun = BooreSavitskiiEquation

    End Function

    ''' <summary>
    ''' Returns the carrier viscosity raised by a concentration factor. Its limit concentration
    ''' falls as a band-weighted inverse-diameter sum grows, and one of two formulas applies, chosen
    ''' by comparing Cv with a boundary concentration.
    ''' </summary>
    Private Function ModifiedSlurryViscosity_FeiXiangjun(ByVal Cv As Double, _
                                                         ByVal CarrierFluidViscosity As Double, _
                                                         ByVal FeiXiangjunType As Fluid_Mod.WaspViscType, _
                                                         ByVal Distribution_BandDecimal As List(Of Double), _
                                                         ByVal Distribution_ParticleSize As List(Of Double)) As Double


        '****************************************************************
        'This equation was taken from FeiXiangjun's solid-liquid two phase flow paper. The Viscosity depends upon solid type
        'Solid Volume concentration and Particle diameter. 
        '****************************************************************

        Dim InvertedBandWeightTotal As Double
        Dim ModifiedFluidViscosity As Double
        Dim FluidYieldBoundaryPoint As Double
        Dim YieldStressBoundaryCv As Double
        Dim ModifiedSlurryViscosity As Double

        Dim PFF As Double
        Dim CFactor As Single
        Dim Fpa As Double
        Dim B_WaspViscConstant As Double

        ' A type other than the two FeiXiangjun kinds leaves the constant at zero. That makes the
        ' boundary concentration zero and sends every positive Cv to the upper branch.
        If FeiXiangjunType = Fluid_Mod.WaspViscType.FeiXiangjunCoal Then
            B_WaspViscConstant = 1.87
        ElseIf FeiXiangjunType = Fluid_Mod.WaspViscType.FeiXiangjunMineral Then
            B_WaspViscConstant = 1.26
        End If

        ' Sizes arrive in micrometres and are divided by 1000 before inverting. Example: bands 0.6
        ' and 0.4 at 100 and 200 µm give 0.6 ÷ 0.1 + 0.4 ÷ 0.2 = 8. A zero diameter makes the sum
        ' Infinity.
        InvertedBandWeightTotal = Distribution_BandDecimal.Zip(
            Distribution_ParticleSize,
            Function(BandSize, ParticleDiameter) BandSize / (ParticleDiameter / 1000)).Select(
            Function(InvertedBandWeight) InvertedBandWeight
            ).Sum()

        'Fixed constants from nomograph plot
        Fpa = 0.92
        PFF = 0.2


        ' CFactor is Single, so the logarithm is narrowed to single precision here. Example:
        ' log10(8) ≈ 0.903.
        CFactor = CommonNumbers.log10(InvertedBandWeightTotal)

        'C factor variable depends upon particle diameter.
        'The graph provides the equation Cv* = 0.92 - 0.2 log (d)

        FluidYieldBoundaryPoint = Fpa - PFF * CFactor


        ' Continuing the example: 0.92 − 0.2 × 0.903 ≈ 0.739, and 0.739^3.2 ≈ 0.381, giving a
        ' boundary of about 0.48 for mineral and 0.71 for coal.
        YieldStressBoundaryCv = B_WaspViscConstant * Pow(FluidYieldBoundaryPoint, 3.2)

        ' Example: Cv 0.2 is below 0.48, so the lower branch gives μ × (1 − 0.2 ÷ 0.739)^−2 ≈ 1.88
        ' μ. When Cv reaches the boundary point the base becomes zero and the factor becomes
        ' Infinity.
        If Cv > YieldStressBoundaryCv Then
            'yield stress viscosity
            'Coefficient C to express the slurry thickening
            Dim CCoefficient = 1.0 + 2.0 * Pow(Cv / FluidYieldBoundaryPoint, 0.3) * Pow(1.0 - (Cv / FluidYieldBoundaryPoint), 4.0)

            ' C is at least 1 while Cv lies between 0 and the boundary point, so this branch
            ' raises the effective concentration before the −2.5 power is applied.
            ModifiedFluidViscosity = CarrierFluidViscosity * Pow(1.0 - ((CCoefficient * Cv) / FluidYieldBoundaryPoint), -2.5)

        Else
            'If Cv is less than the boundary concentration
            ModifiedFluidViscosity = CarrierFluidViscosity * Pow(1.0 - (Cv / FluidYieldBoundaryPoint), -2.0)
        End If

        ModifiedSlurryViscosity_FeiXiangjun = ModifiedFluidViscosity

    End Function

    Private Function ModifiedSlurryYieldStress_FeiXiangjun(ByVal B_Constant As Double, _
                                                           ByVal Cv As Double, _
                                                           ByVal BoundaryCv As Double, _
                                                           ByVal MaxCv As Double) As Double

        ' Example: Cv equal to BoundaryCv gives 0.098 × e^1.5 ≈ 0.439. A zero MaxCv gives Infinity
        ' or NaN.
        ModifiedSlurryYieldStress_FeiXiangjun = 0.098 * Math.Exp(B_Constant * (Cv - BoundaryCv) / MaxCv + 1.5)

    End Function

    ''' <summary>
    ''' Multiplies the carrier viscosity by 1 + 2.5Cv + 10.05Cv² + 0.00273e^(16.6Cv). Example: Cv
    ''' 0.2 gives 1 + 0.5 + 0.402 + 0.0755 ≈ 1.98. Cv 0 gives 1.00273, so even a zero concentration
    ''' leaves the result slightly above the carrier value.
    ''' </summary>
    Private Function ModifiedSlurryViscosity_Thomas(ByVal Cv As Double, ByVal CarrierFluidViscosity As Double) As Double


        Dim ModifiedSlurryViscosityThomas As Double

        'the equation below was derived by regression of experimental data
        'using the form fo a^ exp(bx) + cx^2 + dx + e.

        ModifiedSlurryViscosityThomas = CarrierFluidViscosity * (1.0 + (2.5 * Cv) + 10.05 * Pow(Cv, 2.0) + 0.00273 * Exp(16.6 * Cv))

        ModifiedSlurryViscosity_Thomas = ModifiedSlurryViscosityThomas

    End Function

    ''' <summary>
    ''' Returns one settling velocity per particle size, in input order. The mixture's μ/ρ sets a
    ''' length scale and a velocity scale. Each particle's radius over the length scale goes through
    ''' a closed-form drag relation, and the dimensionless result is multiplied by the velocity
    ''' scale and divided by 1000.
    ''' </summary>
    Private Function CalculateSedimentationVelocities_LiuDezhong(ByVal HomogeneousViscosity As Double, _
                                                                 ByVal HomogeneousDensity As Double, _
                                                                 ByVal SolidDensity As Double, _
                                                                 ByVal Distribution_ParticleSizes As List(Of Double)) As List(Of Double)

        '****************************************************************
        'This function calculates the sedimentation velocities based upon sediment size
        'This is used for the Wasp Method
        '****************************************************************

        Dim LengthScaleLiu As Double
        Dim VelocityScaleLiu As Double
        Dim ParticleSizeNumbers As List(Of Double)
        Dim DimensionlessVelocities As List(Of Double)

        ' If solid density does not exceed the mixture density, s − 1 is zero or negative. The
        ' cube roots below then yield zero, Infinity or NaN scales, and every velocity inherits
        ' that.
        ParticleSizeNumbers = New List(Of Double)
        DimensionlessVelocities = New List(Of Double)

        'Liu uses Newtonian viscosity assumption to calc mixture viscosity with solids
        LengthScaleLiu = Math.Pow(HomogeneousViscosity / HomogeneousDensity, 2.0 / 3.0) / Math.Pow(9.81 * (SolidDensity / HomogeneousDensity - 1.0), 1.0 / 3.0)

        'Step 1. Determine modified Stokes number from:
        'Modified Stokes number in paper: stk = V * d/v 
        'V = Sedimentation velocity, d = Particle Diameter, v = viscosity 

        'Velocity scale, (g(s-1)v)^1/3
        VelocityScaleLiu = Math.Pow(9.81 * (SolidDensity / HomogeneousDensity - 1.0) * (HomogeneousViscosity / HomogeneousDensity), 1.0 / 3.0)

        'Step 2. Determine dimensionless particle size d*
        'Liu defines d* as: d* = d[g * (s/p - 1) * v/(p * stk)]^1/3
        'g = acceleration due to gravity, v = viscosity


        'Step 3. Determine particle drag coefficient
        'Liu uses a function to determine drag coefficient based on Goldstein(1938)

        'Step 4. Calculate sedimentation velocity(V)
        'Using drag coefficient determine sedimentation velocity(V)


        ParticleSizeNumbers = Distribution_ParticleSizes.Select(Function(DistributionParticle) ((DistributionParticle / 2.0) / 1000000.0) / LengthScaleLiu).ToList


        ' Size numbers are radii: the micrometre diameter is halved and divided by 1e6 to give
        ' metres before dividing by the length scale. A zero diameter gives Infinity times zero,
        ' which is NaN.
        DimensionlessVelocities = ParticleSizeNumbers.Select(
            Function(ParticleSizeNumber)
                ' For small size numbers this grows like the square of the number; for large ones
                ' it grows like its square root.
                Return (20.5209 / ParticleSizeNumber) * Math.Pow(Math.Pow(1.0 + (0.105587812 * Math.Pow(ParticleSizeNumber, 1.5)), 0.5) - 1.0, 2.0)
            End Function).ToList()

        ' The lambda parameter named ParticleSizeNumber holds a dimensionless velocity here, not a
        ' size.
        CalculateSedimentationVelocities_LiuDezhong = DimensionlessVelocities.Select(
              Function(ParticleSizeNumber) ParticleSizeNumber * VelocityScaleLiu / 1000.0).ToList()


    End Function

    Private Function CalculateSedimentationVelocities_RubyZanke(ByVal HomogeneousDynamicViscosity As Double, _
                                                                ByVal HomogeneousDensity As Double, _
                                                                ByVal SolidDensity As Double, _
                                                                ByVal Distribution_ParticleSizes As List(Of Double)) As List(Of Double)

        '****************************************************************
        'This function calculates the sedimentation velocities based upon sediment size
        'This is used for the Wasp Method
        '****************************************************************

        Dim IndependentProportionUnits As Double
        Dim ModifiedSolidsDensity As Double

        ' ν is the kinematic viscosity μ/ρ of the mixture, and the next value is s − 1 taken
        ' against the mixture density.
        IndependentProportionUnits = HomogeneousDynamicViscosity / HomogeneousDensity
        ModifiedSolidsDensity = (SolidDensity / HomogeneousDensity) - 1.0


        ' For each size d the result is 10 × √((s−1)·9.81·(d/10000)/1555.64325 + ν²/d_m²) − ν/d_m,
        ' with d_m = d/1e6. In Visual Basic ^ binds tighter than *, so the 10 multiplies only the
        ' root. A zero diameter gives Infinity − Infinity, which is NaN.
        CalculateSedimentationVelocities_RubyZanke = Distribution_ParticleSizes.Select(Function(ParticleDistribution) 10.0 * (ModifiedSolidsDensity * 9.81 * (ParticleDistribution / 10000.0) / 1555.64325 + Math.Pow(IndependentProportionUnits, 2.0) / Math.Pow(ParticleDistribution / 1000000.0, 2.0)) ^ 0.5 - IndependentProportionUnits / (ParticleDistribution / 1000000.0)).ToList()


    End Function

    Private Function CalculateCriticalVelocity_WaspDurand(ByVal Distribution_BandDecimal As List(Of Double), _
      ByVal Distribution_ParticleSizes As List(Of Double), ByVal pipeDiameter As Double, ByVal SolidDensity As Double, _
      ByVal SlurryDensity As Double, ByVal Cv As Double) As Double


        Dim AverageDiameter As Double, AverageDiameterMeters As Double
        Dim Vc As Double
        Dim DataXY As New RawDataSet
        Dim CumulativeBandDecimal As Double

        ' At least two sizes are needed: the order test reads entries 0 and 1, and a shorter list
        ' throws ArgumentOutOfRangeException. When sizes run largest first the running sum counts
        ' the coarser material, so 0.15 is read; otherwise 0.85 is read.
        CumulativeBandDecimal = 0.0

        ' DataXY receives X as the running band sum and Y as size in micrometres, in input order.
        For CountBand = 0 To Distribution_BandDecimal.Count - 1
            CumulativeBandDecimal += Distribution_BandDecimal(CountBand)
            DataXY.AddXYData(CumulativeBandDecimal, Distribution_ParticleSizes(CountBand), 1, 0, False)
        Next

        'Use the Values 15 and 85.  
        If Distribution_ParticleSizes(0) > Distribution_ParticleSizes(1) Then
            'x, CumulativeD85, Order, IgnoreZeroYValues, LogY
            AverageDiameterMeters = DataXY.GetInterpolatedValue(0.15, 1, True, False, 0) * 0.000001
        Else
            AverageDiameterMeters = DataXY.GetInterpolatedValue(0.85, 1, True, False, 0) * 0.000001
        End If

        'Use particle diameter in meters.

        Vc = 3.113 * Pow(Cv, 0.1858) * Pow(19.62 * pipeDiameter * (SolidDensity / SlurryDensity - 1.0), 0.5) * Pow((AverageDiameterMeters / pipeDiameter), 1.0 / 6.0)

        ' Example: Cv 0.2, a 0.2 m pipe, solids 2650 and slurry 1330 kg/m3, and a 200 µm diameter
        ' give 3.113 × 0.742 × 1.974 × 0.316 ≈ 1.44 m/s. The main routine passes the mixture
        ' density at the input Cv as SlurryDensity.
        CalculateCriticalVelocity_WaspDurand = Vc

    End Function

    Private Function CalculateCriticalVelocity_LiuDezhong(ByVal Distribution_BandDecimal As List(Of Double), _
        ByVal Distribution_SettlingVelocity As List(Of Double), ByVal Distribution_ConcentrationGradient As List(Of Double), _
        ByVal Distribution_ParticleSizes As List(Of Double), ByVal CarrierFluidDensity As Double, ByVal CarrierFluidViscosity As Double, _
        ByVal pipeDiameter As Double, ByVal SolidDensity As Double, ByVal HomogeneousDensity As Double, ByVal Cv As Double) As Double


        '************************************************************
        'Calculate Method used to predict deposit velocity using Liu Method
        'This is used with the Wasp Method
        '************************************************************

        Dim Vc As Double
        Dim ConcentrationExponent As Double
        Dim SummationWeightedOmega As Double    'Sum of the (Weighted Omega * Band Decimal) values
        Dim SummationSedimentationVelocities As Double
        Dim SedimentationVelocities As List(Of Double)

        Dim SummationConcentrationBandDecimal As Double


        ' With the main routine's arguments this is Σ band × settling velocity, the same value as
        ' SummationWeightedOmega below. Example: 0.015 gives an exponent of 0.015 × 4.2857 +
        ' 2.5714 ≈ 2.636.
        SummationConcentrationBandDecimal = Distribution_ConcentrationGradient.Zip(
                        Distribution_BandDecimal,
                        Function(ConcentrationGradient, BandDecimal) ConcentrationGradient * BandDecimal).Select(
                        Function(ConcentrationGradient) ConcentrationGradient).Sum(
                        )


        'Concentration Exponent
        ConcentrationExponent = SummationConcentrationBandDecimal * 4.2857 + 2.5714


        ' Band-weighted settling velocity in the mixture, built from the velocities as passed in.
        SummationWeightedOmega = Distribution_SettlingVelocity.Zip(
            Distribution_BandDecimal,
            Function(SettlingVelocity, BandDecimal) SettlingVelocity * BandDecimal).Select(
            Function(WeightedOmega) WeightedOmega).Sum

        ' Settling velocities are recomputed here by the Liu model from carrier-fluid viscosity
        ' and density, whichever model produced the velocities passed in.
        SedimentationVelocities = CalculateSedimentationVelocities_LiuDezhong(CarrierFluidViscosity, CarrierFluidDensity, SolidDensity, Distribution_ParticleSizes)

        ' Band-weighted carrier-fluid settling velocity, which forms the numerator of the ratio in
        ' the final formula.
        SummationSedimentationVelocities = SedimentationVelocities.Zip(
            Distribution_BandDecimal,
            Function(SettlingVelocity, BandDecimal) SettlingVelocity * BandDecimal).Select(
            Function(WeightedOmega) WeightedOmega).Sum


        ' Computes 9.5 × (9.81·D·(s−1)·Σω)^(1/3) × Cv^(1/exponent) × (Σω₀/Σω)^(1/6). Example: D
        ' 0.2, s − 1 of 0.9925, Σω 0.015, Cv 0.2, an exponent of 2.636 and equal sums give 9.5 ×
        ' 0.308 × 0.543 ≈ 1.59 m/s. A zero Σω gives Infinity or NaN.
        CalculateCriticalVelocity_LiuDezhong = 9.5 * Pow((9.81 * pipeDiameter _
            * (SolidDensity / HomogeneousDensity - 1.0) * SummationWeightedOmega), (1.0 / 3.0)) * Pow(Cv, (1.0 / ConcentrationExponent)) * Pow(SummationSedimentationVelocities / SummationWeightedOmega, (1.0 / 6.0))

    End Function

#End Region

End Module
