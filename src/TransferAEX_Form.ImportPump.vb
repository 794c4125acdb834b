' Imports a pump datasheet held in an XML document into the form. After OpenDatasheetFile
' succeeds, the click handler reads the pump tag, project id and fluid name, then the fluid
' properties and flow of the RATED point, then three sets of curve coefficients. Each value is
' stored in a class field and shown on a label, blue when found and red when missing.
' SetDefaultAEXUnits chooses fallback unit symbols for a unit set and must run before any value
' whose symbol attribute may be absent is read. ConvertAEXUnitstoAFTUnits turns a datasheet symbol
' into the display name shown beside the value, while ConvertAFTUnitstoAEXUnits maps display names
' back to a symbol and pressure basis.
Imports System.Xml

Partial Friend Class TransferAEX_Form
    Inherits System.Windows.Forms.Form

    ' Type declarations

    ' Form Controls
    ''' <summary>
    ''' Fills the fields and labels only when OpenDatasheetFile returns True. Otherwise nothing on
    ''' the form changes.
    ''' </summary>
    Private Sub BTN_ImportPumpData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ImportPumpData.Click
        Dim StateIndex, UnitSetIndex As Integer, FluidPropertiesFound, CanAdvance As Boolean
        Dim XMLDataType, FixedPropertyBasis As Double
        Dim ValueColor As System.Drawing.Color, UnitSet, Prop, NumberofStr As String
        Dim TestChar As String, StringTerminated As Boolean
        Dim StringStart, StringEnd, NumberIndex, FC, CoeffIndex As Integer
        Dim TempProp As Object, CoeffList As String
        Dim xmlAttributes As XmlNamedNodeMap
        Dim CanSetControls As Boolean
        Dim DefaultAEXUnitsAvailable As Boolean
        Dim FC_From_AEX_Units(5) As Integer

        ' Open AEX File
        DefaultAEXUnitsAvailable = OpenDatasheetFile()
        ' The whole block reads xmlDoc, so it relies on OpenDatasheetFile having loaded the
        ' document before it returned True.
        If DefaultAEXUnitsAvailable Then
            UnitSetIndex = 0

            ' Get the Name Plate
            xmlNode = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eq:id/eq:tag").Item(0)
            ' Each header value follows the same rule: a missing element stores the text
            ' Unspecified and shows it in red, a found element stores its InnerText and shows it
            ' in blue, and the value goes to a class field as well as to the label.
            If xmlNode Is Nothing Then
                ItemTagNo = "Unspecified"
                ValueColor = Drawing.Color.Red
            Else
                ItemTagNo = (xmlNode.InnerText)
                ValueColor = Drawing.Color.Blue
            End If
            LBL_ItemTagNumberData.Text = ItemTagNo
            LBL_ItemTagNumberData.ForeColor = ValueColor

            xmlNode = xmlDoc.GetElementsByTagName("dx:dataSheetHeader/proj:project/proj:id").Item(0)
            If xmlNode Is Nothing Then
                ProjectNo = "Unspecified"
                ValueColor = Drawing.Color.Red
            Else
                ProjectNo = (xmlNode.InnerText)
                ValueColor = Drawing.Color.Blue
            End If
            LBL_ProjectNumberData.Text = ProjectNo
            LBL_ProjectNumberData.ForeColor = ValueColor

            xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/objb:name").Item(0)
            If xmlElement Is Nothing Then
                FluidName = "Unspecified"
                ValueColor = Drawing.Color.Red
            Else
                FluidName = (xmlElement.InnerText)
                ValueColor = Drawing.Color.Blue
            End If
            LBL_FluidNameData.Text = FluidName
            LBL_FluidNameData.ForeColor = ValueColor

            ' Set Unit Set
            xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty").Item(0)
            ' The unitSet attribute is taken from the first material property and, when that is
            ' empty, from the material stream itself. GetAttribute returns an empty string for an
            ' absent attribute, so the empty-string test triggers the fallback, while DBNull marks
            ' a missing element.
            If xmlElement Is Nothing Then
                TempProp = System.DBNull.Value
            Else
                TempProp = xmlElement.GetAttribute("unitSet")
                If IsDBNull(TempProp) OrElse TempProp = "" Then
                    xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream").Item(0)
                    If xmlElement Is Nothing Then
                        TempProp = System.DBNull.Value
                    Else
                        TempProp = xmlElement.GetAttribute("unitSet")
                    End If
                End If
            End If
            ' Only the exact strings USEngineering and Metric select a named set, and an absent,
            ' empty or other value falls back to DefaultAEX. For example, unitSet Metric makes
            ' DefaultPressureUnits bar, so a vapour pressure without a symbol is shown in bar.
            If IsDBNull(TempProp) OrElse TempProp = "" Then
                UnitSetIndex = DefaultAEX
            Else
                If (TempProp = "USEngineering") Then
                    UnitSetIndex = USAEX
                ElseIf TempProp = "Metric" Then
                    UnitSetIndex = MetricAEX
                Else
                    UnitSetIndex = DefaultAEX
                End If
            End If
            ' This must run before the fluid loop below, because the vapour pressure and viscosity
            ' fall back to the defaults it sets when their symbol attribute is empty.
            SetDefaultAEXUnits(UnitSetIndex)

            ' Get Fluid Properties
            CanAdvance = False
            FluidPropertiesFound = False
            StateIndex = 0
            ' Scans the property type list index by index until an entry, passed through
            ' ToUpperAFT, equals RATED. StateIndex then names that entry, and its mtrl:t text
            ' becomes XMLDataType, the key the next loop matches on.
            Do While Not FluidPropertiesFound And Not CanAdvance ' Find type RATED fluid prop.
                xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty/mtrl:property/mtrl:context/etl:propertyType").Item(StateIndex)
                If xmlElement Is Nothing Then
                    TempProp = "" ' no RATED fluid property: the test below fails and CanAdvance ends the loop
                    CanAdvance = True
                Else
                    TempProp = CommonStrings.ToUpperAFT((xmlElement.InnerText))
                End If
                If TempProp = "RATED" Then
                    xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty/mtrl:property/mtrl:t").Item(StateIndex)
                    ' If the RATED entry has no mtrl:t, XMLDataType keeps its initial value of 0,
                    ' and so does it when no RATED entry exists at all.
                    If xmlElement Is Nothing Then
                    Else
                        ' The InnerText is converted implicitly to Double, so text that is not
                        ' numeric raises a conversion error at this point.
                        XMLDataType = (xmlElement.InnerText)
                    End If
                    FluidPropertiesFound = True
                Else
                    StateIndex = StateIndex + 1
                End If
            Loop
            CanAdvance = False
            FluidPropertiesFound = False
            StateIndex = 0
            ' The second pass restarts at index 0 and looks for the property whose fixedProperty
            ' mtrl:t equals XMLDataType. The lists read with Item(StateIndex) below are separate
            ' document-wide lists, so the nth specific gravity, vapour pressure and viscosity are
            ' taken to belong to the nth property.
            Do While Not FluidPropertiesFound And Not CanAdvance ' Find the fluid properties of the RATED point
                xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty/mtrl:property/mtrl:context/mtrl:fixedProperty/mtrl:t").Item(StateIndex)
                ' Running out of entries turns all three labels red and ends the loop after this
                ' pass. FixedPropertyBasis keeps its last value (0 if nothing was read), so the
                ' comparison below still runs once, and when XMLDataType is also 0 the property
                ' block is entered at this index.
                If xmlElement Is Nothing Then
                    TempProp = System.DBNull.Value
                    CanAdvance = True
                    ValueColor = Drawing.Color.Red
                    LBL_SpecificGravityData.ForeColor = ValueColor
                    LBL_VaporPressureData.ForeColor = ValueColor
                    LBL_ViscosityData.ForeColor = ValueColor
                Else
                    FixedPropertyBasis = (xmlElement.InnerText)
                End If
                ' This is an exact Double comparison after conversion, so texts 2 and 2.0 both
                ' become 2 and match, while 2.0001 does not.
                If FixedPropertyBasis = XMLDataType Then
                    xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty/mtrl:property/mtrl:specificGravity").Item(StateIndex)
                    ' Specific gravity carries no symbol attribute. A found value is labelled S.G.
                    ' water, and a missing one gets empty units.
                    If xmlElement Is Nothing Then
                        SpecificGravity = "Unspecified"
                        DensityUnits = ""
                        ValueColor = Drawing.Color.Red
                    Else
                        SpecificGravity = CDbl(xmlElement.InnerText)
                        DensityUnits = "S.G. water"
                        ValueColor = Drawing.Color.Blue
                    End If
                    ' The format gives four decimals, so 0.998 shows as 0.9980 S.G. water.
                    LBL_SpecificGravityData.Text = Format(SpecificGravity, "#0.0000") & " " & DensityUnits
                    LBL_SpecificGravityData.ForeColor = ValueColor

                    xmlElement = (xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty/mtrl:property/mtrl:vaporP ").Item(StateIndex))
                    If xmlElement Is Nothing Then
                        VaporPressure = "Unspecified"
                        ValueColor = Drawing.Color.Red
                    Else
                        VaporPressure = CDbl(xmlElement.InnerText)
                        ' The symbol attribute, or DefaultPressureUnits when it is empty, is
                        ' translated to a display name after this block.
                        VaporPressureUnits = xmlElement.GetAttribute("symbol")
                        If IsDBNull(VaporPressureUnits) OrElse VaporPressureUnits = "" Then
                            VaporPressureUnits = DefaultPressureUnits
                        End If
                        ' An absent or empty basis counts as absolute. Any value other than the
                        ' exact string absolute counts as gauge.
                        TempProp = xmlElement.GetAttribute("basis")
                        If IsDBNull(TempProp) OrElse TempProp = "" Then
                            NumberIndex = AbsoluteAEX
                        Else
                            If (TempProp = "absolute") Then
                                NumberIndex = AbsoluteAEX
                            Else
                                NumberIndex = GaugeAEX
                            End If
                        End If
                        ValueColor = Drawing.Color.Blue
                    End If
                    ' The conversion runs even when the element is missing, using the units and
                    ' basis left from earlier. For example, symbol psi with basis gauge gives
                    ' psig, so 12.5 shows as 12.5000 psig.
                    VaporPressureUnits = ConvertAEXUnitstoAFTUnits(PressureAEX, VaporPressureUnits, NumberIndex)
                    LBL_VaporPressureData.Text = Format(VaporPressure, "#0.0000") & " " & VaporPressureUnits
                    LBL_VaporPressureData.ForeColor = ValueColor

                    xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream/mtrl:materialProperty/mtrl:property/mtrl:viscosity").Item(StateIndex)
                    If xmlElement Is Nothing Then
                        Viscosity = "Unspecified"
                        ValueColor = Drawing.Color.Red
                    Else
                        ' Like the vapour pressure, a viscosity with symbol cP is displayed as
                        ' centipoise, and an empty symbol takes DefaultViscosityUnits from the
                        ' current unit set.
                        Viscosity = CDbl(xmlElement.InnerText)
                        ViscosityUnits = xmlElement.GetAttribute("symbol")
                        If IsDBNull(ViscosityUnits) OrElse ViscosityUnits = "" Then
                            ViscosityUnits = DefaultViscosityUnits
                        End If
                        ValueColor = Drawing.Color.Blue
                    End If
                    ' ViscosityAEX ignores a basis, so the optional UnitBasis is left at its
                    ' default of 0.
                    ViscosityUnits = ConvertAEXUnitstoAFTUnits(ViscosityAEX, ViscosityUnits)
                    LBL_ViscosityData.Text = Format(Viscosity, "#0.0000") & " " & ViscosityUnits
                    LBL_ViscosityData.ForeColor = ValueColor
                    ' Setting this ends the loop with StateIndex still pointing at the matched
                    ' property.
                    FluidPropertiesFound = True
                Else
                    StateIndex = StateIndex + 1
                End If
            Loop

            ' Reset units for Pump Operating Characteristics
            xmlElement = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump").Item(0)
            ' The pump element may declare its own unit set, with a fallback to the material
            ' stream's attribute when it is empty or when the pump element is missing.
            If xmlElement Is Nothing Then
                TempProp = System.DBNull.Value
            Else
                TempProp = xmlElement.GetAttribute("unitSet")
                If IsDBNull(TempProp) OrElse TempProp = "" Then
                    xmlElement = xmlDoc.GetElementsByTagName("uo:materialStream").Item(0)
                    If xmlElement Is Nothing Then
                        TempProp = System.DBNull.Value
                    Else
                        TempProp = xmlElement.GetAttribute("unitSet")
                    End If
                End If
            End If
            ' For Custom, no branch assigns UnitSetIndex, so the index chosen for the fluid
            ' section is kept and applied again below.
            If IsDBNull(TempProp) OrElse TempProp = "" Then
                UnitSetIndex = DefaultAEX
            Else
                If (TempProp = "USEngineering") Then
                    UnitSetIndex = USAEX
                ElseIf TempProp = "Metric" Then
                    UnitSetIndex = MetricAEX
                ElseIf TempProp = "Custom" Then
                Else
                    UnitSetIndex = DefaultAEX
                End If
            End If
            ' Resets the fallback symbols before the rated flow is read, so a missing flow symbol
            ' takes the pump's unit set. For example, USEngineering gives US_gal/min, displayed as
            ' gal/min.
            SetDefaultAEXUnits(UnitSetIndex)

            ' Get Pump Rated Operating Point Information
            CanAdvance = False
            FluidPropertiesFound = False
            StateIndex = 0
            ' This is the same index scan as for the fluid properties, now over operating
            ' conditions. When it ends, StateIndex is the RATED condition's index, or the count of
            ' conditions when none is RATED, and the curve lists below are read at that same
            ' index.
            Do While Not FluidPropertiesFound And Not CanAdvance ' Find type RATED condition.
                xmlElement = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/etl:propertyType").Item(StateIndex)
                If xmlElement Is Nothing Then
                    TempProp = "" ' no RATED condition: the test below fails and CanAdvance ends the loop
                    CanAdvance = True
                    ValueColor = Drawing.Color.Red
                    LBL_RatedCapacityData.Text = "Unspecified"
                    LBL_RatedCapacityData.ForeColor = ValueColor
                Else
                    TempProp = CommonStrings.ToUpperAFT((xmlElement.InnerText))
                End If
                If TempProp = "RATED" Then
                    xmlElement = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/eqRot:volumetricFlow").Item(StateIndex)
                    ' A RATED condition without a flow sets both flags, which ends the loop, and
                    ' still formats the label with whatever RatedCapacityUnits held before.
                    If xmlElement Is Nothing Then
                        RatedCapacity = "Unspecified"
                        CanAdvance = True
                        ValueColor = Drawing.Color.Red
                    Else
                        RatedCapacity = CDbl(xmlElement.InnerText)
                        RatedCapacityUnits = xmlElement.GetAttribute("symbol")
                        If IsDBNull(RatedCapacityUnits) OrElse RatedCapacityUnits = "" Then
                            RatedCapacityUnits = DefaultVolumetricFlowUnits
                        End If
                        ValueColor = Drawing.Color.Blue
                    End If
                    ' The VolumeFlowAEX mapping turns m3/s into m3/sec, ft3/h into ft3/hr and
                    ' US_gal/min into gal/min. Any other symbol becomes Unknown.
                    RatedCapacityUnits = ConvertAEXUnitstoAFTUnits(VolumeFlowAEX, RatedCapacityUnits)
                    LBL_RatedCapacityData.Text = Format(RatedCapacity, "#0.0000") & " " & RatedCapacityUnits
                    LBL_RatedCapacityData.ForeColor = ValueColor
                    FluidPropertiesFound = True
                Else
                    StateIndex = StateIndex + 1 ' Did not find the Rated condition, try the next condition
                End If
            Loop

            ' Get Rated Head Curve Data
            xmlElement = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:performanceCurve/eqRot:ratedHeadCoefList").Item(StateIndex)
            ' The coefficient list is taken at the rated condition's StateIndex rather than at 0,
            ' so the nth performance curve is paired with the nth operating condition.
            If xmlElement Is Nothing Then ' Set a Null LXM (29,30,31,32,33,34) Array
                ' Without a list, the array is sized 0 to 5 with slots 1 to 5 zeroed, matching the
                ' 1-based layout the parser produces. The units are fixed to m3/hr and meters
                ' whether or not a list exists.
                ReDim RatedHeadCurveCoeff(5)
                For CoeffIndex = 1 To 5
                    RatedHeadCurveCoeff(CoeffIndex) = 0
                Next
                RatedHeadCurveAvailable = False
                ValueColor = Drawing.Color.Red
                LBL_RatedHeadCurveDataAvailable.Text = "Unavailable"
                LBL_RatedHeadCurveDataAvailable.ForeColor = ValueColor
                RatedHeadCurveFlowUnits = "m3/hr"
                RatedHeadCurveHeadUnits = "meters"
            Else
                ' The InnerText is split only on the space character Chr(32). Runs of spaces are
                ' skipped, but tabs or line breaks stay inside a token.
                CoeffList = xmlElement.InnerText
                ' Now parse string of coefficients separated by spaces
                NumberofHeadCurveCoefficients = 0 ' NumberofHeadCurveCoefficients is the number of numbers parsed from list
                StringStart = -1 : StringEnd = -1
                NumberIndex = 0 ' NumberIndex is the index of the list (1,2,...,6)
                ' NumberofStr holds the length as text. The comparisons with the integer
                ' NumberIndex convert it back, so the loop bounds still work numerically.
                NumberofStr = CommonStrings.ToSTR(CoeffList.Length)

                ' For the list "1.5 -0.2 3" (length 10), this loop stores "1.5" at index 1, "-0.2"
                ' at index 2 and "3" at index 3. The count ends at 3 and slot 0 is unused.
                Do While NumberIndex < NumberofStr
                    TestChar = CoeffList.Substring(NumberIndex, 1) ' TestChar is the number or a space
                    If TestChar = Chr(32) Then ' Skip the space between numbers
                        NumberIndex = NumberIndex + 1
                    Else ' Have found a number find the character length of that number
                        StringStart = NumberIndex ' StringStart is the index until the next space is found
                        NumberofHeadCurveCoefficients = NumberofHeadCurveCoefficients + 1
                        StringEnd = StringStart + 1 ' StringEnd is the index of the next space and(or the end of the list)
                        NumberIndex = NumberIndex + 1
                        StringTerminated = True
                        ' Walks forward to the next space or to the end of the text. At the end
                        ' TestChar is not refreshed, so the test NumberIndex = NumberofStr is what
                        ' closes the last token.
                        Do While StringTerminated
                            If NumberIndex < NumberofStr Then TestChar = CoeffList.Substring(NumberIndex, 1)
                            If TestChar = Chr(32) Or NumberIndex = NumberofStr Then
                                ' At the end, the index is pushed past the length and clamped back
                                ' by Math.Min, so the last token runs to the final character. For
                                ' example, a token starting at 9 in a 10-character list gives
                                ' Substring(9, 1).
                                If NumberIndex = NumberofStr Then
                                    NumberIndex = NumberIndex + 1
                                End If
                                StringEnd = Math.Min(NumberIndex, CoeffList.Length)
                                ' ReDim Preserve grows the array by one slot per token and keeps
                                ' earlier coefficients. An empty list never reaches this line,
                                ' which leaves the count at 0 and the array as it was, while the
                                ' curve is still marked Available below.
                                ReDim Preserve RatedHeadCurveCoeff(NumberofHeadCurveCoefficients)
                                RatedHeadCurveCoeff(NumberofHeadCurveCoefficients) = CoeffList.Substring(StringStart, StringEnd - StringStart)
                                StringTerminated = False
                                ' Steps over the separating space, or past the end, so the outer
                                ' loop resumes on the next character.
                                NumberIndex = NumberIndex + 1
                            Else
                                NumberIndex = NumberIndex + 1
                            End If
                        Loop
                    End If
                Loop

                RatedHeadCurveFlowUnits = "m3/hr"
                RatedHeadCurveHeadUnits = "meters"
                ' The curve is marked available whenever the list element exists, whatever number
                ' of tokens was parsed from it.
                RatedHeadCurveAvailable = True
                ValueColor = Drawing.Color.Blue
                LBL_RatedHeadCurveDataAvailable.Text = "Available"
                LBL_RatedHeadCurveDataAvailable.ForeColor = ValueColor
            End If

            ' Get Rated Efficiency Curve Data
            xmlElement = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:performanceCurve/eqRot:ratedEfficiencyCoefList").Item(StateIndex)
            ' The efficiency list is read at the same StateIndex and follows the same missing-list
            ' layout. Its units are fixed to Percent in both branches.
            If xmlElement Is Nothing Then ' Set a Null LXM (29,30,31,32,33,34) Array
                ReDim RatedEffCurveCoeff(5)
                For CoeffIndex = 1 To 5
                    RatedEffCurveCoeff(CoeffIndex) = 0
                Next
                RatedEffCurveAvailable = False
                ValueColor = Drawing.Color.Red
                LBL_RatedEffCurveDataAvailable.Text = "Unavailable"
                LBL_RatedEffCurveDataAvailable.ForeColor = ValueColor
                RatedEffCurveEffUnits = "Percent"
            Else
                ' The list is parsed exactly like the head list, into RatedEffCurveCoeff starting
                ' at index 1, with NumberofEffCurveCoefficients counting the tokens.
                CoeffList = xmlElement.InnerText
                ' Now parse string of coefficients separated by spaces
                NumberofEffCurveCoefficients = 0 ' NumberofEffCurveCoefficients is the number of numbers parsed from list
                StringStart = -1 : StringEnd = -1
                NumberIndex = 0 ' NumberIndex is the index of the list (1,2,...,6)
                NumberofStr = CommonStrings.ToSTR(CoeffList.Length)

                Do While NumberIndex < NumberofStr
                    TestChar = CoeffList.Substring(NumberIndex, 1) ' TestChar is the number or a space
                    If TestChar = Chr(32) Then ' Skip the space between numbers
                        NumberIndex = NumberIndex + 1
                    Else ' Have found a number find the character length of that number
                        StringStart = NumberIndex ' StringStart is the index until the next space is found
                        NumberofEffCurveCoefficients = NumberofEffCurveCoefficients + 1
                        StringEnd = StringStart + 1 ' StringEnd is the index of the next space and(or the end of the list)
                        NumberIndex = NumberIndex + 1
                        StringTerminated = True
                        Do While StringTerminated
                            If NumberIndex < NumberofStr Then TestChar = CoeffList.Substring(NumberIndex, 1)
                            If TestChar = Chr(32) Or NumberIndex = NumberofStr Then
                                If NumberIndex = NumberofStr Then
                                    NumberIndex = NumberIndex + 1
                                End If
                                StringEnd = Math.Min(NumberIndex, CoeffList.Length)
                                ReDim Preserve RatedEffCurveCoeff(NumberofEffCurveCoefficients)
                                RatedEffCurveCoeff(NumberofEffCurveCoefficients) = CoeffList.Substring(StringStart, StringEnd - StringStart)
                                StringTerminated = False
                                NumberIndex = NumberIndex + 1
                            Else
                                NumberIndex = NumberIndex + 1
                            End If
                        Loop
                    End If
                Loop
                RatedEffCurveEffUnits = "Percent"
                RatedEffCurveAvailable = True
                ValueColor = Drawing.Color.Blue
                LBL_RatedEffCurveDataAvailable.Text = "Available"
                LBL_RatedEffCurveDataAvailable.ForeColor = ValueColor
            End If

            ' Get Rated NPSH Curve Data
            xmlElement = xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:performanceCurve/eqRot:ratedNPSHCoefList").Item(StateIndex)
            ' The NPSH list follows the same pattern, with flow and NPSH units fixed to m3/hr and
            ' meters in both branches.
            If xmlElement Is Nothing Then ' Set a Null LXM (29,30,31,32,33,34) Array
                ReDim RatedNPSHCurveCoeff(5)
                For CoeffIndex = 1 To 5
                    RatedNPSHCurveCoeff(CoeffIndex) = 0
                Next
                RatedNPSHCurveAvailable = False
                ValueColor = Drawing.Color.Red
                LBL_RatedNPSHCurveDataAvailable.Text = "Unavailable"
                LBL_RatedNPSHCurveDataAvailable.ForeColor = ValueColor
                RatedNPSHCurveFlowUnits = "m3/hr"
                RatedNPSHCurveNPSHUnits = "meters"
            Else
                ' The same space-splitting parser fills RatedNPSHCurveCoeff from index 1 and
                ' counts the tokens in NumberofNPSHCurveCoefficients.
                CoeffList = xmlElement.InnerText
                ' Now parse string of coefficients separated by spaces
                NumberofNPSHCurveCoefficients = 0 ' NumberofNPSHCurveCoefficients is the number of numbers parsed from list
                StringStart = -1 : StringEnd = -1
                NumberIndex = 0 ' NumberIndex is the index of the list (1,2,...,6)
                NumberofStr = CommonStrings.ToSTR(CoeffList.Length)

                Do While NumberIndex < NumberofStr
                    TestChar = CoeffList.Substring(NumberIndex, 1) ' TestChar is the number or a space
                    If TestChar = Chr(32) Then ' Skip the space between numbers
                        NumberIndex = NumberIndex + 1
                    Else ' Have found a number find the character length of that number
                        StringStart = NumberIndex ' StringStart is the index until the next space is found
                        NumberofNPSHCurveCoefficients = NumberofNPSHCurveCoefficients + 1
                        StringEnd = StringStart + 1 ' StringEnd is the index of the next space and(or the end of the list)
                        NumberIndex = NumberIndex + 1
                        StringTerminated = True
                        Do While StringTerminated
                            If NumberIndex < NumberofStr Then TestChar = CoeffList.Substring(NumberIndex, 1)
                            If TestChar = Chr(32) Or NumberIndex = NumberofStr Then
                                If NumberIndex = NumberofStr Then
                                    NumberIndex = NumberIndex + 1
                                End If
                                StringEnd = Math.Min(NumberIndex, CoeffList.Length)
                                ReDim Preserve RatedNPSHCurveCoeff(NumberofNPSHCurveCoefficients)
                                RatedNPSHCurveCoeff(NumberofNPSHCurveCoefficients) = CoeffList.Substring(StringStart, StringEnd - StringStart)
                                StringTerminated = False
                                NumberIndex = NumberIndex + 1
                            Else
                                NumberIndex = NumberIndex + 1
                            End If
                        Loop
                    End If
                Loop
                RatedNPSHCurveFlowUnits = "m3/hr"
                RatedNPSHCurveNPSHUnits = "meters"
                RatedNPSHCurveAvailable = True
                ValueColor = Drawing.Color.Blue
                LBL_RatedNPSHCurveDataAvailable.Text = "Available"
                LBL_RatedNPSHCurveDataAvailable.ForeColor = ValueColor
            End If
            ' This is set after all three curves, whether or not any value was found, so a
            ' datasheet with every field missing still counts as loaded when SetControls runs
            ' next.
            PumpDatasheetIsLoaded = True

            ' Set Controls on Form depending on what what information is fetched.
            CanSetControls = SetControls()

        End If
    End Sub

    ' Convert xml Data to AFT Data fromats
    Private Function ConvertAEXUnitstoAFTUnits(ByRef AEXUnitType As Integer, ByRef AEXUnit As Object, Optional ByRef UnitBasis As Integer = 0) As String
        ' AEXTypes are 0 = DENSITY, 1 = VOLUMEFLOW, 2 = LENGTH, 3 = PRESSURE, 4 =  POWER, 5 = TEMPERATURE, 6 = VISCOSITY
        Select Case AEXUnitType
            ' The result is assigned only inside the inner Select blocks. DensityAEX,
            ' TemperatureAEX and a pressure basis other than AbsoluteAEX or GaugeAEX therefore
            ' return Nothing, while an unmatched symbol within a handled type returns Unknown.
            Case DensityAEX
                ' Do Nothing
            Case VolumeFlowAEX
                Select Case AEXUnit
                    Case "m3/s"
                        ConvertAEXUnitstoAFTUnits = "m3/sec"
                    Case "m3/s"
                        ConvertAEXUnitstoAFTUnits = "m3/sec"
                    Case "ft3/h"
                        ConvertAEXUnitstoAFTUnits = "ft3/hr"
                    Case "US_gal/min"
                        ConvertAEXUnitstoAFTUnits = "gal/min"
                    Case Else
                        ConvertAEXUnitstoAFTUnits = "Unknown"
                End Select
            Case LengthAEX
                Select Case AEXUnit
                    Case "m"
                        ConvertAEXUnitstoAFTUnits = "meters"
                    Case "m"
                        ConvertAEXUnitstoAFTUnits = "meters"
                    Case "ft"
                        ConvertAEXUnitstoAFTUnits = "feet"
                    Case Else
                        ConvertAEXUnitstoAFTUnits = "Unknown"
                End Select
            Case PressureAEX
                ' UnitBasis picks the absolute or the gauge name for the same symbol. psi gives
                ' psia or psig, bar gives bar or barG, and Pa gives Pascals or Pascals (g).
                Select Case UnitBasis
                    Case AbsoluteAEX ' Basis for Absolute Pressure unit
                        Select Case AEXUnit
                            Case "Pa"
                                ConvertAEXUnitstoAFTUnits = "Pascals"
                            Case "bar"
                                ConvertAEXUnitstoAFTUnits = "bar"
                            Case "psi"
                                ConvertAEXUnitstoAFTUnits = "psia"
                            Case Else
                                ConvertAEXUnitstoAFTUnits = "Unknown"
                        End Select
                    Case GaugeAEX  ' Basis for gauge Pressure unit
                        Select Case AEXUnit
                            Case "Pa"
                                ConvertAEXUnitstoAFTUnits = "Pascals (g)"
                            Case "bar"
                                ConvertAEXUnitstoAFTUnits = "barG"
                            Case "psi"
                                ConvertAEXUnitstoAFTUnits = "psig"
                            Case Else
                                ConvertAEXUnitstoAFTUnits = "Unknown"
                        End Select
                End Select
            Case PowerAEX
                ' The power symbols W, kW and hp are already display names and pass through
                ' unchanged.
                Select Case AEXUnit
                    Case "W"
                        ConvertAEXUnitstoAFTUnits = "W"
                    Case "kW"
                        ConvertAEXUnitstoAFTUnits = "kW"
                    Case "hp"
                        ConvertAEXUnitstoAFTUnits = "hp"
                    Case Else
                        ConvertAEXUnitstoAFTUnits = "Unknown"
                End Select
            Case TemperatureAEX
                ' Do Nothing
            Case ViscosityAEX
                ' Pa.s becomes Pa-s and cP becomes centipoise. A symbol written any other way
                ' becomes Unknown.
                Select Case AEXUnit
                    Case "Pa.s"
                        ConvertAEXUnitstoAFTUnits = "Pa-s"
                    Case "cP"
                        ConvertAEXUnitstoAFTUnits = "centipoise"
                    Case "cP"
                        ConvertAEXUnitstoAFTUnits = "centipoise"
                    Case Else
                        ConvertAEXUnitstoAFTUnits = "Unknown"
                End Select
        End Select
    End Function
    ''' <summary>
    ''' Reverses ConvertAEXUnitstoAFTUnits for length, pressure and power, returning its results
    ''' through the ByRef Unit and UnitBasis. A name with no matching case, or any other unit type,
    ''' leaves both untouched.
    ''' </summary>
    Private Sub ConvertAFTUnitstoAEXUnits(ByRef UnitType As Integer, ByRef AFTUnit As Object, ByRef Unit As Object, Optional ByRef UnitBasis As Integer = 0)
        ' AEXTypes are 0 = DENSITY, 1 = VOLUMEFLOW, 2 = LENGTH, 3 = PRESSURE, 4 =  POWER, 5 = TEMPERATURE, 6 = VISCOSITY
        Select Case UnitType
            Case DensityAEX
                ' Do Nothing
            Case VolumeFlowAEX
                ' Do Nothing
            Case LengthAEX
                Select Case AFTUnit
                    Case "meters"
                        Unit = "m"
                    Case "feet"
                        Unit = "ft"
                End Select
            Case PressureAEX
                ' Each pressure name yields a symbol plus its basis. psig maps to psi with
                ' GaugeAEX, and converting that pair forward gives psig again.
                Select Case AFTUnit
                    Case "Pascals"
                        Unit = "Pa"
                        UnitBasis = AbsoluteAEX
                    Case "Pascals (g)"
                        Unit = "Pa"
                        UnitBasis = GaugeAEX
                    Case "bar"
                        Unit = "bar"
                        UnitBasis = AbsoluteAEX
                    Case "barG"
                        Unit = "bar"
                        UnitBasis = GaugeAEX
                    Case "psia"
                        Unit = "psi"
                        UnitBasis = AbsoluteAEX
                    Case "psig"
                        Unit = "psi"
                        UnitBasis = GaugeAEX
                End Select
            Case PowerAEX
                Select Case AFTUnit
                    Case "W"
                        Unit = "W"
                    Case "kW"
                        Unit = "kW"
                    Case "hp"
                        Unit = "hp"
                End Select
            Case TemperatureAEX
                ' Do Nothing
            Case ViscosityAEX
                ' Do Nothing
        End Select

    End Sub
    ''' <summary>
    ''' Sets the seven Default*Units fields used when a datasheet value has no symbol attribute. An
    ''' index other than DefaultAEX, MetricAEX or USAEX changes nothing, and the previous defaults
    ''' stay.
    ''' </summary>
    Private Sub SetDefaultAEXUnits(ByRef UnitSet As Integer)
        ' Detault to SI AEX Units
        Select Case UnitSet
            Case DefaultAEX
                DefaultDensityUnits = "kg/m3"
                DefaultVolumetricFlowUnits = "m3/s"
                DefaultLengthUnits = "m"
                DefaultPressureUnits = "Pa"
                DefaultPowerUnits = "W"
                DefaultTemperatureUnits = "K"
                DefaultViscosityUnits = "Pa.s"
            ' Metric differs from DefaultAEX only in pressure, power, temperature and viscosity. A
            ' Metric sheet with no vapour pressure symbol therefore reads bar, not Pa.
            Case MetricAEX
                DefaultDensityUnits = "kg/m3"
                DefaultVolumetricFlowUnits = "m3/s"
                DefaultLengthUnits = "m"
                DefaultPressureUnits = "bar"
                DefaultPowerUnits = "kW"
                DefaultTemperatureUnits = "degC"
                DefaultViscosityUnits = "cP"
            ' USAEX shares cP viscosity with Metric, and its other symbols are US customary units.
            ' For example, flow falls back to US_gal/min, which is displayed as gal/min.
            Case USAEX
                DefaultDensityUnits = "lb/ft3"
                DefaultVolumetricFlowUnits = "US_gal/min"
                DefaultLengthUnits = "ft"
                DefaultPressureUnits = "psi"
                DefaultPowerUnits = "hp"
                DefaultTemperatureUnits = "degF"
                DefaultViscosityUnits = "cP"
        End Select
    End Sub

End Class
