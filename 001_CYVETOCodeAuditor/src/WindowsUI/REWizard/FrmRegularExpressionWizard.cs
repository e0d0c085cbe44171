/*
 * A modal dialog for editing a rule's regular expression. BuildRegex compiles the pattern box with
 * the rule options and sets or clears an error beside it; both Test and OK go through it. Test
 * lists every match in the sample text with its line number and shows the count. OK takes the
 * pattern only when it builds, setting DialogResult itself, so an empty or invalid pattern keeps
 * the dialog open. RegEx returns the taken pattern or the one passed in.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace CYVETO.CodeAuditor.WindowsUI.REWizard
{
	/// <summary>
	/// Edits a rule's search pattern and tries it on sample text, listing what it matches, before
	/// the pattern is taken with OK.
	/// </summary>
	public class FrmRegularExpressionWizard : System.Windows.Forms.Form
	{
		/// <summary>
		/// The options a rule builds its pattern with (less Compiled), so the sample matches as
		/// the rule will.
		/// </summary>
		private const RegexOptions RULE_OPTIONS = RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.Singleline;

		private System.Windows.Forms.Label lblPattern;
		private System.Windows.Forms.TextBox txtPattern;
		private System.Windows.Forms.Label lblSample;
		private System.Windows.Forms.TextBox txtSample;
		private System.Windows.Forms.Button btnTest;
		private System.Windows.Forms.Label lblMatches;
		private System.Windows.Forms.ListBox lstMatches;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Shows the pattern error beside txtPattern. Every BuildRegex call resets it.
		/// </summary>
		private System.Windows.Forms.ErrorProvider errorp;

		private string m_sRegEx;
		//
		// Required designer variable.
		private System.ComponentModel.Container components = null;


		public FrmRegularExpressionWizard(string regEx)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_sRegEx = regEx;
			txtPattern.Text = regEx;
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
			this.lblPattern = new System.Windows.Forms.Label();
			this.txtPattern = new System.Windows.Forms.TextBox();
			this.lblSample = new System.Windows.Forms.Label();
			this.txtSample = new System.Windows.Forms.TextBox();
			this.btnTest = new System.Windows.Forms.Button();
			this.lblMatches = new System.Windows.Forms.Label();
			this.lstMatches = new System.Windows.Forms.ListBox();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.errorp = new System.Windows.Forms.ErrorProvider();
			this.SuspendLayout();
			// 
			// lblPattern
			// 
			this.lblPattern.Location = new System.Drawing.Point(8, 8);
			this.lblPattern.Name = "lblPattern";
			this.lblPattern.Size = new System.Drawing.Size(200, 16);
			this.lblPattern.TabIndex = 0;
			this.lblPattern.Text = "Regular expression:";
			// 
			// txtPattern
			// 
			this.txtPattern.Location = new System.Drawing.Point(8, 24);
			this.txtPattern.Multiline = true;
			this.txtPattern.Name = "txtPattern";
			this.txtPattern.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtPattern.Size = new System.Drawing.Size(392, 48);
			this.txtPattern.TabIndex = 1;
			this.txtPattern.Text = "";
			// 
			// lblSample
			// 
			this.lblSample.Location = new System.Drawing.Point(8, 80);
			this.lblSample.Name = "lblSample";
			this.lblSample.Size = new System.Drawing.Size(200, 16);
			this.lblSample.TabIndex = 2;
			this.lblSample.Text = "Sample text to try it on:";
			// 
			// txtSample
			// 
			this.txtSample.AcceptsReturn = true;
			this.txtSample.AcceptsTab = true;
			this.txtSample.Location = new System.Drawing.Point(8, 96);
			this.txtSample.Multiline = true;
			this.txtSample.Name = "txtSample";
			this.txtSample.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtSample.Size = new System.Drawing.Size(392, 112);
			this.txtSample.TabIndex = 3;
			this.txtSample.Text = "";
			this.txtSample.WordWrap = false;
			// 
			// btnTest
			// 
			this.btnTest.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTest.Location = new System.Drawing.Point(336, 216);
			this.btnTest.Name = "btnTest";
			this.btnTest.Size = new System.Drawing.Size(64, 24);
			this.btnTest.TabIndex = 4;
			this.btnTest.Text = "&Test";
			this.btnTest.Click += new System.EventHandler(this.btnTest_Click);
			// 
			// lblMatches
			// 
			this.lblMatches.Location = new System.Drawing.Point(8, 224);
			this.lblMatches.Name = "lblMatches";
			this.lblMatches.Size = new System.Drawing.Size(320, 16);
			this.lblMatches.TabIndex = 5;
			this.lblMatches.Text = "Matches:";
			// 
			// lstMatches
			// 
			this.lstMatches.BackColor = System.Drawing.SystemColors.Window;
			this.lstMatches.HorizontalScrollbar = true;
			this.lstMatches.Location = new System.Drawing.Point(8, 248);
			this.lstMatches.Name = "lstMatches";
			this.lstMatches.Size = new System.Drawing.Size(392, 95);
			this.lstMatches.TabIndex = 6;
			// 
			// btnOk
			// 
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOk.Location = new System.Drawing.Point(264, 352);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(64, 24);
			this.btnOk.TabIndex = 7;
			this.btnOk.Text = "&OK";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(336, 352);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 24);
			this.btnCancel.TabIndex = 8;
			this.btnCancel.Text = "&Cancel";
			// 
			// errorp
			// 
			this.errorp.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
			this.errorp.ContainerControl = this;
			// 
			// FrmRegularExpressionWizard
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(424, 384);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.lstMatches);
			this.Controls.Add(this.lblMatches);
			this.Controls.Add(this.btnTest);
			this.Controls.Add(this.txtSample);
			this.Controls.Add(this.lblSample);
			this.Controls.Add(this.txtPattern);
			this.Controls.Add(this.lblPattern);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmRegularExpressionWizard";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Regular Expression";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Builds the pattern as typed; an empty or invalid one gives null and shows the error
		/// beside it.
		/// </summary>
		private Regex BuildRegex()
		{
			// Cleared first so an earlier error does not stay once the pattern is fixed.
			errorp.SetError(txtPattern, "");
			if (txtPattern.Text.Length == 0)
			{
				errorp.SetError(txtPattern, "The regular expression pattern cannot be empty.");
				return null;
			}

			try
			{
				// Invalid syntax surfaces here, when the Regex is constructed, as an
				// ArgumentException.
				return new Regex(txtPattern.Text, RULE_OPTIONS);
			}
			catch (ArgumentException ex)
			{
				errorp.SetError(txtPattern, "The regular expression pattern is invalid: " + ex.Message);
				return null;
			}
		}

		private void btnTest_Click(object sender, System.EventArgs e)
		{
			lstMatches.Items.Clear();
			Regex regex = BuildRegex();
			if (regex == null)
			{
				lblMatches.Text = "Matches: the pattern is invalid.";
				return;
			}

			string sample = txtSample.Text;
			MatchCollection matches = regex.Matches(sample);
			foreach (Match m in matches)
			{
				// Lines are counted as the report counts them, from 1.
				int lineNo = 1;
				for (int i = sample.IndexOf('\n'); i >= 0 && i < m.Index; i = sample.IndexOf('\n', i + 1))
					lineNo++;

				// CR is dropped and LF becomes a space, so a match spanning lines (Singleline lets
				// . match newlines) fits on one list row.
				lstMatches.Items.Add(string.Format("Line {0}: {1}", lineNo, m.Value.Replace("\r", "").Replace("\n", " ")));
			}
			lblMatches.Text = string.Format("Matches: {0} found.", matches.Count);
		}

		private void btnOk_Click(object sender, System.EventArgs e)
		{
			// Unlike Cancel, btnOk has no DialogResult set, so the form stays open unless this
			// handler sets one. An empty or invalid pattern returns here with focus on the box and
			// the error shown.
			if (BuildRegex() == null)
			{
				txtPattern.Focus();
				return;
			}

			m_sRegEx = txtPattern.Text;
			// On a modal form, setting DialogResult closes it.
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Gets the pattern taken with OK, or the one the form opened with.
		/// </summary>
		public string RegEx
		{
			get { return m_sRegEx; }
		}
	}
}
