Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO

Imports System.Math

Module Version
    Friend Sub SetDemoColors()
    End Sub

    ''' <summary>
    ''' True for types 1 to 21, 27 and 28, and False for all others. JctType is ByRef but only read.
    ''' </summary>
    Friend Function IsJctTypeValidForApp(ByRef JctType As Integer) As Boolean
        ' 01/21/09 This slight misnomer is to determine if the JctType is something the app
        '               in and of itself is able to support, as opposed to relying on an
        '               optional add-in module.
        Select Case JctType
            Case 1 To 20, 21
                IsJctTypeValidForApp = True
            Case 27, 28
                IsJctTypeValidForApp = True
            Case Else
                IsJctTypeValidForApp = False
        End Select

        ' From ComplexityLevel 100 up, 13, 14, 18, 19 and 28 are refused as well. SetVersionInfo
        ' sets ComplexityLevel to 0, so this narrower list does not apply after it runs.
        If Not (ComplexityLevel < 100) Then
            Select Case JctType
                Case 13, 14, 18, 19, 28
                    IsJctTypeValidForApp = False
            End Select
        End If

    End Function

    Friend Sub SetupPSIM()
        'Nothing special for Demo
        'THEREFORE...
        'If needed, Please Put Code in SetupPSIM() to Add, Remove, or Change Elements

    End Sub

    Friend Sub SetupDemo()
        'This is the routine for the Software Demo which
        '   sets the limited # of pipes.

        If DemoType = 1 Then MaxAllowedPipes = 5

        ' Don't give people who don't understand the situation the option
        ' to purchase - not valid when running the example...
        FORMMenus.tb_Help_WebSupport.Visible = False
        FORMMenus.tb_Help_WebLatest_Release.Visible = False
        FORMMenus.tb_Help_UserGuides.Visible = False

        ' Don't let people play with the stuef we demo...
        FORMMDI.tb_ShowAllObjs.Enabled = False

        ' The workspace is cleared before the showcase is looked for, so a missing file leaves an
        ' empty model.
        FORMMDI.MNU_FileNew()
        FORMWorkspace.DiagramWS.AFTClear()

        ' The showcase is opened with DemoType 4 and a limit of 99999 pipes.
        DemoType = 4
        MaxAllowedPipes = 99999

        Try
            ' If Examples cannot be made current, the application folder is tried. If that also
            ' fails, the current directory is left as it was.
            System.Environment.CurrentDirectory = My.Application.Info.DirectoryPath & "\Examples"
        Catch
            Try
                System.Environment.CurrentDirectory = My.Application.Info.DirectoryPath
            Catch ex As Exception
                'ends up looking in "System32" directory
            End Try
        End Try

        ProjectName = "US - AFT Fathom Demo Showcase.fth"
        ' The path is built from whichever directory ended up current.
        ProjectPathName = System.Environment.CurrentDirectory & "\" & ProjectName

        If Not FileExists(ProjectPathName) Then
            Dim TmpMessage As String = "Cannot find the Demo Showcase model:" & vbNewLine & vbNewLine & ProjectPathName
            TmpMessage = TmpMessage & vbNewLine & vbNewLine & _
                         "You can open one of the Example or Verification model using File->Open"
            ShowMessage(TmpMessage, , MessageBoxIcon.Error)
            ' When the showcase is missing, the path is shown and nothing is opened.
            Return
        End If

        DisplayTextSpecByLayer.Clear()

        Call OpenNamedBuildFile()

    End Sub

    ''' <summary>
    ''' Types 3 and 8 are handled though not listed above; 8 is the assembly's major.minor.build.
    ''' Any other number returns an empty string.
    ''' </summary>
    Friend Function GetAppVersionString(ByRef VersionType As Integer) As String
        ' Returns a string containing version information.
        '   Possible values for VersionType are:
        '       0 = Full Version Information (App Name, AppType, Version, and Patch, and Library info as appropriate)
        '       1 = AppType, Version, Patch (if exists)
        '       2 = Just Library Information if "L" or patch info if "P"
        '       4 = App Version and Patch (don't include App Type)
        '       5 = Old Style "AFT Fathom Demo L" (Used in titles)
        '       6 = New Style "AFT Fathom 10 Demo L" (Used in titles"
        '       7 = Version number 
        '       9 = Patch (if exists)
        Dim TmpVersionInfo As String = "Version 13 Demo"
        Dim TmpLibInfo As String = ""
        Dim TmpPatchString As String = ""
        Dim TmpPipeLimit As String = ""
        ' Only a limit of exactly 25 adds the pipe-count note. With the 5 that SetVersionInfo
        ' sets, nothing is added.
        If MaxAllowedPipes = 25 Then TmpPipeLimit = "(25 pipes)"

        If VersionType = 0 Then
            If ViewerVersion Then
                ' The suffix is cut by length: " Viewer" is 7 characters and " Demo" is 5.
                ' AFTAppName must therefore end with the suffix SetVersionInfo gives it, and a
                ' shorter name makes Substring raise.
                GetAppVersionString = AFTAppName.Substring(0, AFTAppName.Length - 7).Trim & " " & TmpVersionInfo
            Else
                ' Get a string like "AFT Fathom 13 Academic Version 1.00.00"
                If DemoType = 0 Then                 'Official Release
                    GetAppVersionString = AFTAppName & " " & TmpVersionInfo
                Else                                    'Demos or Custom
                    GetAppVersionString = AFTAppName.Substring(0, AFTAppName.Length - 5) & " " & TmpVersionInfo
                End If
            End If

            If String.IsNullOrEmpty(TmpPipeLimit) = False Then GetAppVersionString = GetAppVersionString & " " & TmpPipeLimit
            If String.IsNullOrEmpty(TmpPatchString) = False Then GetAppVersionString = GetAppVersionString & " " & TmpPatchString
            If String.IsNullOrEmpty(TmpLibInfo) = False Then GetAppVersionString = GetAppVersionString & " " & TmpLibInfo

        ElseIf VersionType = 1 Then
            GetAppVersionString = TmpVersionInfo
            If String.IsNullOrEmpty(TmpPipeLimit) = False Then GetAppVersionString = GetAppVersionString & " " & TmpPipeLimit
            GetAppVersionString = GetAppVersionString.Trim

        ElseIf VersionType = 2 Then
            GetAppVersionString = TmpLibInfo

        ElseIf VersionType = 3 Then
            GetAppVersionString = TmpVersionInfo
            If String.IsNullOrEmpty(TmpLibInfo) = False Then GetAppVersionString = GetAppVersionString & " " & TmpLibInfo

        ElseIf VersionType = 4 Then
            If TmpPatchString.Length > 0 Then
                GetAppVersionString = TmpVersionInfo & " " & TmpPatchString
            Else
                GetAppVersionString = TmpVersionInfo
            End If
            GetAppVersionString = GetAppVersionString.Trim

        ElseIf VersionType = 5 Then
            ' Types 5 and 6 read names set by SetVersionInfo, which must have run first.
            GetAppVersionString = "AFT " & AppName

        ElseIf VersionType = 6 Then
            GetAppVersionString = "AFT " & AppNameVer

        ElseIf VersionType = 7 Then
            Dim TmpLoc As Integer = TmpVersionInfo.IndexOf(" ")
            GetAppVersionString = RightX(TmpVersionInfo, TmpLoc + 1)
            GetAppVersionString = GetAppVersionString.Trim

        ElseIf VersionType = 8 Then
            ' 09/07/10 .NET / Visual Studio versions of the version number
            GetAppVersionString = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        ElseIf VersionType = 9 Then
            If TmpPatchString.Length > 0 Then
                GetAppVersionString = TmpLibInfo.Replace("(", "").Replace(")", "") & " " & TmpPatchString
            Else
                GetAppVersionString = TmpLibInfo.Replace("(", "").Replace(")", "")
            End If
            GetAppVersionString = GetAppVersionString.Trim

        Else
            GetAppVersionString = ""
        End If


    End Function

    ''' <summary>
    ''' Nothing is assigned, so this always returns False.
    ''' </summary>
    Friend Function DemoOption1Valid() As Boolean

    End Function

    ''' <summary>
    ''' Nothing is assigned, so this always returns False.
    ''' </summary>
    Friend Function DemoOption2Valid() As Boolean

    End Function

    ''' <summary>
    ''' Lines are joined with vbNewLine. The full form lists third-party notices and the short form
    ''' ends with a pointer to Help/About instead. Sizing lines appear only when
    ''' IsAutomatedSizingUsedAny is True.
    ''' </summary>
    Friend Function GetCopyrightInfo(Optional ByVal ShowFullInfo As Boolean = False) As String
        'Copyright text Appears on Page 1 of the "Welcome to" Screen (only when Flowmaster is the highest running module).
        '   that is a process.

        GetCopyrightInfo = "Copyright © 1994-2023"
        GetCopyrightInfo = GetCopyrightInfo & vbNewLine & "BrimeRia Corporation."
        If IsAutomatedSizingUsedAny() = True Then GetCopyrightInfo = GetCopyrightInfo & vbNewLine & "Powered by IntelliFlow® technology."

        If ShowFullInfo Then
            GetCopyrightInfo = GetCopyrightInfo & vbNewLine & " -- Portions Copyright © Microsoft Corporation."
            GetCopyrightInfo = GetCopyrightInfo & vbNewLine & " -- Portions Copyright © Madison Technical Software."
            GetCopyrightInfo = GetCopyrightInfo & vbNewLine & " -- Chempak is a trademark of Madison Technical Software."
            GetCopyrightInfo = GetCopyrightInfo & vbNewLine & " -- NIST REFPROP Copyright © U.S. Secretary of Commerce."
            ' The doubled ampersand shows as one in controls that treat & as a mnemonic prefix.
            If IsAutomatedSizingUsedAny() = True Then GetCopyrightInfo = GetCopyrightInfo & vbNewLine & " -- Portions Copyright © Vanderplaats Research && Development, Inc."
        End If

        GetCopyrightInfo = GetCopyrightInfo & vbNewLine & "All Rights Reserved."
        If Not ShowFullInfo Then GetCopyrightInfo = GetCopyrightInfo & vbNewLine & "See Help/About for additional details."

    End Function

    Friend Function GetWarningText() As String
        'Copyright text Appears on Page 1 of the "Welcome to" Screen (only when Flowmaster is the highest running module).
        '   that is a process.

        GetWarningText = "Warning:  This product is licensed to you pursuant to the terms of the"
        GetWarningText = GetWarningText & " BrimeRia license agreement included with the original software,"
        GetWarningText = GetWarningText & " and is protected by copyright law and"
        GetWarningText = GetWarningText & " international treaties. Unauthorized reproduction or distribution"
        GetWarningText = GetWarningText & " may result in severe civil and criminal penalties, and will be"
        GetWarningText = GetWarningText & " prosecuted to the maximum extent possible under the law."

    End Function

    Friend Sub SetVersionInfo()

        ViewerVersion = False

        Dim TmpSuffix As String = " Demo"
        AcademicVersion = False
        ComplexityLevel = 0
        ' If both flags were True, " Student" would win because its test runs last.
        If ViewerVersion Then TmpSuffix = " Viewer"
        If AcademicVersion Then TmpSuffix = " Student"

        AppName = "Fathom"
        AppNameVer = "Fathom 13"
        If AcademicVersion Then
            AppVersion = "01090005"
        Else
            AppVersion = "01130107"
        End If

        ' GetAppVersionString strips this suffix by its length, so its text and the lengths there
        ' must agree.
        AFTAppName = "AFT " & AppName & TmpSuffix
        AFTAppNameVer = "AFT " & AppNameVer & TmpSuffix

        DemoType = 4
        MaxAllowedPipes = 5

        ChempakVersionRequired = "1.4"

        ' AppRD is the date of the call as eight digits, year then month then day.
        AppRD = Format$(Today, "yyyyMMdd")

    End Sub

    Friend Function ConfirmDemoForm() As Integer


        ' Always returns -1, whatever the demo state.
        Return -1

    End Function

    Public Sub ShowSupportForm()
        Dim temp_DW As New Support_Form
        temp_DW.ShowDialog()

    End Sub

    ''' <summary>
    ''' Reads ProjectName and the current scenario, so both must already be set for the right
    ''' feature key and GSC state.
    ''' </summary>
    Friend Sub SetDemoModulesByScenario()

        Dim PartName As String = ""
        ' A name with neither prefix leaves PartName empty, so the feature key starts with "-" and
        ' GSCEnabled is left unchanged.
        If ToUpperAFT(ProjectName).StartsWith("US - ") Then
            PartName = ToUpperAFT(ProjectName).Replace("US - ", "")
        ElseIf ToUpperAFT(ProjectName).StartsWith("METRIC - ") Then
            PartName = ToUpperAFT(ProjectName).Replace("METRIC - ", "")
        End If

        ' An open demo transaction (ID above zero) is ended before the next one starts for the new
        ' project and scenario.
        If elDemoTransactionIDCurrent > 0 Then oShafer.FeatureEnd(elMod.LicenseCodeComputerUser, elDemoTransactionIDCurrentDescription, elDemoTransactionIDCurrent)
        Call FeatureStartAndStop("DEMO", PartName & "-" & ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).Name), Nothing, True, elDemoTransactionIDCurrent, elDemoTransactionIDCurrentDescription)

        Select Case ToUpperAFT(PartName)
            Case "AFT FATHOM DEMO SHOWCASE.FTH"
                ' GSC is enabled only for this one showcase scenario path. Other showcase
                ' scenarios switch it off, and other projects leave it as it was.
                Select Case ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).FullPath)
                    Case "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/GOAL SEEK AND CONTROL (GSC) ADD-ON MODULE"
                        GSCEnabled = True
                    Case Else
                        GSCEnabled = False
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Returns -1 when the loaded model may run in the demo and 0 when it may not. On 0 the reason
    ''' has already been shown to the user.
    ''' </summary>
    Friend Function CheckDemoOK(Optional ByVal CheckFileNameOnly As Boolean = False) As Integer

        'This function tests a specific build file with the demo.Setup file to see if it is valid.
        'Function Returns
        '- Ok if the build file is consistent with demo.setup.
        '- Invalid if the build file is not consistant with the demo.setup file.

        ''///////////////////////////////////////
        ''Initialize constants, variables.////////
        ''///////////////////////////////////////


        If EXE_Mode Then On Error Resume Next

        ' Under EXE_Mode any runtime error in this function skips the failing statement and
        ' carries on. Outside it the error goes to the caller.
        Dim DemoMsg As String ' message to return to the user.

        ' The date test compares file timestamps against this fixed value, not the clock. It is
        ' stored as text and DateDiff turns it back into a date.
        Dim NowDate As String = #11/7/2023#
        Dim FileDate As String
        Dim DateOffset As Single 'a date designed to give them 3 days to get to work 
        Dim OKFlag As Integer

        Dim ExNum As Integer

        Dim SearchString As String
        Dim SubStart, SubEnd As Integer

        Dim ExOK As Boolean
        Dim Temp As String
        Dim TempNumber As Integer

        '//////////////////////////////////////////////////////////////////////////////////////////
        'Check that the version is being run - user/place is ok
        '//////////////////////////////////////////////////////////////////////////////////////////

        '///////////////////////////////////////////////////
        'LEGAL NOTE: --- DO NOT DELETE THIS LEGAL CODE! ---
        'This code does not affect the Demo.full version.
        'Do not use Demo.setup to limit pipe parameters
        'for the full version for any reason.
        '///////////////////////////////////////////////////

        SearchString = "FthVerify"   'file name must start with this
        TempNumber = 80
        ' Increment is fixed at 1, so only the Increment = 1 table below picks the expected
        ' counts.
        Dim Increment As Integer = 1    '1 means name has * or * (causes name increment by 1)
        '           '11 means name has # * (causes name increment by 11)
        '           '9 means name has * ## (causes name increment by 9)
        Dim SearchStringLen As Integer = SearchString.Length
        ' Inside this function OKFlag -1 means refuse and anything else means allow, the reverse
        ' of the value returned.
        OKFlag = -1
        ExOK = False
        ' The prefix match ignores case. A ProjectName shorter than the prefix does not match.
        If ToUpperAFT(ProjectName).StartsWith(ToUpperAFT(SearchString)) Then ExOK = True

        If ExOK Then
            'This is the only section where demo.setup is used
            DemoMsg = "You may only run one of the Verification files in Demo Option 3. This Verification file has been modified."
            OKFlag = 0

            '   search string is standard, like Fthverify*.fth
            Temp = ToUpperAFT(ProjectName)
            ' The character after the first digit sets the width. "FthVerify7.fth" reads one digit
            ' (7) and "FthVerify45.fth" reads two (45). At most two digits are ever read.
            If Mid(ProjectName, SearchStringLen + 2, 1) = "." Then
                ExNum = Val(Mid(ProjectName, SearchStringLen + 1, 1))
            Else
                ExNum = Val(Mid(ProjectName, SearchStringLen + 1, 2))
            End If

            If Increment = 11 Then
                ' 05/25/10 effectively FM1.FTH - FM7.FTH
                Select Case ExNum
                    Case 1, 3
                        SubStart = 1 : SubEnd = 2 'set beginning x positions of elbow and tee.
                    Case 2
                        SubStart = 2 : SubEnd = 3 'set beginning x positions of elbow and tee.
                    Case 4
                        SubStart = 4 : SubEnd = 5 'set beginning x positions of elbow and tee.
                End Select
            ElseIf Increment = 1 Then
                Select Case ExNum
                    ' These numbers leave OKFlag at -1, so they are always refused. IsANSExample
                    ' lists the same four files, so the user sees the ANS message instead of the
                    ' empty one set here.
                    Case 77, 78, 79, 80 'verification file - not in demo setup file
                        SubStart = -9999 : SubEnd = -9999 'set beginning x positions of elbow and tee.
                        OKFlag = -1      'Set TRUE for this Set
                        DemoMsg = ""      'Initial message to user.
                        '       - Sets position for each pattern to match (max # of elbows, max # of tees).
                        '       - Sets OK Flag if numbers are not less than or equal.
                        '///////////////////
                        'Examples start....
                        '///////////////////
                    Case 4, 5, 6, 7, 19, 20, 21, 24, 25, 27, 28, 29, 30, 31, 34, 39, 49, 50, 51, 56, 57, 70, 71, 75
                        ' Each pair is the exact MaxPipeIndex and MaxJctIndex of the unmodified
                        ' file. An edit that changes either index gets the run refused.
                        SubStart = 1 : SubEnd = 2 'set beginning x positions of elbow and tee.
                    Case 43, 48, 54
                        SubStart = 2 : SubEnd = 2 'set beginning x positions of elbow and tee.
                    Case 3, 17, 18, 22, 37, 40, 42, 55, 72, 73, 74
                        SubStart = 2 : SubEnd = 3 'set beginning x positions of elbow and tee.
                    Case 23 '11
                        SubStart = 4 : SubEnd = 6 'set beginning x positions of elbow and tee.
                    Case 45 '12
                        SubStart = 2 : SubEnd = 4 'set beginning x positions of elbow and tee.
                    Case 1, 9, 12, 13, 14, 15, 16, 35, 44 '13
                        SubStart = 3 : SubEnd = 4 'set beginning x positions of elbow and tee.
                    Case 76 '14
                        SubStart = 3 : SubEnd = 6 'set beginning x positions of elbow and tee.
                    Case 8, 32, 38, 53 '15
                        SubStart = 4 : SubEnd = 5 '
                    Case 10 '17
                        SubStart = 6 : SubEnd = 5 '
                    Case 41 '18
                        SubStart = 5 : SubEnd = 6 '
                    Case 36, 47 '19
                        SubStart = 6 : SubEnd = 7 '
                    Case 11 '20
                        SubStart = 8 : SubEnd = 7 '
                    Case 46 '21
                        SubStart = 7 : SubEnd = 8 '
                    Case 59 '1008
                        SubStart = 10 : SubEnd = 10 '
                    Case 63 '1011
                        SubStart = 8 : SubEnd = 8 '
                    Case 60 '1012
                        SubStart = 9 : SubEnd = 8 '
                    Case 58 '1013
                        SubStart = 6 : SubEnd = 9 '
                    Case 26 '1014
                        SubStart = 8 : SubEnd = 9 '
                    Case 64 '1017
                        SubStart = 10 : SubEnd = 9 '
                    Case 52 '1018
                        SubStart = 9 : SubEnd = 10 '
                    Case 65 '1020
                        SubStart = 12 : SubEnd = 10 '
                    Case 33 '1022
                        SubStart = 10 : SubEnd = 11 '
                    Case 2 '1023
                        SubStart = 11 : SubEnd = 12 '
                    Case 61 '1024
                        SubStart = 17 : SubEnd = 12 '
                    Case 66 '1050
                        SubStart = 16 : SubEnd = 14 '
                    Case 67 '1055
                        SubStart = 31 : SubEnd = 21 '
                    Case 62 '1075
                        SubStart = 48 : SubEnd = 32 '
                    Case 69 '1085
                        SubStart = 70 : SubEnd = 40 '
                    Case 68 '1095
                        SubStart = 68 : SubEnd = 44 '
                    ' Numbers not listed must have MaxPipeIndex 1 and MaxJctIndex 2.
                    Case Else
                        SubStart = 1 : SubEnd = 2
                End Select
            ElseIf Increment = 9 Then
                ' 05/25/10 effectively FS1.FTH - FS7.FTH
                Select Case ExNum
                    Case 1, 4, 5, 6, 7, 8, 9, 10, 16, 19
                        SubStart = 1 : SubEnd = 2
                    Case 2, 20, 22
                        SubStart = 2 : SubEnd = 4
                    Case 3, 13, 14, 18
                        SubStart = 2 : SubEnd = 3
                    Case 11, 12
                        SubStart = 8 : SubEnd = 8 '
                    Case 15 '7
                        SubStart = 6 : SubEnd = 7 '
                    Case 17 '8
                        SubStart = 3 : SubEnd = 4 '
                    Case 21 '9
                        SubStart = 7 : SubEnd = 8 '
                        'unacknowledged custom create examples that use folder examples - will need to be renamed
                    Case Else
                        SubStart = 0 : SubEnd = 0
                End Select
            ElseIf Increment = 6 Then
                ' 05/25/10 effectively ZR1.FTH - ZR3.FTH
                Select Case ExNum
                    Case 1, 2, 3, 4, 6, 7, 9, 10, 11, 12, 14, 15, 16, 17, 18, 19, 20, 21
                        SubStart = 1 : SubEnd = 2
                    Case 5
                        SubStart = 3 : SubEnd = 6
                    Case 8
                        SubStart = 2 : SubEnd = 3
                    Case 13
                        SubStart = 2 : SubEnd = 4
                    Case Else
                        SubStart = 1 : SubEnd = 2
                End Select
            ElseIf Increment = 16 Then
                ' 05/25/10 effectively TP1.FTH - TP7.FTH
                Select Case ExNum
                    Case 1, 3
                        SubStart = 1 : SubEnd = 2 'set beginning x positions of elbow and tee.
                    Case 2
                        SubStart = 2 : SubEnd = 3 'set beginning x positions of elbow and tee.
                    Case 4
                        SubStart = 4 : SubEnd = 5 'set beginning x positions of elbow and tee.
                End Select
            End If

            ''//////////////////////////////////////////////////////////////////////////////////////////
            ''Test 1 - Is file within one day of being created. (2 hours in this case.)
            ''//////////////////////////////////////////////////////////////////////////////////////////

            FileDate = FileDateTime(ProjectPathName)
            ' DateDiff with "d" counts calendar-day boundaries from the file timestamp to NowDate.
            DateOffset = DateDiff("d", FileDate, NowDate)

            'If the date is less than negative 1 day or greater than 1 day, it is invalid.
            '**********************************************************************
            'Make the file date ok - so anyone can run our files.
            '**********************************************************************
            If EXE_Mode = False Then ' Space added to comment this line out.
                ' Outside EXE_Mode the age test always passes.
                DateOffset = 0
            End If

            ' Only a file dated on NowDate's day (0) or the day before (1) passes. A file stamped
            ' later than NowDate is negative, and one two or more days older is over 1; both are
            ' refused. A refusal here still shows the DemoMsg set above at the end of the
            ' function.
            If DateOffset < 0 Or DateOffset > 1 Then
                OKFlag = -1 ' This causes a failure but no message at all.
            Else
                '//////////////////////////////////////////////////////////////////////////////////////////
                'Test 2 -Is pipe and jct count within a certain range. This is designed as a sanity test.
                'This test overrides prior tests if the counts in the file are not valid.
                'Too Many pipes or junctions disqualifies.
                '//////////////////////////////////////////////////////////////////////////////////////////
                If ExNum < 1 Then
                    ' Val gives 0 when no digit follows the prefix, so such names are refused
                    ' here.
                    OKFlag = -1
                Else
                    'If counts are valid, test with information in demo.Setup file.
                    'at this point we know that our title is consistent with one of our examples.
                    'we just need to check that the search text is at same location in the build and setup files.
                    'skip test if valid flag was already set TRUE.
                    If SubStart < 0 And SubEnd < 0 Then
                    ElseIf ExOK Then
                        ' Both indexes must match exactly. More or fewer pipes or junctions than
                        ' expected refuses the file.
                        If MaxPipeIndex <> SubStart Or MaxJctIndex <> SubEnd Then
                            OKFlag = -1     'Set FALSE for this set.
                        End If
                    Else
                        OKFlag = -1         'Set FALSE for this set.
                    End If 'End test 2.
                End If
            End If
        Else
            '///////////////////////////////////////////////////
            'LEGAL NOTE: --- DO NOT DELETE THIS LEGAL CODE! ---
            'This code does not affect the Demo.full version.
            'Do not use Demo.setup to limit pipe parameters
            'for the full version for any reason.
            '///////////////////////////////////////////////////
            DemoMsg = "You may only run one of the Example files in the demo version. This Example file has been modified."

            ' OKFlag stays 0 only if the title is listed below, the date test passes and the
            ' counts match.
            OKFlag = 0 'TRUE.

            ' 12/30/16 No more subtitle to remove from index
            Dim TmpTitle1 As String = ""
            ' Titles are matched with "US - " or "METRIC - " removed, so both unit versions share
            ' one entry. A name with neither prefix leaves TmpTitle1 empty, matches nothing, and
            ' is refused by the ExOK check further down. Replace removes every occurrence of the
            ' prefix text, not only the leading one.
            If ToUpperAFT(ProjectName).StartsWith("US - ") Then
                TmpTitle1 = ToUpperAFT(ProjectName).Replace("US - ", "")
            ElseIf ToUpperAFT(ProjectName).StartsWith("METRIC - ") Then
                TmpTitle1 = ToUpperAFT(ProjectName).Replace("METRIC - ", "")
            End If

            ' Each listed title sets ExOK and the index pair its unmodified file has. Some titles
            ' choose the pair by the current scenario's full path or name, because scenarios in
            ' one file differ in size.
            Select Case ToUpperAFT(TmpTitle1)
                ' 12/18/13 These need to go by the title
                Case "AFT FATHOM DEMO SHOWCASE.FTH"
                    ExOK = True
                    Select Case ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).FullPath)
                        Case "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/SIZING/VALVE & ORIFICE SIZING FOR FLOWRATE", _
                            "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/SIZING/PUMP SIZING"
                            SubStart = 14 : SubEnd = 16
                        Case "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/SIZING/RELIEF VALVE SIZING"
                            SubStart = 10 : SubEnd = 10
                        Case "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/PUMP MODELING/MULTI-PUMP ARRANGEMENTS (PARALLEL-SERIES)"
                            SubStart = 26 : SubEnd = 28
                        Case "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/COMPONENT MODELING/SPRAYS"
                            SubStart = 37 : SubEnd = 38
                        Case "WELCOME TO THE AFT FATHOM DEMO!/GETTING STARTED WITH RESULTS/HEAT TRANSFER/HEAT EXCHANGERS"
                            SubStart = 12 : SubEnd = 12
                        Case Else
                            ' Other scenarios under the welcome root expect 7 and 8 only when the
                            ' counts for component types 17, 8 and 2 are exactly 1, 2 and 3.
                            ' Otherwise 0 and 0 is expected.
                            If ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).FullPath).Contains("WELCOME TO THE AFT FATHOM DEMO!") Then
                                If NumberOfComponentTypes(17) = 1 _
                                        And NumberOfComponentTypes(8) = 2 _
                                        And NumberOfComponentTypes(2) = 3 Then
                                    SubStart = 7 : SubEnd = 8
                                Else
                                    SubStart = 0 : SubEnd = 0
                                End If
                            Else
                                SubStart = 0 : SubEnd = 0
                            End If
                    End Select
                    ' The showcase must also hold exactly 37 scenarios. Any other count forces the
                    ' expected indexes to 0 and 0, which only a model with both indexes at 0
                    ' matches.
                    If ScenarioMgr.NumScenarios <> 37 Then SubStart = 0 : SubEnd = 0
                Case "BEGINNER - COST CALCULATION.FTH"
                    ExOK = True
                    SubStart = 10 : SubEnd = 9
                Case "CONTROL VALVE.FTH", "CONTROL VALVE - ANS.FTH"
                    ExOK = True
                    SubStart = 2 : SubEnd = 3
                Case "CONTROLLED HEAT EXCHANGER TEMPERATURE.FTH", _
                     "CONTROLLED HEAT EXCHANGER TEMPERATURE - GSC.FTH", _
                     "CONTROLLED HEAT EXCHANGER TEMPERATURE - XTS.FTH"
                    ExOK = True
                    SubStart = 10 : SubEnd = 9
                Case "COOLING SYSTEM.FTH", _
                     "COOLING SYSTEM - GSC.FTH", _
                     "COOLING SYSTEM - ANS.FTH", _
                     "COOLING SYSTEM - CREATING LIBRARIES - ANS.FTH"
                    ExOK = True
                    SubStart = 22 : SubEnd = 19
                Case "COOLING SYSTEM MULTIPLE DESIGN CASES - ANS.FTH"
                    ExOK = True
                    ' 12/30/16 SubScenario is now Fully Defined
                    Select Case ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).FullPath)
                        Case "BASE SCENARIO/LIFE CYCLE COST/DEPENDENT DESIGN CASES"
                            SubStart = 44 : SubEnd = 38
                        Case Else
                            SubStart = 22 : SubEnd = 19
                    End Select
                Case "CRUDE OIL PIPELINE.FTH"
                    ExOK = True
                    SubStart = 3 : SubEnd = 4
                Case "BEGINNER - FILLING A TANK - XTS.FTH"
                    ExOK = True
                    SubStart = 2 : SubEnd = 3
                Case "FIXED HEAD SUPPLY TANK - GSC XTS.FTH"
                    ExOK = True
                    SubStart = 3 : SubEnd = 4
                Case "FREON DELIVERY SYSTEM WITH HEAT TRANSFER.FTH", _
                     "HEAT EXCHANGER SYSTEM.FTH"
                    ExOK = True
                    SubStart = 7 : SubEnd = 7
                Case "HEAT TRANSFER IN A PIPE.FTH", _
                     "BEGINNER - HEAT TRANSFER IN A PIPE.FTH", _
                     "BEGINNER - HEAT TRANSFER IN A PIPE - GSC.FTH"
                    ExOK = True
                    SubStart = 1 : SubEnd = 2
                Case "HOT WATER SYSTEM.FTH"
                    ExOK = True
                    SubStart = 24 : SubEnd = 21
                Case "HOT WATER SYSTEM - ANS.FTH"
                    ExOK = True
                    ' 12/30/16 SubScenario is now Fully Defined
                    Select Case ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).FullPath)
                        Case "BASE SCENARIO/AFTER SIZING/SIZING WITH PUMP A OFF"
                            SubStart = 48 : SubEnd = 42
                        Case Else
                            SubStart = 24 : SubEnd = 21
                    End Select
                Case "HOUSING PROJECT.FTH", _
                     "HOUSING PROJECT - INITIAL.FTH"
                    ExOK = True
                    SubStart = 25 : SubEnd = 25
                Case "HOUSING PROJECT - XTS.FTH"
                    ExOK = True
                    SubStart = 28 : SubEnd = 28
                Case "HOUSING PROJECT - ANS.FTH"
                    ExOK = True
                    SubStart = 75 : SubEnd = 75
                Case "MODEL CALIBRATION WITH PIPE VARIABLES - GSC.FTH"
                    ExOK = True
                    SubStart = 6 : SubEnd = 7
                Case "NFPA FIREWATER SYSTEM - FINAL.FTH", _
                    "NFPA FIREWATER SYSTEM - GSC.FTH", _
                    "NFPA FIREWATER SYSTEM - INITIAL.FTH"
                    ExOK = True
                    SubStart = 53 : SubEnd = 54
                Case "NON-NEWTONIAN MILL DISCHARGE SLURRY.FTH"
                    ExOK = True
                    ' 12/30/16 SubScenario is now Fully Defined
                    Select Case ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).FullPath)
                        Case "BASE SCENARIO/BINGHAM PLASTIC", "BASE SCENARIO/POWER LAW"
                            SubStart = 5 : SubEnd = 10
                        Case Else
                            SubStart = 1 : SubEnd = 2
                    End Select
                Case "NON-NEWTONIAN PHOSPHATES PUMPING.FTH"
                    ExOK = True
                    SubStart = 6 : SubEnd = 9
                Case "PLANT COOLING COST CALCULATION - FINAL.FTH", _
                     "PLANT COOLING COST CALCULATION - INITIAL.FTH"
                    ExOK = True
                    SubStart = 34 : SubEnd = 30
                Case "PUMP SIZING AND SELECTION WITH FLOW CONTROL VALVES.FTH", _
                     "PUMP SIZING AND SELECTION WITH FLOW CONTROL VALVES - GSC.FTH"
                    ExOK = True
                    SubStart = 9 : SubEnd = 9
                Case "PUMP SIZING FOR SAND TRANSFER SYSTEM - SSL.FTH"
                    ExOK = True
                    SubStart = 3 : SubEnd = 4
                Case "RESERVOIR BALANCE - XTS.FTH"
                    ExOK = True
                    SubStart = 2 : SubEnd = 3
                Case "SIZING A PUMP.FTH"
                    ExOK = True
                    SubStart = 2 : SubEnd = 3
                Case "SLURRIES WITH VARIABLE FLUID PROPERTIES - SSL.FTH"
                    ExOK = True
                    ' 12/30/16 SubScenario is now Fully Defined
                    If ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).Name) = "SLURRY TO PUMP SUCTION" Then
                        ' Both named slurry scenarios expect 3 and 4, and every other scenario
                        ' expects 2 and 3.
                        SubStart = 3 : SubEnd = 4
                    ElseIf ToUpperAFT(ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).Name) = "SLURRY TO PUMP DISCHARGE" Then
                        SubStart = 3 : SubEnd = 4
                    Else
                        SubStart = 2 : SubEnd = 3
                    End If
                Case "SLURRY SYSTEM FEASIBILITY STUDY - SSL.FTH"
                    ExOK = True
                    SubStart = 1 : SubEnd = 2
                Case "SPRAY DISCHARGE SYSTEM.FTH", _
                     "SPRAY DISCHARGE SYSTEM - GSC.FTH"
                    ExOK = True
                    SubStart = 11 : SubEnd = 12
                Case "BEGINNER - THREE RESERVOIR.FTH", _
                     "BEGINNER - THREE RESERVOIR - ANS.FTH"
                    ExOK = True
                    SubStart = 3 : SubEnd = 4
                Case "VALVE CLOSING - XTS.FTH"
                    ExOK = True
                    SubStart = 3 : SubEnd = 4
                Case "VARIABLE DEMAND - XTS.FTH"
                    ExOK = True
                    SubStart = 19 : SubEnd = 19
                Case "VARIABLE DRIVE - ANS.FTH"
                    ExOK = True
                    SubStart = 23 : SubEnd = 20
                    '       - Sets position for each pattern to match (max # of elbows, max # of tees).
                    '       - Sets OK Flag if numbers are not less than or equal.
            End Select

            ''//////////////////////////////////////////////////////////////////////////////////////////
            ''Test 1 - Is file within one day of being created. (2 hours in this case.)
            ''//////////////////////////////////////////////////////////////////////////////////////////

            FileDate = FileDateTime(ProjectPathName)
            DateOffset = DateDiff("d", FileDate, NowDate)

            'If the date is less than negative 1 day or greater than 1 day, it is invalid.
            '**********************************************************************
            'Make the file date ok - so anyone can run our files.
            '**********************************************************************
            If EXE_Mode = False Then ' Space added to comment this line out.
                DateOffset = 0
            End If

            'CheckFileNameOnly setting means that the actual contents aren't checked - this
            '   is required for the combined examples.  (e.g. Metric - Example.fth)
            If CheckFileNameOnly Then
                ' The name-only check skips the count comparison but still needs a listed title
                ' and, under EXE_Mode, a passing date test. It applies only in this branch, so
                ' verification files are count-checked unless their table entry is negative.
                SubStart = -9999
                SubEnd = -9999
            End If

            If DateOffset < 0 Or DateOffset > 1 Then
                OKFlag = -1 ' This causes a failure but no message at all.
            Else
                '//////////////////////////////////////////////////////////////////////////////////////////
                'Test 2 -Is pipe and jct count within a certain range. This is designed as a sanity test.
                'This test overrides prior tests if the counts in the file are not valid.
                'Too Many pipes or junctions disqualifies.
                '//////////////////////////////////////////////////////////////////////////////////////////

                'If counts are valid, test with information in demo.Setup file.
                'at this point we know that our title is consistent with one of our examples.
                'we just need to check that the search text is at same location in the build and setup files.
                'skip test if valid flag was already set TRUE.
                If SubStart < 0 And SubEnd < 0 Then
                ElseIf ExOK Then
                    If MaxPipeIndex <> SubStart Or MaxJctIndex <> SubEnd Then
                        OKFlag = -1     'Set FALSE for this set.
                    End If
                Else
                    OKFlag = -1         'Set FALSE for this set.
                End If 'End test 2.
            End If
        End If

        'The special cases found in a combined Metric/US file are handled here
        '   These are additional examples not set in the regular version.
        'Be sure that all of them are contained in the preceding select statements!
        If ExOK = False Then
            ' Any unlisted name ends here refused, whatever the earlier tests found. Only the
            ' message wording follows CheckFileNameOnly.
            If CheckFileNameOnly Then
                DemoMsg = "You may only open one of the Example or Verification files in demo version."
            Else
                DemoMsg = "You may only run one of the Example or Verification files in demo version."
            End If
            OKFlag = -1
        End If

        ' This test runs last, so an ANS example is refused with the ANS message even when every
        ' earlier test passed. Only the file-name part of ProjectPathName is checked.
        If IsANSExample(Path.GetFileName(ProjectPathName)) Then
            DemoMsg = GetANSMessage()
            OKFlag = -1
        End If

        ' An internal -1 becomes a return of 0 with DemoMsg shown. Anything else becomes -1.
        If OKFlag = -1 Then
            CheckDemoOK = 0
            ShowMessage(DemoMsg, , MessageBoxIcon.Exclamation)
        Else
            CheckDemoOK = -1             'function return value.  TRUE if ok
        End If

    End Function

    Friend Sub ShowANSPopUp()

        Dim TmpMessage As String = GetANSMessage()

        ShowMessage(TmpMessage, , MessageBoxIcon.Exclamation)

    End Sub

    Friend Function GetANSMessage() As String

        GetANSMessage = "Using the Automated Network Sizing Add-on Module (ANS) is beyond the scope of this demo." & _
                        System.Environment.NewLine & System.Environment.NewLine & _
                        "Please contact AFT or an AFT Channel Partner (see https://www.vendor.example) for an evaluation license and documentation."

    End Function


    ''' <summary>
    ''' Names match with or without a "US - " or "METRIC - " prefix and regardless of case. The four
    ''' FthVerify names are listed here too, so CheckDemoOK refuses them with the ANS message.
    ''' </summary>
    Friend Function IsANSExample(ByVal ProjectFileNameIn As String)

        Dim PartName As String = ""
        If ToUpperAFT(ProjectFileNameIn).StartsWith("US - ") Then
            PartName = ToUpperAFT(ProjectFileNameIn).Replace("US - ", "")
        ElseIf ToUpperAFT(ProjectFileNameIn).StartsWith("METRIC - ") Then
            PartName = ToUpperAFT(ProjectFileNameIn).Replace("METRIC - ", "")
        Else
            PartName = ToUpperAFT(ProjectFileNameIn)
        End If

        Select Case PartName
            ' 12/18/13 These need to go by the title
            Case "HOT WATER SYSTEM - ANS.FTH" _
                 , "HOUSING PROJECT - ANS.FTH" _
                 , "HOUSING WATER SUPPLY - ANS.FTH" _
                 , "COOLING SYSTEM - ANS.FTH" _
                 , "COOLING SYSTEM - CREATING LIBRARIES - ANS.FTH" _
                 , "COOLING SYSTEM MULTIPLE DESIGN CASES - ANS.FTH" _
                 , "BEGINNER - THREE RESERVOIR - ANS.FTH" _
                 , "VARIABLE DRIVE - ANS COMPLETE.FTH" _
                 , "VARIABLE DRIVE - ANS.FTH" _
                 , "CONTROL VALVE - ANS.FTH" _
                 , "FTHVERIFY77.FTH", "FTHVERIFY78.FTH", "FTHVERIFY79.FTH", "FTHVERIFY80.FTH"
                Return True
            Case Else
                Return False
        End Select

    End Function

    Friend Sub DBReview()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim temp_DW As New DBShowContent_Form
        temp_DW.ShowDialog()

    End Sub

    Friend Function GetRand(ByVal Max As Integer) As Integer 'Returns a random number between and Max value
        Dim MyMax As Integer = Max
        Dim MyMin As Integer = 1
        ' Rnd is at least 0 and below 1, so the result runs from 1 to Max. With Max = 6, 6 * Rnd
        ' lies in [0, 6), adding 1 gives [1, 7), and Int gives 1 to 6. A Max of 0 or 1 always
        ' returns 1.
        GetRand = Int(((MyMax - MyMin + 1) * Rnd()) + MyMin)

        'NOTES RE: Int and Rnd()
        'Rnd returns a random number between 0 and 1
        'Multiply Rnd(1) by MyMax and MyMax will then have a value between 0 and MyMax
        'Add the difference between MyMax and MyMin to Rnd(1)*MyMax and MyMax will have a value between MyMin and MyMax
        'Rnd is picked as upper bound instead of MyMax-1 so the value will be between MyMin and MyMax, not MyMin and MyMax-1.
        'Int returns the integer portion of whatever argument is passed to it. If value passed to Int is 1.99 Int will return 1
        'Int returns the integer portion of MyMax*Rnd() + MyMin thus giving a whole number

    End Function
    Private Sub HideDemoMenus()
        FORMMenus.tb_Help_HowtoOrder.Visible = False
        FORMMenus.tb_Help_ChangeDemoOption.Visible = False
    End Sub

    Public Sub ShowDBFromCnnct(ByVal FileDescr As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim temp_DW As New DBShowContent_Form
        ' Labels and buttons are set before ShowDialog because it blocks until the form closes.
        temp_DW.LBL_DBFileName.Text = GetDBFileName(FileDescr)
        temp_DW.LBL_DBName.Text = FileDescr
        temp_DW.BTN_Show.Enabled = True
        temp_DW.BTN_Print.Enabled = True

        temp_DW.ShowDialog()
    End Sub

    Public Sub ShowOrderForm()

        ' Under EXE_Mode a failure while launching the page is not raised to the caller.
        If EXE_Mode Then On Error Resume Next

        Dim URL As String = "https://www.vendor.example/products/ordering"
        Dim Success As Boolean = LaunchApp(URL, 1, False, "")

    End Sub
    Private Sub StudMsg()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' 64 is the value of MessageBoxIcon.Information.
        ShowMessage("This operation cannot be performed with the Student Version of " & AFTAppName & ".", , 64)
    End Sub
    Friend Sub CostDBCreate()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim temp_DW As New DBCreate_Cost_Form
        temp_DW.ShowDialog()
    End Sub

    Friend Sub DBManager()
    End Sub

    Friend Sub BuildKeyboardString(ByRef StringArray() As String, ByRef NumArray As Integer)

        'Integer giving number of array items
        NumArray = 0

        ' ReDim discards whatever array the caller passed in. Bound 100 caps how many entries can
        ' be written before the final trim.
        ReDim StringArray(100)
        'Place items below in arrayString
        Incr(NumArray)
        StringArray(NumArray) = "Selection  - Default Mode (No Tool)"
        Incr(NumArray)
        ' A leading tab (Chr 9) indents a key under its group heading, and empty strings separate
        ' the groups.
        StringArray(NumArray) = Chr(9) & "CTRL key - If items are not selected - will add items to existing selection."
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "CTRL key - If items are selected - will remove items from existing selection."
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "SHIFT key - Always adds items to existing selection"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "Drag Left to Right - Selects all objects completely inside the box"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "Drag Right to Left - Selects all objects completely or partially inside the box"
        Incr(NumArray)
        StringArray(NumArray) = ""
        Incr(NumArray)
        StringArray(NumArray) = "Pipe Drawing Tool"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "Double-clicking tool - Tool remains active"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "SHIFT key (with orthogonal drawing off) - Draws horizontal or vertical pipes"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "SHIFT key (drawing new pipe with orthogonal drawing on) - Flips the pipe's vertex"
        Incr(NumArray)
        StringArray(NumArray) = ""
        Incr(NumArray)
        StringArray(NumArray) = "Dragging junctions from Toolbox"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "CTRL key - Morphs junction"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "SHIFT key - Splits pipe"
        Incr(NumArray)
        StringArray(NumArray) = ""
        Incr(NumArray)
        StringArray(NumArray) = "Panning on the Workspace"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "Toggle Pan Tool from the Workspace Toolbar (the hand icon)"
        Incr(NumArray)
        StringArray(NumArray) = ""
        Incr(NumArray)
        StringArray(NumArray) = "Moving junctions with connected pipes"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "CTRL key - Move junctions but pipes do not move"
        Incr(NumArray)
        StringArray(NumArray) = ""
        Incr(NumArray)
        StringArray(NumArray) = "Pipe and junction Properties window"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "F2 function key - Highlight feature toggle"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "F5 function key - Jump to next higher pipe or junction"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "CTRL-F5 function key - Jump to next lower pipe or junction"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "SHIFT-F5 function key - Jump to next higher junction of same type"
        Incr(NumArray)
        StringArray(NumArray) = Chr(9) & "SHIFT-CTRL-F5 function key - Jump to next lower junction of same type"

        If NumArray > 0 Then
            ' Trims the array so its upper bound equals NumArray, the last index written.
            ReDim Preserve StringArray(NumArray)
        End If

    End Sub

End Module
