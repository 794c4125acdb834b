' Computes pipe friction factors for the solver and reports two solver-side conditions on the
' output and message windows. f_factor chooses a path in a fixed order: a demo shortcut, a
' zero-flow guard, correlations selected by the viscosity model and roughness type, a fast path
' driven by precomputed per-pipe constants, and a general Reynolds-number iteration. It reads and
' writes shared PipeObj state (PreviousFfactor and the settling-slurry outputs) and sets the
' shared SolverError on non-convergence. f_darcy_weisbach is a stand-alone iteration on a given
' Reynolds number. The two Private routines build event-message tabs and report variable-flow legs
' with no friction.
Option Strict Off
Option Explicit On

Imports System.Diagnostics.Eventing.Reader
Imports System.Web

Imports CodeBase.SolverLegObject
Imports CodeBase.Units_Mod
Imports CodeBase.CommonNumbers
Imports CodeBase.Workspace_Mod
Imports CodeBase.Label_Mod
Imports CodeBase.CommonStrings
Imports CodeBase.Common_Mod
Imports CodeBase.DefineConstants
Imports CodeBase.TotalPrice_Mod
Imports CodeBase.AFT_DEF
Imports CodeBase.UnitConversion
Imports CodeBase.GlobalDeclarations
Imports CodeBase.ComponentData
Imports CodeBase.ImportExport_Mod
Imports CodeBase.DBECommonFunctions_Mod
Imports CodeBase.Input_Grid_Mod
Imports DevExpress.XtraEditors.Mask
Imports CodeBase.Solver_Mod
Imports CodeBase.Solver3
Imports CodeBase.Solver4


Imports CodeBase.CSharpFunctions
Imports CodeBase.Solver2
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Data
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Utils.DPI
Imports DevExpress.XtraBars
Imports CodeBase.DrawNodesEdits_Mod

