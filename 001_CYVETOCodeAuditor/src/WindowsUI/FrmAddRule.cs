using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Adds a rule to the current job: either one of the rules already defined, or a new rule with
	/// a default name, which is then edited in the rule step.
	/// </summary>
	public class FrmAddRule : System.Windows.Forms.Form
	{
		private System.Windows.Forms.RadioButton optExistingRule;
		private System.Windows.Forms.ListBox lstRules;
		private System.Windows.Forms.RadioButton optNewRule;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;

		private CodeAuditorApplication m_oApp;
		//
		// Required designer variable.
		private System.ComponentModel.Container components = null;


		public FrmAddRule(CodeAuditorApplication app)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_oApp = app;
			FillRules();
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
			this.optExistingRule = new System.Windows.Forms.RadioButton();
			this.lstRules = new System.Windows.Forms.ListBox();
			this.optNewRule = new System.Windows.Forms.RadioButton();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// optExistingRule
			// 
			this.optExistingRule.Checked = true;
			this.optExistingRule.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.optExistingRule.Location = new System.Drawing.Point(8, 8);
			this.optExistingRule.Name = "optExistingRule";
			this.optExistingRule.Size = new System.Drawing.Size(272, 16);
			this.optExistingRule.TabIndex = 0;
			this.optExistingRule.TabStop = true;
			this.optExistingRule.Text = "Add an &existing rule:";
			this.optExistingRule.CheckedChanged += new System.EventHandler(this.CheckedChanged);
			// 
			// lstRules
			// 
			this.lstRules.HorizontalScrollbar = true;
			this.lstRules.Location = new System.Drawing.Point(24, 32);
			this.lstRules.Name = "lstRules";
			this.lstRules.Size = new System.Drawing.Size(256, 160);
			this.lstRules.TabIndex = 1;
			this.lstRules.SelectedIndexChanged += new System.EventHandler(this.lstRules_SelectedIndexChanged);
			this.lstRules.DoubleClick += new System.EventHandler(this.lstRules_DoubleClick);
			// 
			// optNewRule
			// 
			this.optNewRule.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.optNewRule.Location = new System.Drawing.Point(8, 200);
			this.optNewRule.Name = "optNewRule";
			this.optNewRule.Size = new System.Drawing.Size(272, 16);
			this.optNewRule.TabIndex = 2;
			this.optNewRule.Text = "Create a &new rule";
			this.optNewRule.CheckedChanged += new System.EventHandler(this.CheckedChanged);
			// 
			// btnOk
			// 
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOk.Location = new System.Drawing.Point(144, 232);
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
			this.btnCancel.Location = new System.Drawing.Point(216, 232);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 24);
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "&Cancel";
			// 
			// FrmAddRule
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(290, 264);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.optNewRule);
			this.Controls.Add(this.lstRules);
			this.Controls.Add(this.optExistingRule);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmAddRule";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Add Rule";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Lists the defined rules the current job does not use yet. With none left, only a new
		/// rule can be added.
		/// </summary>
		private void FillRules()
		{
			ArrayList ruleIds = new ArrayList();
			foreach (JobRule jobRule in JobRule.GetJobRuleList(Job.GetCurrentJob()))
				ruleIds.Add(jobRule.RuleId);

			ArrayList rules = new ArrayList();
			foreach (Rule rule in Rule.GetRuleList())
				if (!ruleIds.Contains(rule.RuleId))
					rules.Add(rule);

			lstRules.DataSource = rules;
			if (rules.Count == 0)
			{
				optExistingRule.Enabled = false;
				optNewRule.Checked = true;
			}
			CheckStates();
		}

		private void CheckStates()
		{
			lstRules.Enabled = optExistingRule.Checked;
			// OK needs a rule from the list unless a new one is asked for.
			btnOk.Enabled = optNewRule.Checked || lstRules.SelectedItem != null;
		}

		private void CheckedChanged(object sender, System.EventArgs e)
		{
			CheckStates();
		}

		private void lstRules_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			CheckStates();
		}

		private void lstRules_DoubleClick(object sender, System.EventArgs e)
		{
			if (lstRules.SelectedItem != null)
				btnOk.PerformClick();
		}

		private void btnOk_Click(object sender, System.EventArgs e)
		{
			Rule rule = optNewRule.Checked ? Rule.CreateNew() : lstRules.SelectedItem as Rule;
			if (rule == null)
				return;

			// The rule joins the job at the end of its list, where the rule step selects it.
			JobRule.CreateNew(Job.GetCurrentJob(), rule);
			m_oApp.TrySave();

			this.DialogResult = DialogResult.OK;
		}
	}
}
