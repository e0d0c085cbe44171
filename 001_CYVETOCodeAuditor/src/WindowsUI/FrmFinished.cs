/*
 * Runs the last wizard page, shown after a job has run, where the user can open the job's report
 * in a browser or e-mail it. Both actions build a ReportController for the current job. One shared
 * instance is created lazily by GetFrmFinished. The constructor sets the header texts and turns on
 * Finish while turning off Close and Next. Each visibility change enables the e-mail button
 * according to the job's HasEmail, and Back returns to the progress form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	public class FrmFinished : FrmBase
	{
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.Button btnViewReport;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Button btnSendEmail;
		/// <summary>
		/// Shared instance, created on first use of GetFrmFinished.
		/// </summary>
		private static FrmFinished this_form;

		public static FrmFinished GetFrmFinished
		{			
			get
			{
				if( this_form == null )
				{
					this_form = new FrmFinished();
				}
				return this_form;
			}
		}
		private System.ComponentModel.IContainer components = null;

		private FrmFinished()
		{
			InitializeComponent();
			// These texts are set after InitializeComponent so they take the place of the designer
			// values.
			lblDescription.Text="Your job has been executed successfully. Choose a reporting option for details.";
			lblDescription.Visible=true;
			lblTitle.Text="Finished!";
			lblTitle.Visible = true;
			IsCloseEnabled = false;
			IsFinishEnabled=true;
			IsNextEnabled = false;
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FrmFinished));
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.btnViewReport = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.btnSendEmail = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblDescription
			// 
			this.lblDescription.Name = "lblDescription";
			// 
			// lblTitle
			// 
			this.lblTitle.Name = "lblTitle";
			// 
			// picLogo
			// 
			this.picLogo.Name = "picLogo";
			// 
			// picBackGround
			// 
			this.picBackGround.Name = "picBackGround";
			// 
			// pictureBox1
			// 
			this.pictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(16, 88);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(144, 248);
			this.pictureBox1.TabIndex = 22;
			this.pictureBox1.TabStop = false;
			// 
			// btnViewReport
			// 
			this.btnViewReport.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnViewReport.Location = new System.Drawing.Point(280, 144);
			this.btnViewReport.Name = "btnViewReport";
			this.btnViewReport.Size = new System.Drawing.Size(88, 24);
			this.btnViewReport.TabIndex = 28;
			this.btnViewReport.Text = "&View Report";
			this.btnViewReport.Click += new System.EventHandler(this.btnViewReport_Click);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(176, 96);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(344, 40);
			this.label2.TabIndex = 29;
			this.label2.Text = "Open the Code Auditor report with the default browser.  The report can be viewed " +
				"with both rule and file groupping.";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(176, 200);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(344, 32);
			this.label3.TabIndex = 30;
			this.label3.Text = "Send the report via email. This optional will be available is you entered the requ" +
				"ired information earlier in the wizard";
			// 
			// btnSendEmail
			// 
			this.btnSendEmail.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnSendEmail.Location = new System.Drawing.Point(280, 240);
			this.btnSendEmail.Name = "btnSendEmail";
			this.btnSendEmail.Size = new System.Drawing.Size(88, 24);
			this.btnSendEmail.TabIndex = 28;
			this.btnSendEmail.Text = "&Send E-mail";
			this.btnSendEmail.Click += new System.EventHandler(this.btnSendEmail_Click);
			// 
			// FrmFinished
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(544, 424);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.btnViewReport);
			this.Controls.Add(this.pictureBox1);
			this.Controls.Add(this.btnSendEmail);
			this.Name = "FrmFinished";
			this.VisibleChanged += new System.EventHandler(this.FrmFinished_VisibleChanged);
			this.Controls.SetChildIndex(this.btnSendEmail, 0);
			this.Controls.SetChildIndex(this.pictureBox1, 0);
			this.Controls.SetChildIndex(this.btnViewReport, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.picBackGround, 0);
			this.Controls.SetChildIndex(this.lblTitle, 0);
			this.Controls.SetChildIndex(this.lblDescription, 0);
			this.Controls.SetChildIndex(this.picLogo, 0);
			this.ResumeLayout(false);

		}
		#endregion

		protected override void OnBack()
		{
			
			FrmProgress f = FrmProgress.GetFrmProgress;
			f.Location = this.Location;
			f.UserApplication = app;
			f.Text = Job.GetCurrentJob().JobName + " - " + CYVETO.CodeAuditor.Business.CodeAuditorApplication.gstrProductName;
			f.Show();

			this.Hide();
		}

		private void btnViewReport_Click(object sender, System.EventArgs e)
		{
			try
			{
				// A null result means there is no current job, so no browser is started.
				string reportPath = GenerateReport(ReportType.Standard);

				// if the report path is null, then the job hasn't been run
				if(reportPath != null)
					System.Diagnostics.Process.Start("iexplore", reportPath);

			}
			catch(System.ApplicationException apEx)
			{
				// An ApplicationException is shown as information and any other exception as an
				// error; this catch has to come before the general one.
				MessageBox.Show(apEx.Message, Business.CodeAuditorApplication.gstrProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			catch (System.Exception ex)
			{
				MessageBox.Show("An error occurred while generating a report: \n\n" + ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

		}

		private string GenerateReport(ReportType reportType)
		{
			// Returns null when there is no current job instead of building a controller.
			if (Job.GetCurrentJob() == null) return null;

			Business.Job job = Business.Job.GetCurrentJob();
			ReportController reportCtrl = new ReportController(job);
			return reportCtrl.GenerateReport(reportType);
		}

		private void btnSendEmail_Click(object sender, System.EventArgs e)
		{
			// Does nothing while the form is hidden or when there is no current job.
			if(!Visible) return;

			if (Business.Job.GetCurrentJob() == null) return;
			
			Business.Job job = Business.Job.GetCurrentJob();

			try
			{
				// The button stays disabled while the e-mail is sent, and the finally block turns
				// it back on whether the send succeeds or fails.
				btnSendEmail.Enabled = false;
				
				ReportController reportCtrl = new ReportController(job);
				reportCtrl.SendReportEmail(ReportType.Standard);
				
				MessageBox.Show("The report has been E-mailed.", System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			catch (System.Exception ex)
			{
				MessageBox.Show("An error occurred while sending the report.\n\n" + ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			finally
			{
				btnSendEmail.Enabled = true;
			}
		}

		private void FrmFinished_VisibleChanged(object sender, System.EventArgs e)
		{
			if (Business.Job.GetCurrentJob() == null) return;
			
			Business.Job job = Business.Job.GetCurrentJob();

			// Runs on both show and hide; with no current job the button keeps its previous state.
			btnSendEmail.Enabled = job.HasEmail;
		}
	}
}
