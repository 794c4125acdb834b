Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Xml

Partial Class TransferAEX_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' OK handler. It either imports datasheet pump data into the model or writes the rated values and their unit symbols back
    ''' into the datasheet XML, depending on AEXPumpTransferFormUsage. Every path except a cancelled
    ''' import ends by calling BTN_Cancel_Click, which closes the form.
    ''' </summary>
    Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click

        ' Object rather than String, so the search loops below can store either DBNull.Value or
        ' the upper-cased text.
        Dim strAttvalue As Object
        Dim strAttValue2 As String
        Dim lngAttValue3 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim lngIndex As Integer
        Dim blnNotFound As Boolean
        Dim blnNotValid As Boolean
        Dim lngNodeCount As Integer
        Dim lngGoUpName As Integer
        ' Indexes 0 to 44. Only elements 0, 4, 6, 8, 19 and 22 are passed below.
        Dim strGoUpName(44) As String
        Dim StrMsg As String
        Dim strTempStr As String
        Dim blnNewItem As Boolean
        Dim lngCounter As Integer

        Dim blnOutNode As Boolean

        Select Case CType(AEXPumpTransferFormUsage, AEXPumpTransferEnum)

            Case AEXPumpTransferEnum.IMPORT_PUMP_AEX


                'Start Units Checking
                StrMsg = ""
                blnNotValid = False

                ' CheckAndSetUnits reports through lngAttValue3. A value above zero means the unit
                ' was not in the unit configuration and was added. Below zero means the unit is
                ' unknown and the import must be cancelled. Zero means no message is needed. The
                ' number and the strGoUpName element always use the same index, here 8.
                CheckAndSetUnits(CommonStrings.ToSTR(CStr(DensityUnits)), 8, strGoUpName(8), lngAttValue3)

                ' lngAttValue3 is overwritten by every CheckAndSetUnits call, so each result must
                ' be tested straight after its own call.
                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Density Units: " & DensityUnits
                ElseIf lngAttValue3 < 0 Then
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Density Units"
                End If


                'check viscosity units
                CheckAndSetUnits(CommonStrings.ToSTR(CStr(ViscosityUnits)), 19, strGoUpName(19), lngAttValue3)

                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Viscosity Units: " & ViscosityUnits
                ElseIf lngAttValue3 < 0 Then
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Viscosity Units"
                End If

                CheckAndSetUnits(CommonStrings.ToSTR(CStr(VaporPressureUnits)), 6, strGoUpName(6), lngAttValue3)

                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Vapor Pressure Units: " & VaporPressureUnits
                ElseIf lngAttValue3 < 0 Then
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Vapor Pressure Units"
                End If

                'Check Rated Volume Units
                CheckAndSetUnits(CommonStrings.ToSTR(CStr(RatedCapacityUnits)), 4, strGoUpName(4), lngAttValue3)

                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Rated Volumetric Flowrate Units: " & RatedCapacityUnits
                ElseIf lngAttValue3 < 0 Then
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Rated Volumetric Flowrate Units"
                End If

                'check Volume units for pump curves
                CheckAndSetUnits(CommonStrings.ToSTR(CStr(RatedHeadCurveFlowUnits)), 4, strGoUpName(4), lngAttValue3)

                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Volumetric Flowrate Units for Pump Curves: " & RatedHeadCurveFlowUnits
                ElseIf lngAttValue3 < 0 Then
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Volumetric Flowrate Units for Pump Curves"
                End If

                'check head units for pump curves
                CheckAndSetUnits(CommonStrings.ToSTR(CStr(RatedHeadCurveHeadUnits)), 0, strGoUpName(0), lngAttValue3)

                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Head Units for Pump Head/NPSH Curves: " & RatedHeadCurveHeadUnits
                ElseIf lngAttValue3 < 0 Then
                    'This happens when we have set the user unit change on
                    'and when we come back to the UnitConfig the units are set but
                    'the units set should not need to be added to the unit config
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Head Units for Pump Head/NPSH Curves"
                End If

                'check Efficiency units for pump curves
                CheckAndSetUnits(CommonStrings.ToSTR(CStr(RatedEffCurveEffUnits)), 22, strGoUpName(22), lngAttValue3)

                If lngAttValue3 > 0 Then
                    StrMsg = StrMsg & vbCrLf & "Efficiency Units for Pump Curves: " & RatedEffCurveEffUnits
                ElseIf lngAttValue3 < 0 Then
                    'This happens when we have set the user unit change on
                    'and when we come back to the UnitConfig the units are set but
                    'the units set should not need to be added to the unit config
                    blnNotValid = True
                    StrMsg = StrMsg & vbCrLf & "Efficiency Units for Pump Curves "
                End If


                ' Every unit is checked before anything is reported, so the user sees all problems
                ' in one dialog. Any unknown unit cancels the import, even if other units were
                ' added. No fluid or pump data below has been written yet when that happens.
                If Not (String.IsNullOrEmpty(StrMsg)) Then
                    If blnNotValid Then
                        StrMsg = "Import file contained unknown units for the following items." & vbCrLf & StrMsg & vbCrLf & " " & vbCrLf & "AEX Import was Cancelled"
                        ShowMessage(StrMsg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, CType(Me, Form), CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)

                        ' Exit Sub skips the closing call at the end of the method, so the form
                        ' stays open after a cancelled import.
                        Exit Sub
                    Else
                        ' we want to add the modes to the unit configs so we don't confuse the engineers that they were presented with some changes
                        StrMsg = "The following units were not in your Unit Configuration." & vbCrLf & "The units found were added to your configuration." & vbCrLf & StrMsg
                        ' Units that were only added do not stop the import. After this notice it
                        ' goes on to write the fluid and pump data.
                        ShowMessage(StrMsg, MessageBoxButtons.OK, MessageBoxIcon.Information, CType(Me, Form), CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)

                    End If
                End If

                ComponentData.OutputData.Title = LBL_ProjectNumberData.Text

                'Fluid Properties

                With ComponentData.SystemData
                    ' Import replaces the project fluid list with exactly one fluid, so any other
                    ' project fluids are dropped from the count.
                    .NumberOfProjectFluids = 1
                    .ProjectFluid(1).FluidType = 0
                    .ProjectFluid(1).FluidNameAlias = FluidName
                    ' The datasheet fluid is entered with constant properties, so both temperature
                    ' unit fields are set to "None".
                    .TemperatureUnits = "None"
                    .ProjectFluid(1).TemperatureUnits = "None"

                    ' Made density constant
                    .ConstantDensity = True

                    ' The label text "Unspecified" marks a missing value. In that case only the
                    ' units are set to "None" and the stored Density is left as it was. Viscosity
                    ' and vapor pressure below follow the same rule.
                    If Not LBL_SpecificGravityData.Text = "Unspecified" Then
                        .Density = CommonNumbers.CSingle(CStr(SpecificGravity), False, False)
                        .DensityUnits = CStr(DensityUnits)
                    Else
                        .DensityUnits = "None"
                    End If

                    If Not LBL_ViscosityData.Text = "Unspecified" Then
                        .Viscosity = CommonNumbers.CSingle(CStr(Viscosity), False, False)
                        .ViscosityUnits = CStr(ViscosityUnits)
                    Else
                        .ViscosityUnits = "None"
                    End If

                    If Not LBL_VaporPressureData.Text = "Unspecified" Then
                        .VaporPressure = CommonNumbers.CSingle(CStr(VaporPressure), False, False)
                        .VaporPressureUnits = CStr(VaporPressureUnits)
                    Else
                        .VaporPressureUnits = "None"
                    End If
                End With

                ' Checklist item 2 is recalculated right after the fluid edits. Item 3 is
                ' recalculated only after the pump edits, at the end of the import.
                FORMMDI.ChecklistItemDone(2) = Fluid_Mod.IsFluidAllDefined()

                'ItemTag Number
                lngIndex = CMB_SelectPump.AFTListSelectedValue
                ' "Unspecified" keeps the junction's current name.
                If ItemTagNo <> "Unspecified" Then JctObj(lngIndex).Name = ItemTagNo

                ' Only one of the two analysis options writes pump data. If neither is checked,
                ' the fluid and title are still imported but the pump is left as it was.
                If OPT_AnalysisCase_Rated.Checked = True Then 'only bring over Rated Values if they chose Rated Table
                    JctObj(lngIndex).JPump.PumpType = 1
                    ' RatedCapacity holds the datasheet's number or the text "Unspecified", so it
                    ' is compared as text. When unspecified, only the units become "None" and
                    ' DesignFlowHead keeps its old value.
                    If CStr(RatedCapacity) <> "Unspecified" Then
                        JctObj(lngIndex).JPump.DesignFlowHead = CDbl(RatedCapacity)
                        JctObj(lngIndex).JPump.DesignFlowHeadUnits = CStr(RatedCapacityUnits)
                    Else
                        JctObj(lngIndex).JPump.DesignFlowHeadUnits = "None"
                    End If

                    ' LoadJctTypes refills the combo, so the renamed pump shows under its new
                    ' name. The saved position i is restored afterwards so the same row stays
                    ' selected.
                    i = CMB_SelectPump.SelectedIndex
                    Junction_Mod.LoadJctTypes(CMB_SelectPump, True, False)
                    CMB_SelectPump.SelectedIndex = i

                ElseIf OPT_AnalysisCase_Verification.Checked Then

                    ' Curve import sets all three type flags to 0. The head-curve units go to
                    ' PressureUnits and the efficiency units go to PowerUnits.
                    With JctObj(lngIndex).JPump
                        .PumpType = 0
                        .FlowType = 0
                        .FlowUnits = CStr(RatedHeadCurveFlowUnits)
                        .PressureType = 0
                        .PressureUnits = CStr(RatedHeadCurveHeadUnits)
                        .PowerType = 0
                        .PowerUnits = CStr(RatedEffCurveEffUnits)

                        ' Without a head curve the unit and type settings above still apply, but
                        ' the existing pump configurations are kept.
                        If RatedHeadCurveAvailable Then
                            ' Clearing and adding one config leaves exactly one configuration, and
                            ' CurrentConfig is one-based.
                            .ClearConfigs()
                            .AddPumpConfig()
                            .CurrentConfig = 1

                            ' The source coefficient arrays are one-based and the curve-fit arrays
                            ' are zero-based. For example, RatedHeadCurveCoeff(1) goes to
                            ' CurveFitConstant(0) and RatedHeadCurveCoeff(3) goes to
                            ' CurveFitConstant(2). A count of zero skips the loop.
                            For j = 1 To NumberofHeadCurveCoefficients
                                .PumpConfig(.CurrentConfig).CurveFitConstant(j - 1) = CSng(RatedHeadCurveCoeff(j))
                            Next j

                            For j = 1 To NumberofEffCurveCoefficients
                                .PumpConfig(.CurrentConfig).EffCurveFitConstant(j - 1) = CSng(RatedEffCurveCoeff(j))
                            Next j

                            For j = 1 To NumberofNPSHCurveCoefficients
                                .PumpConfig(.CurrentConfig)(j - 1) = CSng(RatedNPSHCurveCoeff(j))
                            Next j
                        End If
                    End With

                End If

                ' Auto-define runs only after both the fluid and the pump have been written, so it
                ' sees the imported data.
                FORMMDI.ChecklistItemDone(3) = ComponentData.AutoDefineAll()



            Case AEXPumpTransferEnum.EXPORT_PUMP_AEX

                ' Nothing is written to the XML unless SaveDatasheetFile returns True. The form is
                ' still closed either way.
                If SaveDatasheetFile() Then

                    ' "No Output Available" means there is no result for this quantity, so its
                    ' symbol is left untouched in the file.
                    If Not (LBL_RatedNPSHAData.Text = "No Output Available") Then

                        'Assign Units
                        ConvertAFTUnitstoAEXUnits(2, RatedNPSHAUnits, strAttValue2, 0)
                        ' set i to is a counter for use in finding a tag with propertyType that has an element's child =RATED
                        blnNotFound = False
                        'Set blnOutNode to true if this node is realated to "eqRot:centrifugalPump / eqRot:operatingCondition"

                        blnOutNode = False

                        ' Loop through array to find RATED - if i goes over array width, exit
                        i = 0
                        ' The loop stops when the target element has been updated or inserted
                        ' (blnOutNode), or when Item(i) returns Nothing past the end of the list
                        ' (blnNotFound). If no propertyType matches, the file is left unchanged
                        ' for this quantity.
                        Do Until blnOutNode Or blnNotFound
                            xmlElement = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/etl:propertyType").Item(i), XmlElement)

                            blnNewItem = (xmlElement Is Nothing)

                            If blnNewItem Then
                                strAttvalue = DBNull.Value
                                blnNotFound = True
                            Else
                                strAttvalue = CommonStrings.ToUpperAFT(xmlElement.InnerText)
                            End If

                            'Conditionally assign Symbols
                            If (strAttvalue = "RATED") Then
                                'Take the element and create a node list with all attributes where 'RATED' is present
                                xmlElement2 = CType(xmlElement.ParentNode, XmlElement)

                                'Loop through childNodes of xmlElement2 (all the children including elements and attributes)
                                lngCounter = 0
                                ' Only the first eqRot:availableNPSH child of the matching
                                ' condition is updated, because blnOutNode ends the scan as soon
                                ' as one is found.
                                While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                    'Make sure that we are looking at an Element, (since some of the Attributes can be of format empty and no type)
                                    If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then

                                        xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)
                                        'This value of name needs to match the final parent tag of the Attribute you want to assign a Symbol to
                                        If xmlElement3.Name = "eqRot:availableNPSH" Then
                                            ' SetAttribute replaces any existing symbol, so
                                            ' exporting twice leaves a single symbol attribute
                                            ' with the latest unit.
                                            xmlElement3.SetAttribute("symbol", strAttvalue2)
                                            xmlElement3.InnerText = CDecimalWrite(ToSTR(CDbl(RatedNPSHA)))
                                            blnOutNode = True

                                        End If
                                    End If

                                    lngCounter = lngCounter + 1
                                End While


                                'If we exited the while loop above and haven't found the tag, then we need to create it
                                If Not blnOutNode Then

                                    'Create an Attribute element and assign it to the last element in the list
                                    '(make sure to insert it in alphabetical order)
                                    xmlElement4 = xmlDoc.CreateElement("eqRot:availableNPSH")
                                    xmlElement4.SetAttribute("symbol", strAttvalue2)
                                    xmlElement4.InnerText = CDecimalWrite(ToSTR(CDbl(RatedNPSHA)))

                                    'This loop is purely to find the index value of the last element before where
                                    lngCounter = 0
                                    ' The name list below holds only the siblings that sort after
                                    ' eqRot:availableNPSH, in alphabetical order. The new element
                                    ' goes before the first listed sibling found. If a name is
                                    ' added, keep the list in order. If none of the listed
                                    ' siblings is present, the element is not inserted, and the
                                    ' outer loop moves on to the next propertyType.
                                    While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                        If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then
                                            xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)
                                            If xmlElement3.Name = "eqRot:conditionType" Then
                                                ' InsertBefore places the new element ahead of the
                                                ' reference sibling and keeps the rest of the
                                                ' children in order.
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True

                                            ElseIf xmlElement3.Name = "eqRot:cpCv" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:densityMass" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:head" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletRelativeHumidityFraction" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletT" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletTotalP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletVelocityP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:massFlow" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:molecularWeight" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:operationTimePerYear" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:outletP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:pressureDifference" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "etl:propertyType" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            Else
                                                ' do nothing since it isn't an element in order and on the list.
                                            End If

                                        End If

                                        lngCounter = lngCounter + 1
                                    End While


                                End If 'not blnOutNode


                            End If ' strAttvalue = "RATED"

                            'increment the value of i
                            i = i + 1
                        Loop 'Until blnOutNode or blnNotfound

                    End If

                    'Rated Differential Head

                    If Not (LBL_RatedDifferentialHeadData.Text = "No Output Available") Then

                        'Assign Units
                        ConvertAFTUnitstoAEXUnits(2, RatedDifferentialHeadUnits, strAttvalue2, 0)
                        ' set i to is a counter for use in finding a tag with propertyType that has an element's child =RATED
                        blnNotFound = False
                        'Set blnOutNode to true if this node is realated to "eqRot:centrifugalPump / eqRot:operatingCondition"

                        blnOutNode = False


                        ' Loop through array to find RATED - if i goes over array width, exit
                        i = 0
                        Do Until blnOutNode Or blnNotFound
                            xmlElement = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/etl:propertyType").Item(i), XmlElement)

                            blnNewItem = (xmlElement Is Nothing)

                            If blnNewItem Then
                                strAttvalue = DBNull.Value
                                blnNotFound = True
                            Else
                                strAttvalue = CommonStrings.ToUpperAFT(xmlElement.InnerText)
                            End If

                            'Conditionally assign Symbols
                            If (strAttvalue = "RATED") Then
                                'Take the element and create a node list with all attributes where 'RATED' is present
                                xmlElement2 = CType(xmlElement.ParentNode, XmlElement)


                                'Loop through childNodes of xmlElement2 (all the children including elements and attributes)
                                lngCounter = 0
                                While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                    'Make sure that we are looking at an Element, (since some of the Attributes can be of format empty and no type)
                                    If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then

                                        xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)
                                        'This value of name needs to match the final parent tag of the Attribute you want to assign a Symbol to
                                        If xmlElement3.Name = "eqRot:head" Then
                                            xmlElement3.SetAttribute("symbol", strAttvalue2)
                                            xmlElement3.InnerText = CDecimalWrite(ToSTR(CDbl(RatedDifferentialHead)))
                                            blnOutNode = True

                                        End If
                                    End If

                                    lngCounter = lngCounter + 1
                                End While

                                'If we exited the while loop above and havent found the tag, then we need to create it
                                If Not blnOutNode Then

                                    'Create an Attribute element and assign it to the last element in the list
                                    '(make sure to insert it in alphabetical order)
                                    xmlElement4 = xmlDoc.CreateElement("eqRot:head")
                                    xmlElement4.SetAttribute("symbol", strAttvalue2)
                                    xmlElement4.InnerText = CDecimalWrite(ToSTR(CDbl(RatedDifferentialHead)))
                                    'This loop is purely to find the index value of the last element before where

                                    lngCounter = 0
                                    ' For eqRot:head the list starts at eqRot:inletP, because
                                    ' every name before that sorts ahead of head. Setting
                                    ' blnOutNode after the insert ends both this loop and the
                                    ' outer Do loop.
                                    While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                        If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then
                                            xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)
                                            If xmlElement3.Name = "eqRot:inletP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletRelativeHumidityFraction" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletT" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletTotalP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletVelocityP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:massFlow" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:molecularWeight" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:operationTimePerYear" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:outletP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:pressureDifference" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "etl:propertyType" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            Else
                                                ' do nothing since it isn't an element in order and on the list.
                                            End If

                                        End If  ' End of if xmlelement2.Childnodes.item(i).nodetype = xmlnodetype.element then

                                        lngCounter = lngCounter + 1
                                    End While

                                End If ' if not blnOutNode then

                            End If 'endof strAttvalue = "rated" 

                            'increment the value of i
                            i = i + 1

                        Loop 'Until blnOutNode Or blnNotFound 

                    End If


                    ' Rated Suction Pressure
                    If Not (LBL_RatedSuctionPressureData.Text = "No Output Available") Then

                        'Assign Units
                        ConvertAFTUnitstoAEXUnits(3, RatedSuctionPressureUnits, strAttvalue2, lngAttValue3)

                        ' Code 0 maps to "absolute" and code 1 to "gauge".
                        Select Case lngAttValue3
                            Case 0
                                strTempStr = "absolute"
                            Case 1
                                strTempStr = "gauge"
                            Case Else
                                'Leave as Vacuum since it is None type
                        End Select


                        ' set i to is a counter for use in finding a tag with propertyType that has an element's child =RATED
                        blnNotFound = False
                        'Set blnOutNode to true if this node is realated to "eqRot:centrifugalPump / eqRot:operatingCondition"

                        blnOutNode = False



                        ' Loop through array to find RATED - if i goes over array width, exit
                        i = 0
                        Do Until blnOutNode Or blnNotFound
                            xmlElement = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/etl:propertyType").Item(i), XmlElement)

                            blnNewItem = (xmlElement Is Nothing)

                            If blnNewItem Then
                                strAttvalue = DBNull.Value
                                blnNotFound = True
                            Else
                                strAttvalue = CommonStrings.ToUpperAFT(xmlElement.InnerText)
                            End If

                            'Conditionally assign Symbols
                            If (strAttvalue = "RATED") Then
                                'Take the element and create a node list with all attributes where 'RATED' is present
                                xmlElement2 = CType(xmlElement.ParentNode, XmlElement)


                                'Loop through childNodes of xmlElement2 (all the children including elements and attributes)
                                lngCounter = 0
                                While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                    'Make sure that we are looking at an Element, (since some of the Attributes can be of format empty and no type)
                                    If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then

                                        xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)
                                        'This value of name needs to match the final parent tag of the Attribute you want to assign a Symbol to
                                        If xmlElement3.Name = "eqRot:inletP" Then
                                            ' Both basis and symbol are overwritten on the
                                            ' existing inletP, so the basis always matches the
                                            ' unit just exported.
                                            xmlElement3.SetAttribute("basis", strTempStr)
                                            xmlElement3.SetAttribute("symbol", strAttvalue2)
                                            xmlElement3.InnerText = CDecimalWrite(ToSTR(CDbl(RatedSuctionPressure)))
                                            blnOutNode = True
                                        End If
                                    End If

                                    lngCounter = lngCounter + 1
                                End While

                                'If we exited the while loop above and havent found the tag, then we need to create it
                                If Not blnOutNode Then

                                    'Create an Attribute element and assign it to the last element in the list
                                    '(make sure to insert it in alphabetical order)
                                    xmlElement4 = xmlDoc.CreateElement("eqRot:inletP")
                                    xmlElement4.SetAttribute("basis", strTempStr)
                                    xmlElement4.SetAttribute("symbol", strAttvalue2)
                                    xmlElement4.InnerText = CDecimalWrite(ToSTR(CDbl(RatedSuctionPressure)))


                                    lngCounter = 0
                                    ' For eqRot:inletP the list starts at
                                    ' eqRot:inletRelativeHumidityFraction. It is the same ordered
                                    ' tail as the NPSH and head lists, minus the names that sort
                                    ' before inletP.
                                    While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                        If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then
                                            xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)

                                            If xmlElement3.Name = "eqRot:inletRelativeHumidityFraction" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletT" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletTotalP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletVelocityP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:massFlow" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:molecularWeight" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:operationTimePerYear" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:outletP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:pressureDifference" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "etl:propertyType" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            Else
                                                ' do nothing since it isn't an element in order and on the list.
                                            End If

                                        End If  ' End of if xmlelement2.Childnodes.item(i).nodetype = xmlnodetype.element then

                                        lngCounter = lngCounter + 1
                                    End While

                                End If 'If Not blnOutNode Then

                            End If

                            'increment the value of i
                            i = i + 1

                        Loop 'Until blnOutNode Or blnNotFound 'If strAttvalue = "rated"

                    End If

                    ' The hydraulic power section never increments i, so it always works on the
                    ' first matching element in the document.
                    i = 0

                    ' Rated Hydraulic Power
                    If Not (LBL_RatedHydraulicPowerData.Text = "No Output Available") Then

                        'Assign Units
                        ConvertAFTUnitstoAEXUnits(4, RatedHydraulicPowerUnits, strAttvalue2, 0)

                        ' If the pump has no performance element, one is created and given a
                        ' single ratedHydraulicPower child carrying the symbol.
                        xmlElement = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance").Item(i), XmlElement)

                        If (xmlElement Is Nothing) Then

                            'create a node list with elements where centrifugalPump exists
                            xmlElement2 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump").Item(i), XmlElement)


                            'Create a element and name it properly.
                            xmlElement4 = xmlDoc.CreateElement("eqRot:performance")
                            'Find where to insert the element that contains all other children in the file.
                            'We need to insert it before the Verticall Suspended Pump Element
                            xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:verticallySuspendedPump").Item(i), XmlElement)

                            ' The new performance element must sit ahead of whichever comes first
                            ' of verticallySuspendedPump, weightPumpBaseplateDriver and
                            ' customCentrifugalPump. If none of them exists, it is appended at the
                            ' end of the pump.
                            If (xmlElement3 Is Nothing) Then

                                'Its not a Verticall Suspended Pump, lets see if we can find a WeightPump Baseplate Diver
                                xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:weightPumpBaseplateDriver").Item(i), XmlElement)

                                If (xmlElement3 Is Nothing) Then

                                    'Lets try and find the Custom Centrifugal Pump
                                    xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:customCentrifugalPump").Item(i), XmlElement)

                                    If (xmlElement3 Is Nothing) Then
                                        'Ok, just add it on the end of everything else
                                        xmlElement2.AppendChild(xmlElement4)
                                    Else
                                        'Found the Custom Centrifugal, insert before that element
                                        xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                    End If
                                Else
                                    'Found the weightPumpBaseplateDriver, insert beforethat element
                                    xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                End If
                            Else
                                'found the verticallySuspendedPump, insert before that element
                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                            End If

                            'Now grab the nodelist we created so we can add insert our elements and attributes
                            xmlElement = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance").Item(i), XmlElement)

                            ' xmlElement2 no longer refers to the pump element. From here it holds
                            ' the new ratedHydraulicPower element.
                            xmlElement2 = xmlDoc.CreateElement("eqRot:ratedHydraulicPower")

                            xmlElement2.SetAttribute("symbol", strAttvalue2)
                            xmlElement2.InnerText = CDecimalWrite(ToSTR(CDbl(RatedHydraulicPower)))

                            xmlElement.AppendChild(xmlElement2)

                            'rated hydraulic power
                            blnOutNode = True

                        Else

                            ' If ratedHydraulicPower already exists, only its symbol and value are replaced.
                            ' Otherwise it is inserted before ratedPower, then ratedSpeed, then
                            ' suctionSpecificSpeed, whichever is found first.
                            xmlElement2 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:ratedHydraulicPower").Item(i), XmlElement)

                            If (xmlElement2 Is Nothing) Then


                                xmlElement4 = xmlDoc.CreateElement("eqRot:ratedHydraulicPower")
                                xmlElement4.SetAttribute("symbol", strAttvalue2)
                                xmlElement4.InnerText = CDecimalWrite(ToSTR(CDbl(RatedHydraulicPower)))
                                xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:ratedPower").Item(i), XmlElement)

                                If (xmlElement3 Is Nothing) Then

                                    xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:ratedSpeed").Item(i), XmlElement)

                                    If (xmlElement3 Is Nothing) Then

                                        xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:performance/eqRot:suctionSpecificSpeed").Item(i), XmlElement)

                                        If (xmlElement3 Is Nothing) Then
                                            xmlElement3 = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/eqRot:wheelTipVelocity").Item(i), XmlElement)

                                            If (xmlElement3 Is Nothing) Then
                                                xmlElement.AppendChild(xmlElement4)
                                            Else
                                                xmlElement.InsertBefore(xmlElement4, xmlElement3)
                                            End If

                                        Else
                                            xmlElement.InsertBefore(xmlElement4, xmlElement3)
                                        End If
                                    Else
                                        xmlElement.InsertBefore(xmlElement4, xmlElement3)
                                    End If

                                Else
                                    xmlElement.InsertBefore(xmlElement4, xmlElement3)
                                End If

                            Else
                                xmlElement2.SetAttribute("symbol", strAttvalue2)
                                xmlElement2.InnerText = CDecimalWrite(ToSTR(CDbl(RatedHydraulicPower)))
                            End If

                        End If

                    End If

                    ' Max Suction Pressure

                    If Not LBL_MaxSuctionPressureData.Text = "Unspecified" Then

                        'Assign Units
                        ConvertAFTUnitstoAEXUnits(3, MaxSuctionPressureUnits, strAttvalue2, lngAttValue3)

                        ' Maximum suction pressure uses the same pressure basis mapping as the
                        ' rated value, but it writes to the condition whose propertyType is
                        ' MAXIMUM instead of RATED. It is skipped when the input label reads
                        ' "Unspecified" rather than "No Output Available".
                        Select Case lngAttValue3
                            Case 0
                                strTempStr = "absolute"
                            Case 1
                                strTempStr = "gauge"
                            Case Else
                                'Leave as Vacuum since it is None type
                        End Select

                        ' set i to is a counter for use in finding a tag with propertyType that has an element's child =RATED
                        blnNotFound = False
                        'Set blnOutNode to true if this node is realated to "eqRot:centrifugalPump / eqRot:operatingCondition"

                        blnOutNode = False

                        ' Loop through array until node found
                        i = 0
                        ' This is the same search-and-insert as for rated suction pressure, except
                        ' that the matching condition must be MAXIMUM.
                        Do Until blnOutNode Or blnNotFound
                            xmlElement = CType(xmlDoc.GetElementsByTagName("eqRot:centrifugalPump/eqRot:operatingCondition/eqRot:condition/etl:propertyType").Item(i), XmlElement)

                            If (xmlElement Is Nothing) Then
                                strAttvalue = DBNull.Value
                                blnNotFound = True
                            Else
                                strAttvalue = CommonStrings.ToUpperAFT(xmlElement.InnerText)
                            End If

                            'Conditionally assign Symbols
                            If (strAttvalue = "MAXIMUM") Then

                                'Take the element and create a node list with all attributes where 'MAXIMUM' is present
                                xmlElement2 = CType(xmlElement.ParentNode, XmlElement)

                                'Loop through childNodes of xmlElement2 (all the children including elements and attributes)
                                lngCounter = 0
                                While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                    'Make sure that we are looking at an Element, (since some of the Attributes can be of format empty and no type)
                                    If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then

                                        xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)
                                        'This value of name needs to match the final parent tag of the Attribute you want to assign a Symbol to
                                        If xmlElement3.Name = "eqRot:inletP" Then
                                            xmlElement3.SetAttribute("basis", strTempStr)
                                            xmlElement3.SetAttribute("symbol", strAttvalue2)
                                            xmlElement3.InnerText = CDecimalWrite(ToSTR(CDbl(MaxSuctionPressure)))
                                            blnOutNode = True

                                        End If
                                    End If

                                    lngCounter = lngCounter + 1
                                End While

                                'If we exited the while loop above and havent found the tag, then we need to create it
                                If Not blnOutNode Then

                                    'Create an Attribute element and assign it to the last element in the list
                                    '(make sure to insert it in alphabetical order)
                                    xmlElement4 = xmlDoc.CreateElement("eqRot:inletP")
                                    xmlElement4.SetAttribute("basis", strTempStr)
                                    xmlElement4.SetAttribute("symbol", strAttvalue2)
                                    xmlElement4.InnerText = CDecimalWrite(ToSTR(CDbl(MaxSuctionPressure)))

                                    lngCounter = 0
                                    While ((lngCounter < xmlElement2.ChildNodes.Count) And (Not blnOutNode))

                                        If xmlElement2.ChildNodes.ItemOf(lngCounter).NodeType = XmlNodeType.Element Then
                                            xmlElement3 = CType(xmlElement2.ChildNodes.Item(lngCounter), XmlElement)

                                            If xmlElement3.Name = "eqRot:inletRelativeHumidityFraction" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletT" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletTotalP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:inletVelocityP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:massFlow" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:molecularWeight" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:operationTimePerYear" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:outletP" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "eqRot:pressureDifference" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            ElseIf xmlElement3.Name = "etl:propertyType" Then
                                                xmlElement2.InsertBefore(xmlElement4, xmlElement3)
                                                blnOutNode = True
                                            Else
                                                ' do nothing since it isn't an element in order and on the list.
                                            End If

                                        End If

                                        lngCounter = lngCounter + 1
                                    End While

                                End If 'If Not blnOutNode Then
                            End If 'If strAttvalue = "MAXIMUM" Then
                            ' i moves to the next propertyType only after the current one has been
                            ' handled, so an updated or inserted element ends the loop first.
                            i = i + 1
                        Loop 'Until blnOutNode Or blnNotFound

                    End If

                    'Once changes are made then need to save the file.  The recommended method in the SDK Wi
                    xmlDoc.Save(FORMMDI.CMDialogSave.FileName)

                End If


        End Select

        'Close the Form
        BTN_Cancel_Click(BTN_Cancel, New System.EventArgs())

    End Sub

End Class
