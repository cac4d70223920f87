<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds one of the program's forms, shows it, drives it by control name and reads the
''' results back, so the controls' names in the designer files must match the strings used here.
''' </summary>
Public Class ProgramFormTests
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        ' The search looks through nested containers too and takes the first match; no match
        ' throws IndexOutOfRangeException and a wrong control type throws InvalidCastException.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Calculate(form As Form) As String
        ' PerformClick runs the click handler at once, so the result box is already filled when it
        ' is read.
        Find(Of Button)(form, "btnCalculate").PerformClick()
        Return Find(Of TextBox)(form, "txtResult").Text
    End Function

    ''' <summary>
    ''' Clicks the button while a timer closes each message box that the click opens; returns how
    ''' many it closed.
    ''' </summary>
    Private Shared Function ClickPastMessages(form As Form, button As String) As Integer
        ' Each Tick closes at most one form other than the tested one and counts it; Exit For
        ' stops the loop because closing a form changes the Application.OpenForms collection being
        ' walked.
        Dim nClosed As Integer = 0
        ' A Tick event is handled on the UI thread, so it can only run while a modal box started
        ' by the click is pumping messages.
        Using oTimer As New Timer With {.Interval = 200}
            AddHandler oTimer.Tick, Sub()
                                        For Each oOpen As Form In Application.OpenForms
                                            If oOpen IsNot form Then
                                                oOpen.Close()
                                                nClosed += 1
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            oTimer.Start()
            Find(Of Button)(form, button).PerformClick()
        End Using
        Return nClosed
    End Function

    <Fact>
    Public Sub SpeedTestCompletesWithEveryOption()
        Using oForm As New Global.BraveRelNetBenchmark.frmSpeedTest()
            oForm.Show()
            Find(Of TextBox)(oForm, "txtIterations").Text = "1000"
            ' Ticking every option makes one run go through every stage the form offers.
            For Each sName As String In {"chkCreate", "chkParse", "chkCalculate", "chkUserFunctions", "chkAliases", "chkTempResults"}
                Find(Of CheckBox)(oForm, sName).Checked = True
            Next
            Find(Of Button)(oForm, "cmdStart").PerformClick()
            Assert.Equal("Completed", Find(Of Label)(oForm, "lblStatusResults").Text)
            Assert.Equal("1000", Find(Of Label)(oForm, "lblCompletedResults").Text)
            ' A total that still reads zero would mean the run measured nothing.
            Assert.NotEqual(TimeSpan.Zero.ToString(), Find(Of Label)(oForm, "lblTotalResult").Text)
            ' Parsing the kept instance again adds no second copy of the user functions.
            Find(Of CheckBox)(oForm, "chkCreate").Checked = False
            Find(Of TextBox)(oForm, "txtIterations").Text = "10"
            Find(Of Button)(oForm, "cmdStart").PerformClick()
            ' The parser is a private field, so it is read by reflection; the second run, with
            ' creation off, reuses the instance left by the first.
            Dim oParser As BraveRel.BraveRelion = oForm.GetType().GetField("m_cParser", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm)
            ' Two is the count after the first run; a second parse must not raise it.
            Assert.Equal(2, oParser.UserFunctions.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SpeedTestStopsOnStopAndClosesOnExit()
        Using oForm As New Global.BraveRelNetBenchmark.frmSpeedTest(), oTimer As New Timer With {.Interval = 300}
            oForm.Show()
            ' A count that is no number runs nothing.
            Find(Of TextBox)(oForm, "txtIterations").Text = ""
            ' Exactly one message box is expected, and the run must end Stopped with Start enabled
            ' again.
            Assert.Equal(1, ClickPastMessages(oForm, "cmdStart"))
            Assert.Equal("Stopped", Find(Of Label)(oForm, "lblStatusResults").Text)
            Assert.True(Find(Of Button)(oForm, "cmdStart").Enabled)
            Find(Of TextBox)(oForm, "txtIterations").Text = "100000000"
            ' The iteration count is far too large to finish, so the timer presses Stop while the
            ' run is still going.
            AddHandler oTimer.Tick, Sub() Find(Of Button)(oForm, "cmdStop").PerformClick()
            oTimer.Start()
            Find(Of Button)(oForm, "cmdStart").PerformClick()
            ' Stopping the timer keeps it from pressing Stop again after the run has ended.
            oTimer.Stop()
            Assert.Equal("Stopped", Find(Of Label)(oForm, "lblStatusResults").Text)
            Find(Of Button)(oForm, "cmdExit").PerformClick()
            ' Exit must close the form, which disposes it.
            Assert.True(oForm.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Sample006EvaluatesTheUserFunctions()
        Using oForm As New Global.VB.NET.frmSample()
            oForm.Show()
            ' This value comes from the inputs the form starts with.
            Assert.Equal("31.9920508075689", Calculate(oForm))
            Find(Of TextBox)(oForm, "txtX1").Text = ""
            Assert.Equal(1, ClickPastMessages(oForm, "btnCalculate"))
        End Using
    End Sub

    <Fact>
    Public Sub Sample007EvaluatesTheDateFunctions()
        Using oForm As New Global.VB.NET.BraveRelSampleVB_date.frmSample()
            oForm.Show()
            ' Age of 24 October 1980 today, plus the years from now (UTC) to 2005.
            Dim dtToday As Date = Date.Today
            ' For example, on 1 June 2024 the birthday is still ahead, so the age is 2024 - 1980 -
            ' 1 = 43 and the expected result is 43 + 2005 - 2024 = 24.
            Dim nAge As Integer = dtToday.Year - 1980 - If(New Date(dtToday.Year, 10, 24) > dtToday, 1, 0)
            Assert.Equal((nAge + 2005 - Date.UtcNow.Year).ToString(), Calculate(oForm))
            ' Text that is no number must raise one message box rather than a result.
            Find(Of TextBox)(oForm, "txtX2").Text = "abc"
            Assert.Equal(1, ClickPastMessages(oForm, "btnCalculate"))
        End Using
    End Sub
End Class
