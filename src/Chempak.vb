' The program's side of the Chempak library fluids: the mixture concentrations the solver hands
' to the library and the pure-component properties it reads back. It lives in the library's
' namespace because the solver calls these as Chempak members beside the library's own. Water is
' the only chemical the library stand-in has.
Namespace Global.Chempak

    ''' <summary>Pure-component property codes of AFTGetPureProperty.</summary>
    Friend Enum PROP
        MolecularWeight = 1
    End Enum

    Friend Module ChempakMixtures

        ''' <summary>Molecular weight of water (lbm/lbmol).</summary>
        Private Const WaterMolecularWeight As Double = 18.01528

        Private mvarConcentration() As Double = {0.0#}
        Private mvarProjFluidIndex As Integer

        ''' <summary>
        ''' Hands the library the concentrations of the NumFluids components of project fluid
        ''' ProjFluidIndex: row Row of Concentrations (columns 1 to NumFluids). With Normalize the
        ''' fractions are scaled to sum to 1 (left as given when they sum to 0).
        ''' </summary>
        Friend Sub AFTSetPipeConcentrations(ByRef Concentrations(,) As Double, ByVal NumFluids As Integer, ByVal Row As Integer,
                                            ByVal Normalize As Boolean, ByVal ProjFluidIndex As Integer)
            Dim Total As Double = 0
            ReDim mvarConcentration(NumFluids)
            For i As Integer = 1 To NumFluids
                mvarConcentration(i) = Concentrations(Row, i)
                Total += mvarConcentration(i)
            Next i
            If Normalize And Total > 0 Then
                For i As Integer = 1 To NumFluids
                    mvarConcentration(i) /= Total
                Next i
            End If
            mvarProjFluidIndex = ProjFluidIndex
        End Sub

        ''' <summary>
        ''' Property PropertyID of component Component (1-based) of the fluid last set with
        ''' AFTSetPipeConcentrations. Status is 0 on success; a component the library does not have
        ''' sets it to 1 and raises an error, as the library fails for a chemical it does not have.
        ''' </summary>
        Friend Function AFTGetPureProperty(ByVal PropertyID As PROP, ByVal Component As Integer, ByRef Status As Integer) As Double
            Status = 1
            Dim Name As String = ""
            With CodeBase.ComponentData.SystemData.ProjectFluid(mvarProjFluidIndex)
                If .CPNumFluidsInMixture > 0 And Component >= 1 And Component <= .CPNumFluidsInMixture Then
                    Name = .CPMixture(Component).Fluidname
                Else
                    Name = .FluidName
                End If
            End With
            If Not Name.Trim.StartsWith("Water", StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("Chempak: unknown chemical '" & Name & "'.")
            End If
            Select Case PropertyID
                Case PROP.MolecularWeight
                    Status = 0
                    Return WaterMolecularWeight
                Case Else
                    Throw New ArgumentException("Chempak: unknown property " & CInt(PropertyID) & ".")
            End Select
        End Function

    End Module

End Namespace
