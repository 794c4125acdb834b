''' <summary>
''' The user's general preferences (ComponentData.GeneralPref).
''' </summary>
Friend Class GeneralPref_Cls

    ''' <summary>True: the Enter key closes a data window as its OK button does.</summary>
    Friend EnterToCloseForm As Boolean = True

    ''' <summary>
    ''' The NFPA (sprinkler) settings: the mode (off, quick or exhaustive), the Hazen-Williams
    ''' value and the ambient pressure with its units. Off with 120 and 1 atm, as the NFPA options
    ''' page stores them when NFPA is disabled.
    ''' </summary>
    Friend NFPAAccessMode As GlobalDeclarations.NFPAmodeEnum = GlobalDeclarations.NFPAmodeEnum.NFPAmodeNONE
    Friend NFPAHWValue As Single = 120
    Friend NFPAAmbientPressure As Single = 1
    Friend NFPAAmbientPressureUnits As String = "atm"

    ''' <summary>True: transient data tables are extrapolated beyond their last point.</summary>
    Friend ExtrapolateData As Boolean

End Class
