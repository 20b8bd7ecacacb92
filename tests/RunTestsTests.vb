''' <summary>
''' Drives the Run Tests button through Started.RunTests. That helper answers the cabling prompt and
''' each showing of the cable-error dialog from a timer. The tests then check the project grid
''' cells, the status label, the exported report files and the messages the cable-error dialog
''' showed. Each test starts its own window and closes it in Finally, so a failed assertion does not
''' leave a window open. One test writes a control.txt beside the program in place of the built-in
''' control file and deletes it again.
''' </summary>
Public Class RunTestsTests

    <Fact>
    Sub RunTestsRunsEachSequenceAndExportsItsReport()
        Dim form = Started.StartForm()
        Try
            ' OK at the cabling prompt, then OK at the one cable-error showing expected here;
            ' Assert.Single checks it appeared exactly once.
            Dim shown = Started.RunTests(form, DialogResult.OK, DialogResult.OK)
            Assert.Single(shown)
            ' Column 1 holds the outcome and column 2 the report link text; row 0 is Analog
            ' Loopback.
            Assert.Equal({"Passed", "View Report"}, {Cell(form, 0, 1), Cell(form, 0, 2)})
            Assert.Equal(Color.Green, form.DataGridViewProjectList.Rows(0).Cells(1).Style.ForeColor)
            ' Digital Loopback's sample project has a channel over its limit.
            Assert.Equal({"Failed", "View Report"}, {Cell(form, 1, 1), Cell(form, 1, 2)})
            Assert.Equal(Color.Maroon, form.DataGridViewProjectList.Rows(1).Cells(1).Style.ForeColor)
            ' With no sequence skipped, one failed sequence is enough for this status.
            Assert.Equal("Instrument Failed.", form.statusLabel.Text)
            ' The report folder is private, so it is read by reflection; in the pattern, "."
            ' matches either path separator before the timestamp of six underscore-joined parts.
            Dim folder As String = GetType(StartForm).GetField("TimestampedReportDirectory", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
            Assert.Matches("SelfTestReports.\d\d_\d\d_\d{4}_\d\d_\d\d_\d\d$", folder)
            ' Each report is named after its project file, with .approjx replaced by .pdf.
            Assert.True(File.Exists(Path.Combine(folder, "analog_loopback.pdf")))
            Assert.True(File.Exists(Path.Combine(folder, "digital_loopback.pdf")))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub CableErrorListsTheFailRulesThatMatchAndRecheckRunsTheCableCheckAgain()
        Dim form = Started.StartForm()
        Try
            ' Retry at the first cable error runs the cable check again, which fails the same way;
            ' Cancel at the second showing gives up, which is why two identical messages come
            ' back.
            Dim shown = Started.RunTests(form, DialogResult.OK, DialogResult.Retry, DialogResult.Cancel)
            ' The lock test and channel 2 of Analog A fail: the rule for both cables does not apply.
            Dim expected = "* The reference clock is not locked." & vbCr & vbCr &
                           "* Channel 2 of cable A is not connected." & vbCr &
                           "* Cable A may be in the reference input." & vbCr &
                           "* Check the analog cables."
            Assert.Equal({expected, expected}, shown)
            ' Giving up at the cable error skips Analog Loopback, yet Digital Loopback still runs.
            Assert.Equal("Skipped", Cell(form, 0, 1))
            Assert.Equal("Failed", Cell(form, 1, 1))
            Assert.Equal("Testing Incomplete.", form.statusLabel.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Sub EachCableCheckIsJudgedOnlyByItsOwnFailuresAndFailLines()
        ' A control file beside the program replaces the built-in one.
        Dim controlFile = Path.Combine(Path.GetDirectoryName(GetType(StartForm).Assembly.Location), "control.txt")
        ' Fail terms read path, measurement, channel, then failure kind, and MEANS introduces the
        ' message; both rules name only Digital Loopback's Jitter.
        File.WriteAllLines(controlFile, {
            "Modules AnalogGenerator", "Name Analog Loopback", "Run analog_loopback.approjx",
            "RequiresCables True", "CableCheck analog_cable_check.approjx",
            "Modules DigitalIO", "Name Digital Loopback", "Run digital_loopback.approjx",
            "RequiresCables True", "CableCheck digital_loopback.approjx",
            "Fail Digital Loopback: Jitter: 2: Upper MEANS Jitter is too high",
            "Fail Digital Loopback: Jitter: ANY: Lower MEANS Jitter is too low"})
        ' Declared before Try so that Finally still deletes the control file when StartForm
        ' throws; form?.Close skips a window that was never made.
        Dim form As StartForm = Nothing
        Try
            form = Started.StartForm()
            ' The first cable check fails both limits on the reference lock, but has no Fail lines
            ' to report; the second finds only channel 2's jitter above its upper limit.
            Assert.Equal({"* Jitter is too high."}, Started.RunTests(form, DialogResult.OK, DialogResult.OK))
            Assert.Equal({"Passed", "Failed"}, {Cell(form, 0, 1), Cell(form, 1, 1)})
        Finally
            File.Delete(controlFile)
            form?.Close()
        End Try
    End Sub

    <Fact>
    Sub SkipAtTheCablingPromptSkipsTheSequence()
        Dim form = Started.StartForm()
        Try
            ' Cancel at the cabling prompt skips the sequence before any cable check, so no error
            ' is shown and no report link appears.
            Assert.Empty(Started.RunTests(form, DialogResult.Cancel))
            Assert.Equal({"Skipped", ""}, {Cell(form, 0, 1), Cell(form, 0, 2)})
            Assert.Equal("Testing Incomplete.", form.statusLabel.Text)
        Finally
            form.Close()
        End Try
    End Sub

End Class
