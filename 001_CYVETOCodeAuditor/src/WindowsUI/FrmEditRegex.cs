/*
 * A modal dialog for editing a replacement string. The constructor puts the given text into a
 * multiline box. OK copies the box back into m_sReplaceString, which RegEx returns, so Cancel or
 * closing the dialog leaves the text it opened with. Because btnOk's DialogResult is OK, the form
 * closes once the click handler has run.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Edits the text a rule replaces its matches with, in a larger box than the rule step has.
	/// </summary>
	public class FrmEditRegex : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblReplaceString;
		private System.Windows.Forms.TextBox txtReplaceString;
		private System.Windows.Forms.Label lblHint;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;

		/// <summary>
		/// Holds the value RegEx returns. The constructor sets it, and only btnOk_Click replaces
		/// it.
		/// </summary>
		private string m_sReplaceString;
		//
		// Required designer variable.
		private System.ComponentModel.Container components = null;


		public FrmEditRegex(string replaceString)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_sReplaceString = replaceString;
			txtReplaceString.Text = replaceString;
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
			this.lblReplaceString = new System.Windows.Forms.Label();
			this.txtReplaceString = new System.Windows.Forms.TextBox();
			this.lblHint = new System.Windows.Forms.Label();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblReplaceString
			// 
			this.lblReplaceString.Location = new System.Drawing.Point(8, 8);
			this.lblReplaceString.Name = "lblReplaceString";
			this.lblReplaceString.Size = new System.Drawing.Size(200, 16);
			this.lblReplaceString.TabIndex = 0;
			this.lblReplaceString.Text = "Replace With:";
			// 
			// txtReplaceString
			// 
			this.txtReplaceString.AcceptsReturn = true;
			this.txtReplaceString.AcceptsTab = true;
			this.txtReplaceString.Location = new System.Drawing.Point(8, 24);
			this.txtReplaceString.Multiline = true;
			this.txtReplaceString.Name = "txtReplaceString";
			this.txtReplaceString.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtReplaceString.Size = new System.Drawing.Size(392, 144);
			this.txtReplaceString.TabIndex = 1;
			this.txtReplaceString.Text = "";
			this.txtReplaceString.WordWrap = false;
			// 
			// lblHint
			// 
			this.lblHint.Location = new System.Drawing.Point(8, 176);
			this.lblHint.Name = "lblHint";
			this.lblHint.Size = new System.Drawing.Size(392, 32);
			this.lblHint.TabIndex = 2;
			this.lblHint.Text = "$0 stands for the whole match, $1, $2 ... or ${name} for the groups of the search pattern, and $$ for a dollar sign.";
			// 
			// btnOk
			// 
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOk.Location = new System.Drawing.Point(264, 216);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(64, 24);
			this.btnOk.TabIndex = 3;
			this.btnOk.Text = "&OK";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(336, 216);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 24);
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "&Cancel";
			// 
			// FrmEditRegex
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(408, 248);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.lblHint);
			this.Controls.Add(this.txtReplaceString);
			this.Controls.Add(this.lblReplaceString);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmEditRegex";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Replacement Text";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// This runs before the OK DialogResult closes the form, so a caller reading RegEx after
		/// ShowDialog returns OK gets the edited text. Cancel skips it.
		/// </summary>
		private void btnOk_Click(object sender, System.EventArgs e)
		{
			m_sReplaceString = txtReplaceString.Text;
		}

		/// <summary>
		/// Gets the replacement text taken with OK, or the one the form opened with.
		/// </summary>
		public string RegEx
		{
			get { return m_sReplaceString; }
		}
	}
}
