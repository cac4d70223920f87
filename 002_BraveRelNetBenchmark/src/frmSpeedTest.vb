' Times how long a BraveRelion parser takes to be created, to parse an expression and to evaluate
' it, over a user-chosen number of iterations. Start locks the inputs and runs CalculateTest on
' the UI thread. When that returns, it shows Stopped or Completed and unlocks the inputs. Stop and
' Exit set m_bStopped, and the loop sees that flag because it calls Application.DoEvents on each
' iteration, which lets those click handlers run. Only the enabled, timed steps add to one
' TimeSpan total, from which the average per iteration and the completed count are shown.
Imports BraveRel
Public Class frmSpeedTest

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Private variables
    Private m_bCalculating As Boolean
    Private m_bStopped As Boolean
    ''' <summary>
    ''' Kept across iterations when Create is off, so parsing and evaluation reuse the instance
    ''' built before the loop.
    ''' </summary>
    Private m_cParser As BraveRelion
    ''' <summary>
    ''' Number of variables x1 to xN; it sizes every variable array in CalculateTest and is set to 4
    ''' on load.
    ''' </summary>
    Private m_lNVarCount As Long

    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click

        ' True locks the options and the expression for the run, leaving only Stop enabled.
        UpdateButtons(True)

        m_bStopped = False
        m_bCalculating = True

        ClearResults()

        lblStatusResults.Text = "Calculating"
        ' Lets the status label repaint before the long loop starts.
        Application.DoEvents()

        ' Runs synchronously and returns only when the loop ends, is stopped or fails.
        CalculateTest()

        If m_bStopped Then
            lblStatusResults.Text = "Stopped"
        Else
            lblStatusResults.Text = "Completed"
        End If

        UpdateButtons(False)


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click

        ' Takes effect at the loop's next check, after the current iteration reaches DoEvents.
        m_bStopped = True

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmSpeedTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_bCalculating = False
        m_bStopped = False

        cmdStart.Enabled = True
        cmdStop.Enabled = False

        ClearResults()

        'Initialize the variables
        m_lNVarCount = 4
        txtExpression.Text = "SQRT(X1+X2+X3+X4)*5"

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub CalculateTest()

        Dim bCreate, bParse, bCalculate, bUseVariableAliases As Boolean
        Dim bUserFunctions, bTempResults As Boolean

        Dim tStart, tEnd As Date
        Dim tSpan As TimeSpan
        Dim tTotal As TimeSpan
        Dim ldblVariables() As Double
        Dim lNValue As Long

        'Get specified number of iterations
        Dim lIter As Long
        Try
            ' CLng rounds a fractional count, and text that is not a number throws. A zero or
            ' negative count lets the loop body never run.
            lIter = CLng(Trim(Me.txtIterations.Text))
        Catch ex As Exception
            ' Nothing ran, so the caller shows Stopped and enables the controls again.
            MsgBox(ex.Message)
            m_bStopped = True
            Exit Sub
        End Try
        Dim sVarNames() As String
        Dim sVarDefs(,) As String
        ReDim sVarNames(m_lNVarCount - 1)
        ' Column 0 holds each name and column 1 its alias; an upper bound of 2 gives a third
        ' column that is left empty.
        ReDim sVarDefs(m_lNVarCount - 1, 2)

        'Options
        bCreate = Me.chkCreate.Checked
        bParse = Me.chkParse.Checked
        bCalculate = Me.chkCalculate.Checked
        bUserFunctions = Me.chkUserFunctions.Checked
        bUseVariableAliases = Me.chkAliases.Checked
        bTempResults = Me.chkTempResults.Checked

        'Initialize the variables
        ReDim ldblVariables(m_lNVarCount - 1)
        For lNValue = 1 To m_lNVarCount
            sVarNames(lNValue - 1) = "x" & lNValue
            sVarDefs(lNValue - 1, 0) = "x" & lNValue
            sVarDefs(lNValue - 1, 1) = "xx" & lNValue
            ' Each value is the square of its index, so four variables get 1, 4, 9 and 16.
            ldblVariables(lNValue - 1) = lNValue * lNValue
        Next

        'Create the first instance
        m_cParser = New BraveRelion()

        If bUserFunctions Then
            'Create functions
            ' The functions are added before parsing so that expressions calling them can parse.
            m_cParser.UserFunctions.Add(New CircleAreaFunction())
            m_cParser.UserFunctions.Add(New RectAreaFunction())
        End If

        'Parse the expression
        Try
            If bUseVariableAliases Then
                m_cParser.Parse(Me.txtExpression.Text, sVarDefs)
            Else
                m_cParser.Parse(Me.txtExpression.Text, sVarNames)
            End If
        Catch ex As ParseException
            MsgBox(ex.Message & IIf(ex.InvalidCharacterPosition > -1, vbCrLf & "Character position: " & ex.InvalidCharacterPosition.ToString, ""))
            ' Nothing ran, so the caller shows Stopped. The expression box is enabled first so that it
            ' can take the focus.
            m_bStopped = True
            ' Re-enables the expression box here so it can take the focus; the caller unlocks the
            ' inputs again when this returns.
            UpdateButtons(False)
            Me.txtExpression.Focus()
            ' A zero-length selection puts the caret at the reported character.
            If ex.InvalidCharacterPosition > -1 Then Me.txtExpression.Select(ex.InvalidCharacterPosition, 0)
            Exit Sub
        End Try

        ' After a normal finish the counter is lIter + 1. After an exit it is the number of the
        ' interrupted iteration, so completed iterations are always lNValue - 1.
        For lNValue = 1 To lIter

            'Leave loop immediatey if requested
            If m_bStopped Then Exit For

            If bCreate Then
                'Create again a new instance
                tStart = Now()
                ' A new instance has no user functions, so they are added again below before it
                ' parses.
                m_cParser = New BraveRelion()
                tEnd = Now()
                tSpan = tEnd.Subtract(tStart)
                tTotal = tTotal.Add(tSpan)
            End If

            If bParse Then
                tStart = Now()

                'Create functions
                ' Only a new instance lacks them; the kept instance has had them since before the loop.
                If bUserFunctions AndAlso bCreate Then
                    m_cParser.UserFunctions.Add(New CircleAreaFunction())
                    m_cParser.UserFunctions.Add(New RectAreaFunction())
                End If

                'Parse the expression
                If bUseVariableAliases Then
                    m_cParser.Parse(Me.txtExpression.Text, sVarDefs)
                Else
                    m_cParser.Parse(Me.txtExpression.Text, sVarNames)
                End If

                tEnd = Now()
                tSpan = tEnd.Subtract(tStart)
                tTotal = tTotal.Add(tSpan)
            Else
                ' With Parse off but Create on, the new instance must still be parsed before
                ' Evaluate, so this is done outside the timer.
                If bCreate Then
                    'Create functions
                    If bUserFunctions Then
                        m_cParser.UserFunctions.Add(New CircleAreaFunction())
                        m_cParser.UserFunctions.Add(New RectAreaFunction())
                    End If

                    'Parse the expression
                    If bUseVariableAliases Then
                        m_cParser.Parse(Me.txtExpression.Text, sVarDefs)
                    Else
                        m_cParser.Parse(Me.txtExpression.Text, sVarNames)
                    End If
                End If
            End If

            If bCalculate Then
                tStart = Now()
                'Calculate with the variable values set
                Try
                    ' The values are passed in the same order as the names and aliases they were
                    ' built with.
                    m_cParser.Evaluate(ldblVariables)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Exit For
                End Try
                tEnd = Now()
                tSpan = tEnd.Subtract(tStart)
                tTotal = tTotal.Add(tSpan)
            End If

            If bTempResults Then
                Me.lblTotalResult.Text = tTotal.ToString
                ' Ticks / lNValue yields a Double that is converted back for FromTicks. For
                ' example, 10 ticks over 3 iterations gives 3.33, which becomes 3 ticks.
                Me.lblIterationResult.Text = TimeSpan.FromTicks(tTotal.Ticks / lNValue).ToString
                Me.lblCompletedResults.Text = CStr(lNValue)
            End If

            'Allow processing of messages
            Application.DoEvents()
        Next

        Me.lblTotalResult.Text = tTotal.ToString
        ' When no iteration completed, lNValue - 1 is 0, so the average label keeps its cleared
        ' zero value instead of dividing by it.
        If lNValue > 1 Then
            Me.lblIterationResult.Text = TimeSpan.FromTicks(tTotal.Ticks / (lNValue - 1)).ToString
        End If
        ' For example, 1000 iterations that finish normally leave lNValue at 1001, so 1000 is
        ' shown.
        Me.lblCompletedResults.Text = CStr(lNValue - 1)

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click

        ' Setting the flag lets a loop that is still running stop at its next check.
        m_bStopped = True
        Me.Close()

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    'Enable/Disable the controls
    Private Sub UpdateButtons(ByVal bStart As Boolean)

        ' bStart True means a run is in progress, so every input is locked and only Stop is
        ' enabled.
        cmdStart.Enabled = Not bStart
        cmdStop.Enabled = bStart
        txtExpression.Enabled = Not bStart
        txtIterations.Enabled = Not bStart
        chkAliases.Enabled = Not bStart
        chkCreate.Enabled = Not bStart
        chkParse.Enabled = Not bStart
        chkCalculate.Enabled = Not bStart
        chkUserFunctions.Enabled = Not bStart
        chkTempResults.Enabled = Not bStart

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub ClearResults()

        ' A default TimeSpan is zero, so each time label shows 00:00:00.
        Dim tSpan As New TimeSpan

        Me.lblTotalResult.Text = tSpan.ToString
        Me.lblIterationResult.Text = tSpan.ToString
        Me.lblCompletedResults.Text = CStr(0)

    End Sub

End Class
