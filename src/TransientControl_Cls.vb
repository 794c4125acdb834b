''' <summary>
''' The transient run settings (ComponentData.TransientControl).
''' </summary>
Partial Friend Class TransientControl_Cls

    ''' <summary>Time-step method; CalcMethodEnum.calcMethodSlow (1) iterates each step until finite tanks converge.</summary>
    Friend DifferenceMethod As Integer
    ''' <summary>Start time of the transient, in seconds.</summary>
    Friend StartTimeSeconds As Single

    ''' <summary>
    ''' Sets the start and stop time and the time step, all in Units, and the number of steps the
    ''' run takes (the interval over the step, rounded to the nearest whole step; 0 when the
    ''' stop time is not after the start, which the solver refuses with its own message).
    ''' </summary>
    Friend Sub SetTimes(ByVal StartTime As Single, ByVal StopTime As Single, ByVal StepSize As Single, ByVal Units As String)
        Dim Factor As Single = CSng(Convert_To_seconds(Units))
        TimeUnits = Units
        TimeStep = StepSize
        TimeStepUnits = Units
        StartTimeSeconds = StartTime * Factor
        StopTimeSeconds = StopTime * Factor
        TimeStepSeconds = StepSize * Factor
        If StepSize > 0 AndAlso StopTime > StartTime Then
            TotalTimeSteps = CInt(Math.Round((StopTime - StartTime) / StepSize))
        Else
            TotalTimeSteps = 0
        End If
    End Sub

    ''' <summary>Relaxation of the finite tank level iteration of a time step: new = old + Relaxation·(candidate − old); 1 takes the candidate.</summary>
    Friend Relaxation As Single = 1.0F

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
