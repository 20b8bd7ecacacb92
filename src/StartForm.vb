Imports System.IO

Public Class StartForm

    ' Report Folder
    Dim MyDocsFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
    Dim ReportDirectory As String = MyDocsFolder
    Dim TimestampedReportDirectory As String = MyDocsFolder

    ' Sequence Path
    Private Const ProjectFolder As String = "projects\"
    Private Const ControlFileName As String = "control.txt"

    ' Sequence Control
    Public APx As AudioPrecision.API.APx500
    Public ProjectFiles() As ProjectStruct
    ''' <summary>
    ''' Pathmod is set from the "pathmod=" command-line argument and placed in front of
    ''' ProjectFolder in project paths.
    ''' </summary>
    Public Pathmod As String = ""

    ' Structures
    ' Holds one line of a Key-Value configuration file
    Structure KeyValueStruct
        Dim key As String
        Dim value As String
    End Structure
    Structure FailureStruct
        ''' <summary>
        ''' FailureStruct holds both control-file conditions, which may use ANY, and measured
        ''' failures. Channel is text so that "ANY" fits beside channel numbers.
        ''' </summary>
        Dim SignalPath As String        ' The test whose failure is being defined. Can be ANY. Sequence editing functions should be implemented for free-entry vs ANY.
        Dim Measurement As String       ' The Measurement to define failure. ANY prohibitive.
        Dim Channel As String           ' The Channels that if failed, fail the referenced condition. Can be ANY.
        Dim UpperLimitFail As Boolean   ' Condition must have received an Upper Limit Fail
        Dim LowerLimitFail As Boolean   ' Condition must have received a Lower Limit Fail
        Dim Invalid As Boolean          ' Condition must have been invalidated.
    End Structure
    Structure FailReportStruct
        Dim LogicOp As String           ' The logic options used between the following conditions: AND and OR
        Dim TestResults() As FailureStruct   '  An array of failure conditions
        Dim Message As String           ' The message to display if a condition is present.
        Dim LineBreakAfter As Boolean
    End Structure
    Structure ProjectStruct
        Dim TextName As String                  ' The name of the project, as it appears in the user-facing list
        Dim FileName As String                  ' The file name of the project. *.approjx
        ''' <summary>
        ''' Criterion is a space-separated list of module names or options, all of which must be
        ''' present.
        ''' </summary>
        Dim Criterion As String                 ' A list of criterion conditions in order to run the sequence
        Dim ReportName As String                ' The name to give the report if one is generated. Defaults to Filename.
        Dim RequiresCables As Boolean           '   Does this test require cables
        Dim CableCheckProject As String         '   Pre-scan project to check cabling and failure reporting
        Dim CablingPrompt As String             '   Cabling instruction to display before running this test.
        Dim FailMessages() As FailReportStruct   '  An array of sub-tests with grouping logic which if failed, show a certain message.
        Dim LockTests() As String               '   Tests which indicate that this sequence is running. All must pass for this sequence to pass (Such as Lock within a PLL)
    End Structure


    ' Reads a configuration file and splits it into lines
    Function ReadControlFile(ByVal InputFile As StreamReader) As ProjectStruct()
        ' Properties
        Dim Output() As ProjectStruct ' Array to hold the output of the function
        ' Builds one ProjectStruct per "Modules" line. The keys that follow fill in that project
        ' until the next "Modules" line. Blank lines and unknown keys are ignored.

        ' Temporary variables
        Dim ProjectIndex As Int16 = -1
        Dim FailureIndex As Int16 = -1
        Dim LockIndex As Int16 = -1
        Dim Line As String
        Dim CurrentKeyValuePair As KeyValueStruct
        Dim ConditionsAndMessage() As String
        Dim Terms() As String
        Dim TermFields() As String
        Dim Conditions As String
        Dim Term As String
        Dim TermIndex As Short

        ' Loop through the file and read one line at a time
        Do Until InputFile.EndOfStream

            ' Read one line from the input file from the normal input folder
            Line = InputFile.ReadLine

            ' If the line is not blank, process it
            If Line <> "" Then

                ' Parse through the lines, and classify them.
                CurrentKeyValuePair = ParseLine(Line)

                ' Backwards Compatibility
                If CurrentKeyValuePair.key = "Module" Then CurrentKeyValuePair.key = "Modules"

                ' Arrange the output files correctly, according to what the keys are.
                Select Case CurrentKeyValuePair.key

                    ' A new project
                    Case "Modules"
                        ' "Modules" starts a new project, and its value becomes the module
                        ' criterion. The Fail and LockTest counters restart, because each project
                        ' owns its own arrays.
                        ProjectIndex += 1
                        ReDim Preserve Output(ProjectIndex)
                        Output(ProjectIndex).Criterion = CurrentKeyValuePair.value
                        FailureIndex = -1
                        LockIndex = -1

                    ' Project parameters
                    Case "Run"
                        Output(ProjectIndex).FileName = CurrentKeyValuePair.value
                    Case "Name"
                        Output(ProjectIndex).TextName = CurrentKeyValuePair.value
                    Case "RequiresCables"
                        Output(ProjectIndex).RequiresCables = StringToBool(CurrentKeyValuePair.value)
                    Case "Prompt"
                        ' Several Prompt lines for one project are joined with carriage returns
                        ' into one cabling instruction.
                        If Output(ProjectIndex).CablingPrompt <> "" Then Output(ProjectIndex).CablingPrompt &= vbCr
                        Output(ProjectIndex).CablingPrompt &= CurrentKeyValuePair.value
                    Case "CableCheck"
                        Output(ProjectIndex).CableCheckProject = CurrentKeyValuePair.value
                    Case "LockTest"
                        LockIndex += 1
                        ReDim Preserve Output(ProjectIndex).LockTests(LockIndex)
                        Output(ProjectIndex).LockTests(LockIndex) = CurrentKeyValuePair.value

                    ' Logic
                    Case "Fail"
                        If CurrentKeyValuePair.value.Contains("MEANS") Then
                            FailureIndex += 1
                            ReDim Preserve Output(ProjectIndex).FailMessages(FailureIndex)
                            Output(ProjectIndex).FailMessages(FailureIndex).LineBreakAfter = False
                            Output(ProjectIndex).FailMessages(FailureIndex).LogicOp = "OR"
                            ' ConditionsAndMessage(0) holds the conditions and
                            ' ConditionsAndMessage(1) holds the message shown to the user.
                            ConditionsAndMessage = SplitAtString(" MEANS ", CurrentKeyValuePair.value)
                            Output(ProjectIndex).FailMessages(FailureIndex).Message = ConditionsAndMessage(1)
                            Conditions = ConditionsAndMessage(0)
                            ReDim Terms(0)
                            Terms(0) = Conditions
                            ' If a condition holds both " AND " and " OR ", the OR split runs last
                            ' and replaces the AND split, so the whole group is treated as OR.
                            If Conditions.Contains(" AND ") Then
                                Terms = SplitAtString(" AND ", Conditions)
                                Output(ProjectIndex).FailMessages(FailureIndex).LogicOp = "AND"
                            End If
                            If Conditions.Contains(" OR ") Then
                                Terms = SplitAtString(" OR ", Conditions)
                                Output(ProjectIndex).FailMessages(FailureIndex).LogicOp = "OR"
                            End If

                            TermIndex = 0
                            ReDim Preserve Output(ProjectIndex).FailMessages(FailureIndex).TestResults(Terms.Count - 1)
                            ' Each term has the form
                            ' SignalPath[:Measurement[:Channel[:Upper|Lower|Invalid]]], for
                            ' example "Analog Output: Level: 2: Upper". Missing fields stay ANY,
                            ' and all three failure kinds stay enabled.
                            For Each Term In Terms
                                Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Measurement = "ANY"
                                Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Channel = "ANY"
                                Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).UpperLimitFail = True
                                Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).LowerLimitFail = True
                                Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Invalid = True
                                If Term.Contains(":") Then
                                    TermFields = SplitAtString(":", Term)
                                    Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).SignalPath = TermFields(0).Trim
                                    If TermFields.Count > 1 Then Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Measurement = TermFields(1).Trim
                                    If TermFields.Count > 2 Then Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Channel = TermFields(2).Trim
                                    ' A fourth field narrows the term to one failure kind. Any
                                    ' other text there leaves all three kinds enabled.
                                    If TermFields.Count > 3 Then
                                        If TermFields(3).Trim = "Upper" Then
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).UpperLimitFail = True
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).LowerLimitFail = False
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Invalid = False
                                        End If
                                        If TermFields(3).Trim = "Lower" Then
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).UpperLimitFail = False
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).LowerLimitFail = True
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Invalid = False
                                        End If
                                        If TermFields(3).Trim = "Invalid" Then
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).UpperLimitFail = False
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).LowerLimitFail = False
                                            Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).Invalid = True
                                        End If
                                    End If
                                Else
                                    ' A term without ":" names only a signal path and matches any
                                    ' measurement, channel and failure kind on it.
                                    Output(ProjectIndex).FailMessages(FailureIndex).TestResults(TermIndex).SignalPath = Term.Trim
                                End If
                                TermIndex = TermIndex + 1
                            Next
                        End If
                    Case "Line"
                        ' "Line" applies to the most recent Fail entry of the current project.
                        Output(ProjectIndex).FailMessages(FailureIndex).LineBreakAfter = True

                    Case Else
                        ' Unknown key

                End Select

            End If

        Loop
        ReadControlFile = Output

    End Function

    ' Split a string into pieces, using a given substring as a splitter. Removes the substring from the final output.
    Function SplitAtString(ByVal divider As String, ByVal subject As String) As String()
        Dim Output() As String
        Dim PieceIndex As Short
        PieceIndex = -1
        While subject.Contains(divider)
            ' Scans for the first occurrence, cuts off the piece before it and repeats on the
            ' rest. Example: SplitAtString(" AND ", "A AND B AND C") gives {"A", "B", "C"}.
            ' Without the divider the result is the whole string as one element.
            For index As Short = 0 To subject.Length - divider.Length
                If subject.Substring(index, divider.Length) = divider Then
                    PieceIndex += 1
                    ReDim Preserve Output(PieceIndex)
                    Output(PieceIndex) = subject.Substring(0, index)
                    subject = subject.Substring(index + divider.Length)
                    Exit For
                End If
            Next
        End While
        PieceIndex += 1
        ReDim Preserve Output(PieceIndex)
        Output(PieceIndex) = subject

        SplitAtString = Output

    End Function
    ' Parses out the key and value from one line of a configuration file:
    ' Key Value
    Function ParseLine(ByVal line As String) As KeyValueStruct
        Dim KeyValuePair As KeyValueStruct

        ' Chomp off the comments
        line = line.Trim
        ' Everything from the first "#" on is a comment. Example: "Run snr.approjx  # main" gives
        ' key "Run" and value "snr.approjx".
        If line.IndexOf("#") >= 0 Then line = line.Substring(0, line.IndexOf("#")).Trim

        ' If there is a space in the line, find the definitions. Else return empties.
        If line.IndexOf(" ") < 0 Then
            KeyValuePair.key = ""
            KeyValuePair.value = ""
        Else
            KeyValuePair.key = line.Substring(0, line.IndexOf(" "))
            ' The value is everything after the first space, so it keeps any spaces inside it, as
            ' names and prompts need.
            KeyValuePair.value = line.Substring(line.IndexOf(" ") + 1)
        End If

        ' Return
        ParseLine = KeyValuePair
    End Function

    ' Function to return the boolean value of a string. Looks for True or true, else returns false.
    Function StringToBool(ByVal subject As String) As Boolean
        ' Only "True" and "true" are accepted. Any other spelling, such as "TRUE" or "1", is
        ' False.
        If subject = "True" Or subject = "true" Then
            StringToBool = True
        Else
            StringToBool = False
        End If
    End Function

    ' Check that the instrument has the specified module present
    ' If a Module proxy starts with "SW_" then check for the matching software option.
    Function ModulePresent(s As String) As Boolean
        Dim CompareOperator As String = "<>"
        Dim RequestedVersion As Integer

        ' Set default return value to False
        ModulePresent = False

        ' Check for comparison operator and requested version
        Dim mySearch As New System.Text.RegularExpressions.Regex("([A-Za-z0-9]+)(\W+)(\d+)")
        Dim myMatch As System.Text.RegularExpressions.Match = mySearch.Match(s)
        Dim ModuleName As String
        If myMatch.Groups(0).Success Then
            ModuleName = myMatch.Groups(1).Value
            CompareOperator = myMatch.Groups(2).Value
            RequestedVersion = Integer.Parse(myMatch.Groups(3).Value)
        Else
            ModuleName = s
        End If

        ' Iterate through all board modules, looking for the requested module.
        For Each board As AudioPrecision.API.IInstrumentModule In APx.Version.Modules

            ' If the requested board is found, check its version
            If String.Compare(ModuleName, board.BoardName) = 0 Then
                ' If the board is present, check its version is consistent with the comparison
                Select Case CompareOperator
                    Case ">" : ModulePresent = (board.SwVersionMajorRevision > RequestedVersion)
                    Case "<" : ModulePresent = (board.SwVersionMajorRevision < RequestedVersion)
                    Case ">=" : ModulePresent = (board.SwVersionMajorRevision >= RequestedVersion)
                    Case "<=" : ModulePresent = (board.SwVersionMajorRevision <= RequestedVersion)
                    Case "<>" : ModulePresent = True
                End Select
                ' The first board with a matching name decides the result. Later boards of the
                ' same name are not looked at.
                Exit Function
            End If
        Next

        ' Else check if this is an option, or just a board
        If s.StartsWith("SW_") Then
            Dim RequestedOption As AudioPrecision.API.APxOption
            If [Enum].TryParse(s, RequestedOption) AndAlso APx.Version.IsOptionPresent(RequestedOption) Then
                ModulePresent = True
            End If
        ElseIf String.Compare(s, "APx1701") = 0 Then
            ModulePresent = APx.APx1701.Online
        End If


    End Function
    ' Check that all modules of a given criteria are present.
    ' Accept a list of Modules and process each of them individually
    Function AllModulesPresent(ByVal subject As String) As Boolean
        ' The criterion is a space-separated list, and every entry must be present. Double spaces
        ' give empty entries, which are skipped. An empty criterion is True.
        Dim ModuleNames() = subject.Split(" ")
        For Each ModuleName In ModuleNames
            If Not String.IsNullOrWhiteSpace(ModuleName) Then
                If Not ModulePresent(ModuleName.Trim) Then
                    AllModulesPresent = False
                    Exit Function
                End If
            End If
        Next
        AllModulesPresent = True
    End Function

    'Collect the list of Projects as an object list
    Function Glob(ByVal DirName As String) As Collection
        Dim FileName As String
        Dim Output As New Collection
        ' Dir$ keeps its search state across calls. Any other Dir$ call made inside this loop
        ' would restart the listing. The attribute flags include hidden, system and directory
        ' entries.
        FileName = Dir$(DirName + "\*.*", vbReadOnly + vbHidden + vbSystem + vbDirectory)
        Do Until Len(FileName) <= 0
            If FileName <> ".." And FileName <> "." Then
                Output.Add(DirName + "\" + FileName)
            End If
            FileName = Dir$()
        Loop
        Glob = Output
    End Function
    ' Creates a folder named after the current date and time inside the ReportDirectory, for the reports of this run.
    ' Sorted ReportDirectories look like this
    ' Documents
    '   Audio Precision
    '       APx500 6.1
    '           SelfTestReports
    '               03_22_2018_14_05_31      (date and time of when the set of reports was generated)
    '                   SNR.pdf
    '                   THD.pdf
    '               03_25_2018_09_12_47
    '                   SNR.pdf
    Private Sub CreateTimestampedReportDirectory()
        ' The name only has one-second resolution, so two runs started in the same second get the
        ' same folder name.
        Dim reportPath As String = Path.Combine(ReportDirectory, DateTime.Now.ToString("MM_dd_yyyy_HH_mm_ss"))

        Try
            My.Computer.FileSystem.CreateDirectory(reportPath)
            TimestampedReportDirectory = reportPath
        Catch
            MsgBox("Failed to create reports folder: " + reportPath + vbCr + vbCr +
                   "Check permissions for that location, and that there is not already a file with that name.")
        End Try
    End Sub
    Private Sub InitializeReportDirectoryVariables()

        ' Get the current APx software version
        Dim fullVersion As String = APx.Version.SoftwareVersion()
        Dim fullVersionTokenized() As String = fullVersion.Split(New Char() {"."c})
        Dim shortVersion As String = String.Format("{0}.{1}", fullVersionTokenized(0), fullVersionTokenized(1))

        ' Set base directory for APx500 TestReports folder
        '   e.g. "C:\Users\[UserName]\Documents"
        Dim reportDirectoryPath As String = Path.Combine(MyDocsFolder, String.Format("Audio Precision{0}APx500 {1}{0}SelfTestReports{0}", Path.DirectorySeparatorChar, shortVersion))

        ' Verify directory exists; Create otherwise
        If Not My.Computer.FileSystem.DirectoryExists(reportDirectoryPath) Then My.Computer.FileSystem.CreateDirectory(reportDirectoryPath)
        ' The path ends with a separator. ReportDirectory stays at Documents until the startup
        ' worker reaches this line.
        ReportDirectory = reportDirectoryPath

    End Sub
    ' Opens a file explorer to the selected report directory, or the base report directory
    Private Sub ButtonBrowseReportDir_Click(sender As Object, e As EventArgs) Handles ButtonBrowseReportDir.Click
        System.Diagnostics.Process.Start(ReportDirectory)
    End Sub
    ' Launch the report PDF in the system's default pdf viewer
    Private Sub DataGridViewProjectList_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewProjectList.CellClick
        If e.RowIndex >= 0 Then
            ' Column 2 is the report link. It is empty before a run and cleared when a run starts.
            If e.ColumnIndex.Equals(2) AndAlso Not String.IsNullOrEmpty(DataGridViewProjectList.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then
                LinkToReport(e.RowIndex)
            End If
        End If
    End Sub
    Sub LinkToReport(ByVal index As Int16)
        ' Opens the report from the latest run's folder. The row index must match the ProjectFiles
        ' index.
        Dim fullPath As String = Path.Combine(TimestampedReportDirectory, ProjectFiles(index).ReportName & ".pdf")
        Try
            System.Diagnostics.Process.Start(fullPath)
        Catch
            MsgBox("Unable to open report file - " + fullPath + ". Please verify that a .pdf viewer is installed.")
        End Try

    End Sub

#Region "Runtime Events"


    Private Sub StartForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Set the form title to include the current APx software version
        Dim apxVersion As New System.Version(0, 0, 0, 0)
        Try
            ' The title shows the version of the referenced AudioPrecision.API assembly. If it is
            ' not found, the version stays 0.0.
            For Each r In System.Reflection.Assembly.GetExecutingAssembly().GetReferencedAssemblies
                If r.Name = "AudioPrecision.API" Then
                    apxVersion = r.Version
                End If
            Next
        Catch ex As Exception
            MsgBox("Unable to find APx500 Software version " + apxVersion.Major.ToString + "." + apxVersion.Minor.ToString() + " . Please install this version of APx500 and re-run Self Test.")
            Me.Close()
        End Try

        Dim version As String = String.Format("{0}.{1}", apxVersion.Major, apxVersion.Minor)
        If apxVersion.Revision > 0 Then
            version = version + String.Format(".{0}", apxVersion.Revision)
        End If

        Me.Text = String.Format("APx500 v{0} Self Test", version)
        ' Shows the window before the slow start-up, so status text is visible while the APx
        ' software opens.
        Me.Show()

        statusLabel.Text = String.Format("Starting APx500 v{0}...", version)
        statusProgress.Visible = True

        ' Kick off worker thread to open APx software and build sequence list
        BackgroundWorkerStartUp.RunWorkerAsync()

    End Sub

    Private Sub ExitButton_Click(sender As Object, e As EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub

    Private Sub RunTestsButton_Click(sender As Object, e As EventArgs) Handles RunTestsButton.Click

        ' Running Variables
        Dim FailureReport() As FailureStruct
        statusLabel.Text = "Running Tests..."
        statusProgress.Visible = True
        ' Each run gets its own folder, so reports from earlier runs are not overwritten.
        CreateTimestampedReportDirectory()

        ' Wipe the datagrid's change-state columns
        For i As Integer = 0 To ProjectFiles.Count - 1
            DataGridViewProjectList.Rows.Item(i).Cells(1).Value = ""
            DataGridViewProjectList.Rows.Item(i).Cells(2).Value = ""
        Next

        ' Running sequences
        Dim ThisSequenceSkipped As Boolean
        Dim AllTestsPassed As Boolean = True
        Dim AnyTestSkipped As Boolean = False

        ' Run prescans to establish if cables are required, and if so, prompt
        Dim SequenceIndex As Int16 = 0
        For Each ThisTest As ProjectStruct In ProjectFiles
            ThisSequenceSkipped = False

            ' Prompt for Cabling
            If ThisTest.RequiresCables Then

                CablePrompt.CableInstructions.Text = ThisTest.CablingPrompt
                ' Buttons stay disabled while the dialogs and the prescan are active. They are
                ' re-enabled after each sequence and disabled again at the next cabling prompt.
                RunTestsButton.Enabled = False
                ButtonBrowseReportDir.Enabled = False
                ExitButton.Enabled = False
                Me.Refresh()
                If CablePrompt.ShowDialog() = DialogResult.Cancel Then
                    ' Meaning that the test is skipped.
                    ' Move to next test.
                    ThisSequenceSkipped = True
                Else

                    ' Run a pre-check test to ensure that the cabling is correct
                    statusLabel.Text = "Testing Setup..."
                    statusLabel.ForeColor = Color.Black
                    Me.Refresh()
                    Dim RerunCablePrescan As Boolean = True
                    ' Without a CableCheck project, cabling is only prompted for and the main run
                    ' follows directly.
                    If ThisTest.CableCheckProject = "" Then RerunCablePrescan = False

                    Dim CableMessages As String


                    While RerunCablePrescan

                        ' Wipe the failure report
                        Dim FailureNum As Int16 = -1
                        Erase FailureReport

                        ' Wipe the cable failure prescan messages
                        APx.Sequence.Report.Checked = False
                        CableMessages = ""

                        ' Load the cable prescan project
                        Try
                            APx.OpenProject(System.AppDomain.CurrentDomain.BaseDirectory + Pathmod + ProjectFolder + ThisTest.CableCheckProject)
                        Catch
                            MsgBox("Unable to locate project file '" + ThisTest.CableCheckProject + "' in " + System.AppDomain.CurrentDomain.BaseDirectory + Pathmod + ProjectFolder)
                            RunTestsButton.Enabled = True
                            ButtonBrowseReportDir.Enabled = True
                            ExitButton.Enabled = True
                            statusProgress.Visible = False
                            Exit Sub
                        End Try
                        ' Cleared after the project is loaded, so the prescan run does not produce
                        ' a report.
                        APx.Sequence.Report.Checked = False


                        ' Perform robust Lock-Testing. If external equipment is unplugged, the generic API has trouble automatically detecting their lock states.
                        ' This runs ahead of the main tests to check for locks to ensure that frequencies and such are locked into the proper setting.
                        If ThisTest.LockTests IsNot Nothing Then
                            For Each LockTestSignalPath As String In ThisTest.LockTests
                                For Each SequenceSigPath As AudioPrecision.API.ISignalPath In APx.Sequence
                                    If (SequenceSigPath.Name = LockTestSignalPath And SequenceSigPath.Checked = True) Then
                                        Dim LevelAndGainChecked As Boolean = APx.Sequence.Item(SequenceSigPath.Name).Item("Level and Gain").Checked
                                        APx.Sequence.Item(SequenceSigPath.Name).Item("Level and Gain").Checked = True
                                        Dim LockFailed As Boolean = False
                                        Try
                                            APx.Sequence.Item(SequenceSigPath.Name).Item("Level and Gain").Run()
                                            LockFailed = APx.Sequence.Item(SequenceSigPath.Name).Item("Level and Gain").SequenceResults.HasErrors
                                        Catch ex As Exception
                                            LockFailed = True
                                        End Try
                                        If LockFailed Then
                                            FailureNum = FailureNum + 1
                                            ReDim Preserve FailureReport(FailureNum)
                                            FailureReport(FailureNum).SignalPath = SequenceSigPath.Name
                                            FailureReport(FailureNum).Measurement = "Lock Check"    ' This guarantees that cable check will not exist as a condition
                                            FailureReport(FailureNum).Channel = "ANY"
                                            FailureReport(FailureNum).UpperLimitFail = False
                                            FailureReport(FailureNum).LowerLimitFail = False
                                            FailureReport(FailureNum).Invalid = True
                                            ' The signal path stays unchecked for the rest of this
                                            ' prescan pass. A Retry reopens the project, which
                                            ' starts the next pass fresh.
                                            APx.Sequence.Item(SequenceSigPath.Name).Checked = False
                                        End If
                                        ' The measurement's own Checked state is put back whatever
                                        ' the lock result was, so the prescan runs it only if the
                                        ' project had it checked.
                                        APx.Sequence.Item(SequenceSigPath.Name).Item("Level and Gain").Checked = LevelAndGainChecked
                                    End If
                                Next
                            Next
                        End If

                        ' Check to see if any of the sigpaths are checked. If so, run the prescan project
                        Dim PerformSelfTest As Boolean = False
                        ' If every signal path was unchecked by failed lock tests, the sequence is
                        ' not run and only the lock failures are judged.
                        For Each SigPath As AudioPrecision.API.ISignalPath In APx.Sequence
                            If SigPath.Checked Then PerformSelfTest = True
                        Next
                        If PerformSelfTest Then
                            APx.Sequence.Run()
                            For Each SigPath As AudioPrecision.API.ISignalPath In APx.Sequence

                                For Each Measurement As AudioPrecision.API.ISequenceMeasurement In SigPath
                                    For Each SequenceResult As AudioPrecision.API.ISequenceResult In Measurement.SequenceResults
                                        For indexCh As Int16 = 0 To SequenceResult.ChannelCount - 1
                                            If SequenceResult.PassedLowerLimitCheckOnChannel(indexCh) = False Or SequenceResult.PassedUpperLimitCheckOnChannel(indexCh) = False Then
                                                FailureNum = FailureNum + 1
                                                ReDim Preserve FailureReport(FailureNum)
                                                FailureReport(FailureNum).SignalPath = SigPath.Name
                                                FailureReport(FailureNum).Measurement = Measurement.Name
                                                ' Channels are stored 1-based as text, so channel
                                                ' index 0 becomes "1". Channel numbers in Fail lines
                                                ' must use the same numbering.
                                                FailureReport(FailureNum).Channel = indexCh + 1
                                                ' A new FailureStruct entry starts with both limit
                                                ' flags False, so only the side that failed is
                                                ' marked.
                                                If SequenceResult.PassedLowerLimitCheckOnChannel(indexCh) = False Then FailureReport(FailureNum).LowerLimitFail = True
                                                If SequenceResult.PassedUpperLimitCheckOnChannel(indexCh) = False Then FailureReport(FailureNum).UpperLimitFail = True
                                                FailureReport(FailureNum).Invalid = False
                                            End If
                                        Next
                                    Next
                                Next
                            Next
                        End If
                        ' Each FailMessage becomes true when its terms, joined by its LogicOp,
                        ' match the failures found above. A term matches when some recorded
                        ' failure agrees on signal path and measurement (or the term says ANY),
                        ' and on channel (ANY on either side matches), and shares at least one
                        ' failure kind. Example: "Out AND In MEANS x" needs one failure on Out and
                        ' another on In.
                        Dim AnyFailureReports As Boolean = False
                        ' Generate a list of possible failures, based on the failure report
                        For Each FailMessage In If(ThisTest.FailMessages, New FailReportStruct() {})
                            Dim CurrentLogic As Boolean = False
                            Dim FirstPass As Boolean = False
                            For Each Reference In FailMessage.TestResults
                                ' FailureReport is erased at the start of each pass. Only a
                                ' FailureNum above -1 shows that this pass recorded failures, so
                                ' this guard keeps the empty report from being matched.
                                If FailureNum > -1 Then

                                    ' Test for a match.
                                    Dim AnyMatch As Boolean = False
                                    For Each Failed In FailureReport

                                        ' See if the failure reference is met.
                                        Dim ThisMessage As Boolean = True
                                        If Reference.SignalPath <> "ANY" And Reference.SignalPath <> Failed.SignalPath Then ThisMessage = False
                                        If Reference.Measurement <> "ANY" And Reference.Measurement <> Failed.Measurement Then ThisMessage = False
                                        If Reference.Channel <> "ANY" And Failed.Channel <> "ANY" And Reference.Channel <> Failed.Channel Then ThisMessage = False
                                        Dim FailReason As Boolean = False
                                        If Reference.UpperLimitFail And Failed.UpperLimitFail Then FailReason = True
                                        If Reference.LowerLimitFail And Failed.LowerLimitFail Then FailReason = True
                                        If Reference.Invalid And Failed.Invalid Then FailReason = True
                                        ThisMessage = ThisMessage And FailReason
                                        If ThisMessage Then
                                            AnyMatch = True
                                        End If
                                    Next

                                    ' Compile logic
                                    If FirstPass Then
                                        If FailMessage.LogicOp = "AND" Then CurrentLogic = CurrentLogic And AnyMatch
                                        If FailMessage.LogicOp = "OR" Then CurrentLogic = CurrentLogic Or AnyMatch
                                    Else
                                        CurrentLogic = AnyMatch
                                        FirstPass = True
                                    End If
                                End If

                            Next

                            ' Deliver message
                            If CurrentLogic Then

                                ' Apply a newline if it's not the first message
                                If CableMessages <> "" And Not CableMessages.Contains(FailMessage.Message) Then
                                    CableMessages = CableMessages + vbCr
                                End If

                                ' Add the message
                                CableMessages = CableMessages + "* " + FailMessage.Message + "."
                                AnyFailureReports = True
                            End If

                            ' Apply line break at the end of the message
                            If FailMessage.LineBreakAfter And CableMessages <> "" Then
                                If CableMessages.Substring(CableMessages.Length - 1) <> vbCr Then
                                    CableMessages = CableMessages + vbCr
                                End If
                            End If

                        Next
                        If AnyFailureReports Then

                            ' Send report and ask if cabling should be checked again.
                            CableError.Messages.Text = CableMessages
                            ' Retry runs the whole prescan again, reopening the project. Cancel
                            ' skips this sequence. OK goes on to the main run despite the reported
                            ' failures.
                            Dim CableErrorAnswer As DialogResult = CableError.ShowDialog

                            ' Loop if user selected Retry.
                            If CableErrorAnswer = DialogResult.Cancel Then
                                RerunCablePrescan = False
                                ThisSequenceSkipped = True
                            End If
                            If CableErrorAnswer = DialogResult.Retry Then
                                RerunCablePrescan = True
                            End If
                            If CableErrorAnswer = DialogResult.OK Then
                                RerunCablePrescan = False

                            End If
                        Else
                            'no failures reported.
                            RerunCablePrescan = False
                        End If

                    End While   ' End of Testing Cabling configuration.

                End If
            End If

            If Not ThisSequenceSkipped Then

                ' Open up a new project
                statusLabel.Text = "Running Test Sequence..."
                statusLabel.ForeColor = Color.Black
                Me.Refresh()
                Try
                    APx.OpenProject(System.AppDomain.CurrentDomain.BaseDirectory + Pathmod + ProjectFolder + ThisTest.FileName)
                Catch
                    MsgBox("Unable to open project file '" + ThisTest.FileName + "' in " + System.AppDomain.CurrentDomain.BaseDirectory + Pathmod + ProjectFolder)
                    RunTestsButton.Enabled = True
                    ButtonBrowseReportDir.Enabled = True
                    ExitButton.Enabled = True
                    statusProgress.Visible = False
                    Exit Sub
                End Try

                ' The report must be enabled for this run so that ExportPdf below has content.
                APx.Sequence.Report.Checked = True

                ' Run Project
                Dim ErrorInSequence As Boolean = False
                ' A run exception is shown and counted as a failure, but the report export is
                ' still attempted.
                Try
                    APx.Sequence.Run()
                Catch ex As Exception
                    MsgBox("Error: " + ex.Message)
                    ErrorInSequence = True
                End Try

                ' Export Report
                Dim ReportSuccess As Boolean = False
                Dim RerunExport As Boolean = True
                ' The loop repeats until the export succeeds or the user picks Cancel. After
                ' Cancel the report cell shows "(Unavailable)".
                While RerunExport

                    RerunExport = False


                    Dim ReportName As String = Path.Combine(TimestampedReportDirectory, ThisTest.ReportName + ".pdf")
                    Try
                        APx.Sequence.Report.ExportPdf(ReportName)
                        ReportSuccess = True
                    Catch ex As Exception
                        ReportSuccess = False
                        If MsgBox("Failed to export report. This is probably because the file" + vbCr + vbCr +
                               vbTab + ReportName + vbCr + vbCr +
                               "is open in another program. Close the other program, and then Retry.", MsgBoxStyle.RetryCancel) = MsgBoxResult.Retry Then
                            RerunExport = True
                        End If
                    End Try
                End While

                ' Check for failures, mark as failed
                ErrorInSequence = ErrorInSequence Or Not APx.Sequence.Passed()

                ' Mark change-state as new data
                Dim FirstSigPath As String = ""
                Dim FirstMeasurement As String = ""
                For Each sigpath As AudioPrecision.API.ISignalPath In APx.Sequence
                    If sigpath.Checked Then
                        If FirstSigPath = "" Then
                            FirstSigPath = sigpath.Name
                            For Each Measurement As AudioPrecision.API.ISequenceMeasurement In sigpath
                                If Measurement.Checked Then
                                    If FirstMeasurement = "" Then FirstMeasurement = Measurement.Name
                                End If
                            Next
                        End If
                    End If
                Next

                ' Runs after Passed() and the export, with reporting off, so this single run
                ' affects neither the result nor the PDF.
                APx.Sequence.Report.Checked = False
                APx.Sequence.Item(FirstSigPath).Item(FirstMeasurement).Run()

                If ErrorInSequence = False Then
                    ' If Passed
                    DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(1).Value = "Passed"
                    DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(1).Style.ForeColor = Color.Green
                Else
                    ' If failed
                    DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(1).Value = "Failed"
                    DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(1).Style.ForeColor = Color.Maroon
                    AllTestsPassed = False
                End If

                If ReportSuccess Then
                    DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(2).Value = "View Report"
                Else
                    DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(2).Value = "(Unavailable)"
                End If

            Else
                ' If Skipped
                DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(1).Value = "Skipped"
                DataGridViewProjectList.Rows.Item(SequenceIndex).Cells(1).Style.ForeColor = Color.Maroon
                ' A skipped sequence counts as not passed. "Testing Incomplete" then takes
                ' precedence over the failed status.
                AllTestsPassed = False
                AnyTestSkipped = True

            End If

            RunTestsButton.Enabled = True
            ButtonBrowseReportDir.Enabled = True
            ExitButton.Enabled = True
            SequenceIndex = SequenceIndex + 1
        Next
        If AnyTestSkipped Then
            statusLabel.Text = "Testing Incomplete."
        Else
            If AllTestsPassed Then
                statusLabel.Text = "All Tests Passed."
            Else
                statusLabel.Text = "Instrument Failed."
            End If
            Me.Refresh()
        End If
        statusProgress.Visible = False

    End Sub

#End Region

    Private Sub BackgroundWorkerStartUp_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerStartUp.DoWork

        ' Handle exceptions when connecting too quickly.
        Try
            ' This runs on the worker thread. If construction throws, e.Cancel tells
            ' RunWorkerCompleted to report the failure and close.
            APx = New AudioPrecision.API.APx500(True)
            ' Kept hidden while the sequence list is built, and shown at the end of this method.
            APx.Visible = False
        Catch
            e.Cancel = True
            Exit Sub
        End Try
        BackgroundWorkerStartUp.ReportProgress(50, "Building Project Sequence List...")

        ' Read input arguments. Looking for the pathmod argument
        For Each argument In Environment.GetCommandLineArgs()
            ' Only arguments of the form "pathmod=value" with a single "=" are used. The
            ' executable path and values containing "=" are ignored.
            Dim tokens As String() = argument.Split("=")
            If tokens.Count = 2 Then
                Select Case tokens(0)
                    Case "pathmod"
                        ' Pathmod is inserted between the base directory and "projects\", so a
                        ' non-empty value needs a trailing backslash. Example: "pathmod=alt\"
                        ' gives BaseDirectory + "alt\projects\".
                        Pathmod = tokens(1)
                End Select
            End If
        Next

        ' Set target directories
        InitializeReportDirectoryVariables()

        ' Find information about the executing assembly
        Dim executingAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim assemblyName As String = executingAssembly.GetName().Name
        Dim controlFilePath As String = Path.Combine(Path.GetDirectoryName(executingAssembly.Location), ControlFileName)
        Dim textStream As StreamReader

        ' Determine whether we should search for an external control file or use the embedded resource
        If File.Exists(controlFilePath) Then
            ' Read an external control file
            textStream = New StreamReader(New FileStream(controlFilePath, FileMode.Open, FileAccess.Read))
        Else
            ' Use the internal control file (embedded)
            textStream = New StreamReader(executingAssembly.GetManifestResourceStream(String.Format("{0}.{1}", assemblyName, ControlFileName)))
        End If

        ' Read the control file
        ProjectFiles = ReadControlFile(textStream)
        textStream.Close()

        ' Start List
        Dim newTestList As New List(Of ProjectStruct)

        ' Check to see if proper modules exist before adding to the list.
        For Each ThisTest As ProjectStruct In ProjectFiles
            ' Only sequences whose modules are all present stay in the list. The array is
            ' replaced, so its indices match the grid rows built afterwards.
            If ThisTest.Criterion = "" Or AllModulesPresent(ThisTest.Criterion) Then
                newTestList.Add(ThisTest)
            End If
        Next

        ' End List
        ProjectFiles = newTestList.ToArray()

        ' Open for the user
        APx.Visible = True

    End Sub

    Private Sub BackgroundWorkerStartUp_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerStartUp.RunWorkerCompleted

        ' Brings the form back to the front after the APx software window has opened.
        Activate()
        statusProgress.Visible = False

        ' Close down if the worker was cancelled.
        If e.Cancelled Then
            MsgBox("Unable to start APx500 software. Check that the APx500 software is installed," + vbCr +
                   "and attempt to start it manually to check for problems.")
            Me.Close()
            Exit Sub
        End If

        ' Close down if no valid projects
        If ProjectFiles.Count = 0 Then
            MsgBox("None of the available sequences applies to this instrument. Aborting.")
            Me.Close()
        End If

        ' Fill in test
        For i As Integer = 0 To ProjectFiles.Count - 1
            Dim ThisTest = ProjectFiles(i)
            DataGridViewProjectList.Rows.Add(1)
            DataGridViewProjectList.Rows.Item(i).Cells(0).Value = ThisTest.TextName
            DataGridViewProjectList.Rows.Item(i).Cells(1).Value = ""
            DataGridViewProjectList.Rows.Item(i).Cells(2).Value = ""
            ' Every Run value needs a "." for this line. Example: "snr.approjx" gives "snr", and
            ' "a.b.approjx" gives "a.b".
            ProjectFiles(i).ReportName = ThisTest.FileName.Substring(0, ThisTest.FileName.LastIndexOf("."))
        Next
        ' Sorting is turned off so that grid rows keep the ProjectFiles order used by
        ' SequenceIndex and LinkToReport.
        For i As Int16 = 0 To DataGridViewProjectList.Columns.Count - 1
            DataGridViewProjectList.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' Add the SW and FW version
        labelSwVersion.Text = APx.Version.SoftwareVersion
        labelHwModel.Text = APx.Version.HwModel.ToString()
        ' The Bluetooth suffix is shown if any of the three Bluetooth options is present.
        If APx.Version.IsOptionPresent(AudioPrecision.API.APxOption.SW_BLUETOOTH_FREQ_CURVES) Or APx.Version.IsOptionPresent(AudioPrecision.API.APxOption.SW_BLUETOOTH_FILTERS) Or APx.Version.IsOptionPresent(AudioPrecision.API.APxOption.SW_BLUETOOTH_SEQUENCE) Then labelHwModel.Text = labelHwModel.Text + " + Bluetooth"
        labelSerialNumber.Text = APx.Version.InstrumentID

        ' Allow the user to use the app
        ButtonBrowseReportDir.Enabled = True
        RunTestsButton.Enabled = True
        ExitButton.Enabled = True

        ' Set status back to "Ready"
        statusLabel.Text = "Ready"

    End Sub

    Private Sub BackgroundWorkerStartUp_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorkerStartUp.ProgressChanged
        statusLabel.Text = e.UserState
        ' The bar uses Marquee style, which ignores Value, so only the text visibly changes.
        statusProgress.Value = e.ProgressPercentage
    End Sub
End Class
