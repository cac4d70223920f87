/*
 * Evaluates a user-typed expression with three named variables in a Windows Forms window. The load
 * handler builds the parser, registers the two custom functions, names the variables x1, x2 and
 * x3, and fills in a default expression. Each click parses the expression text against those names
 * first. Only if parsing succeeds does it read the three value boxes, in the same order as the
 * names, and pass them to EvaluateEx, showing either the result or an error message.
 */
namespace BraveRelSampleCS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
    using BraveRel;
	
	/// <summary>
	/// Summary description for frmSample.
	/// </summary>
	public class frmSample : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.Label lblExpression;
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
		private System.ComponentModel.Container components = null;

        // Set the number of variables we want to use.
		private long   m_lNVariablesCount = 0;
        private BraveRelion m_cParser = null;
        /// <summary>
        /// Parallel arrays: the value at index i is bound to the variable name at index i, so both
        /// must keep the same length and order.
        /// </summary>
        private string[] m_aVariables = null;
		private object[] m_aObjectValues = null;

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
			// Managed components are released only on an explicit Dispose, not when the finalizer
			// runs.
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
            // txtX3
            // 
            this.txtX3.Location = new System.Drawing.Point(240, 104);
            this.txtX3.Name = "txtX3";
            this.txtX3.Size = new System.Drawing.Size(120, 20);
            this.txtX3.TabIndex = 8;
            this.txtX3.Text = "15 August, 2028";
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
            this.txtX2.Text = "0";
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
                                                                          this.lblX3,
                                                                          this.lblX2,
                                                                          this.lblX1,
                                                                          this.lblVariables,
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
		/// Windows Forms needs a single-threaded apartment for dialogs such as MessageBox.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new frmSample());
		}

		private void frmSample_Load(object sender, System.EventArgs e)
		{
            // This count sizes both arrays, so changing it also needs matching names here and
            // matching values in btnCalculate_Click.
            m_lNVariablesCount = 3;

			m_aVariables = new string[m_lNVariablesCount];
			m_aObjectValues = new object[m_lNVariablesCount]; 

            m_cParser = new BraveRelion();            
            m_cParser.ImplicitMultiplication = true;

            // Create and Add custom function to the BraveRel parser.
            // Custom functions must be registered before any Parse call so their names are
            // recognised.
            m_cParser.UserFunctions.Add(new AgeFunction());

            m_cParser.UserFunctions.Add(new UniversalTimeFunction());
            
            // Name the variables.
			m_aVariables[0] = "x1";
			m_aVariables[1] = "x2";
			m_aVariables[2] = "x3";

            // Set the expression.
            txtExpression.Text = "Age(#1980-10-24#) + Datediff(x2,ToUniversalTime(Now()),x3)";
        }

        private void btnCalculate_Click(object sender, System.EventArgs e)
        {
            // The parse catch does not return, so this flag is what stops evaluation from running
            // after a failed parse.
            bool bParseError = false;

            try
            {
                // Parse expression
                m_cParser.Parse(txtExpression.Text, m_aVariables);
            }
            catch (ParseException ex)
            {
                // Catch the parse error exception
                string sMessage = ex.Message;
                bParseError = true;
                // A position of -1 means no character was reported; for example, position 7
                // appends "Character position:7" on a new line.
                if (ex.InvalidCharacterPosition > -1)
                {
                    sMessage += "\nCharacter position:";
                    sMessage += ex.InvalidCharacterPosition.ToString();
                }

                MessageBox.Show(sMessage);
                txtExpression.Focus();

                // Optionally select invalid character.
                if (ex.InvalidCharacterPosition > -1)
                {
                    // A selection length of 0 places the caret at the bad character without
                    // highlighting any text.
                    txtExpression.Select(ex.InvalidCharacterPosition, 0);
                }
            }

            if (!bParseError) // if no errors evaluate expression
            {
                try
                {
                    // Add variables (may contain reference to outside objects).
                    m_aObjectValues[0] = Convert.ToDouble(txtX1.Text);
                    m_aObjectValues[1] = Convert.ToDouble(txtX2.Text);
                    // x3 is passed as a DateTime while x1 and x2 are doubles; text that does not
                    // convert makes Convert throw, which the general catch below reports.
                    m_aObjectValues[2] = Convert.ToDateTime(txtX3.Text);

                    // Evaluate expression
                    txtResult.Text = m_cParser.EvaluateEx(m_aObjectValues).ToString();
                }
                catch (EvaluateException ex)
                {
                    MessageBox.Show(ex.Message);
                }
                catch (Exception ex)
                {
                    // Catches any other failure, such as a value box that holds no number or date,
                    // or an out-of-range tick count when rebuilding a date.
                    MessageBox.Show(ex.Message);
                }
            }

        }
	}
}
