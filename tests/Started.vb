''' <summary>Starts the program's main window on the test thread, as the program does, and drives it.</summary>
Module Started

    Sub New()
        ' The program joins its project paths to AppDomain.BaseDirectory, which ends with a
        ' separator when the program runs; the test domain that xunit makes under Mono has none.
        Dim setup = GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(AppDomain.CurrentDomain)
        If Not setup.ApplicationBase.EndsWith("/") Then setup.ApplicationBase &= "/"
    End Sub

    ''' <summary>Shows a new StartForm and pumps its messages until the status reads "Ready".</summary>
    Function StartForm() As StartForm
        Dim form As New StartForm()
        form.Show()
        PumpUntil(Function() form.statusLabel.Text = "Ready")
        Return form
    End Function

    Sub PumpUntil(condition As Func(Of Boolean))
        Dim deadline = DateTime.Now.AddSeconds(30)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "timed out waiting for the window")
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Clicks Run Tests, answering the cabling prompt with promptAnswer and each showing of
    ''' CableError with the next of errorAnswers. Returns the messages that CableError showed.
    ''' </summary>
    Function RunTests(form As StartForm, promptAnswer As DialogResult, ParamArray errorAnswers As DialogResult()) As List(Of String)
        Dim prompt = Global.SelfTest.My.MyProject.Forms.CablePrompt
        Dim cableError = Global.SelfTest.My.MyProject.Forms.CableError
        Dim shown As New List(Of String)
        Dim promptShown, errorShown As Boolean
        Dim showPrompt As EventHandler = Sub() promptShown = prompt.Visible
        Dim showError As EventHandler = Sub() errorShown = cableError.Visible
        AddHandler prompt.VisibleChanged, showPrompt
        AddHandler cableError.VisibleChanged, showError
        ' The dialogs run their own message loops, in which this timer answers them.
        Using answering As New Timer With {.Interval = 20}
            AddHandler answering.Tick, Sub()
                                           If promptShown Then
                                               promptShown = False
                                               prompt.DialogResult = promptAnswer
                                           End If
                                           If errorShown Then
                                               errorShown = False
                                               shown.Add(cableError.Messages.Text)
                                               cableError.DialogResult = errorAnswers(shown.Count - 1)
                                           End If
                                       End Sub
            answering.Start()
            form.RunTestsButton.PerformClick()
        End Using
        RemoveHandler prompt.VisibleChanged, showPrompt
        RemoveHandler cableError.VisibleChanged, showError
        Return shown
    End Function

    Function Cell(form As StartForm, row As Integer, column As Integer) As String
        Return form.DataGridViewProjectList.Rows(row).Cells(column).Value
    End Function

End Module
