Partial Class frmSpeedTest
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblExpression As System.Windows.Forms.Label
    Friend WithEvents gbOptions As System.Windows.Forms.GroupBox
    Friend WithEvents txtIterations As System.Windows.Forms.TextBox
    Friend WithEvents lblIterations As System.Windows.Forms.Label
    Friend WithEvents chkCreate As System.Windows.Forms.CheckBox
    Friend WithEvents chkParse As System.Windows.Forms.CheckBox
    Friend WithEvents chkCalculate As System.Windows.Forms.CheckBox
    Friend WithEvents gbResults As System.Windows.Forms.GroupBox
    Friend WithEvents lblTotalTime As System.Windows.Forms.Label
    Friend WithEvents lblIterationTime As System.Windows.Forms.Label
    Friend WithEvents lblTotalResult As System.Windows.Forms.Label
    Friend WithEvents lblIterationResult As System.Windows.Forms.Label
    Friend WithEvents lblCompletedResults As System.Windows.Forms.Label
    Friend WithEvents lblCompletedIterations As System.Windows.Forms.Label
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents chkUserFunctions As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatusResults As System.Windows.Forms.Label
    Friend WithEvents chkTempResults As System.Windows.Forms.CheckBox
    Friend WithEvents chkAliases As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.txtExpression = New System.Windows.Forms.TextBox()
        Me.lblExpression = New System.Windows.Forms.Label()
        Me.gbOptions = New System.Windows.Forms.GroupBox()
        Me.chkAliases = New System.Windows.Forms.CheckBox()
        Me.chkTempResults = New System.Windows.Forms.CheckBox()
        Me.chkUserFunctions = New System.Windows.Forms.CheckBox()
        Me.chkCalculate = New System.Windows.Forms.CheckBox()
        Me.chkParse = New System.Windows.Forms.CheckBox()
        Me.chkCreate = New System.Windows.Forms.CheckBox()
        Me.lblIterations = New System.Windows.Forms.Label()
        Me.txtIterations = New System.Windows.Forms.TextBox()
        Me.gbResults = New System.Windows.Forms.GroupBox()
        Me.lblStatusResults = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblCompletedResults = New System.Windows.Forms.Label()
        Me.lblCompletedIterations = New System.Windows.Forms.Label()
        Me.lblIterationResult = New System.Windows.Forms.Label()
        Me.lblTotalResult = New System.Windows.Forms.Label()
        Me.lblIterationTime = New System.Windows.Forms.Label()
        Me.lblTotalTime = New System.Windows.Forms.Label()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.gbOptions.SuspendLayout()
        Me.gbResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(19, 192)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "Start"
        '
        'cmdExit
        '
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(392, 192)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.TabIndex = 1
        Me.cmdExit.Text = "Exit"
        '
        'txtExpression
        '
        Me.txtExpression.Location = New System.Drawing.Point(79, 14)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(409, 20)
        Me.txtExpression.TabIndex = 2
        Me.txtExpression.Text = "SQRT(X1+X2+X3+X4)*5"
        '
        'lblExpression
        '
        Me.lblExpression.Location = New System.Drawing.Point(10, 16)
        Me.lblExpression.Name = "lblExpression"
        Me.lblExpression.Size = New System.Drawing.Size(62, 23)
        Me.lblExpression.TabIndex = 3
        Me.lblExpression.Text = "Expression"
        '
        'gbOptions
        '
        Me.gbOptions.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkAliases, Me.chkTempResults, Me.chkUserFunctions, Me.chkCalculate, Me.chkParse, Me.chkCreate, Me.lblIterations, Me.txtIterations})
        Me.gbOptions.Location = New System.Drawing.Point(8, 50)
        Me.gbOptions.Name = "gbOptions"
        Me.gbOptions.Size = New System.Drawing.Size(208, 128)
        Me.gbOptions.TabIndex = 4
        Me.gbOptions.TabStop = False
        Me.gbOptions.Text = "Options"
        '
        'chkAliases
        '
        Me.chkAliases.Location = New System.Drawing.Point(96, 73)
        Me.chkAliases.Name = "chkAliases"
        Me.chkAliases.Size = New System.Drawing.Size(64, 15)
        Me.chkAliases.TabIndex = 10
        Me.chkAliases.Text = "Aliases"
        '
        'chkTempResults
        '
        Me.chkTempResults.Location = New System.Drawing.Point(96, 88)
        Me.chkTempResults.Name = "chkTempResults"
        Me.chkTempResults.Size = New System.Drawing.Size(104, 32)
        Me.chkTempResults.TabIndex = 9
        Me.chkTempResults.Text = "Show Progress"
        '
        'chkUserFunctions
        '
        Me.chkUserFunctions.Location = New System.Drawing.Point(16, 92)
        Me.chkUserFunctions.Name = "chkUserFunctions"
        Me.chkUserFunctions.Size = New System.Drawing.Size(97, 24)
        Me.chkUserFunctions.TabIndex = 8
        Me.chkUserFunctions.Text = "User Functions"
        '
        'chkCalculate
        '
        Me.chkCalculate.Checked = True
        Me.chkCalculate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCalculate.Location = New System.Drawing.Point(95, 48)
        Me.chkCalculate.Name = "chkCalculate"
        Me.chkCalculate.Size = New System.Drawing.Size(72, 24)
        Me.chkCalculate.TabIndex = 7
        Me.chkCalculate.Text = "Calculate"
        '
        'chkParse
        '
        Me.chkParse.Location = New System.Drawing.Point(16, 68)
        Me.chkParse.Name = "chkParse"
        Me.chkParse.Size = New System.Drawing.Size(64, 24)
        Me.chkParse.TabIndex = 6
        Me.chkParse.Text = "Parse"
        '
        'chkCreate
        '
        Me.chkCreate.Location = New System.Drawing.Point(16, 48)
        Me.chkCreate.Name = "chkCreate"
        Me.chkCreate.Size = New System.Drawing.Size(64, 24)
        Me.chkCreate.TabIndex = 5
        Me.chkCreate.Text = "Create"
        '
        'lblIterations
        '
        Me.lblIterations.Location = New System.Drawing.Point(16, 22)
        Me.lblIterations.Name = "lblIterations"
        Me.lblIterations.Size = New System.Drawing.Size(112, 23)
        Me.lblIterations.TabIndex = 4
        Me.lblIterations.Text = "Number of iterations"
        '
        'txtIterations
        '
        Me.txtIterations.Location = New System.Drawing.Point(134, 19)
        Me.txtIterations.Name = "txtIterations"
        Me.txtIterations.Size = New System.Drawing.Size(58, 20)
        Me.txtIterations.TabIndex = 3
        Me.txtIterations.Text = "100000"
        Me.txtIterations.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'gbResults
        '
        Me.gbResults.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblStatusResults, Me.lblStatus, Me.lblCompletedResults, Me.lblCompletedIterations, Me.lblIterationResult, Me.lblTotalResult, Me.lblIterationTime, Me.lblTotalTime})
        Me.gbResults.Location = New System.Drawing.Point(224, 50)
        Me.gbResults.Name = "gbResults"
        Me.gbResults.Size = New System.Drawing.Size(264, 128)
        Me.gbResults.TabIndex = 5
        Me.gbResults.TabStop = False
        Me.gbResults.Text = "Results"
        '
        'lblStatusResults
        '
        Me.lblStatusResults.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStatusResults.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblStatusResults.Location = New System.Drawing.Point(136, 25)
        Me.lblStatusResults.Name = "lblStatusResults"
        Me.lblStatusResults.Size = New System.Drawing.Size(120, 23)
        Me.lblStatusResults.TabIndex = 11
        Me.lblStatusResults.Text = "Completed"
        Me.lblStatusResults.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(16, 24)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(48, 23)
        Me.lblStatus.TabIndex = 10
        Me.lblStatus.Text = "Status"
        '
        'lblCompletedResults
        '
        Me.lblCompletedResults.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCompletedResults.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblCompletedResults.Location = New System.Drawing.Point(134, 54)
        Me.lblCompletedResults.Name = "lblCompletedResults"
        Me.lblCompletedResults.Size = New System.Drawing.Size(122, 23)
        Me.lblCompletedResults.TabIndex = 9
        Me.lblCompletedResults.Text = "0"
        Me.lblCompletedResults.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCompletedIterations
        '
        Me.lblCompletedIterations.Location = New System.Drawing.Point(16, 53)
        Me.lblCompletedIterations.Name = "lblCompletedIterations"
        Me.lblCompletedIterations.Size = New System.Drawing.Size(112, 23)
        Me.lblCompletedIterations.TabIndex = 8
        Me.lblCompletedIterations.Text = "Iterations completed "
        '
        'lblIterationResult
        '
        Me.lblIterationResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblIterationResult.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblIterationResult.Location = New System.Drawing.Point(134, 101)
        Me.lblIterationResult.Name = "lblIterationResult"
        Me.lblIterationResult.Size = New System.Drawing.Size(122, 23)
        Me.lblIterationResult.TabIndex = 7
        Me.lblIterationResult.Text = "00:00:00.0000000"
        Me.lblIterationResult.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTotalResult
        '
        Me.lblTotalResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblTotalResult.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTotalResult.Location = New System.Drawing.Point(134, 78)
        Me.lblTotalResult.Name = "lblTotalResult"
        Me.lblTotalResult.Size = New System.Drawing.Size(122, 23)
        Me.lblTotalResult.TabIndex = 6
        Me.lblTotalResult.Text = "00:00:00.0000000"
        Me.lblTotalResult.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblIterationTime
        '
        Me.lblIterationTime.Location = New System.Drawing.Point(16, 101)
        Me.lblIterationTime.Name = "lblIterationTime"
        Me.lblIterationTime.Size = New System.Drawing.Size(120, 23)
        Me.lblIterationTime.TabIndex = 5
        Me.lblIterationTime.Text = "Average iteration time  "
        '
        'lblTotalTime
        '
        Me.lblTotalTime.Location = New System.Drawing.Point(16, 77)
        Me.lblTotalTime.Name = "lblTotalTime"
        Me.lblTotalTime.Size = New System.Drawing.Size(128, 23)
        Me.lblTotalTime.TabIndex = 4
        Me.lblTotalTime.Text = "Total time  (hh:mm:ss.ff)"
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(107, 192)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.TabIndex = 6
        Me.cmdStop.Text = "Stop"
        '
        'frmSpeedTest
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(498, 221)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdStop, Me.gbResults, Me.gbOptions, Me.lblExpression, Me.txtExpression, Me.cmdExit, Me.cmdStart})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmSpeedTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BraveRel.Net Speed Test"
        Me.gbOptions.ResumeLayout(False)
        Me.gbResults.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
