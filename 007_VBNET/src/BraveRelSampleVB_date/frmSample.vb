' Sample form that sets up an expression parser with three variables and two custom date functions
' at load, then parses and evaluates the typed expression on each button click. Parsing runs
' first, with the variable names. Only if it succeeds are the three text boxes read into an object
' array, in the same order as the names, and passed to EvaluateEx.
Imports BraveRel

Namespace BraveRelSampleVB_date
	Public Class frmSample

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()
		End Sub

        Private m_lNVariablesCount As Long
        Private m_cParser As BraveRelion
        Private m_aVariables() As String
        Private m_aObjectValues() As Object

        Private Sub frmSample_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            m_lNVariablesCount = 3
            ' The upper bound is the count minus one, so both arrays hold exactly three slots, one
            ' value per variable name.
            ReDim m_aVariables(m_lNVariablesCount - 1)
            ReDim m_aObjectValues(m_lNVariablesCount - 1)

            'Create expression parser
            m_cParser = New BraveRelion

            ' Enable the property setting implicit multiplication
            m_cParser.ImplicitMultiplication = True

            'Add user-defined functions

            ' Age function
            ' Functions are registered at load, before any Parse call, so Age and ToUniversalTime
            ' resolve by name.
            m_cParser.UserFunctions.Add(New AgeFunction)

            ' Universal time function
            m_cParser.UserFunctions.Add(New UniversalTimeFunction())

            m_aVariables(0) = "x1"
            m_aVariables(1) = "x2"
            m_aVariables(2) = "x3"

            txtExpression.Text = "Age(#1980-10-24#) + Datediff(x2, ToUniversalTime(Now()), x3)"
        End Sub

        Private Sub btnCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculate.Click
            Dim bError As Boolean
            Dim eParseException As ParseException

            Try
                m_cParser.Parse(txtExpression.Text, m_aVariables)
            Catch eParseException
                bError = True
                ' A position of -1 means the parser reported no specific character, so the
                ' position line is left out and the caret is not moved.
                MsgBox(eParseException.Message & IIf(eParseException.InvalidCharacterPosition > -1, vbNewLine & "Character position: " & eParseException.InvalidCharacterPosition.ToString, ""))
                txtExpression.Focus()

                If eParseException.InvalidCharacterPosition > -1 Then
                    txtExpression.Select(eParseException.InvalidCharacterPosition, 0)
                End If
            End Try

            If Not bError Then
                Try
                    ' Text that is not numeric or not a date makes these conversions throw, and
                    ' the general handler below reports it instead of evaluating.
                    m_aObjectValues(0) = CDbl(txtX1.Text)
                    m_aObjectValues(1) = CDbl(txtX2.Text)
                    ' x3 is stored as a Date rather than a Double, so EvaluateEx receives mixed
                    ' types, matched to the variables by position.
                    m_aObjectValues(2) = CDate(txtX3.Text)

                    ' Evaluate expression and catch any exceptions that may occur
                    txtResult.Text = m_cParser.EvaluateEx(m_aObjectValues).ToString()
                Catch eEvaluateException As EvaluateException
                    MsgBox(eEvaluateException.Message)
                Catch eException As Exception
                    MsgBox(eException.Message)
                End Try
            End If
        End Sub
	End Class
End Namespace
