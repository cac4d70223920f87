' On load, the form configures a parser with implicit multiplication, two user functions and four
' variable names. On each button click it parses the typed expression and evaluates it with the
' four input box values. Names and values share index order, so x1 takes m_aValues(0).
Option Explicit On 

Imports System
Imports Microsoft.VisualBasic
Imports BraveRel

Public Class frmSample
	Inherits System.Windows.Forms.Form

	Public Sub New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Dim m_lNVariablesCount As Long
	Dim m_cParser As BraveRelion
	Dim m_aVariables() As String
	Dim m_aValues() As Double

	<STAThread()> _
	Public Shared Sub Main()
		System.Windows.Forms.Application.Run(My.Forms.frmSample)
	End Sub


	Private Sub frmSample_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Initialize BraveRel.CLR 2.0 .NET parser
		m_lNVariablesCount = 4
		' The upper bound is the count minus one, giving slots 0 to 3 for x1 to x4.
		ReDim m_aVariables(m_lNVariablesCount - 1)
		ReDim m_aValues(m_lNVariablesCount - 1)

		m_cParser = New BraveRelion
		'Allow implicit multiplication
		m_cParser.ImplicitMultiplication = True

		'Register user function 'CircleArea' and 'RectArea'
		m_cParser.UserFunctions.Add(New CircleAreaFunction)

		m_cParser.UserFunctions.Add(New RectAreaFunction)

		m_aVariables(0) = "x1"
		m_aVariables(1) = "x2"
		m_aVariables(2) = "x3"
		m_aVariables(3) = "x4"


		'Set control initial input value
		txtExpression.Text = "Sqrt(x1+x2) + CircleArea(X3) + RectArea(x1,x2)"

	End Sub

	Private Sub btnCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculate.Click
		Dim bBreak As Boolean
		Dim pe As ParseException
		Dim ee As EvaluateException
		Dim e2 As Exception

		bBreak = False
		Try
			' Parses again on every click against the names in m_aVariables, so edits to the
			' expression take effect.
			m_cParser.Parse(txtExpression.Text, m_aVariables)
		Catch pe
			bBreak = True
			MsgBox(pe.Message & IIf(pe.InvalidCharacterPosition > -1, vbCrLf & "Character position: " & pe.InvalidCharacterPosition.ToString, ""))
			txtExpression.Focus()
			' A position of -1 means no offending character; otherwise the caret moves to that
			' character.
			If pe.InvalidCharacterPosition > -1 Then
				txtExpression.Select(pe.InvalidCharacterPosition, 0)
			End If
		End Try

		' Evaluation is skipped after a parse error.
		If bBreak = False Then
			Try
				' Text converts implicitly to Double, and non-numeric input raises an exception
				' that the general Catch reports.
				m_aValues(0) = txtX1.Text
				m_aValues(1) = txtX2.Text
				m_aValues(2) = txtX3.Text
				m_aValues(3) = txtX4.Text
				'Calculate the expression and display the result
				txtResult.Text = m_cParser.Evaluate(m_aValues).ToString
			Catch ee
				MsgBox(ee.Message)
			Catch e2
				MsgBox(e2.Message)
			End Try
		End If

	End Sub

End Class
