<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSample
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtExpression As System.Windows.Forms.TextBox
    Friend WithEvents btnCalculate As System.Windows.Forms.Button
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents lblVariables As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents txtX1 As System.Windows.Forms.TextBox
    Friend WithEvents txtX2 As System.Windows.Forms.TextBox
    Friend WithEvents lblX2 As System.Windows.Forms.Label
    Friend WithEvents txtX3 As System.Windows.Forms.TextBox
    Friend WithEvents lblX3 As System.Windows.Forms.Label
    Friend WithEvents txtX4 As System.Windows.Forms.TextBox
    Friend WithEvents lblX4 As System.Windows.Forms.Label
    Friend WithEvents lblExpression As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtExpression = New System.Windows.Forms.TextBox
        Me.btnCalculate = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.lblVariables = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.txtX1 = New System.Windows.Forms.TextBox
        Me.txtX2 = New System.Windows.Forms.TextBox
        Me.lblX2 = New System.Windows.Forms.Label
        Me.txtX3 = New System.Windows.Forms.TextBox
        Me.lblX3 = New System.Windows.Forms.Label
        Me.txtX4 = New System.Windows.Forms.TextBox
        Me.lblX4 = New System.Windows.Forms.Label
        Me.lblExpression = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtExpression
        '
        Me.txtExpression.Location = New System.Drawing.Point(40, 33)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(310, 20)
        Me.txtExpression.TabIndex = 0
        Me.txtExpression.Text = ""
        '
        'btnCalculate
        '
        Me.btnCalculate.Location = New System.Drawing.Point(40, 160)
        Me.btnCalculate.Name = "btnCalculate"
        Me.btnCalculate.Size = New System.Drawing.Size(152, 20)
        Me.btnCalculate.TabIndex = 5
        Me.btnCalculate.Text = "Evaluate Expression"
        '
        'txtResult
        '
        Me.txtResult.BackColor = System.Drawing.SystemColors.ScrollBar
        Me.txtResult.Location = New System.Drawing.Point(200, 160)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ReadOnly = True
        Me.txtResult.Size = New System.Drawing.Size(152, 20)
        Me.txtResult.TabIndex = 6
        Me.txtResult.Text = ""
        '
        'lblVariables
        '
        Me.lblVariables.AutoSize = True
        Me.lblVariables.Location = New System.Drawing.Point(40, 75)
        Me.lblVariables.Name = "lblVariables"
        Me.lblVariables.Size = New System.Drawing.Size(55, 13)
        Me.lblVariables.TabIndex = 7
        Me.lblVariables.Text = "Variables:"
        '
        'lblX1
        '
        Me.lblX1.AutoSize = True
        Me.lblX1.Location = New System.Drawing.Point(40, 100)
        Me.lblX1.Name = "lblX1"
        Me.lblX1.Size = New System.Drawing.Size(29, 13)
        Me.lblX1.TabIndex = 8
        Me.lblX1.Text = "x1 = "
        '
        'txtX1
        '
        Me.txtX1.Location = New System.Drawing.Point(70, 98)
        Me.txtX1.Name = "txtX1"
        Me.txtX1.Size = New System.Drawing.Size(40, 20)
        Me.txtX1.TabIndex = 10
        Me.txtX1.Text = "1"
        '
        'txtX2
        '
        Me.txtX2.Location = New System.Drawing.Point(150, 98)
        Me.txtX2.Name = "txtX2"
        Me.txtX2.Size = New System.Drawing.Size(40, 20)
        Me.txtX2.TabIndex = 12
        Me.txtX2.Text = "2"
        '
        'lblX2
        '
        Me.lblX2.AutoSize = True
        Me.lblX2.Location = New System.Drawing.Point(120, 100)
        Me.lblX2.Name = "lblX2"
        Me.lblX2.Size = New System.Drawing.Size(29, 13)
        Me.lblX2.TabIndex = 11
        Me.lblX2.Text = "x2 = "
        '
        'txtX3
        '
        Me.txtX3.Location = New System.Drawing.Point(230, 98)
        Me.txtX3.Name = "txtX3"
        Me.txtX3.Size = New System.Drawing.Size(40, 20)
        Me.txtX3.TabIndex = 14
        Me.txtX3.Text = "3"
        '
        'lblX3
        '
        Me.lblX3.AutoSize = True
        Me.lblX3.Location = New System.Drawing.Point(200, 100)
        Me.lblX3.Name = "lblX3"
        Me.lblX3.Size = New System.Drawing.Size(29, 13)
        Me.lblX3.TabIndex = 13
        Me.lblX3.Text = "x3 = "
        '
        'txtX4
        '
        Me.txtX4.Location = New System.Drawing.Point(310, 98)
        Me.txtX4.Name = "txtX4"
        Me.txtX4.Size = New System.Drawing.Size(40, 20)
        Me.txtX4.TabIndex = 16
        Me.txtX4.Text = "4"
        '
        'lblX4
        '
        Me.lblX4.AutoSize = True
        Me.lblX4.Location = New System.Drawing.Point(280, 100)
        Me.lblX4.Name = "lblX4"
        Me.lblX4.Size = New System.Drawing.Size(29, 13)
        Me.lblX4.TabIndex = 15
        Me.lblX4.Text = "x4 = "
        '
        'lblExpression
        '
        Me.lblExpression.AutoSize = True
        Me.lblExpression.Location = New System.Drawing.Point(40, 10)
        Me.lblExpression.Name = "lblExpression"
        Me.lblExpression.Size = New System.Drawing.Size(63, 13)
        Me.lblExpression.TabIndex = 17
        Me.lblExpression.Text = "Expression:"
        '
        'frmSample
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 229)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblExpression, Me.txtX4, Me.lblX4, Me.txtX3, Me.lblX3, Me.txtX2, Me.lblX2, Me.txtX1, Me.lblX1, Me.lblVariables, Me.txtResult, Me.btnCalculate, Me.txtExpression})
        Me.Name = "frmSample"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BraveRel Sample"
        Me.ResumeLayout(False)

    End Sub

End Class
