/*
 * Edits the name, pattern, search place and match of one rule exception in a dialog. The public
 * constructors choose add (keeping the rule) or edit (keeping the exception and filling the
 * fields), and both chain to the private one, which builds the controls and sets the title. OK
 * checks the pattern first, creates the exception if there is none, and copies the four fields
 * into it. In both combos index 0 stands for true.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Adds an exception to a rule, or edits one. Nothing is written until OK, so Cancel leaves the
	/// rule and its exceptions as they were.
	/// </summary>
	public class FrmEditException : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblExceptionName;
		private System.Windows.Forms.TextBox txtExceptionName;
		private System.Windows.Forms.Label lblSearchString;
		private System.Windows.Forms.TextBox txtSearchString;
		private System.Windows.Forms.Label lblSearchIn;
		private System.Windows.Forms.ComboBox cmbSearchIn;
		private System.Windows.Forms.Label lblShouldExist;
		private System.Windows.Forms.ComboBox cmbShouldExist;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Shows the pattern's error beside its box.
		/// </summary>
		private System.Windows.Forms.ErrorProvider errorp;

		/// <summary>
		/// The add constructor sets the rule and the edit constructor sets the exception; the other
		/// of the two stays null.
		/// </summary>
		private Rule m_oRule = null;
		private RuleException m_oException = null;
		//
		// Required designer variable.
		private System.ComponentModel.Container components = null;


		/// <summary>
		/// Opens the form to add a new exception to the given rule.
		/// </summary>
		public FrmEditException(ExceptionFormUse use, Rule rule) : this(use)
		{
			m_oRule = rule;
			// A new exception looks in the file name by default, as RuleException.CreateNew sets.
			cmbSearchIn.SelectedIndex = 0;
			// Index 0 is "Should Exist", i.e. ShouldExist true.
			cmbShouldExist.SelectedIndex = 0;
		}

		/// <summary>
		/// Opens the form to edit the given exception.
		/// </summary>
		public FrmEditException(ExceptionFormUse use, RuleException exception) : this(use)
		{
			m_oException = exception;
			txtExceptionName.Text = exception.ExceptionName;
			txtSearchString.Text = exception.SearchString;
			// Index 0 is the file name, which SearchIn true means.
			cmbSearchIn.SelectedIndex = exception.SearchIn ? 0 : 1;
			cmbShouldExist.SelectedIndex = exception.ShouldExist ? 0 : 1;
		}

		private FrmEditException(ExceptionFormUse use)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this.Text = (use == ExceptionFormUse.AddException) ? "Add Exception" : "Edit Exception";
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
			this.lblExceptionName = new System.Windows.Forms.Label();
			this.txtExceptionName = new System.Windows.Forms.TextBox();
			this.lblSearchString = new System.Windows.Forms.Label();
			this.txtSearchString = new System.Windows.Forms.TextBox();
			this.lblSearchIn = new System.Windows.Forms.Label();
			this.cmbSearchIn = new System.Windows.Forms.ComboBox();
			this.lblShouldExist = new System.Windows.Forms.Label();
			this.cmbShouldExist = new System.Windows.Forms.ComboBox();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.errorp = new System.Windows.Forms.ErrorProvider();
			this.SuspendLayout();
			// 
			// lblExceptionName
			// 
			this.lblExceptionName.Location = new System.Drawing.Point(8, 16);
			this.lblExceptionName.Name = "lblExceptionName";
			this.lblExceptionName.Size = new System.Drawing.Size(72, 16);
			this.lblExceptionName.TabIndex = 0;
			this.lblExceptionName.Text = "Name:";
			// 
			// txtExceptionName
			// 
			this.txtExceptionName.Location = new System.Drawing.Point(80, 16);
			this.txtExceptionName.MaxLength = 50;
			this.txtExceptionName.Name = "txtExceptionName";
			this.txtExceptionName.Size = new System.Drawing.Size(280, 20);
			this.txtExceptionName.TabIndex = 1;
			this.txtExceptionName.Text = "";
			// 
			// lblSearchString
			// 
			this.lblSearchString.Location = new System.Drawing.Point(8, 48);
			this.lblSearchString.Name = "lblSearchString";
			this.lblSearchString.Size = new System.Drawing.Size(72, 16);
			this.lblSearchString.TabIndex = 2;
			this.lblSearchString.Text = "Search for:";
			// 
			// txtSearchString
			// 
			this.txtSearchString.Location = new System.Drawing.Point(80, 48);
			this.txtSearchString.Name = "txtSearchString";
			this.txtSearchString.Size = new System.Drawing.Size(280, 20);
			this.txtSearchString.TabIndex = 3;
			this.txtSearchString.Text = "";
			// 
			// lblSearchIn
			// 
			this.lblSearchIn.Location = new System.Drawing.Point(8, 80);
			this.lblSearchIn.Name = "lblSearchIn";
			this.lblSearchIn.Size = new System.Drawing.Size(72, 16);
			this.lblSearchIn.TabIndex = 4;
			this.lblSearchIn.Text = "Search in:";
			// 
			// cmbSearchIn
			// 
			this.cmbSearchIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbSearchIn.Items.AddRange(new object[] {
																"In Path and File Name",
																"In File Contents"});
			this.cmbSearchIn.Location = new System.Drawing.Point(80, 80);
			this.cmbSearchIn.Name = "cmbSearchIn";
			this.cmbSearchIn.Size = new System.Drawing.Size(144, 21);
			this.cmbSearchIn.TabIndex = 5;
			// 
			// lblShouldExist
			// 
			this.lblShouldExist.Location = new System.Drawing.Point(8, 112);
			this.lblShouldExist.Name = "lblShouldExist";
			this.lblShouldExist.Size = new System.Drawing.Size(72, 16);
			this.lblShouldExist.TabIndex = 6;
			this.lblShouldExist.Text = "Match:";
			// 
			// cmbShouldExist
			// 
			this.cmbShouldExist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbShouldExist.Items.AddRange(new object[] {
																"Should Exist",
																"Should Not Exist"});
			this.cmbShouldExist.Location = new System.Drawing.Point(80, 112);
			this.cmbShouldExist.Name = "cmbShouldExist";
			this.cmbShouldExist.Size = new System.Drawing.Size(144, 21);
			this.cmbShouldExist.TabIndex = 7;
			// 
			// btnOk
			// 
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOk.Location = new System.Drawing.Point(224, 152);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(64, 24);
			this.btnOk.TabIndex = 8;
			this.btnOk.Text = "&OK";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.CausesValidation = false;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(296, 152);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 24);
			this.btnCancel.TabIndex = 9;
			this.btnCancel.Text = "&Cancel";
			// 
			// errorp
			// 
			this.errorp.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
			this.errorp.ContainerControl = this;
			// 
			// FrmEditException
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(384, 184);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.cmbShouldExist);
			this.Controls.Add(this.lblShouldExist);
			this.Controls.Add(this.cmbSearchIn);
			this.Controls.Add(this.lblSearchIn);
			this.Controls.Add(this.txtSearchString);
			this.Controls.Add(this.lblSearchString);
			this.Controls.Add(this.txtExceptionName);
			this.Controls.Add(this.lblExceptionName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmEditException";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The pattern must not be empty and must parse, with the options the rule check builds it
		/// with; otherwise the error is shown beside it.
		/// </summary>
		private bool CheckSearchString()
		{
			// The old mark is cleared first, so a corrected pattern loses it.
			errorp.SetError(txtSearchString, "");
			if (txtSearchString.Text.Length == 0)
			{
				errorp.SetError(txtSearchString, "The regular expression pattern cannot be empty.");
				return false;
			}

			try
			{
				// The object is built only to test the parse; e.g. "(" throws ArgumentException,
				// whose message is shown.
				new Regex(txtSearchString.Text, RegexOptions.IgnoreCase);
			}
			catch (ArgumentException ex)
			{
				errorp.SetError(txtSearchString, "The regular expression pattern is invalid: " + ex.Message);
				return false;
			}
			return true;
		}

		private void btnOk_Click(object sender, System.EventArgs e)
		{
			if (!CheckSearchString())
			{
				// The focus goes back to the box that carries the error.
				txtSearchString.Focus();
				return;
			}

			// A new exception is created only now, so cancelling an add leaves no row behind.
			if (m_oException == null)
				m_oException = RuleException.CreateNew(m_oRule);

			m_oException.ExceptionName = txtExceptionName.Text;
			m_oException.SearchString = txtSearchString.Text;
			// Index 0 maps to true and index 1 to false, the reverse of what the constructors
			// read.
			m_oException.SearchIn = cmbSearchIn.SelectedIndex == 0;
			m_oException.ShouldExist = cmbShouldExist.SelectedIndex == 0;

			// Setting DialogResult closes the modal dialog with OK.
			this.DialogResult = DialogResult.OK;
		}
	}
}
