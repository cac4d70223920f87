/*
 * A Windows Forms window that parses a typed expression over the variables x1 to x4 and evaluates
 * it with the numbers in four text boxes. Load creates the parser, registers the two custom area
 * functions and fills the variable-name array. Each click parses the current expression text
 * again, and evaluates it only if the parse succeeded. The name array and the value array share
 * index order, so m_aValues[i] is the value of m_aVariables[i].
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BraveRelSampleCS
{
	public class frmSample : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.Label lblExpression;
		internal System.Windows.Forms.TextBox txtX4;
		internal System.Windows.Forms.Label lblX4;
		internal System.Windows.Forms.TextBox txtX3;
		internal System.Windows.Forms.Label lblX3;
		internal System.Windows.Forms.TextBox txtX2;
		internal System.Windows.Forms.Label lblX2;
		internal System.Windows.Forms.TextBox txtX1;
		internal System.Windows.Forms.Label lblX1;
		internal System.Windows.Forms.Label lblVariables;
		internal System.Windows.Forms.TextBox txtResult;
		internal System.Windows.Forms.Button btnCalculate;
		internal System.Windows.Forms.TextBox txtExpression;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Sizes both the name array and the value array in Load, so it must match the four x text
		/// boxes.
		/// </summary>
		private long m_lNVariablesCount = 0;
		/// <summary>
		/// Created in Load and used by every click, so clicks rely on Load having run first.
		/// </summary>
		private BraveRel.BraveRelion m_cParser = null;
		private string[] m_aVariables = null;
		private double[] m_aValues = null;

		public frmSample()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblExpression = new System.Windows.Forms.Label();
			this.txtX4 = new System.Windows.Forms.TextBox();
			this.lblX4 = new System.Windows.Forms.Label();
			this.txtX3 = new System.Windows.Forms.TextBox();
			this.lblX3 = new System.Windows.Forms.Label();
			this.txtX2 = new System.Windows.Forms.TextBox();
			this.lblX2 = new System.Windows.Forms.Label();
			this.txtX1 = new System.Windows.Forms.TextBox();
			this.lblX1 = new System.Windows.Forms.Label();
			this.lblVariables = new System.Windows.Forms.Label();
			this.txtResult = new System.Windows.Forms.TextBox();
			this.btnCalculate = new System.Windows.Forms.Button();
			this.txtExpression = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lblExpression
			// 
			this.lblExpression.AutoSize = true;
			this.lblExpression.Location = new System.Drawing.Point(48, 16);
			this.lblExpression.Name = "lblExpression";
			this.lblExpression.Size = new System.Drawing.Size(63, 13);
			this.lblExpression.TabIndex = 0;
			this.lblExpression.Text = "Expression:";
			// 
			// txtX4
			// 
			this.txtX4.Location = new System.Drawing.Point(320, 104);
			this.txtX4.Name = "txtX4";
			this.txtX4.Size = new System.Drawing.Size(40, 20);
			this.txtX4.TabIndex = 10;
			this.txtX4.Text = "4";
			// 
			// lblX4
			// 
			this.lblX4.AutoSize = true;
			this.lblX4.Location = new System.Drawing.Point(288, 104);
			this.lblX4.Name = "lblX4";
			this.lblX4.Size = new System.Drawing.Size(29, 13);
			this.lblX4.TabIndex = 9;
			this.lblX4.Text = "x4 = ";
			// 
			// txtX3
			// 
			this.txtX3.Location = new System.Drawing.Point(240, 104);
			this.txtX3.Name = "txtX3";
			this.txtX3.Size = new System.Drawing.Size(40, 20);
			this.txtX3.TabIndex = 8;
			this.txtX3.Text = "3";
			// 
			// lblX3
			// 
			this.lblX3.AutoSize = true;
			this.lblX3.Location = new System.Drawing.Point(208, 104);
			this.lblX3.Name = "lblX3";
			this.lblX3.Size = new System.Drawing.Size(29, 13);
			this.lblX3.TabIndex = 7;
			this.lblX3.Text = "x3 = ";
			// 
			// txtX2
			// 
			this.txtX2.Location = new System.Drawing.Point(160, 104);
			this.txtX2.Name = "txtX2";
			this.txtX2.Size = new System.Drawing.Size(40, 20);
			this.txtX2.TabIndex = 6;
			this.txtX2.Text = "2";
			// 
			// lblX2
			// 
			this.lblX2.AutoSize = true;
			this.lblX2.Location = new System.Drawing.Point(128, 104);
			this.lblX2.Name = "lblX2";
			this.lblX2.Size = new System.Drawing.Size(29, 13);
			this.lblX2.TabIndex = 5;
			this.lblX2.Text = "x2 = ";
			// 
			// txtX1
			// 
			this.txtX1.Location = new System.Drawing.Point(80, 104);
			this.txtX1.Name = "txtX1";
			this.txtX1.Size = new System.Drawing.Size(40, 20);
			this.txtX1.TabIndex = 4;
			this.txtX1.Text = "1";
			// 
			// lblX1
			// 
			this.lblX1.AutoSize = true;
			this.lblX1.Location = new System.Drawing.Point(48, 104);
			this.lblX1.Name = "lblX1";
			this.lblX1.Size = new System.Drawing.Size(29, 13);
			this.lblX1.TabIndex = 3;
			this.lblX1.Text = "x1 = ";
			// 
			// lblVariables
			// 
			this.lblVariables.AutoSize = true;
			this.lblVariables.Location = new System.Drawing.Point(48, 80);
			this.lblVariables.Name = "lblVariables";
			this.lblVariables.Size = new System.Drawing.Size(55, 13);
			this.lblVariables.TabIndex = 2;
			this.lblVariables.Text = "Variables:";
			// 
			// txtResult
			// 
			this.txtResult.BackColor = System.Drawing.SystemColors.ScrollBar;
			this.txtResult.Location = new System.Drawing.Point(208, 160);
			this.txtResult.Name = "txtResult";
			this.txtResult.ReadOnly = true;
			this.txtResult.Size = new System.Drawing.Size(152, 20);
			this.txtResult.TabIndex = 12;
			this.txtResult.Text = "";
			// 
			// btnCalculate
			// 
			this.btnCalculate.Location = new System.Drawing.Point(48, 160);
			this.btnCalculate.Name = "btnCalculate";
			this.btnCalculate.Size = new System.Drawing.Size(152, 20);
			this.btnCalculate.TabIndex = 11;
			this.btnCalculate.Text = "Evaluate Expression";
			this.btnCalculate.Click += new System.EventHandler(this.btnCalculate_Click);
			// 
			// txtExpression
			// 
			this.txtExpression.Location = new System.Drawing.Point(48, 32);
			this.txtExpression.Name = "txtExpression";
			this.txtExpression.Size = new System.Drawing.Size(310, 20);
			this.txtExpression.TabIndex = 1;
			this.txtExpression.Text = "";
			// 
			// frmSample
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(400, 229);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.lblExpression,
																		  this.lblX4,
																		  this.lblX3,
																		  this.lblX2,
																		  this.lblX1,
																		  this.lblVariables,
																		  this.txtX4,
																		  this.txtX3,
																		  this.txtX2,
																		  this.txtX1,
																		  this.txtResult,
																		  this.btnCalculate,
																		  this.txtExpression});
			this.Name = "frmSample";
			this.Text = "BraveRel Sample";
			this.Load += new System.EventHandler(this.frmSample_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new frmSample());
		}

		private void frmSample_Load(object sender, System.EventArgs e)
		{
			m_lNVariablesCount = 4;
			m_aVariables = new string[m_lNVariablesCount];
			m_aValues = new double[m_lNVariablesCount];
			// Parse and Evaluate both go through this one instance, so the expression parsed on a
			// click is the one evaluated.
			m_cParser = new BraveRel.BraveRelion();
			m_cParser.ImplicitMultiplication = true;

			//Adding custom functions to be recognized by the parser.
			m_cParser.UserFunctions.Add(new CircleAreaFunction());
			// Registration is what lets the names CircleArea and RectArea appear in parsed
			// expressions.
			m_cParser.UserFunctions.Add(new RectAreaFunction());

			m_aVariables[0] = "x1";
			m_aVariables[1] = "x2";
			m_aVariables[2] = "x3";
			m_aVariables[3] = "x4";

			//A sample expression
			txtExpression.Text = "Sqrt(x1+x2) + CircleArea(X3) + RectArea(x1,x2)";
		}

		private void btnCalculate_Click(object sender, System.EventArgs e)
		{
			// Set only by a ParseException, so a failed parse skips evaluation and keeps the old
			// result text.
			bool bPError = false;

			//Parsing
			try 
			{
				//Calling Parse for the first time will take more time than later calls.
				m_cParser.Parse(txtExpression.Text, m_aVariables);
			}
			catch (BraveRel.ParseException PE)
			{
				string strMsg = "";
				bPError = true;
				strMsg = PE.Message;
				// A position of -1 means the parser reported no character position, so nothing is
				// appended or selected.
				if (PE.InvalidCharacterPosition > -1)
				{
					strMsg += "\nCharacter position:";
					strMsg += PE.InvalidCharacterPosition.ToString();
				}
				MessageBox.Show(strMsg);
				txtExpression.Focus();
				// Select with length 0 places the caret at that index of Text, which matches the
				// expression only on a single line.
				if (PE.InvalidCharacterPosition > -1)
				{
					//For expressions with 1 line only.
					//Select invalid character in Expression textbox
					txtExpression.Select(PE.InvalidCharacterPosition, 0);
				}
			}		
			if (!bPError)
			{
				try 
				{
					// evaluating variables 
					m_aValues[0] = Convert.ToDouble(txtX1.Text);
					m_aValues[1] = Convert.ToDouble(txtX2.Text);
					m_aValues[2] = Convert.ToDouble(txtX3.Text);
					m_aValues[3] = Convert.ToDouble(txtX4.Text);

					//Evaluating expression
					//You can change the values of the variables as many times as you want 
					//without calling Parse method again.
					
					//The following code will take less time to execute 
					//because the parser object is already initialized and the expression is already parsed.
					txtResult.Text = m_cParser.Evaluate(m_aValues).ToString();
				}
				catch(BraveRel.EvaluateException EE)
				{
					// Evaluation errors reported by the parser library show only their message.
					MessageBox.Show(EE.Message);
				}
				catch (Exception Ex)
				{
					// Catches any other failure, such as a value box that holds no number or an
					// exception thrown inside a custom function.
					MessageBox.Show(Ex.Message);
				}
			}
		}
	}
}
