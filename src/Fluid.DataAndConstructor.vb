' Serializes a Fluid to a comma-delimited text record and restores it from one, chosen by
' FluidType, with optional solids and NSL scale sections at the end. It also copies data between
' Fluid objects, resizes curve-fit constant arrays, reloads a named fluid from its database file,
' and sets defaults on construction. BuildData and ParseData must read and write fields in the
' same order. ParseData reads the first two fields, name and then type, to choose the per-type
' parser. So every Build routine must start with those two fields in that order.
Option Strict Off
Option Explicit On

Partial Friend Class Fluid
    
    ''' <summary>
    ''' Builds the record for fluid types 6 and 7 in this order: name, type, max and min
    ''' temperature, temperature units, mixture number, component count, then name, alias, IR and
    ''' fraction for each component, then RPDataVersion and the optional solids block.
    ''' ParseRPFluidString reads the same layout.
    ''' </summary>
    Private Function BuildRPFluidString(ByRef ExcludeSolidData As Boolean) As String
        Dim ReturnValue As New System.Text.StringBuilder
        Dim DelChar As String
        Dim b As Integer
        
        ' When EXE_Mode is set, a runtime error does not stop the method. Execution moves on to
        ' the next statement, so a bad field leaves a partial string instead of raising.
        If EXE_Mode Then On Error Resume Next
        
        ' The component fields use the separator character for the comma type. The header fields
        ' above use a literal comma.
        DelChar = GetSepTypeCharacter(sepTypeEnum.SepTypeComma)

        ' RemoveFluidComma is applied to names so that a comma inside a name cannot split the
        ' record. AddFluidComma reverses it when parsing.
        ReturnValue.Append(RemoveFluidComma(FluidName, "", True))
        ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.FluidType)))
        ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.MaxTemp)))
        ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.MinTemp)))
        ReturnValue.Append("," & Me.TemperatureUnits)

        ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(Me.CPMixtureNumber)))
        ' A pure fluid (no mixture components) is still written as a one-component mixture. The
        ' count is 1, the fluid's own name, alias and CPFluid_IR follow, and the fraction is 1.
        ' This keeps the layout the same for both cases.
        If Me.CPNumFluidsInMixture = 0 Then
            ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(1)))
            ReturnValue.Append(DelChar & RemoveFluidComma(Me.FluidName, "", True))
            ReturnValue.Append(DelChar & RemoveFluidComma(Me.FluidNameAlias, "", True))
            ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(Me.CPFluid_IR)))
            ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(1)))
        Else
            ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(Me.CPNumFluidsInMixture)))
            ' Mixture components are stored from index 1 up to the count. Slot 0 of mvarCPMixture
            ' is not written.
            For b = 1 To Me.CPNumFluidsInMixture
                With Me.mvarCPMixture(b)
                    ReturnValue.Append(DelChar & RemoveFluidComma(.Fluidname, "", True))
                    ReturnValue.Append(DelChar & RemoveFluidComma(.FluidNameAlias, "", True))
                    ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(.Fluid_IR)))
                    ReturnValue.Append(DelChar & CDecimalWrite(ToSTR(.MixtureFraction)))
                End With
            Next b
        End If
        ' The version is written after the last component field, so it sits where the parser next
        ' reads an integer.
        ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.RPDataVersion)))
        
        ' The solids section is appended only when it is not excluded. The parser only consumes it
        ' when the count it reads is 1 or more.
        If ExcludeSolidData = False Then ReturnValue.Append(BuildSolidInfoString())

        BuildRPFluidString = ReturnValue.ToString
        
    End Function
    ''' <summary>
    ''' Reverses BuildRPFluidString, advancing IPos field by field through DataString. On return
    ''' IPos points past the last field read, so the caller can go on to read the NSL section.
    ''' </summary>
    Private Sub ParseRPFluidString(ByRef DataString As String, ByRef IPos As Integer, Optional ByRef ExcludeSolidData As Boolean = False)
        Dim i As Integer
        Dim TempVal As Integer
        Dim TempIR As Long
        Dim TempString As String
        Dim ErrFlag As Integer
        Dim NumSolids As Integer
        Dim TempFraction As Single
        
        If EXE_Mode Then On Error Resume Next
            
        ' Parsing always restarts at the first character, whatever IPos the caller passed in.
        IPos = 1
        GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, TempString, ErrFlag, True)
        ' The name comes from field 1. The later per-component name field in the pure-fluid branch
        ' is therefore read but discarded.
        Me.FluidName = AddFluidComma(TempString, True)

        GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidType, ErrFlag)
        GetSingleData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.MaxTemp, ErrFlag)
        GetSingleData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.MinTemp, ErrFlag)
        GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.TemperatureUnits, ErrFlag, True)
        GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.CPMixtureNumber, ErrFlag)
        GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, TempVal, ErrFlag)
        ' Takes the pure-fluid branch only when the count is 1 and the mixture number is 0. For
        ' example, count 1 with mixture number 3 goes to the mixture branch and builds one
        ' CCPMixture entry. A count of 0 with mixture number 0 also goes to the mixture branch,
        ' and its loop runs zero times.
        If (TempVal = 1) And (Me.CPMixtureNumber = 0) Then
            'DO NOTHING WITH FIRST ITERATION - ALREADY SET TO 0
            mvarCPNumFluidsInMixture = 0
            ' Skips the repeated fluid name that the builder writes for a pure fluid.
            GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, TempString, ErrFlag, True)
            GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, TempString, ErrFlag, True)
            Me.FluidNameAlias = AddFluidComma(TempString, True)
            GetLongData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.CPFluid_IR, ErrFlag)
            ' Consumes the fraction field, always written as 1 for a pure fluid, into a scratch
            ' variable so that IPos advances past it.
            GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, TempVal, ErrFlag)
        Else
            ' ReDim without Preserve replaces any earlier mixture array. Index 0 is left empty,
            ' and new CCPMixture objects fill 1 to the count.
            mvarCPNumFluidsInMixture = TempVal
            ReDim mvarCPMixture(mvarCPNumFluidsInMixture)
            For i = 1 To Me.CPNumFluidsInMixture
                mvarCPMixture(i) = New CCPMixture
                With mvarCPMixture(i)
                    GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, TempString, ErrFlag, True)
                    .Fluidname = AddFluidComma(TempString, True)
                    GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, TempString, ErrFlag, True)
                    .FluidNameAlias = AddFluidComma(TempString, True)
                    GetLongData(DataString, IPos, sepTypeEnum.SepTypeComma, TempIR, ErrFlag)
                    .Fluid_IR = TempIR
                    GetSingleData(DataString, IPos, sepTypeEnum.SepTypeComma, TempFraction, ErrFlag)
                    .MixtureFraction = TempFraction
                End With
            Next i
        End If

        NumSolids = 0
        ' NumSolids is reset before the read, so a missing or failed field leaves it at 0 and no
        ' solids parsing occurs.
        GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, NumSolids, ErrFlag)
        If (NumSolids >= 1) Then
            ' To keep current solids settings while still skipping the incoming solids fields, the
            ' current data is saved as a string first. The incoming block is parsed to advance
            ' IPos, and then the saved string is parsed back over it.
            If ExcludeSolidData = True Then
                TempString = BuildSolidInfoString()
                ParseSolidInfoString(NumSolids, DataString, IPos)
                ' The saved string is re-parsed from position 2, skipping its first character. It
                ' is parsed with the incoming NumSolids count.
                TempVal = 2
                ParseSolidInfoString(NumSolids, TempString, TempVal)
            Else
                ParseSolidInfoString(NumSolids, DataString, IPos)
            End If
        End If

    End Sub

    
    ''' <summary>
    ''' Produces the full record for any supported fluid type, followed by the NSL scale section
    ''' unless ExcludeNSLData is set. ParseData consumes this string with the same two flags.
    ''' </summary>
    Friend Function BuildData(Optional ByRef ExcludeSolidData As Boolean = False,
                              Optional ExcludeNSLData As Boolean = False) As String

        Dim ReturnValue As New System.Text.StringBuilder

        If EXE_Mode Then On Error Resume Next
      
        ' Types 0 and 4 write name, type and alias inline. Type 4 adds its version and the
        ' optional solids block. The other cases delegate to per-type builders. A FluidType
        ' outside 0 to 7 writes no fluid fields, and the string then starts with the NSL section.
        Select Case FluidType
            Case 0   'NOT OPERABLE
                ReturnValue.Append(FluidName)
                ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.FluidType)))
                ReturnValue.Append("," & FluidNameAlias)
            Case 1   'STANDARD
                ReturnValue.Append(BuildStandardFluidString(ExcludeSolidData))
            Case 2, 3  'COOLPROP (2) AND REFPROP (3)
                ReturnValue.Append(BuildCPFluidString(ExcludeSolidData))
            Case 4
                ReturnValue.Append(FluidName)
                ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.FluidType)))
                ReturnValue.Append("," & FluidNameAlias)
                ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.StmCalcDataVersion)))
                If ExcludeSolidData = False Then ReturnValue.Append(BuildSolidInfoString())
            Case 5
                ReturnValue.Append(BuildBayerFluidString())
            Case 6, 7
                ReturnValue.Append(BuildRPFluidString(ExcludeSolidData))
        End Select
        ' The NSL section is a flag followed, only when the flag is nonzero, by material, size,
        ' material type, scale ID, ID units and the raw data set. ParseData reads them back in
        ' this exact order.
        If ExcludeNSLData = False Then
            ReturnValue.Append("," & CDecimalWrite(ToSTR(Me.NSLScaleDataUsed)))
            If Me.NSLScaleDataUsed Then
                ReturnValue.Append("," & Me.NSLScaleMaterial)
                ReturnValue.Append("," & Me.NSLScaleSize)
                ReturnValue.Append("," & Me.NSLScaleMaterialType)
                ReturnValue.Append("," & CDecimalWrite(CStr(mvarNSLScaleID)))
                ReturnValue.Append("," & mvarNSLScaleIDUnits)
                ReturnValue.Append("," & NSLScaleData.BuildDataSetData(True))
            End If
        End If

        BuildData = ReturnValue.ToString
        
    End Function
    ''' <summary>
    ''' Copies identity fields (name, type, version, database source, read-only flag) and the NSL
    ''' scale settings from another fluid. Solids settings and curve-fit data are not copied.
    ''' </summary>
    Friend Sub CopyMeFromBasicData(ByRef OtherFluidObj As Fluid)
        If EXE_Mode Then On Error Resume Next
            'COPY RELEVANT DATA FROM OTHER FLUID

        With OtherFluidObj
            Me.FluidName = .FluidName
            Me.FluidType = .FluidType
            Me.FluidVersion = .FluidVersion
            Me.DBSourceNum = .DBSourceNum
            Me.FluidReadOnly = .FluidReadOnly
    
            Me.NSLScaleDataUsed = .NSLScaleDataUsed
            ' When the source has NSL off, only the flag is copied. This fluid's existing NSL
            ' detail values and data set stay as they were.
            If Me.NSLScaleDataUsed Then
                Me.NSLScaleID = .NSLScaleID
                Me.NSLScaleIDUnits = .NSLScaleIDUnits
                Me.NSLScaleMaterial = .NSLScaleMaterial
                Me.NSLScaleSize = .NSLScaleSize
                Me.NSLScaleMaterialType = .NSLScaleMaterialType
                Me.NSLScaleData.CopyMeFrom(.NSLScaleData)
            End If
        End With
        
    End Sub
    ''' <summary>
    ''' Copies every solids-related setting, override flag, value and unit from another fluid. It
    ''' does not assign mvarFluidSolid or NumSolidsAdded, and it has no error suppression, so a
    ''' runtime error here propagates to the caller.
    ''' </summary>
    Private Sub CopyMeFromSolidsData(ByVal OtherFluidObj As Fluid)


        With OtherFluidObj

            Me.FluidSolidSource = .FluidSolidSource
            Me.SolidConcentrationType = .SolidConcentrationType
            Me.SolidConcentration = .SolidConcentration
            Me.SolidConcentrationUnits = .SolidConcentrationUnits
            Me.OverrideViscosity = .OverrideViscosity
            Me.NewViscosity = .NewViscosity
            Me.NewViscosityUnits = .NewViscosityUnits
            Me.OverrideSolidDensity = .OverrideSolidDensity
            Me.NewSolidDensityValue = .NewSolidDensityValue
            Me.NewSolidDensityUnits = .NewSolidDensityUnits
            Me.OverrideD50 = .OverrideD50
            Me.NewD50Value = .NewD50Value
            Me.NewD50Units = .NewD50Units
            Me.OverrideD85 = .OverrideD85
            Me.NewD85Value = .NewD85Value
            Me.NewD85Units = .NewD85Units
            Me.OverrideD100 = .OverrideD100
            Me.NewD100Value = .NewD100Value
            Me.NewD100Units = .NewD100Units
            Me.OverrideSolidBulkModulus = .OverrideSolidBulkModulus
            Me.NewSolidBulkModulusValue = .NewSolidBulkModulusValue
            Me.NewSolidBulkModulusUnits = .NewSolidBulkModulusUnits
            Me.OverrideVoVs = .OverrideVoVs
            Me.NewVoVsValue = .NewVoVsValue
            Me.OverrideMExponent = .OverrideMExponent
            Me.NewMExponentValue = .NewMExponentValue
            Me.VsmValue = .VsmValue
            Me.VsmUnits = .VsmUnits
            Me.Mu_s = .Mu_s
            Me.BedCb = .BedCb
            Me.BedCbUnits = .BedCbUnits
            Me.Cd50 = .Cd50
            Me.Cd85 = .Cd85
            Me.SolidMassFraction = .SolidMassFraction
            Me.SolidVolFraction = .SolidVolFraction
            Me.DensityPureFluid = .DensityPureFluid
            Me.DensitySolids = .DensitySolids
            Me.DensityMixture = .DensityMixture
            Me.ViscosityPureFluid = .ViscosityPureFluid
            Me.Vt50 = .Vt50
            Me.Vt85 = .Vt85
            Me.w50 = .w50
            Me.w85 = .w85
            Me.SedimentationVelocityModel = .SedimentationVelocityModel
            Me.GradientCalcModel = .GradientCalcModel
            Me.ApplyApparentViscosity = .ApplyApparentViscosity
            Me.ApparentViscosityModel = .ApparentViscosityModel
            Me.ConstantApparentViscosity = .ConstantApparentViscosity
            Me.ConstantApparentViscosityUnits = .ConstantApparentViscosityUnits
            Me.ApplyHanksFriction = .ApplyHanksFriction

            Me.ApparentYieldStress = .ApparentYieldStress
            Me.ApparentYieldStressUnits = .ApparentYieldStressUnits
            Me.ApparentYieldStress_Pa = .ApparentYieldStress_Pa
            Me.ApparentViscosity_Pa_s = .ApparentViscosity_Pa_s
        End With
        
    End Sub

    
    ''' <summary>
    ''' Reallocates the pressure-enthalpy constant table and records its dimensions. VB upper bounds
    ''' are inclusive, so NumCurves 3 and NumConsts 5 give a 4 by 6 array. Loops elsewhere use 0 to
    ''' count minus 1. ReDim without Preserve discards all existing constants.
    ''' </summary>
    Friend Sub ReDimEnthalpyArrays(ByRef NumCurves As Integer, ByRef NumConsts As Integer)
        If EXE_Mode Then On Error Resume Next
   
        ReDim mvarEnthalpyConstant(NumCurves, NumConsts)
        mvarNumEnthalpyCurveFitConstants = NumConsts
        mvarNumPressure_EnthalpyCurves = NumCurves
        
    End Sub
    ''' <summary>
    ''' Same as ReDimEnthalpyArrays, but for the pressure-density table constants and their two
    ''' counts. Existing values are discarded.
    ''' </summary>
    Friend Sub ReDimDensityArrays(ByRef NumCurves As Integer, ByRef NumConsts As Integer)
        If EXE_Mode Then On Error Resume Next
   
        ReDim mvarDensityTableConstant(NumCurves, NumConsts)
        mvarNumDensityTableCurveFitConstants = NumConsts
        mvarNumPressure_DensityCurves = NumCurves
        
    End Sub

    'ASSUME THAT DATA IS CORRECT VERSION
    '   HENCE BUILDING OF STRING DATA IS NOT VERSION SPECIFIC
    Friend Sub ParseData(ByRef DataString As String, Optional ByRef ExcludeSolidData As Boolean = False, Optional ExcludeNSLData As Boolean = False)

        ' ParseData restores a fluid from a string made by BuildData with the same Exclude flags.
        ' It clears mixtures, finds the type from field 2, and rewinds to parse the whole record
        ' with the matching per-type reader. Then it reads the NSL section.
        Dim i As Integer
        Dim IPos As Integer
        Dim ErrFlag As Integer
        Dim TempString As String
        Dim TempVal As Integer
        
        If EXE_Mode Then On Error Resume Next
  
        ' Clears any mixture data before the type-specific parser runs, so no components carry
        ' over from an earlier fluid.
        ClearAllMixtures()
        IPos = 1
        ' Reads name and type only to learn FluidType. The name read here goes into a scratch
        ' variable.
        GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, TempString, ErrFlag, True)
        GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidType, ErrFlag)
        ' Rewinds so that each per-type parser starts from the name field again.
        IPos = 1
        Select Case FluidType
            Case 0 'Not Operable Fluid Type
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidName, ErrFlag, True)
                GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidType, ErrFlag)
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidNameAlias, ErrFlag, True)
            Case 1
                ParseStandardFluidString(DataString, IPos, ExcludeSolidData, True)
            Case 2, 3
                ParseCPFluidString(DataString, IPos, ExcludeSolidData)
            Case 4 'STEAM TABLES
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidName, ErrFlag, True)
                GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidType, ErrFlag)
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidNameAlias, ErrFlag, True)
                i = 0
                GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, i, ErrFlag)
                ' Solids fields follow only when the count is 1 or more. With ExcludeSolidData,
                ' the current solids settings are saved and restored around the parse, as in
                ' ParseRPFluidString.
                If (i >= 1) Then
                    If ExcludeSolidData = True Then
                        TempString = BuildSolidInfoString()
                        ParseSolidInfoString(i, DataString, IPos)
                        TempVal = 2
                        ParseSolidInfoString(i, TempString, TempVal)
                    Else
                        ParseSolidInfoString(i, DataString, IPos)
                    End If
                End If
            Case 5 'MATLAB BAYER FLUID
                ' Bayer units are set before the Bayer fields are parsed.
                SetBayerUnits()
                ParseBayerFluidString(DataString, IPos)
            Case 6, 7  'REFPROP - ASSUME THAT ENTHALPY AND DENSITY TABLES ARE OLD AND NOT USED.
                ' ParseRPFluidString resets IPos to 1 itself and leaves it after the solids block,
                ' where the NSL fields start.
                ParseRPFluidString(DataString, IPos, ExcludeSolidData)
            Case -1
                IPos = 1
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidName, ErrFlag, True)
                GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidType, ErrFlag)
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.FluidNameAlias, ErrFlag, True)
        End Select
        ' NSL defaults to off, so when the section is excluded, or its flag field is absent, the
        ' fluid ends with no NSL scale.
        Me.NSLScaleDataUsed = 0
        If ExcludeNSLData = False Then
            GetIntegerData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.NSLScaleDataUsed, ErrFlag)
            If NSLScaleDataUsed Then
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.NSLScaleMaterial, ErrFlag, True)
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.NSLScaleSize, ErrFlag, True)
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, Me.NSLScaleMaterialType, ErrFlag, True)
                GetSingleData(DataString, IPos, sepTypeEnum.SepTypeComma, mvarNSLScaleID, ErrFlag)
                GetStringData(DataString, IPos, sepTypeEnum.SepTypeComma, mvarNSLScaleIDUnits, ErrFlag, True)

                ' Existing XY data is cleared first, so the parsed data set replaces it rather
                ' than adding to it.
                Me.NSLScaleData.ClearAllXYData()
                Me.NSLScaleData.ParseDataSetData(DataString, IPos, True)

                ' Called only after the scale ID and its units are both set from the string.
                NSLScaleIDChange()

            End If
        End If
        
    End Sub
    
    'SUB BELOW CAN BE CALLED FROM MULTIPLE LOCATIONS THROUGHOUT THE PROGRAM
    '   WHENEVER A FLUID NEEDS TO RESET ITSELF TO DEFAULTS.  NOTE UNITS MAY
    '   CHANGE DEPENDING UPON CURRENT VERSION AND CAN BE CHANGED ONE-TIME TO
    '   THE SAME IF ALL OF THE OTHER FLUID INPUTS ARE THE SAME (TO AVOID NEW
    '   TEMP - DENSITY FIT CODE FOR STANDARD FLUIDS)
    Friend Sub SetUpCustomData(ByRef ErrFlag As Integer, Optional CheckVaporLine As Boolean = True)
        Dim i As Integer
        Dim NumDIns As Integer
        Dim TempString As String
        Dim FileName As String
        Dim TestName As String
        Dim CIni As Integer
        Dim FileNumber As Integer
        Dim TestFluidType As Integer
        Dim IPos As Integer
    
        If EXE_Mode Then On Error Resume Next
   
        ' ErrFlag returns 0 when the fluid is found and reparsed. It returns the nonzero code from
        ' FindHeading or ReadNumberOfItems when the file section cannot be read, and 1 when no
        ' line matches FluidName.
        ErrFlag = 0
        CIni = 0
        ' The file comes from this fluid's own database source, DBSourceNum.
        FileName = DatabaseObj(DBSourceNum).FileName

        FileNumber = FreeFile()
        ' Opened for shared read-only input. FreeFile supplies an unused file number.
        FileOpen(FileNumber, FileName, OpenMode.Input, OpenAccess.Default, OpenShare.Shared, -1)

        ' The section heading text is taken from database object 1, whatever DBSourceNum is.
        TempString = DatabaseObj(1).GetDBSectionHeader(1, False)
        FindHeading(FileNumber, TempString, ErrFlag, False, False)
        ' Each early exit closes the file before returning, so the file number is released on
        ' every path.
        If (ErrFlag <> 0) Then
            FileClose(FileNumber)
            Exit Sub
        End If
        
        'UNIT SYSTEM OF DATA FILE CAN BE OF TYPE SI OR ENGLISH
        'USMS AND SI(M) WILL BE THE SAME WITH RESPECT TO DATA
        '   UNITS - WITH DIFFERENT LABELS.
        TempString = "Number"
        ' Reads the count of fluid lines that follow the heading. The loop below reads exactly
        ' that many lines.
        ReadNumberOfItems(FileNumber, TempString, NumDIns, ErrFlag, False)
        If (ErrFlag <> 0) Then
            FileClose(FileNumber)
            Exit Sub
        End If
        
        For i = 1 To NumDIns
            IPos = 1
            TempString = LineInput(FileNumber)
            GetStringData(TempString, IPos, CIni, TestName, ErrFlag, True)
            ' A match needs the first field to equal FluidName exactly. The type field is read
            ' next, so IPos is left at the third field for the parser call.
            If (TestName = Me.FluidName) Then
                GetIntegerData(TempString, IPos, CIni, TestFluidType, ErrFlag)
                'CALL PARSE FORMAT 1B FLUID STRING FUNCTION
                '   WITH FInal PARAMETER OF TRUE TO INDICATE
                '   THAT NEW CP MIXTURES NEED NOT BE CREATED.
                If (TestFluidType = 5) Then
                    ' Type 5 lines use the Bayer layout. Every other type is parsed with the
                    ' standard fluid layout.
                    ParseBayerFluidString(TempString, IPos)
                Else
                    ParseStandardFluidString(TempString, IPos, False, True)
                End If
                ' Stops at the first matching line. Any later line with the same name is never
                ' read.
                FileClose(FileNumber)
                Exit Sub
            End If
        Next i

        ' Reached only after every line has been checked without a match.
        FileClose(FileNumber)

        'ERRFLAG SAME AS BEFORE - I.E., NOT FOUND
        ErrFlag = 1

    End Sub
    
    ''' <summary>
    ''' Sets every field to its default for a new fluid: standard type, the text None for names,
    ''' units and equations, zero numeric values, and -3 curve-fit types. Constant arrays are sized
    ''' from the current count fields and then zeroed. New calls it once.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'INITIALIZE VARIABLES TO DEFAULT VALUES
        Dim i As Integer
        Dim J As Integer

        If EXE_Mode Then On Error Resume Next

        ' FluidType 1 is the standard fluid path in BuildData and ParseData.
        Me.FluidType = 1
        Me.FluidName = "None"
        Me.FluidNameAlias = Me.FluidName
        Me.TemperatureUnits = "None"

        Me.MaxTemp = 0
        Me.MinTemp = 0
        Me.IndependentVariableType = 0
        Me.ViscosityUnits = "None"
        Me.ViscosityEquation = "None"
        Me.SpecificHeatUnits = "None"
        Me.SpecificHeatEquation = "None"
        Me.ThermalConductivityUnits = "None"
        Me.ThermalConductivityEquation = "None"
        Me.DensityUnits = "None"
        Me.DensityEquation = "None"
        Me.VaporPressureUnits = "None"
        Me.VaporPressureEquation = "None"
        Me.EnthalpyUnits = "None"
        Me.Pressure_EnthalpyUnits = "None"
        Me.DensityTableUnits = "None"
        Me.Pressure_DensityUnits = "None"

        Me.RigidityCoefUnits = "None"
        Me.YieldStressUnits = "None"
        Me.BulkModulusUnits = "None"

        ' Every curve-fit type starts at -3, and all ten fit types here share that value.
        Me.DensityCurveFitType = -3
        Me.ViscosityCurveFitType = -3
        Me.VaporPressureCurveFitType = -3
        Me.SpecificHeatCurveFitType = -3
        Me.ThermalConductivityCurveFitType = -3
        Me.EnthalpyCurveFitType = -3
        Me.RigidityCoefCurveFitType = -3
        Me.YieldStressCurveFitType = -3
        Me.BulkModulusCurveFitType = -3
        Me.DensityTableCurveFitType = -3

        'DIMENSION DENSITY CONSTANT ARRAYS
        ReDim mvarDensityConstant(mvarNumDensityCurveFitConstants)
        
        'DIMENSION VISCOSITY CONSTANT ARRAY
        ReDim mvarViscosityConstant(NumViscosityCurveFitConstants)
    
        'DIMENSION VAPOR PRESSURE CONSTANTS
        ReDim mvarVaporPressureConstant(NumVaporPressureCurveFitConstants)
    
        'DIMENSION CONSTANTS ARRAY FOR TEMP-SPEC HEAT AND TEMP-THERMAL CONDUCTIVITY 
        ReDim mvarSpecificHeatConstant(NumSpecificHeatCurveFitConstants)
        ' Each constant array is sized from its count field. With inclusive bounds, a count of n
        ' gives n plus 1 slots.
        ReDim mvarThermalConductivityConstant(NumThermalConductivityCurveFitConstants)

        'DIMENSION ENTHALPY CONSTANTS ARRAY
        ReDim mvarEnthalpyConstant(Me.NumPressure_EnthalpyCurves, Me.NumEnthalpyCurveFitConstants)

        'DIMENSION RIGIDITY COEF, YIELD STRESS, AND BULK MODULUS CONSTANTS
        ReDim mvarRigidityCoefConstant(Me.NumRigidityCoefCurveFitConstants)
        ReDim mvarYieldStressConstant(Me.NumYieldStressCurveFitConstants)
        ReDim mvarBulkModulusConstant(Me.NumBulkModulusCurveFitConstants)

        'DIMENSION DENSITY TABLE STUFF
        ReDim mvarDensityTableConstant(Me.NumPressure_DensityCurves, Me.NumDensityTableCurveFitConstants)

        'Other stuff added for convenience
        Me.MolecularWeight = 0
        Me.Z = 0
        Me.TcUnits = "None"
        Me.PcUnits = "None"
        Me.AcentricFactor = 0

        Me.StateModel_NOTUSED = 0
        Me.EnthalpyModel_NOTUSED = 0

        'ASSIGN INITIAL VALUES
        For i = 0 To mvarNumDensityCurveFitConstants - 1
            ' The zeroing loops cover indices 0 to count minus 1, so the extra top slot of each
            ' array is left as ReDim set it.
            mvarDensityConstant(i) = 0
        Next i

        For i = 0 To mvarNumViscosityCurveFitConstants - 1
            mvarViscosityConstant(i) = 0
        Next i

        For i = 0 To mvarNumVaporPressureCurveFitConstants - 1
            mvarVaporPressureConstant(i) = 0
        Next i

        For i = 0 To mvarNumSpecificHeatCurveFitConstants - 1
            mvarSpecificHeatConstant(i) = 0
        Next i

        For i = 0 To mvarNumThermalConductivityCurveFitConstants - 1
            mvarThermalConductivityConstant(i) = 0
        Next i

        For J = 0 To mvarNumPressure_EnthalpyCurves - 1
            For i = 0 To mvarNumEnthalpyCurveFitConstants - 1
                mvarEnthalpyConstant(J, i) = 0
            Next i
        Next J
    
        For J = 0 To mvarNumPressure_DensityCurves - 1
            For i = 0 To mvarNumDensityTableCurveFitConstants - 1
                mvarDensityTableConstant(J, i) = 0
            Next i
        Next J

        For i = 0 To mvarNumRigidityCoefCurveFitConstants - 1
            mvarRigidityCoefConstant(i) = 0
        Next i
        For i = 0 To mvarNumYieldStressCurveFitConstants - 1
            mvarYieldStressConstant(i) = 0
        Next i
        For i = 0 To mvarNumBulkModulusCurveFitConstants - 1
            mvarBulkModulusConstant(i) = 0
        Next i
        
        ' RefTemp starts at -99999, far outside any temperature range set above, and RefEnthalpy
        ' starts at 0.
        RefTemp = -99999
        RefEnthalpy = 0
        RefEnthalpyUnits = "None"

        'INITIALIZE FILENAME - FOR COOLPROP
        FileName = "None"

        'INITIALIZE CP FLUID TYPES
        mvarCPNumFluidsInMixture = 0
        CPFluid_IR = 0
        CPMixtureNumber = 0

        'INITIALIZE RAW DATA OBJECTS
        mvarNumRawDataSets = 0
   
        PressurePointForData = 0
        PressurePointForDataUnits = "None"

        'INITIALLY TURN OFF NSL SCALE OPTION
        NSLScaleDataUsed = 0

        ' A new RawDataSet is created for NSL scale data and set to two Y groups before any NSL
        ' parse uses it.
        NSLScaleData = New RawDataSet()
        NSLScaleData.ResetNumYGroups(2)
        NSLScaleIDUnits = "None"

        'VALUES USED TO INDICATE WHEN THERE IS A CHANGE TO A STANDARD
        '  FLUID OR BAYER LIQUOR.  USED WHEN SAVE FLUID DATA AS NEW
        '  STANDARD FLUID OPTION IS CHOSEN IN CASE MANAGER, HISTORICAL
        '  DATA FOR FLUIDS IN OLD MODEL FILES, ETC..  ASSUME CONSTANT AND
        '  SEPARATE FOR EACH FLUID TYPE (AS NECESSARY WITH BAYER LIQUOR)
       
        FluidVersion = 9
        ' Every per-type version field starts at 9. BuildData writes StmCalcDataVersion for type 4
        ' and RPDataVersion for types 6 and 7.
        StmCalcDataVersion = 9
        CPDataVersion = 9
        RPDataVersion = 9

        'BAYER LIQUOR VARIABLES
        BayerLiquorUnits = "gram/liter"

        BayerTA = 0
        BayerTC = 0
        BayerA = 0
        BayerCl = 0
        BayerSO4 = 0
        BayerTOC = 0
        
        'SOLIDS STUFF
        NumSolidsAdded = 0
        ' The solids defaults give no solid source, a new Solid object, grams-per-liter
        ' concentration type, zero concentration and all overrides off.
        FluidSolidSource = solidsourceEnum.solidsourceNone
        mvarFluidSolid = New Solid()
        SolidConcentrationType = conctypeEnum.conctypeGramsPerLiter
        SolidConcentration = 0
        SolidConcentrationUnits = "None"
        OverrideViscosity = 0
        NewViscosityUnits = "None"
        OverrideSolidDensity = 0
        NewSolidDensityUnits = "None"
        OverrideD50 = 0
        NewD50Units = "None"
        OverrideD85 = 0
        NewD85Units = "None"
        OverrideD100 = 0
        NewD100Units = "None"
        OverrideSolidBulkModulus = 0
        NewSolidBulkModulusUnits = "None"
        OverrideVoVs = 0
        OverrideMExponent = 0
        ' NewMExponentValue and VsmValue start at -1, while the other solids values above start at
        ' 0.
        NewMExponentValue = -1
        VsmValue = -1
        VsmUnits = "None"
        Mu_s = 0
        BedCb = 0
        BedCbUnits = "None"

        SolidMassFraction = 0
        SolidVolFraction = 0

    End Sub
    
    ''' <summary>
    ''' Sizes RefPropComposition to 21 slots (0 to 20) before the defaults are set.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        ReDim RefPropComposition(20)
        Class_Initialize_Renamed()
    End Sub

End Class
