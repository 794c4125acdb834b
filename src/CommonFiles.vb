''' <summary>
''' Shared file helpers: where the program's files go, whether a file is there, which file a
''' database description names, and the debug and error log files.
''' </summary>
Friend Module CommonFiles

    ''' <summary>
    ''' The full path of FileName in the folder that Location selects: 1 is the application folder
    ''' (Token.dbg, legs.txt, nethasp.ini); any other code is the folder of the open model
    ''' (ProjectPathName), where its output files are, or the current folder when no model is open.
    ''' The callers pass 0 as the third argument. A FileName that is already a full path is kept.
    ''' Backslashes in it become the system's separator.
    ''' </summary>
    Friend Function BuildFilePath(ByVal FileName As String, ByVal Location As Integer, Optional ByVal Unused As Integer = 0) As String
        Dim Folder As String
        FileName = NativePath(If(FileName, ""))
        If IO.Path.IsPathRooted(FileName) Then Return FileName

        If Location = 1 Then
            Folder = AppDomain.CurrentDomain.BaseDirectory
        Else
            Folder = ""
            If Not String.IsNullOrEmpty(GlobalDeclarations.ProjectPathName) Then
                Folder = IO.Path.GetDirectoryName(NativePath(GlobalDeclarations.ProjectPathName))
            End If
            If String.IsNullOrEmpty(Folder) Then Folder = Environment.CurrentDirectory
        End If
        Return IO.Path.Combine(Folder, FileName)
    End Function

    ''' <summary>True when PathName names an existing file; False for Nothing or "".</summary>
    Friend Function FileExists(ByVal PathName As String) As Boolean
        If String.IsNullOrEmpty(PathName) Then Return False
        Return IO.File.Exists(NativePath(PathName))
    End Function

    ''' <summary>
    ''' The database file that FileDescr names: the file of that name in the application folder
    ''' (a full path is kept as it is).
    ''' </summary>
    Friend Function GetDBFileName(ByVal FileDescr As String) As String
        Return BuildFilePath(If(FileDescr, "").Trim(), 1, 0)
    End Function

    ''' <summary>The code writes Windows paths ("\"); elsewhere they get the system's separator.</summary>
    Private Function NativePath(ByVal PathName As String) As String
        If IO.Path.DirectorySeparatorChar = "\"c Then Return PathName
        Return PathName.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Reads Key in [Section] of the INI file FileName into ReturnedString (at most Size - 1
    ''' characters); Default when the file, section or key is missing. Returns the length read.
    ''' </summary>
    Friend Function GetPrivateProfileString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String,
                                            ByVal ReturnedString As System.Text.StringBuilder, ByVal Size As Integer, ByVal FileName As String) As Integer
        Dim Value As String = [Default]
        If FileExists(FileName) Then
            Dim InSection As Boolean = False
            For Each FileLine As String In IO.File.ReadAllLines(NativePath(FileName))
                Dim Text As String = FileLine.Trim()
                If Text.StartsWith("[") AndAlso Text.EndsWith("]") Then
                    InSection = String.Equals(Text.Substring(1, Text.Length - 2).Trim(), Section, StringComparison.OrdinalIgnoreCase)
                ElseIf InSection AndAlso Text.Contains("=") AndAlso Not Text.StartsWith(";") Then
                    If String.Equals(Text.Substring(0, Text.IndexOf("=")).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then
                        Value = Text.Substring(Text.IndexOf("=") + 1).Trim()
                        Exit For
                    End If
                End If
            Next
        End If
        If Size > 0 AndAlso Value.Length > Size - 1 Then Value = Value.Substring(0, Size - 1)
        ReturnedString.Clear()
        ReturnedString.Append(Value)
        Return Value.Length
    End Function

    ''' <summary>
    ''' Adds Text as a line, after the time of day, to the debug file FileName ("" means
    ''' Debug.txt) in the folder that Location selects as in BuildFilePath (1 the application
    ''' folder, other codes the model's folder). Indent puts that many blanks in front of the
    ''' text, and BlankLines writes that many empty lines before it. NewFile True starts the
    ''' file afresh. A file that cannot be written is passed over without a message.
    ''' </summary>
    Friend Sub WriteDebugLineToFile(ByVal Text As String, Optional ByVal Indent As Integer = 0, Optional ByVal FileName As String = "",
                                    Optional ByVal Location As Integer = 1, Optional ByVal BlankLines As Integer = 0, Optional ByVal NewFile As Boolean = False)
        Try
            If String.IsNullOrEmpty(FileName) Then FileName = "Debug.txt"
            Dim Lines As New System.Text.StringBuilder
            For I As Integer = 1 To BlankLines
                Lines.AppendLine()
            Next
            Lines.Append(Now.ToString("HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)).Append("  ")
            If Indent > 0 Then Lines.Append(New String(" "c, Indent))
            Lines.AppendLine(If(Text, ""))
            Dim PathName As String = BuildFilePath(FileName, Location, 0)
            If NewFile Then
                IO.File.WriteAllText(PathName, Lines.ToString())
            Else
                IO.File.AppendAllText(PathName, Lines.ToString())
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Records an error in ErrorLog.txt in the application folder: the time, the procedure that
    ''' calls WriteLog, the error of the Err object when one is set, and ex (its type, message and
    ''' stack) when given. Nothing is shown to the user, and a log that cannot be written is passed
    ''' over.
    ''' </summary>
    Friend Sub WriteLog(Optional ByVal ex As Exception = Nothing)
        Try
            Dim Entry As New System.Text.StringBuilder
            Dim Caller As Reflection.MethodBase = New StackTrace(1, False).GetFrame(0)?.GetMethod()
            Entry.Append(Now.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
            If Caller IsNot Nothing Then
                Entry.Append("  ").Append(If(Caller.DeclaringType IsNot Nothing, Caller.DeclaringType.Name & ".", "")).Append(Caller.Name)
            End If
            Entry.AppendLine()
            If Err.Number <> 0 Then
                Entry.Append("  Error ").Append(Err.Number.ToString(Globalization.CultureInfo.InvariantCulture)).Append(": ").AppendLine(Err.Description)
            End If
            If ex IsNot Nothing Then
                Entry.Append("  ").Append(ex.GetType().FullName).Append(": ").AppendLine(ex.Message)
                If ex.StackTrace IsNot Nothing Then Entry.AppendLine(ex.StackTrace)
            End If
            IO.File.AppendAllText(BuildFilePath("ErrorLog.txt", 1, 0), Entry.ToString())
        Catch LogError As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a file to open with FORMMDI.CMDialogOpen (Title, Filter, DefaultExt, FileName as the
    ''' name first offered, InitialDirectory when given); the chosen name is left in
    ''' FORMMDI.CMDialogOpen.FileName. Returns OK or Cancel. The dialog's Title, Filter and DefaultExt
    ''' are put back afterwards, as File > Open shows it with the model-file settings the designer gives it.
    ''' </summary>
    Friend Function DisplayOpenFileDialog(ByVal Title As String, ByVal Filter As String, ByVal DefaultExt As String, ByVal FileName As String,
                                          ByVal Owner As IWin32Window, ByVal InitialDirectory As String) As DialogResult
        Err.Clear()
        With FORMMDI.CMDialogOpen
            Dim Kept() As String = {.Title, .Filter, .DefaultExt}
            .Title = Title
            .Filter = Filter
            .DefaultExt = DefaultExt.TrimStart("."c)
            .FileName = If(FileName Is Nothing OrElse FileName.Contains("*"), "", FileName)
            If Not String.IsNullOrEmpty(InitialDirectory) Then .InitialDirectory = InitialDirectory
            .CheckFileExists = True
            DisplayOpenFileDialog = .ShowDialog(Owner)
            .Title = Kept(0) : .Filter = Kept(1) : .DefaultExt = Kept(2)
        End With
    End Function

    ''' <summary>
    ''' Asks for a file name to save to with FORMMDI.CMDialogSave, as DisplayOpenFileDialog; with
    ''' OverwritePrompt an existing file must be confirmed. The chosen name is left in
    ''' FORMMDI.CMDialogSave.FileName; Title, Filter and DefaultExt are put back afterwards.
    ''' </summary>
    Friend Function DisplaySaveFileDialog(ByVal Title As String, ByVal Filter As String, ByVal DefaultExt As String, ByVal FileName As String,
                                          ByVal Owner As IWin32Window, ByVal InitialDirectory As String, ByVal OverwritePrompt As Boolean) As DialogResult
        Err.Clear()
        With FORMMDI.CMDialogSave
            Dim Kept() As String = {.Title, .Filter, .DefaultExt}
            .Title = Title
            .Filter = Filter
            .DefaultExt = DefaultExt.TrimStart("."c)
            .FileName = If(FileName Is Nothing OrElse FileName.Contains("*"), "", FileName)
            If Not String.IsNullOrEmpty(InitialDirectory) Then .InitialDirectory = InitialDirectory
            .OverwritePrompt = OverwritePrompt
            DisplaySaveFileDialog = .ShowDialog(Owner)
            .Title = Kept(0) : .Filter = Kept(1) : .DefaultExt = Kept(2)
        End With
    End Function

    ''' <summary>The text for a file dialog error number (Err.Number).</summary>
    Friend Function CMDialogErrorCheck(ByVal ErrorNumber As Integer) As String
        Select Case ErrorNumber
            Case 0
                Return "No error."
            Case 52, 64
                Return "The file name is not valid."
            Case 53
                Return "The file was not found."
            Case 70, 75
                Return "The file cannot be reached (access denied)."
            Case 76
                Return "The path was not found."
            Case Else
                Return "Error " & ErrorNumber & ": " & ErrorToString(ErrorNumber)
        End Select
    End Function

End Module