Partial Module SolveMod

    ''' <summary>
    ''' Builds the event-message output only when at least one junction has transient messages. It
    ''' tags both message lists "1" or "0" to record whether messages exist, and in the "1" case
    ''' adds two new tab pages that host the junction and time trees. MessageManager then fills
    ''' those trees.
    ''' </summary>
    Private Sub DispGenEventMessages()

        Dim I As Integer
        Dim MessageHeaderString As String
        Dim TimeConversion As Single

        Const LanguageGroup As LangGroupEnum = LangGroupEnum.langgroupGENERAL

        ' Lists and trees are reset first, so no messages from an earlier solution remain when
        ' this solution has none.
        FORMOutput.LST_EventMessagesByJct.Items.Clear()
        FORMOutput.LST_EventMessagesByTime.Items.Clear()

        FORMOutput.SetUpEventMessageTree(FORMOutput.TREE_EventsByJunction)
        FORMOutput.SetUpEventMessageTree(FORMOutput.TREE_EventsByTime)

        'Set the event messages Tag in Output window to indicate if there are event messages for this solution. Also show new tabs if it is indeed true.
        'Added to support hiding EM tabs if there are no EMs for current output. 
        Dim EventMessagesExist As Boolean = False
        ' Junction objects are scanned from index 1 up to MaxJctIndex, so JctObj must hold valid
        ' entries over that whole range.
        Dim Num As Integer = MaxJctIndex
        I = 1
        ' The loop stops at the first junction with a nonzero NumTransientMessages, because one is
        ' enough to decide whether the tabs are shown.
        While EventMessagesExist = False And I <= Num

            If JctObj(I).NumTransientMessages > 0 Then EventMessagesExist = True
            I = I + 1
        End While

        ' The "0"/"1" Tag on both lists is the only record of whether this solution has event
        ' messages.
        If EventMessagesExist = False Then
            FORMOutput.LST_EventMessagesByJct.Tag = "0"
            FORMOutput.LST_EventMessagesByTime.Tag = "0"

        Else
            FORMOutput.LST_EventMessagesByJct.Tag = "1"
            FORMOutput.LST_EventMessagesByTime.Tag = "1"

            With FORMOutput.TAB_GeneralOutput

                ' The page takes ownership of the existing TREE_EventsByJunction control and fills
                ' the page with it. The tree is not copied.
                Dim TAB_SecondPage As AFTTabPage = New AFTTabPage()


                With TAB_SecondPage
                    .Name = "Event_Messages_By_Jct"
                    .Text = LanguageObj.GetLangString(LanguageGroup, "Event Messages By Jct")
                    ' The page Tag holds the string form of an RCClientID value, which links the
                    ' page to its identifier.
                    .Tag = ToSTR(RCClientID.dbeeventMessagesByJct)
                    .Controls.Add(FORMOutput.TREE_EventsByJunction)
                    FORMOutput.TREE_EventsByJunction.Dock = DockStyle.Fill
                    .BackColor = SystemColors.Control
                End With

                'Add the tab to the outputs object FORMOutput
                FORMOutput.LST_EventMessagesByJct.Dock = DockStyle.Fill

                .TabPages.Add(TAB_SecondPage)

                ' This page mirrors the junction page but hosts TREE_EventsByTime.
                Dim TAB_ThirdPage As AFTTabPage = New AFTTabPage()

                With TAB_ThirdPage

                    .Name = "Event_Messages_By_Time"
                    .Text = LanguageObj.GetLangString(LanguageGroup, "Event Messages By Time")
                    .Tag = ToSTR(RCClientID.dbeeventMessagesByTime)
                    .Controls.Add(FORMOutput.TREE_EventsByTime)
                    FORMOutput.TREE_EventsByTime.Dock = DockStyle.Fill
                    .BackColor = SystemColors.Control
                End With

                'Add the third tab to the outputs object FORMOutput
                FORMOutput.LST_EventMessagesByTime.Dock = DockStyle.Fill

                .TabPages.Add(TAB_ThirdPage)
            End With


            ' The factor stays 1 unless times are shown as a decimal fraction. Only then is it
            ' converted from seconds into the chosen display unit.
            TimeConversion = 1.0#
            'Get the conversion factor between seconds and time display units
            If OutputData.TimeFormatIndex = NumberFormatEnum.decimalfraction Then
                TimeConversion = Convert_From_seconds(OutputData.TimeFormat)
            End If

            MessageHeaderString = LanguageObj.GetLangString(LanguageGroup, "Events Sorted By Jct Number")
            If OutputData.TimeFormatIndex <> NumberFormatEnum.decimalfraction Then
                MessageHeaderString = MessageHeaderString & AddParen(GetNumberFormatTextFromIndex(OutputData.TimeFormatIndex), False)
            End If

            MessageHeaderString = LanguageObj.GetLangString(LanguageGroup, "Events Sorted By Time") & " "
            ' For a decimal-fraction format the header shows the custom time unit in parentheses.
            ' Other formats show the name of the number format.
            If OutputData.TimeFormatIndex = NumberFormatEnum.decimalfraction Then
                MessageHeaderString = MessageHeaderString & AddParen(GetCustomDisplayUnit(24, OutputData.TimeFormat), False)
            Else
                MessageHeaderString = MessageHeaderString & AddParen(GetNumberFormatTextFromIndex(OutputData.TimeFormatIndex), False)
            End If

            ' Both trees are filled only after they have been placed on their tab pages.
            MessageManager.displayEventMessagesByTime(FORMOutput.TREE_EventsByTime)
            MessageManager.displayEventMessagesByJunction(FORMOutput.TREE_EventsByJunction)

            FORMOutput.TREE_EventsByJunction.Visible = True
            FORMOutput.TREE_EventsByTime.Visible = True

        End If

    End Sub
    ''' <summary>
    ''' Returns a friction factor for pipe ipipe at flow mdot. The result is scaled by the pipe's
    ''' DesignFactor on every path except the laminar return inside the Newtonian special
    ''' correlations. Re is not read. ReClearFluid replaces the computed Reynolds number, and also
    ''' stands for a flow in the fast path. RoughnessValueFeet overrides the pipe's own roughness.
    ''' StoreSavedPipeValue controls whether PreviousFfactor is read as a starting guess and written
    ''' back afterwards. ForceNewtonian skips the viscosity model and stops slurry outputs from
    ''' being written.
    ''' </summary>
    Friend Function f_factor(ByVal ipipe As Integer, ByVal mdot As Double, _
        Optional ByVal Re As Double = -1.0#, _
        Optional ByVal ForceNewtonian As Boolean = False, _
        Optional ByVal ReClearFluid As Single = -1.0#, _
        Optional ByVal StoreSavedPipeValue As Boolean = True, _
        Optional ByVal RoughnessValueFeet As Single = -1.0#) As Single

        Dim Dtemp As Double
        Dim i As Integer
        Dim Rex As Single = 0.0!
        Dim fa As Single
        Dim fanew As Single
        Dim eD As Single
        Dim phi As Single
        Dim A1 As Single
        Dim A2 As Single
        Dim A3 As Single
        Dim ReTemp As Single
        Dim Sum As Double
        Dim Lt As Single
        Dim ThisRelativeRoughness As Single
        Dim VelAveDuffy As Double
        Dim VelAveBH As Double
        Dim ThisViscosityIndex As Integer
        Dim NumIterations As Long
        Dim ErrorNew As Single
        Dim Error1 As Single
        Dim Converge As Single
        Dim VelMagTemp As Double
        Dim ShearRate As Double
        Dim fa0 As Double
        Dim A0 As Double
        Dim fanew0 As Double
        Dim VelMag0 As Double    '  we use the 0 at the end of variables to denote local variables used in derivative
        Dim Rex0 As Double
        Dim ReTemp0 As Double

        ' In demo mode the value depends only on the pipe index. For example, ipipe = 7 gives 7
        ' Mod 5 = 2, so 0.02*3 + 0.02 = 0.08. Any multiple of 5 gives 0.12.
        If (DemoType = DemoTypeEnum.demoGrid) Then    ' in demo mode we don't have a solution
            f_factor = 0.02 * (5 - (ipipe Mod 5)) + 0.02
            Exit Function
        End If

        ' A flow smaller than 1e-13 in magnitude is treated as zero. Settling-slurry outputs are
        ' reset to their no-flow values (fw = 1, all others 0) before 1 is returned.
        If Math.Abs(mdot) < 0.0000000000001 Then
            If IsSettlingSlurryMode() Then
                'Set Slurry calculated values to zero when running with zero flow rate 
                With PipeObj(ipipe)
                    .SLROutput_Vsm50 = 0.0!
                    .SLROutput_Vsm85 = 0.0!
                    .SLROutput_V50 = 0.0!
                    .SLROutput_fw = 1.0#
                    .SLROutput_if = 0.0!
                    .SLROutput_im = 0.0!
                    .SLROutput_jm = 0.0!
                    .SLROutput_imif_SmSf = 0.0!
                    .SLROutput_Rew = 0.0!
                End With
            End If
            Return 1.0! 'Return avoid divide by zero error later in this function(CodeBase)
        End If

        A0 = 0.0000000001

        ' ForceNewtonian lets callers get a clear-fluid factor even when the pipe has a
        ' non-Newtonian model. Otherwise the model comes from system-level or pipe-level data,
        ' depending on VariableProperties.
        If ForceNewtonian Then
            ThisViscosityIndex = ViscosityIndexEnum.NEWTONIAN
        Else
            If SystemData.VariableProperties = DataMatrixSourceEnum.SystemLevel Then
                ThisViscosityIndex = SystemData.ViscosityData.adh
            Else
                'Pipe Level data
                ThisViscosityIndex = PipeObj(ipipe).ViscosityData.adh
            End If
        End If

        ' Each branch either returns a model-specific factor or drops out of this Select into the
        ' fast path and the general iteration below.
        Select Case ThisViscosityIndex
            Case ViscosityIndexEnum.NEWTONIAN
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    Case RoughnessSelectionEnum.Hydraulic_Grade_Line
                        ' The flow is divided by rho to give Dtemp. If Dtemp is 0, f_factor keeps
                        ' its default of 0 when the function exits.
                        Dtemp = mdot / PipeObj(ipipe).rho
                        If Dtemp <> 0.0# Then
                            ' Divided by Area(), the flow gives an average velocity. The result
                            ' varies as roughness^(-10/9), diameter^(-1/6) and that
                            ' velocity^(-2/27), so it changes only weakly with flow.
                            f_factor = CSng(PipeObj(ipipe).DesignFactor * 0.0255883153# * 2.0# * 32.174_04 / PipeObj(ipipe).RoughnessSelect ^ (10.0# / 9.0#) * PipeObj(ipipe).IDFeet() ^ (-1.0# / 6.0#) * (Math.Abs(Dtemp) / PipeObj(ipipe).Area()) ^ (-2.0# / 27.0#))
                        End If
                        Exit Function

                    Case RoughnessSelectionEnum.Fann_Constant
                        ' The factor is the entered roughness value times DesignFactor, whatever
                        ' the flow.
                        f_factor = PipeObj(ipipe).DesignFactor * PipeObj(ipipe).RoughnessSelect
                        Exit Function

                    Case RoughnessSelectionEnum.MIT_Crude
                        f_factor = PipeObj(ipipe).DesignFactor * fMITCrude(ipipe, Math.Abs(mdot))
                        Exit Function

                    Case RoughnessSelectionEnum.Miller
                        f_factor = PipeObj(ipipe).DesignFactor * fMiller(ipipe, Math.Abs(mdot))     'Miller friction factor correlation for turbulent slurry flow
                        Exit Function

                    ' E_Factor sets no value here. Control falls out of the Select to the general
                    ' Reynolds-based code below.
                    Case RoughnessSelectionEnum.E_Factor
                        f_factor = 0.0!
                    Case RoughnessSelectionEnum.EpsOverD    'Epsilon is a ratuio to pipe Diameter
                        With PipeObj(ipipe)
                            ' This value depends on eps, the diameter, the squared area and the
                            ' total length, but not on the flow.
                            f_factor = CSng(.eps * .DesignFactor * 2.0# * .IDFeet * 32.174_04 * .Area() ^ 2.0# / .LengthTotalFeet)
                        End With
                        Exit Function

                    Case RoughnessSelectionEnum.HighE_FactorReduced
                        With PipeObj(ipipe)
                            ' eD is built from the roughness and the diameter. The factor then
                            ' falls with the cube root of eD: for example, eD = 8 gives 0.032/2 =
                            ' 0.016 times DesignFactor.
                            eD = CSng(.RoughnessSelect * 12.0# * .IDFeet * 0.25 * (1.0# / 9.80665) / 0.00059605)
                            f_factor = CSng(.DesignFactor * 0.032 / eD ^ (1.0# / 3.0#))
                        End With
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

            Case ViscosityIndexEnum.DUFFY
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    ' The listed roughness types have no body, so they leave this model's
                    ' correlation and fall through to the generic code. Every other type uses the
                    ' Duffy routine.
                    Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                          RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                    Case Else
                        ' The average velocity and shear rate returned by reference are not used
                        ' after this call.
                        f_factor = PipeObj(ipipe).DesignFactor * Stock_f_Duffy(ipipe, Math.Abs(CDbl(mdot)), VelAveDuffy, ShearRate)
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

            Case ViscosityIndexEnum.BINGHAM
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                    Case Else
                        f_factor = PipeObj(ipipe).DesignFactor * Stock_f_BH(ipipe, Math.Abs(CDbl(mdot)), VelAveBH, ShearRate)
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

            Case ViscosityIndexEnum.POWER_LAW
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                    Case Else
                        f_factor = PipeObj(ipipe).DesignFactor * fPowerLaw(ipipe, mdot)
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

            Case ViscosityIndexEnum.BINGHAM_PLASTIC
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                    Case Else
                        f_factor = PipeObj(ipipe).DesignFactor * fBinghamPlastic(ipipe, mdot)
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

            Case ViscosityIndexEnum.WILSON_ADDIE_CLIFT
                ' The slurry models in this and the next three branches return 0 when their
                ' feature flags are off. Callers therefore get a zero factor rather than a
                ' Newtonian fallback.
                If SSLEnabled Or EnableJalbeliaFeatures Then
                    Select Case PipeObj(ipipe).RoughnessTypeSelect()
                        Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type


                        Case Else
                            f_factor = PipeObj(ipipe).DesignFactor * fWilsonAddieClift(ipipe, mdot)
                            Exit Function

                    End Select    ' RoughnessData.roughtypeselect
                Else
                    Return 0
                End If

            Case ViscosityIndexEnum.FourComponentModel
                If SSLEnabled Then
                    Select Case PipeObj(ipipe).RoughnessTypeSelect()
                        Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type


                        Case Else
                            f_factor = PipeObj(ipipe).DesignFactor * fFourComponentModel(ipipe, mdot)
                            Exit Function

                    End Select    ' RoughnessData.roughtypeselect
                Else
                    Return 0
                End If

            Case ViscosityIndexEnum.WASPMethod
                If SSLEnabled Then
                    Select Case PipeObj(ipipe).RoughnessTypeSelect()
                        Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                        Case Else
                            f_factor = PipeObj(ipipe).DesignFactor * fWASPMethod(ipipe, mdot)
                            Exit Function

                    End Select    ' RoughnessData.roughtypeselect
                Else
                    Return 0
                End If

            Case ViscosityIndexEnum.TWO_LAYER
                If SSLEnabled Then
                    Select Case PipeObj(ipipe).RoughnessTypeSelect()
                        Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                        Case Else
                            f_factor = PipeObj(ipipe).DesignFactor * fSRC2LayerModel(ipipe, mdot)
                            Exit Function

                    End Select    ' RoughnessData.roughtypeselect
                Else
                    Return 0
                End If

            Case ViscosityIndexEnum.NSLSCALEUP
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                    Case Else
                        f_factor = PipeObj(ipipe).DesignFactor * fNSLScaleUp(ipipe, mdot)
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

            Case ViscosityIndexEnum.HERSCHEL_BULKHEY
                Select Case PipeObj(ipipe).RoughnessTypeSelect()
                    Case RoughnessSelectionEnum.MIT_Crude, RoughnessSelectionEnum.Miller, RoughnessSelectionEnum.E_Factor, _
                         RoughnessSelectionEnum.EpsOverD, RoughnessSelectionEnum.HighE_FactorReduced, RoughnessSelectionEnum.Fann_Constant   '        and roughness is a non e factor type

                    Case Else
                        f_factor = PipeObj(ipipe).DesignFactor * fHerschelBulkley(ipipe, mdot)
                        Exit Function

                End Select    ' RoughnessData.roughtypeselect

        End Select

        ' end for old code, start for new code...........................................................................

        If TVSimpleType <> TVSimpleTypeEnum.NoTVSimple Then
            ' The fast path applies only when a TVSimple method is selected and the roughness type
            ' is Hydraulic_Grade_Line. In it, mdot serves as a Reynolds number scaled by
            ' ReynoldsConstant: Re = mdot / ReynoldsConstant.
            If PipeObj(ipipe).RoughnessTypeSelect() = RoughnessSelectionEnum.Hydraulic_Grade_Line Then   'hydraulic gradeline

                ' New code for saving simple input...........................................................................

                mdot = Math.Abs(mdot)
                ' ReClearFluid is a Reynolds number, so multiplying it by ReynoldsConstant turns
                ' it back into the flow-scaled form used in this path.
                If ReClearFluid > 0.0# Then mdot = ReClearFluid * PipeObj(ipipe).ReynoldsConstant  ' special case where we forse ff for a clear water effect, we assume ReClear fluid is in the reverse flow case
                ' interpolate on transient range to avoid instability
                With PipeObj(ipipe) ' TV simple speed up, also known as the Haaland equation
                    If mdot < .TransLaminar_MassFlow Then
                        ' 64*ReynoldsConstant/mdot equals 64/Re. For example, Re = 1000 gives
                        ' 0.064 times DesignFactor. This return skips the coil and slurry
                        ' adjustments below.
                        Return 64.0! * .ReynoldsConstant / mdot * PipeObj(ipipe).DesignFactor
                    ElseIf mdot < .TransTurbulent_MassFlow Then 'and we are in tran from 64/Re interpolate 
                        If ReClearFluid > 0.0# Then   'force a 'normal' ff
                            Dim fFriction1, fFriction2, m, b As Single

                            ' The transition value is a straight line from (TransLaminar_MassFlow,
                            ' 64/ReTransLam) to (TransTurbulent_MassFlow, f2). For example, with
                            ' f1 = 0.032, f2 = 0.04 and flows 100 and 200, a flow of 150 gives
                            ' 0.036.
                            fFriction1 = 64.0! / ComponentData.SystemData.ReTransLam
                            ' The recursive call uses a flow equal to TransTurbulent_MassFlow, so
                            ' it lands in the turbulent branch. Its result includes DesignFactor,
                            ' which the next line divides back out.
                            fFriction2 = f_factor(.PipeIndex, .TransTurbulent_MassFlow)
                            If .DesignFactor <> 0.0! Then fFriction2 = fFriction2 / .DesignFactor
                            m = (fFriction2 - fFriction1) / (.TransTurbulent_MassFlow - .TransLaminar_MassFlow)
                            b = (fFriction1 - m * .TransLaminar_MassFlow)
                            f_factor = b + m * mdot
                        Else
                            ' Without a forced clear-fluid case, the line's slope and intercept
                            ' come precomputed on the pipe object.
                            f_factor = CSng(.Colebrook_Trans_Intercept + .Colebrook_Trans_Slope * mdot)
                        End If
                    Else
                        ' Dtemp scales the precomputed relative-roughness terms. It is 1 unless an
                        ' override roughness is given, in which case it is the ratio of the
                        ' override relative roughness to the pipe's RelativeRoughness.
                        If RoughnessValueFeet > 0.0! Then
                            ThisRelativeRoughness = CDbl(RoughnessValueFeet) / CDbl(PipeObj(ipipe).IDFeet())
                            Dtemp = ThisRelativeRoughness / CDbl(PipeObj(ipipe).RelativeRoughness)
                        Else
                            Dtemp = 1.0!
                        End If

                        ' A1 is an explicit first estimate built from per-pipe constants. The
                        ' loops below refine it, and with Haaland_Newton they start from it.
                        Select Case TVSimpleType
                            Case TVSimpleTypeEnum.ModifiedSwamee_Fast_Method
                                A1 = CSng(.SwameeConstant_A / Math.Log10(.SwameeConstant_B * Dtemp * 3.7# + .SwameeConstant_C / Math.Pow(mdot, 0.9)) ^ 2.0#)
                            Case TVSimpleTypeEnum.Haaland_Fast_Method, TVSimpleTypeEnum.Haaland_Newton
                                A1 = CSng(.HaalandConstant_A / Math.Log10(.HaalandConstant_B * Math.Pow(Dtemp, 1.11) + .HaalandConstant_C / mdot) ^ 2.0#)
                            Case TVSimpleTypeEnum.Swamee_Fast_Method
                                A1 = CSng(.SwameeConstant_A / Math.Log10(.SwameeConstant_B * Dtemp + .SwameeConstant_C / Math.Pow(mdot, 0.9)) ^ 2.0#)
                        End Select

                        Const MaxAllowedIterations As Long = 20  'I think this indicates the program is NOT working correctly. 
                        NumIterations = 0
                        ' Bc holds the flow-dependent term shared by both refinement loops, so it
                        ' is computed only once.
                        Dim Bc As Double = PipeObj(ipipe).ColebrookConstant_C / mdot
                        ' Haaland_Newton solves for x = 1/sqrt(f) by Newton's method. The residual
                        ' is g(x) = x + 2*log10(x_ + Bc*x).
                        If TVSimpleType = TVSimpleTypeEnum.Haaland_Newton Then
                            Dim gxRoot As Double = 0.0#
                            Dim dgx As Double = 0.0#
                            Dim x0 As Double = 1.0# / Math.Sqrt(A1)
                            Dim x_ = PipeObj(ipipe).ColebrookConstant_B * Dtemp
                            Dim B2 = 2.0# * Bc
                            Dim b3 = x_ * 2.302585
                            Dim C3 = Bc * 2.302585
                            ' The loop stops when successive x values differ by less than 1e-8, or
                            ' after at most 21 passes.
                            While (Math.Abs(x0 - gxRoot) >= 0.00000001 And NumIterations <= 20)


                                gxRoot = x0
                                ' x0 temporarily holds the residual g at the current point gxRoot.
                                x0 = gxRoot + 2.0# * Math.Log10(x_ + Bc * gxRoot)
                                ' b3 and C3 carry the factor that turns the derivative of a
                                ' natural log into base 10, so dgx is the exact derivative of g.
                                dgx = 1.0# + (B2) / (b3 + C3 * gxRoot)
                                x0 = gxRoot - x0 / dgx
                                NumIterations = NumIterations + 1
                            End While

                            ' The factor is rebuilt from the last accepted point gxRoot, not from
                            ' the final step x0.
                            f_factor = Math.Pow(1.0# / gxRoot, 2.0#)

                            If NumIterations > MaxAllowedIterations Then
                                SolverError = SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                                WriteLog()
                            End If
                        Else
                            ' The other methods use fixed-point substitution and stop when the
                            ' relative change (new - old)/new falls below 0.001.
                            Converge = 0.001
                            ErrorNew = 1.0#

                            While (Math.Abs(ErrorNew) >= Converge) And (NumIterations <= MaxAllowedIterations)
                                'just so Solve allows one function call to go by before takes another look
                                Error1 = A1

                                Select Case TVSimpleType
                                    Case TVSimpleTypeEnum.ModifiedSwamee_Fast_Method
                                        ' The Modified Swamee variant recomputes A1 from
                                        ' RelativeRoughness and ReynoldsConstant directly, not
                                        ' from the Colebrook constants.
                                        A1 = CSng(1.0# / (1.14 - 2 * Math.Log10(PipeObj(ipipe).RelativeRoughness * Dtemp + 9.35 * PipeObj(ipipe).ReynoldsConstant / (mdot * Math.Sqrt(A1))) ^ 2.0#))
                                    Case Else
                                        A1 = CSng(PipeObj(ipipe).ColebrookConstant_A / (Math.Log10(PipeObj(ipipe).ColebrookConstant_B * Dtemp + Bc / Math.Sqrt(A1)) ^ 2.0#))
                                End Select

                                'both methods 2
                                ErrorNew = (A1 - Error1) / A1
                                NumIterations = NumIterations + 1
                            End While
                            f_factor = A1
                            ' The loop runs while NumIterations <= 20, so running out of passes
                            ' leaves it at 21. That value both flags the convergence error and
                            ' triggers the log write.
                            If NumIterations > MaxAllowedIterations Then SolverError = SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                            If NumIterations > 20 Then WriteLog()
                        End If
                    End If


                    'have to treat coils in turbulent as 02), coils in laminar are treated the same as straight pipe


                    If PipeObj(ipipe).Geometry = 3 And mdot > PipeObj(ipipe).TransLaminar_MassFlow Then
                        ' Geometry code 3 above the laminar limit multiplies by (Re *
                        ' Coil_D_Ratio^2)^(1/20). For example, a product of 10000 gives 10^0.2,
                        ' about 1.585.
                        f_factor = CSng(f_factor * (mdot / PipeObj(ipipe).ReynoldsConstant * (PipeObj(ipipe).Coil_D_Ratio ^ 2.0#)) ^ (1 / 20))

                    End If

                    ' The slurry water factor is stored with DesignFactor applied, and the stored
                    ' Reynolds number is mdot / ReynoldsConstant.
                    If IsSettlingSlurryMode() And Not ForceNewtonian Then
                        With PipeObj(ipipe)
                            .SLROutput_fw = f_factor * PipeObj(ipipe).DesignFactor
                            .SLROutput_Rew = mdot / PipeObj(ipipe).ReynoldsConstant

                        End With

                    End If

                End With
                ' f_factor has no DesignFactor in it up to here, so it is applied once at this
                ' return.
                Return f_factor * PipeObj(ipipe).DesignFactor
            End If
        End If

        ThisRelativeRoughness = eD
        Sum = ThisRelativeRoughness + CDbl(1.14)
        If Math.Abs(Sum) <= 0.0# Then
            Sum = 1.0#  ' trap for -1.14
        End If


        ' The laminar and turbulent transition limits come from system data. The iteration is
        ' never run below ReTransTurb.
        With ComponentData.SystemData
            ReTemp = .ReTransTurb
            ReTemp0 = .ReTransTurb
            Lt = .ReTransLam
        End With
        ' A positive ReClearFluid is used as the Reynolds number directly. Otherwise Re_Fathom
        ' computes it from the flow magnitude.
        If ReClearFluid > 0.0# Then
            Rex = ReClearFluid
            Rex0 = Rex
        Else
            Rex = Re_Fathom(ipipe, Math.Abs(mdot))
            Rex0 = Rex
        End If
        'In some cases the pipe is running its laminar model when the system is in turbulent
        'or a variable flow case where we have circumvented the BeginSolve function.
        'This causes reynolds to go beyond what ff is calculated for so we need to
        'simply extend laminar to infinity for these cases
        i = 0
        ' Any Reynolds number below the laminar limit uses 64/Re, including the negative values
        ' noted above. For example, Rex = 500 gives 0.128 times DesignFactor.
        If Rex < Lt Then
            'This catches Rex less than zero(573- in output indicates a variable flow rate element having blockage
            'such that no flow through it can satisfy pressure drop across it.)
            Return 64.0# / Rex * PipeObj(ipipe).DesignFactor  'lam flow in pipe
        Else
            ' In the transition band the turbulent iteration is run at ReTemp, and i = -1 marks
            ' that the result must be interpolated back to Rex0.
            If Rex < ReTemp Then

                Rex0 = Rex
                Rex = ReTemp
                i = -1
            End If
            'For settling slurry
            If RoughnessValueFeet > 0.0# Then
                ' Relative roughness is the override roughness, or the pipe's eps, divided by the
                ' inside diameter in feet.
                ThisRelativeRoughness = CDbl(RoughnessValueFeet) / CDbl(PipeObj(ipipe).IDFeet())
            Else
                ThisRelativeRoughness = CDbl(PipeObj(ipipe).eps) / CDbl(PipeObj(ipipe).IDFeet())
            End If

            ' A stored factor from an earlier call is used as the starting guess, which cuts
            ' iterations during repeated solver passes.
            If (PipeObj(ipipe).PreviousFfactor > 0.0#) And StoreSavedPipeValue Then
                fa = PipeObj(ipipe).PreviousFfactor
            Else
                ' Without a stored value, the starting guess comes from an explicit log form in
                ' relative roughness and Rex.
                fa = CSng(0.25 / (Math.Log(ThisRelativeRoughness + 5.74 / Rex ^ 0.9) / 2.302585) ^ 2.0#) 'initial guess is tofull pope
            End If

            fa0 = fa
            Const MaxAllowedIterations As Long = 20
            NumIterations = 0
            Converge = 0.001
            ErrorNew = 1.0#
            ' Each pass updates fa from phi = e/D + 9.35/(Rex*sqrt(fa)). The loop stops when the
            ' relative change is below 0.001, or after 21 passes.
            While (Math.Abs(ErrorNew) >= Converge) And (NumIterations <= MaxAllowedIterations)
                'just so Solve allows one function call to go by before takes another look
                Error1 = fa

                If RoughnessValueFeet > 0.0# Then
                    ThisRelativeRoughness = CDbl(RoughnessValueFeet) / CDbl(PipeObj(ipipe).IDFeet())
                Else
                    ThisRelativeRoughness = CDbl(PipeObj(ipipe).eps) / CDbl(PipeObj(ipipe).IDFeet())
                End If

                phi = CSng(ThisRelativeRoughness + 9.35 / (Rex * Math.Sqrt(fa)))
                fa = CSng(1.0# / (1.14 - 2 * Math.Log(phi) / 2.302585) ^ 2.0#)
                'both methods 2
                ErrorNew = (fa - Error1) / fa


                NumIterations = NumIterations + 1
            End While
            ' A flag is set rather than an exception raised, and the last fa is still returned.
            If NumIterations > MaxAllowedIterations Then SolverError = SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR

            ' Interpolate_Y receives the original Rex0, the end points Lt and ReTemp, the laminar
            ' value 64/Lt, and the turbulent value fa at ReTemp.
            If i <> 0 Then
                fa = Interpolate_Y(Rex0, Lt, ReTemp, 64.0# / Lt, fa)
            End If
            ' Rex here is already at least Lt, so the coil correction covers both the transition
            ' and turbulent ranges.
            If PipeObj(ipipe).Geometry = 3 And Rex > Lt Then   'If geo is hels coil use corr factor for all in trans and turb
                fa = CSng(fa * (Rex * (PipeObj(ipipe).Coil_D_Ratio ^ 2.0#)) ^ (1.0# / 20.0#))

            End If

            ' The stored value is fa with coil correction applied but without DesignFactor. The
            ' next call starts its iteration from it.
            If StoreSavedPipeValue Then
                PipeObj(ipipe).PreviousFfactor = fa 'We need to record this Ff so we don't take eons to solve   '
            End If
            If NumIterations > MaxAllowedIterations Then WriteLog()

            ' Settling-slurry outputs get the factor with DesignFactor applied, and Rex, which is
            ' ReTemp when the transition branch was taken.
            If IsSettlingSlurryMode() And Not ForceNewtonian Then
                With PipeObj(ipipe)
                    .SLROutput_fw = fa * PipeObj(ipipe).DesignFactor
                    .SLROutput_Rew = Rex
                End With

            End If

            Return fa * PipeObj(ipipe).DesignFactor
        End If

    End Function


    ''' <summary>
    ''' Computes a friction factor from a given Reynolds number, absolute roughness and inside
    ''' diameter, with no pipe object, design factor or saved guess. The roughness and diameter must
    ''' be in the same length unit.
    ''' </summary>
    Friend Function f_darcy_weisbach(ByVal Re As Double, ByVal absoluteRougness As Double, ByVal pipeInternalDiameter As Single) As Double

        Dim fa, fa0 As Double

        Dim Dummy1 As Double
        Dim NumIterations As Single
        Dim ThisRelativeRoughness As Double
        Dim Converge As Single
        Dim ErrorNew As Single
        Dim MaxAllowedIterations As Integer

        ThisRelativeRoughness = absoluteRougness / pipeInternalDiameter
        ' The starting guess is an explicit formula that uses relative roughness divided by 3.7.
        fa = 0.25 * (Math.Log(ThisRelativeRoughness / 3.7 + 5.74 / Re ^ 0.9) / 2.302585) ^ -2.0#
        fa0 = fa
        NumIterations = 0
        Converge = 0.001
        ErrorNew = 1.0#
        MaxAllowedIterations = 20  'I think this indicates the program is NOT working correctly. 

        ' The iteration is the same relative-change loop as in f_factor: stop below 0.001, or
        ' after 21 passes.
        While (Math.Abs(ErrorNew) < Converge) = False And NumIterations <= MaxAllowedIterations

            'just so Solve allows one function call to go by before takes another look
            Dummy1 = fa

            Dim phi As Double = ThisRelativeRoughness + 9.35 / (Re * Math.Sqrt(fa))
            fa = 1.0# / (1.14 - 2 * Math.Log(phi) / 2.302585) ^ 2.0#

            ErrorNew = (fa - Dummy1) / fa

            NumIterations = NumIterations + 1
        End While

        ' When passes run out, the shared SolverError is set but the last estimate is still
        ' returned.
        If NumIterations > MaxAllowedIterations Then
            SolverError = SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
        End If

        f_darcy_weisbach = fa

    End Function

    ''' <summary>
    ''' Finds variable-flow solver legs whose RLeg is zero or negative. It returns True and shows a
    ''' warning listing their pipe ranges if any exist, and returns False without a message
    ''' otherwise.
    ''' </summary>
    Private Function FrictionlessVariableFlowLegsExist() As Boolean
        Dim J As Integer    'counters
        Dim StrJ As Integer
        Dim EndJ As Integer

        ' Slot 0 is kept for the header text. Each zero-friction leg gets the next slot, matching
        ' its count.
        Dim ErrorMessage(1) As String

        Dim CountZeroFrictionVariableLegs As Integer = 0
        FrictionlessVariableFlowLegsExist = False ' assume flow legs do have friction until you find they do not
        Dim AllowUndesignatedFlowModelLeg As Boolean
        AllowUndesignatedFlowModelLeg = True
        For J = 1 To NumSolverLegObjs

            ' Only variable-flow legs are checked, because these are the legs whose flow the
            ' message says cannot be calculated without friction.
            If SolverLegObj(J).LegType() = SolverLegObject.legtypeEnum.legtypeVariable Then     ' if legtype == Variable Flow

                If SolverLegObj(J).RLeg <= 0.0# Then     'if leg has no friction


                    CountZeroFrictionVariableLegs = CountZeroFrictionVariableLegs + 1
                    ' The array grows by one for each match so that index
                    ' CountZeroFrictionVariableLegs exists. Preserve keeps the header and earlier
                    ' entries.
                    ReDim Preserve ErrorMessage(CountZeroFrictionVariableLegs)

                    ' The first and last pipes of the leg are reported by their user-facing
                    ' Number, not their array index.
                    StrJ = PipeObj(SolverLegObj(J).PipeIndex(1)).Number 'Get starting pipe number in sequence
                    EndJ = PipeObj(SolverLegObj(J).LastPipeIndex()).Number 'Get ending pipe number in sequence

                    ' The flag makes the header build only once, on the first zero-friction leg.
                    If AllowUndesignatedFlowModelLeg Then
                        AllowUndesignatedFlowModelLeg = False
                        ErrorMessage(0) = "The following pipe sequences have zero friction. The flow rate cannot be calculated."
                        ErrorMessage(0) = ErrorMessage(0) & " At least one element in this sequence of pipes and junctions must have friction or some pressure loss data."

                        ' In settling-slurry mode the header adds advice about initial velocity or
                        ' flow guesses.
                        If SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                            ErrorMessage(0) = ErrorMessage(0) & vbNewLine & vbNewLine
                            ErrorMessage(0) = ErrorMessage(0) & "This message can also display with settling slurry calculations when the initial guess for velocity and/or flow rate is too low."
                            ErrorMessage(0) = ErrorMessage(0) & " Try adding (or increasing) an initial guess for velocity and/or flow rate on the Pipe Properties window Optional tab"
                            ErrorMessage(0) = ErrorMessage(0) & " for the pipe sequences listed below."
                        End If

                        ErrorMessage(0) = ErrorMessage(0) & vbNewLine
                    End If


                    ' A leg made of a single pipe is shown as one pipe rather than as a
                    ' start-to-end range.
                    If StrJ <> EndJ Then
                        ErrorMessage(CountZeroFrictionVariableLegs) = "Starting pipe " & Str(StrJ) & " - ending pipe " & Str(EndJ) & "."
                    Else
                        ErrorMessage(CountZeroFrictionVariableLegs) = "Pipe " & Str(StrJ) & "."
                    End If

                End If
            End If
        Next J

        If CountZeroFrictionVariableLegs > 0 Then
            FrictionlessVariableFlowLegsExist = True
            Dim MessageText As String = ""
            ' The loop runs from 0 up to Minimum(count, 10), which bounds how many leg lines
            ' follow the header. Any further legs are counted but not shown.
            For J = 0 To Minimum(CountZeroFrictionVariableLegs, 10)
                If String.IsNullOrEmpty(MessageText) Then
                    MessageText = MessageText & ErrorMessage(J)
                Else
                    MessageText = MessageText & vbNewLine & ErrorMessage(J)
                End If

            Next

            ShowMessage(MessageText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Function

End Module
