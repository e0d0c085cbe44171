/*
 * A wizard step, reached through one lazily created instance, that shows the current job's
 * schedule, its e-mail fields and the mail server setting. Each time the step becomes visible it
 * reloads these from Job.GetCurrentJob() and Settings. SaveSettings writes them back, and it runs
 * before Back, Next, Cancel and editing the schedule. Back shows the rule-selection step and Next
 * shows the progress step, each placed at this form's location, given app, and titled with the job
 * name plus the product name.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Wizard step between the rules and the run: the current job's schedule, the e-mail its report
	/// is sent to (from the Finished step, and after a scheduled run) and the mail server. The
	/// e-mail settings and the mail server are saved whenever the step is left.
	/// </summary>
	public class FrmScheduler : FrmBase
	{
		private System.Windows.Forms.GroupBox grpSchedule;
		private System.Windows.Forms.Label lblSchedule;
		private System.Windows.Forms.Button btnEditSchedule;
		private System.Windows.Forms.Button btnDeleteSchedule;
		private System.Windows.Forms.GroupBox grpEmail;
		private System.Windows.Forms.CheckBox chkEmail;
		private System.Windows.Forms.Label lblEmailTo;
		private System.Windows.Forms.TextBox txtEmailTo;
		private System.Windows.Forms.Label lblEmailCc;
		private System.Windows.Forms.TextBox txtEmailCc;
		private System.Windows.Forms.Label lblEmailBcc;
		private System.Windows.Forms.TextBox txtEmailBcc;
		private System.Windows.Forms.Label lblEmailSubject;
		private System.Windows.Forms.TextBox txtEmailSubject;
		private System.Windows.Forms.Label lblSmtpServer;
		private System.Windows.Forms.TextBox txtSmtpServer;

		/// <summary>
		/// Created on the first read of GetFrmScheduler. Back and Next only hide the form, so later
		/// reads return this same instance.
		/// </summary>
		private static FrmScheduler this_form;
		/// <summary>
		/// The job loaded on the last show. It is null until the step has been visible once.
		/// </summary>
		private Job job;

		/// <summary>
		/// Single shared instance, the same pattern used by the other wizard steps.
		/// </summary>
		public static FrmScheduler GetFrmScheduler
		{
			get
			{
				if( this_form == null )
				{
					this_form = new FrmScheduler();
				}
				return this_form;
			}
		}

		private System.ComponentModel.IContainer components = null;

		private FrmScheduler()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.grpSchedule = new System.Windows.Forms.GroupBox();
			this.lblSchedule = new System.Windows.Forms.Label();
			this.btnEditSchedule = new System.Windows.Forms.Button();
			this.btnDeleteSchedule = new System.Windows.Forms.Button();
			this.grpEmail = new System.Windows.Forms.GroupBox();
			this.chkEmail = new System.Windows.Forms.CheckBox();
			this.lblEmailTo = new System.Windows.Forms.Label();
			this.txtEmailTo = new System.Windows.Forms.TextBox();
			this.lblEmailCc = new System.Windows.Forms.Label();
			this.txtEmailCc = new System.Windows.Forms.TextBox();
			this.lblEmailBcc = new System.Windows.Forms.Label();
			this.txtEmailBcc = new System.Windows.Forms.TextBox();
			this.lblEmailSubject = new System.Windows.Forms.Label();
			this.txtEmailSubject = new System.Windows.Forms.TextBox();
			this.lblSmtpServer = new System.Windows.Forms.Label();
			this.txtSmtpServer = new System.Windows.Forms.TextBox();
			this.grpSchedule.SuspendLayout();
			this.grpEmail.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblDescription
			// 
			this.lblDescription.TabIndex = 1;
			this.lblDescription.Text = "Choose when the job runs by itself, and who receives its report by e-mail.";
			this.lblDescription.Visible = true;
			// 
			// lblTitle
			// 
			this.lblTitle.TabIndex = 0;
			this.lblTitle.Text = "Schedule and E-mail";
			this.lblTitle.Visible = true;
			// 
			// picLogo
			// 
			this.picLogo.Location = new System.Drawing.Point(470, 8);
			this.picLogo.Visible = true;
			// 
			// picBackGround
			// 
			this.picBackGround.Size = new System.Drawing.Size(552, 70);
			this.picBackGround.Visible = true;
			// 
			// grpSchedule
			// 
			this.grpSchedule.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.lblSchedule,
																					  this.btnEditSchedule,
																					  this.btnDeleteSchedule});
			this.grpSchedule.Location = new System.Drawing.Point(16, 80);
			this.grpSchedule.Name = "grpSchedule";
			this.grpSchedule.Size = new System.Drawing.Size(512, 96);
			this.grpSchedule.TabIndex = 2;
			this.grpSchedule.TabStop = false;
			this.grpSchedule.Text = "Schedule";
			// 
			// lblSchedule
			// 
			this.lblSchedule.Location = new System.Drawing.Point(16, 20);
			this.lblSchedule.Name = "lblSchedule";
			this.lblSchedule.Size = new System.Drawing.Size(480, 36);
			this.lblSchedule.TabIndex = 0;
			// 
			// btnEditSchedule
			// 
			this.btnEditSchedule.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnEditSchedule.Location = new System.Drawing.Point(312, 60);
			this.btnEditSchedule.Name = "btnEditSchedule";
			this.btnEditSchedule.Size = new System.Drawing.Size(88, 24);
			this.btnEditSchedule.TabIndex = 1;
			this.btnEditSchedule.Text = "&Schedule...";
			this.btnEditSchedule.Click += new System.EventHandler(this.btnEditSchedule_Click);
			// 
			// btnDeleteSchedule
			// 
			this.btnDeleteSchedule.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnDeleteSchedule.Location = new System.Drawing.Point(408, 60);
			this.btnDeleteSchedule.Name = "btnDeleteSchedule";
			this.btnDeleteSchedule.Size = new System.Drawing.Size(88, 24);
			this.btnDeleteSchedule.TabIndex = 2;
			this.btnDeleteSchedule.Text = "&Delete";
			this.btnDeleteSchedule.Click += new System.EventHandler(this.btnDeleteSchedule_Click);
			// 
			// grpEmail
			// 
			this.grpEmail.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.chkEmail,
																				   this.lblEmailTo,
																				   this.txtEmailTo,
																				   this.lblEmailCc,
																				   this.txtEmailCc,
																				   this.lblEmailBcc,
																				   this.txtEmailBcc,
																				   this.lblEmailSubject,
																				   this.txtEmailSubject,
																				   this.lblSmtpServer,
																				   this.txtSmtpServer});
			this.grpEmail.Location = new System.Drawing.Point(16, 184);
			this.grpEmail.Name = "grpEmail";
			this.grpEmail.Size = new System.Drawing.Size(512, 196);
			this.grpEmail.TabIndex = 3;
			this.grpEmail.TabStop = false;
			this.grpEmail.Text = "E-mail";
			// 
			// chkEmail
			// 
			this.chkEmail.Location = new System.Drawing.Point(16, 20);
			this.chkEmail.Name = "chkEmail";
			this.chkEmail.Size = new System.Drawing.Size(480, 20);
			this.chkEmail.TabIndex = 0;
			this.chkEmail.Text = "S&end the report by e-mail";
			this.chkEmail.CheckedChanged += new System.EventHandler(this.chkEmail_CheckedChanged);
			// 
			// lblEmailTo
			// 
			this.lblEmailTo.Location = new System.Drawing.Point(16, 50);
			this.lblEmailTo.Name = "lblEmailTo";
			this.lblEmailTo.Size = new System.Drawing.Size(80, 16);
			this.lblEmailTo.TabIndex = 1;
			this.lblEmailTo.Text = "&To:";
			// 
			// txtEmailTo
			// 
			this.txtEmailTo.Location = new System.Drawing.Point(104, 48);
			this.txtEmailTo.Name = "txtEmailTo";
			this.txtEmailTo.Size = new System.Drawing.Size(392, 20);
			this.txtEmailTo.TabIndex = 2;
			// 
			// lblEmailCc
			// 
			this.lblEmailCc.Location = new System.Drawing.Point(16, 76);
			this.lblEmailCc.Name = "lblEmailCc";
			this.lblEmailCc.Size = new System.Drawing.Size(80, 16);
			this.lblEmailCc.TabIndex = 3;
			this.lblEmailCc.Text = "Cc:";
			// 
			// txtEmailCc
			// 
			this.txtEmailCc.Location = new System.Drawing.Point(104, 74);
			this.txtEmailCc.Name = "txtEmailCc";
			this.txtEmailCc.Size = new System.Drawing.Size(392, 20);
			this.txtEmailCc.TabIndex = 4;
			// 
			// lblEmailBcc
			// 
			this.lblEmailBcc.Location = new System.Drawing.Point(16, 102);
			this.lblEmailBcc.Name = "lblEmailBcc";
			this.lblEmailBcc.Size = new System.Drawing.Size(80, 16);
			this.lblEmailBcc.TabIndex = 5;
			this.lblEmailBcc.Text = "Bcc:";
			// 
			// txtEmailBcc
			// 
			this.txtEmailBcc.Location = new System.Drawing.Point(104, 100);
			this.txtEmailBcc.Name = "txtEmailBcc";
			this.txtEmailBcc.Size = new System.Drawing.Size(392, 20);
			this.txtEmailBcc.TabIndex = 6;
			// 
			// lblEmailSubject
			// 
			this.lblEmailSubject.Location = new System.Drawing.Point(16, 128);
			this.lblEmailSubject.Name = "lblEmailSubject";
			this.lblEmailSubject.Size = new System.Drawing.Size(80, 16);
			this.lblEmailSubject.TabIndex = 7;
			this.lblEmailSubject.Text = "S&ubject:";
			// 
			// txtEmailSubject
			// 
			this.txtEmailSubject.Location = new System.Drawing.Point(104, 126);
			this.txtEmailSubject.Name = "txtEmailSubject";
			this.txtEmailSubject.Size = new System.Drawing.Size(392, 20);
			this.txtEmailSubject.TabIndex = 8;
			// 
			// lblSmtpServer
			// 
			this.lblSmtpServer.Location = new System.Drawing.Point(16, 164);
			this.lblSmtpServer.Name = "lblSmtpServer";
			this.lblSmtpServer.Size = new System.Drawing.Size(88, 16);
			this.lblSmtpServer.TabIndex = 9;
			this.lblSmtpServer.Text = "&Mail server:";
			// 
			// txtSmtpServer
			// 
			this.txtSmtpServer.Location = new System.Drawing.Point(104, 162);
			this.txtSmtpServer.Name = "txtSmtpServer";
			this.txtSmtpServer.Size = new System.Drawing.Size(392, 20);
			this.txtSmtpServer.TabIndex = 10;
			// 
			// FrmScheduler
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(546, 427);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.picLogo,
																		  this.lblDescription,
																		  this.lblTitle,
																		  this.picBackGround,
																		  this.grpSchedule,
																		  this.grpEmail});
			this.Name = "FrmScheduler";
			this.VisibleChanged += new System.EventHandler(this.FrmScheduler_VisibleChanged);
			this.grpSchedule.ResumeLayout(false);
			this.grpEmail.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Fills the step from the current job and the settings each time it is shown, since the
		/// job may have changed on the way.
		/// </summary>
		private void FrmScheduler_VisibleChanged(object sender, System.EventArgs e)
		{
			// VisibleChanged also fires on Hide, so reloading happens only when the step appears.
			if (!Visible) return;

			job = Job.GetCurrentJob();
			chkEmail.Checked = job.HasEmail;
			txtEmailTo.Text = job.EmailTo;
			txtEmailCc.Text = job.EmailCc;
			txtEmailBcc.Text = job.EmailBcc;
			txtEmailSubject.Text = job.EmailSubject;
			txtSmtpServer.Text = Settings.GetValue("SmtpServer");
			// Called directly because assigning Checked its current value raises no
			// CheckedChanged. Without this, the boxes could keep the enabled state left from an
			// earlier job.
			chkEmail_CheckedChanged(this, EventArgs.Empty);
			ShowSchedule();
		}

		private void ShowSchedule()
		{
			if (job.HasSchedule)
				lblSchedule.Text = "The job runs by itself: " + job.ScheduleString.Trim();
			else
				lblSchedule.Text = "The job has no schedule. A scheduled run checks the job's files without the wizard and e-mails the report.";
			// Delete is enabled only while there is a schedule to remove.
			btnDeleteSchedule.Enabled = job.HasSchedule;
		}

		private void chkEmail_CheckedChanged(object sender, System.EventArgs e)
		{
			// The mail server box is left enabled whatever the check, as it is stored in Settings
			// rather than with the job.
			txtEmailTo.Enabled = txtEmailCc.Enabled = txtEmailBcc.Enabled = txtEmailSubject.Enabled = chkEmail.Checked;
		}

		/// <summary>
		/// Saves first, so that the scheduled run finds the job under its current name.
		/// </summary>
		private void btnEditSchedule_Click(object sender, System.EventArgs e)
		{
			SaveSettings();
			job.EditSchedule();
			ShowSchedule();
		}

		private void btnDeleteSchedule_Click(object sender, System.EventArgs e)
		{
			// The e-mail fields are not saved here; they are saved when the step is left.
			job.DeleteSchedule();
			ShowSchedule();
		}

		/// <summary>
		/// Stores the e-mail settings with the job and the mail server in the settings.
		/// </summary>
		private void SaveSettings()
		{
			// Covers a call made before the step has been shown, while job is still null.
			if (job == null) return;

			job.HasEmail = chkEmail.Checked;
			job.EmailTo = txtEmailTo.Text.Trim();
			job.EmailCc = txtEmailCc.Text.Trim();
			job.EmailBcc = txtEmailBcc.Text.Trim();
			// The subject the job makes up from its name is kept unset, so it follows a rename.
			job.EmailSubject = string.Empty;
			// The box is compared with the subject as read back after clearing it. If the job then
			// reports a name-based subject, say "Job1", and the box still shows "Job1", the
			// subject stays unset; any other text is stored. Unlike the address fields, the
			// subject is not trimmed.
			if (txtEmailSubject.Text != job.EmailSubject)
				job.EmailSubject = txtEmailSubject.Text;
			job.SaveEmailProperties();
			app.TrySave();

			// Settings are written and saved only when the trimmed server name differs from the
			// stored one. Leaving the step unchanged therefore saves nothing there.
			if (txtSmtpServer.Text.Trim() != Settings.GetValue("SmtpServer"))
			{
				try
				{
					Settings.SetValue("SmtpServer", txtSmtpServer.Text.Trim());
					Settings.Save();
				}
				catch (Exception ex)
				{
					// A failure is reported but not rethrown, so the Back, Next or Cancel that
					// called SaveSettings still goes ahead.
					CodeAuditorForm.ApplicationError(this, ex);
				}
			}
		}

		protected override void OnBack()
		{
			SaveSettings();

			FrmRuleSelection frmRuleSelection = FrmRuleSelection.GetFrmRuleSelection;
			// The next step is placed where this one is before this one hides, so the wizard seems
			// to stay in place.
			frmRuleSelection.Location = this.Location;
			frmRuleSelection.UserApplication = app;
			frmRuleSelection.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
			frmRuleSelection.Show();
			this.Hide();
		}

		protected override void OnNext()
		{
			SaveSettings();

			FrmProgress frmProgress = FrmProgress.GetFrmProgress;
			// Same placement as in OnBack, for the progress step.
			frmProgress.Location = this.Location;
			frmProgress.UserApplication = app;
			frmProgress.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
			frmProgress.Show();
			this.Hide();
		}

		protected override void OnCancel()
		{
			// Cancel also keeps the e-mail edits before the base cancel handling runs.
			SaveSettings();
			base.OnCancel();
		}
	}
}
