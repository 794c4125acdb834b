#Region "Imports"

Imports System.Math
Imports OpenSourceLibs = RENVEVIA.OpenSourceLibs
#End Region

Partial Module SolveMod

   '************************************************************************************************
   '*** Declarations ****************************************************************************** 
   '************************************************************************************************
#Region "Declarations"

   'Multi Scenario Output Global Variables

   'Array with size of all scenarios which holds the index to the transient file being used for a scenario

#End Region

   ' *******************************************************************************************************
   ' *******************************************************************************************************
   ' ****  Single Scenario and Multi Scenario Routines used by ctrlVerticalGrid and Text Output Report *****
   ' *******************************************************************************************************
   ' *******************************************************************************************************

#Region "MultScenario"

   ''' <summary>
   ''' Index = -1 means OutputRow is a multi-scenario row in MSJctOutput. Any other Index means
   ''' OutputRow is already a junction index. The results go back through JctIndex and TransValue.
   ''' </summary>
   Private Sub GetJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Integer, ByRef TransValue As Double)
      'The purpose of this routine is to call to get the JctIndex and if need be the TransValue for an MSOutput type of object. It should be just called from routine 
      'GetObjFromOutputRow and GetObjValueFromOutputRow

      'These routines remove several statements that are common to getting the JctIndex and DataFromTransientFile repeated in both routines, and keeps
      ' these routines from being too long

      Dim TransFileIndex As Integer

      If Index = -1 Then            ' We are getting Object Index from OutputRow
         JctIndex = MSJctOutput(OutputRow) 'Get Object Index
         TransFileIndex = MSOutputTransFileIndex(MSJctOutput.MSOutScenIndex(OutputRow)) 'Get the Trans File Index
         If TransFileIndex > 0 And JctIndex > 0 And GetDataFromTransientFile And ComponentData.OutputData.MultiScenDisplay = 0 Then 'if the transFile is valid Then
            ' Transient files are looked up by the junction's Number. The row's object index is
            ' only turned into the file's own index when the multi-scenario display setting is 0.
            JctIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, JctObj(JctIndex).Number, JctIndex)
         End If
      Else
         JctIndex = OutputRow
      End If

      ' An index of 0 or below has no object, so the value becomes the not-available flag and
      ' JctIndex is reset to 0.
      If JctIndex > 0 Then
         If GetDataFromTransientFile Then
            ' The row path (Index = -1) skips this block and keeps the file chosen from the row's
            ' scenario above. Only the direct-index path falls back to the current scenario's
            ' file, and then to TransOutFile.
            If Index >= 0 Then      'If we are getting value from OutputRow this check will save from checking for Multiple objects again
               TransFileIndex = GetCurrentScenarioTransOutFileIndex()      'Get Trans File index of Current Scenario
               If TransFileIndex > 0 Then
                  If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                     JctIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, JctObj(JctIndex).Number, JctIndex)
                  Else 'File is not open
                     TransFileIndex = 0
                  End If
               End If

               If TransFileIndex = 0 Then      'No Trans file so try and find transient file
                  If TransOutFile.FileIsOpen Then
                     JctIndex = GetTransFileIndexFromTag(0, GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, JctObj(JctIndex).Number, JctIndex)
                  Else ' No Trans File Open
                     TransFileIndex = -1
                  End If
               End If
            End If

            ' TransFileIndex has three states here: above 0 reads that scenario's file, 0 reads
            ' the current TransOutFile, and -1 means no data, which gives the not-available flag.
            If TransFileIndex = 0 Then          'No Index for Transient File so use Transient Output File 
               TransValue = TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, JctIndex, OutType, 0, TimeStep, "None", True, 0)
            ElseIf TransFileIndex > 0 Then                'We have a valid TransFileIndex to use so use it
               TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct, JctIndex, OutType, 0, TimeStep, "None", True, 0)
            Else                 ' No Transient Data to use so set to negative Not available
               TransValue = GetSpecialOutputFlags(3, False)
            End If
            ' On the transient path JctIndex always leaves as 0, so callers know a value came back
            ' in TransValue and not an object index.
            JctIndex = 0
         Else
            TransValue = 0     'Even though not used here it is set so that it is set to something initializes

            'This else is just for the OutputRow and is on the outside to test TextOutput, it can be done within the Routine GetObjFromOutputRow when GetDataFromTransient is false,
            'but would have to test for MultiScen.RowCount > 0 That would be fine since it also uses MSJctOutput.....
            'This testing was done here so the MSJctOutput(OutputRow) does not have to be another variable 
            If Index = -1 Then
               ' Without transient data the row gives the object index in the current scenario,
               ' not the index stored for the row's own scenario.
               JctIndex = MSJctOutput.CurrentScenarioObjIndex(OutputRow)
               If ComponentData.JctOutputParams(OutType).TextOnlyOutput Then
                  If MSJctOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                     ' -1 drops a text-only output row that belongs to a scenario other than the
                     ' current one. Rows from the current scenario keep their object index.
                     JctIndex = -1
                  End If
               End If
            End If
         End If
      Else
         TransValue = GetSpecialOutputFlags(3, False)
         JctIndex = 0
      End If
   End Sub

   ''' <summary>
   ''' Same steps as the junction routine, but for pump summary rows and keyed by the pump's index
   ''' in the file.
   ''' </summary>
   Private Sub GetPumpSumJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowPumpIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Integer, ByRef TransValue As Double)
      'The purpose of this routine is to call to get the JctIndex and if need be the TransValue for an MSOutput type of object. It should be just called from routine 
      'GetObjFromOutputRow and GetObjValueFromOutputRow

      'These routines remove several statements that are common to getting the JctIndex and DataFromTransientFile repeated in both routines, and keeps
      ' these routines from being too long

      Dim TransFileIndex As Integer, ObjTypeIndex As Integer

      If Index = -1 Then            ' We are getting Object Index from OutputRow
         JctIndex = MSPumpSumOutput(OutputRow) 'Get Object Index
         ObjTypeIndex = MSPumpSumOutput.ObjTypeIndex(OutputRow)
         TransFileIndex = MSOutputTransFileIndex(MSPumpSumOutput.MSOutScenIndex(OutputRow)) 'Get the Trans File Index
      Else
         ' With Index >= 0, RowPumpIndex turns the grid row into a junction index, so the array
         ' must cover every OutputRow passed in.
         JctIndex = RowPumpIndex(OutputRow)
      End If

      If JctIndex > 0 Then
         If GetDataFromTransientFile Then
            If Index >= 0 Then      'If we are getting value from OutputRow this check will save from checking for Multiple objects again
               TransFileIndex = GetCurrentScenarioTransOutFileIndex()      'Get Trans File index of Current Scenario
               If TransFileIndex > 0 Then
                  If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                     ' The pump lookup passes 0 as the last argument, where the junction routine
                     ' passes the current index.
                     ObjTypeIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypePump, JctObj(JctIndex).Number, 0)
                  Else 'File is not open
                     TransFileIndex = 0
                  End If
               End If

               If TransFileIndex = 0 Then      'No Trans file so try and find transient file
                  If TransOutFile.FileIsOpen Then
                     ObjTypeIndex = GetTransFileIndexFromTag(0, GlobalDeclarations.TransObjTypeEnum.TransObjTypePump, JctObj(JctIndex).Number, 0)
                  Else ' No Trans File Open
                     TransFileIndex = -1
                  End If
               End If
            End If

            If TransFileIndex = 0 Then          'No Index For Tran File so Use Transient Output File
               ' Pump values are read by ObjTypeIndex, the pump's index in the file, not by its
               ' junction index. On the row path it comes straight from the stored row and is
               ' never looked up again.
               TransValue = TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePump, ObjTypeIndex, OutType, 0, TimeStep, "None", True, 0)
            ElseIf TransFileIndex > 0 Then                'We have a valid TransFileIndex to use so use it
               TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePump, ObjTypeIndex, OutType, 0, TimeStep, "None", True, 0)
            Else                 ' No Transient Data to use so set to negative Not available
               TransValue = GetSpecialOutputFlags(3, False)
            End If
            JctIndex = 0
         Else
            TransValue = 0     'Even though not used here it is set so that it is set to something initializes

            'This else is just for the OutputRow and is on the outside to test TextOutput, it can be done within the Routine GetObjFromOutputRow when GetDataFromTransient is false,
            'but would have to test for MultiScen.RowCount > 0 That would be fine since it also uses MSJctOutput.....
            'This testing was done here so the MSJctOutput(OutputRow) does not have to be another variable 
            If Index = -1 Then
               JctIndex = MSPumpSumOutput.CurrentScenarioObjIndex(OutputRow)
               If ComponentData.PumpSumOutputParams(OutType).TextOnlyOutput Then
                  If MSPumpSumOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                     JctIndex = -1
                  End If
               End If
            End If
         End If
      Else
         TransValue = GetSpecialOutputFlags(3, False)
         JctIndex = 0
      End If

   End Sub

   ''' <summary>
   ''' Same steps as the pump routine, but for tank summary rows.
   ''' </summary>
   Private Sub GetTankSumJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowTankIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Integer, ByRef TransValue As Double)
      'The purpose of this routine is to call to get the JctIndex and if need be the TransValue for an MSOutput type of object. It should be just called from routine 
      'GetObjFromOutputRow and GetObjValueFromOutputRow

      'These routines remove several statements that are common to getting the JctIndex and DataFromTransientFile repeated in both routines, and keeps
      ' these routines from being too long

      Dim TransFileIndex As Integer, ObjTypeIndex As Integer

      If Index = -1 Then            ' We are getting Object Index from OutputRow
         JctIndex = MSTankSumOutput(OutputRow) 'Get Object Index
         ObjTypeIndex = MSTankSumOutput.ObjTypeIndex(OutputRow)
         TransFileIndex = MSOutputTransFileIndex(MSTankSumOutput.MSOutScenIndex(OutputRow)) 'Get the Trans File Index
      Else
         ' With Index >= 0, RowTankIndex turns the grid row into a junction index, so the array
         ' must cover every OutputRow passed in.
         JctIndex = RowTankIndex(OutputRow)
      End If

      If JctIndex > 0 Then
         If GetDataFromTransientFile Then
            If Index >= 0 Then      'If we are getting value from OutputRow this check will save from checking for Multiple objects again
               TransFileIndex = GetCurrentScenarioTransOutFileIndex()      'Get Trans File index of Current Scenario
               If TransFileIndex > 0 Then
                  If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                     ObjTypeIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypeTank, JctObj(JctIndex).Number, 0)
                  Else 'File is not open
                     TransFileIndex = 0
                  End If
               End If

               If TransFileIndex = 0 Then      'No Trans file so try and find transient file
                  If TransOutFile.FileIsOpen Then
                     ObjTypeIndex = GetTransFileIndexFromTag(0, GlobalDeclarations.TransObjTypeEnum.TransObjTypeTank, JctObj(JctIndex).Number, 0)
                  Else ' No Trans File Open
                     TransFileIndex = -1
                  End If
               End If
            End If

            If TransFileIndex = 0 Then          'No Index For Tran File so Use Transient Output File
               ' Tank values are read by ObjTypeIndex, the tank's index in the file, taken from
               ' the stored row or from the lookup above.
               TransValue = TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeTank, ObjTypeIndex, OutType, 0, TimeStep, "None", True, 0)
            ElseIf TransFileIndex > 0 Then                'We have a valid TransFileIndex to use so use it
               TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeTank, ObjTypeIndex, OutType, 0, TimeStep, "None", True, 0)
            Else                 ' No Transient Data to use so set to negative Not available
               TransValue = GetSpecialOutputFlags(3, False)
            End If
            JctIndex = 0
         Else
            TransValue = 0     'Even though not used here it is set so that it is set to something initializes

            'This else is just for the OutputRow and is on the outside to test TextOutput, it can be done within the Routine GetObjFromOutputRow when GetDataFromTransient is false,
            'but would have to test for MultiScen.RowCount > 0 That would be fine since it also uses MSJctOutput.....
            'This testing was done here so the MSJctOutput(OutputRow) does not have to be another variable 
            If Index = -1 Then
               JctIndex = MSTankSumOutput.CurrentScenarioObjIndex(OutputRow)
               If ComponentData.TankSumOutputParams(OutType).TextOnlyOutput Then
                  If MSTankSumOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                     JctIndex = -1
                  End If
               End If
            End If
         End If
      Else
         TransValue = GetSpecialOutputFlags(3, False)
         JctIndex = 0
      End If

   End Sub

   ''' <summary>
   ''' Only valves, orifices, screens, check valves and relief valves have a restricted area. Every
   ''' other type, missing units, or an area of 0 or less returns 0.
   ''' </summary>
   Friend Function GetJctRestrictedArea(ByRef jct As Integer) As Double
      'Returns the restricted area in FT^2 based upon jct type or 0 if not valid area

      GetJctRestrictedArea = 0

      Select Case JctObj(jct).JctType
         Case eJunc.valve
            With JctObj(jct).JValve
               ' VB's And does not short-circuit, so both sides are always evaluated. The area is
               ' scaled by the factor for its units, so 72 square inches with a factor of 1/144
               ' gives 0.5 ft^2.
               If UnitsExist(.RestrictedAreaUnits) And .RestrictedArea > 0 Then
                  GetJctRestrictedArea = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)
               End If
            End With
         Case eJunc.orifice
            With JctObj(jct).JOrifice
               If UnitsExist(.RestrictedAreaUnits) And .RestrictedArea > 0 Then
                  GetJctRestrictedArea = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)
               End If
            End With
         Case eJunc.screen
            With JctObj(jct).JScreen
               If UnitsExist(.RestrictedAreaUnits) And .RestrictedArea > 0 Then
                  GetJctRestrictedArea = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)
               End If
            End With
         Case eJunc.valveCheck
            With JctObj(jct).JCheckValve
               If UnitsExist(.RestrictedAreaUnits) And .RestrictedArea > 0 Then
                  GetJctRestrictedArea = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)
               End If
            End With
         Case eJunc.reliefValve
            With JctObj(jct).JReliefValve
               If UnitsExist(.RestrictedAreaUnits) And .RestrictedArea > 0 Then
                  GetJctRestrictedArea = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)
               End If
            End With
         ' These types have no restricted area and keep the 0 set above.
         Case eJunc.pump
         Case eJunc.tank
         Case eJunc.NotDefined
      End Select

   End Function


   ''' <summary>
   ''' The leg from which the most flow will occur
   ''' </summary>
   Friend Function GetPipeInLeg(ByRef PipeIndex As Integer) As Integer

      If ErrorTrap Then On Error Resume Next
      ' This clears any earlier error, so only a failure reading this pipe can trigger the 0
      ' below.
      Err.Clear()

      GetPipeInLeg = PipeObj(PipeIndex).PipeInWhichLeg

      ' This is reached with an error only when ErrorTrap is set, for example when PipeIndex is
      ' outside PipeObj. The result is then 0.
      If Err.Number <> 0 Then
         GetPipeInLeg = 0
      End If

   End Function


#End Region

End Module
