/*
 * Builds a window that parses a typed expression, shows the variable names it finds, and evaluates
 * the expression with values typed by the user. Loading the form creates the parser with implicit
 * multiplication switched on and fills in a sample expression. The detect button parses the text
 * and stores the variable names in order, and the evaluate button refuses to run until those names
 * exist. Any edit to the expression discards the stored names, so a fresh parse is needed before
 * evaluating again.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BraveRelSampleCS
{
public class frmSample : System.Windows.Forms.Form
{
	/// <summary>
	/// Variable names returned by Parse, in order; null means the current text has not been parsed
	/// successfully.
	/// </summary>
	private string[] m_oVariables;
	#region Windows Forms Designer generated code
	internal System.Windows.Forms.TextBox txtResult;
	internal System.Windows.Forms.Button btnCalculate;
	internal System.Windows.Forms.TextBox txtExpression;
	internal System.Windows.Forms.Label lblExpression;
	private System.Windows.Forms.GroupBox groupBox1;
	internal System.Windows.Forms.Label lblX4;
	internal System.Windows.Forms.Label lblX3;
	internal System.Windows.Forms.Label lblX2;
	internal System.Windows.Forms.TextBox txtX4;
	internal System.Windows.Forms.TextBox txtX3;
	internal System.Windows.Forms.TextBox txtX2;
	internal System.Windows.Forms.TextBox txtX1;
	internal System.Windows.Forms.Button btnDetect;
	internal System.Windows.Forms.Label lblX1;
	private System.ComponentModel.Container components = null;

	#endregion 

	public frmSample()
	{
		InitializeComponent();
		// Row i of these arrays pairs with variable i, so the assignment order must match the
		// on-screen order.
		lblX[0] = lblX1;
		lblX[1] = lblX2;
		lblX[2] = lblX3;
		lblX[3] = lblX4;
		txtX[0] = txtX1;
		txtX[1] = txtX2;
		txtX[2] = txtX3;
		txtX[3] = txtX4;
	}

	protected override void Dispose(bool disposing)
	{
		if(disposing) 
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose(disposing);
	}
	
	#region Windows Form Designer generated code
	/// <summary>
	/// Required method for Designer support - do not modify 
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
		this.txtResult = new System.Windows.Forms.TextBox();
		this.btnCalculate = new System.Windows.Forms.Button();
		this.txtExpression = new System.Windows.Forms.TextBox();
		this.lblExpression = new System.Windows.Forms.Label();
		this.groupBox1 = new System.Windows.Forms.GroupBox();
		this.lblX4 = new System.Windows.Forms.Label();
		this.lblX3 = new System.Windows.Forms.Label();
		this.lblX2 = new System.Windows.Forms.Label();
		this.lblX1 = new System.Windows.Forms.Label();
		this.txtX4 = new System.Windows.Forms.TextBox();
		this.txtX3 = new System.Windows.Forms.TextBox();
		this.txtX2 = new System.Windows.Forms.TextBox();
		this.txtX1 = new System.Windows.Forms.TextBox();
		this.btnDetect = new System.Windows.Forms.Button();
		this.groupBox1.SuspendLayout();
		this.SuspendLayout();
		// 
		// txtResult
		// 
		this.txtResult.BackColor = System.Drawing.SystemColors.ScrollBar;
		this.txtResult.Location = new System.Drawing.Point(200, 242);
		this.txtResult.Name = "txtResult";
		this.txtResult.ReadOnly = true;
		this.txtResult.Size = new System.Drawing.Size(152, 20);
		this.txtResult.TabIndex = 12;
		this.txtResult.Text = "";
		// 
		// btnCalculate
		// 
		this.btnCalculate.Location = new System.Drawing.Point(40, 242);
		this.btnCalculate.Name = "btnCalculate";
		this.btnCalculate.Size = new System.Drawing.Size(152, 20);
		this.btnCalculate.TabIndex = 11;
		this.btnCalculate.Text = "Evaluate Expression";
		this.btnCalculate.Click += new System.EventHandler(this.btnCalculate_Click);
		// 
		// txtExpression
		// 
		this.txtExpression.Location = new System.Drawing.Point(38, 24);
		this.txtExpression.Name = "txtExpression";
		this.txtExpression.Size = new System.Drawing.Size(310, 20);
		this.txtExpression.TabIndex = 1;
		this.txtExpression.Text = "";
		this.txtExpression.TextChanged += new System.EventHandler(this.txtExpression_TextChanged);
		// 
		// lblExpression
		// 
		this.lblExpression.AutoSize = true;
		this.lblExpression.Location = new System.Drawing.Point(36, 4);
		this.lblExpression.Name = "lblExpression";
		this.lblExpression.Size = new System.Drawing.Size(63, 16);
		this.lblExpression.TabIndex = 22;
		this.lblExpression.Text = "Expression:";
		// 
		// groupBox1
		// 
		this.groupBox1.Controls.Add(this.lblX4);
		this.groupBox1.Controls.Add(this.lblX3);
		this.groupBox1.Controls.Add(this.lblX2);
		this.groupBox1.Controls.Add(this.lblX1);
		this.groupBox1.Controls.Add(this.txtX4);
		this.groupBox1.Controls.Add(this.txtX3);
		this.groupBox1.Controls.Add(this.txtX2);
		this.groupBox1.Controls.Add(this.txtX1);
		this.groupBox1.Controls.Add(this.btnDetect);
		this.groupBox1.Location = new System.Drawing.Point(38, 54);
		this.groupBox1.Name = "groupBox1";
		this.groupBox1.Size = new System.Drawing.Size(320, 166);
		this.groupBox1.TabIndex = 23;
		this.groupBox1.TabStop = false;
		this.groupBox1.Text = "Variables";
		// 
		// lblX4
		// 
		this.lblX4.Location = new System.Drawing.Point(24, 136);
		this.lblX4.Name = "lblX4";
		this.lblX4.Size = new System.Drawing.Size(94, 16);
		this.lblX4.TabIndex = 30;
		this.lblX4.Text = "? = ";
		// 
		// lblX3
		// 
		this.lblX3.Location = new System.Drawing.Point(24, 106);
		this.lblX3.Name = "lblX3";
		this.lblX3.Size = new System.Drawing.Size(94, 16);
		this.lblX3.TabIndex = 28;
		this.lblX3.Text = "? = ";
		// 
		// lblX2
		// 
		this.lblX2.Location = new System.Drawing.Point(24, 78);
		this.lblX2.Name = "lblX2";
		this.lblX2.Size = new System.Drawing.Size(94, 16);
		this.lblX2.TabIndex = 26;
		this.lblX2.Text = "? = ";
		// 
		// lblX1
		// 
		this.lblX1.Location = new System.Drawing.Point(24, 52);
		this.lblX1.Name = "lblX1";
		this.lblX1.Size = new System.Drawing.Size(94, 16);
		this.lblX1.TabIndex = 24;
		this.lblX1.Text = "? = ";
		// 
		// txtX4
		// 
		this.txtX4.Location = new System.Drawing.Point(124, 134);
		this.txtX4.Name = "txtX4";
		this.txtX4.Size = new System.Drawing.Size(40, 20);
		this.txtX4.TabIndex = 31;
		this.txtX4.Text = "4";
		// 
		// txtX3
		// 
		this.txtX3.Location = new System.Drawing.Point(124, 104);
		this.txtX3.Name = "txtX3";
		this.txtX3.Size = new System.Drawing.Size(40, 20);
		this.txtX3.TabIndex = 29;
		this.txtX3.Text = "3";
		// 
		// txtX2
		// 
		this.txtX2.Location = new System.Drawing.Point(124, 76);
		this.txtX2.Name = "txtX2";
		this.txtX2.Size = new System.Drawing.Size(40, 20);
		this.txtX2.TabIndex = 27;
		this.txtX2.Text = "2";
		// 
		// txtX1
		// 
		this.txtX1.Location = new System.Drawing.Point(124, 50);
		this.txtX1.Name = "txtX1";
		this.txtX1.Size = new System.Drawing.Size(40, 20);
		this.txtX1.TabIndex = 25;
		this.txtX1.Text = "1";
		// 
		// btnDetect
		// 
		this.btnDetect.Location = new System.Drawing.Point(22, 22);
		this.btnDetect.Name = "btnDetect";
		this.btnDetect.Size = new System.Drawing.Size(152, 20);
		this.btnDetect.TabIndex = 23;
		this.btnDetect.Text = "Parse and Detect Variables";
		this.btnDetect.Click += new System.EventHandler(this.btnDetect_Click);
		// 
		// frmSample
		// 
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.ClientSize = new System.Drawing.Size(400, 280);
		this.Controls.Add(this.groupBox1);
		this.Controls.Add(this.lblExpression);
		this.Controls.Add(this.txtResult);
		this.Controls.Add(this.btnCalculate);
		this.Controls.Add(this.txtExpression);
		this.Name = "frmSample";
		this.Text = "BraveRel Sample";
		this.Load += new System.EventHandler(this.frmSample_Load);
		this.groupBox1.ResumeLayout(false);
		this.ResumeLayout(false);

	}
	#endregion

	[STAThread]
	static void Main() 
	{
		Application.Run(new frmSample());
	}
	private BraveRel.BraveRelion m_cParser = null;
	private System.Windows.Forms.Label[] lblX = new System.Windows.Forms.Label[4];
	private System.Windows.Forms.TextBox[] txtX = new System.Windows.Forms.TextBox[4];

	private void frmSample_Load(object sender, System.EventArgs e)
	{
		m_cParser = new BraveRel.BraveRelion();
		m_cParser.ImplicitMultiplication = true;
		txtExpression.Text = "x3*x4 + Sqrt(x1+x2)";
	}
	private void btnDetect_Click(object sender, System.EventArgs e)
	{
		string strError;
		try
		{
			// If Parse throws, this field keeps its earlier value, which is null whenever the text
			// changed since the last successful parse.
			m_oVariables = m_cParser.Parse(txtExpression.Text);
		}
		catch(BraveRel.ParseException ex)
		{
			strError = ex.Message;
			if (ex.InvalidCharacterPosition>-1)
			{
				strError += "\nCharacter position:";
				strError += ex.InvalidCharacterPosition.ToString();
				txtExpression.Select(ex.InvalidCharacterPosition, 0);
				txtExpression.Focus();
			}
			MessageBox.Show(strError);
		}
		if (m_oVariables != null)
		{
			// Only four rows exist, so a fifth name gets no label, and unused rows go back to "? =
			// ".
			for (int i = 0; i < lblX.Length; i++)
			{
				if (i < m_oVariables.Length)
				{
					lblX[i].Text = m_oVariables[i] + " = ";
				}
				else
				{
					lblX[i].Text = "? = ";
				}
			}
		}
		txtResult.Text = "";
	}
	private void btnCalculate_Click(object sender, System.EventArgs e)
	{
		double[] oValues;
		if (m_oVariables == null)
		{
			MessageBox.Show("Run \"Parse and Detect Variables\" first");
		}
		else
		{
			// Sized to the variable count, so with five variables only four are filled from boxes
			// and oValues[4] stays 0.0.
			oValues = new double[m_oVariables.Length];
			try
			{
				for (int i = 0; i < Math.Min(m_oVariables.Length, txtX.Length); i++)
				{
					// Non-numeric text throws a FormatException, which the general catch below
					// reports.
					oValues[i] = Convert.ToDouble(txtX[i].Text);
				}
				txtResult.Text = m_cParser.Evaluate(oValues).ToString();
			}
			catch(BraveRel.EvaluateException ex)
			{
				MessageBox.Show(ex.Message);
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
		}
	}

	private void txtExpression_TextChanged(object sender, System.EventArgs e)
	{
		m_oVariables = null;
		txtResult.Text = "";
	}
}
}
