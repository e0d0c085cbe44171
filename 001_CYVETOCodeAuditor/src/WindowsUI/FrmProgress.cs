/*
 * Shows the progress page of the wizard: Start runs the current job synchronously on the UI
 * thread, and the job's file events update the labels, progress bar, window title and time
 * estimates. The page is subscribed to those events only while Execute runs. The handlers call
 * Application.DoEvents, which is what lets Stop and Skip clicks get through during a run. A
 * successful run moves on to the finished form; Back returns to the scheduler form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	public class FrmProgress : FrmBase
	{
		private System.Windows.Forms.Button btnStart;
		private System.Windows.Forms.Button btnStop;
		private System.Windows.Forms.ProgressBar progressBarProcess;
		private System.Windows.Forms.Label lblProgress;
		private System.Windows.Forms.Label lblFileName;
        private System.Windows.Forms.Label lblRuleName;
        private System.Windows.Forms.Button btnSkip;
        private System.Windows.Forms.Label lblTimeElapsed;
        private System.Windows.Forms.Label lblTimeRemaining;
		/// <summary>
		/// Holds the single instance; the constructor is private, so GetFrmProgress is the only way
		/// to get the form.
		/// </summary>
		private static FrmProgress this_form;
        private System.Windows.Forms.Label lblMatched;
        /// <summary>
        /// Set just before Execute and read by Job_FileProcessed to work out elapsed and remaining
        /// time.
        /// </summary>
        private System.DateTime startTime;

		public static FrmProgress GetFrmProgress
		{
			get
			{
				// The form is created the first time it is asked for, and the same instance is
				// returned from then on.
				if(this_form == null)this_form = new FrmProgress();
				return this_form;
			}
		}

		private System.ComponentModel.IContainer components = null;

		private FrmProgress() 
		{
			InitializeComponent();
			MyInitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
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
            this.progressBarProcess = new System.Windows.Forms.ProgressBar();
            this.btnStart = new System.Windows.Forms.Button();
            this.btnStop = new System.Windows.Forms.Button();
            this.lblProgress = new System.Windows.Forms.Label();
            this.lblFileName = new System.Windows.Forms.Label();
            this.lblRuleName = new System.Windows.Forms.Label();
            this.btnSkip = new System.Windows.Forms.Button();
            this.lblTimeElapsed = new System.Windows.Forms.Label();
            this.lblTimeRemaining = new System.Windows.Forms.Label();
            this.lblMatched = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblDescription
            // 
            this.lblDescription.TabIndex = 1;
            this.lblDescription.Text = "CYVETO Code Auditor has all the information it needs.  Press start to start the proc" +
                "ess.";
            this.lblDescription.Visible = true;
            // 
            // lblTitle
            // 
            this.lblTitle.TabIndex = 0;
            this.lblTitle.Text = "Start Process";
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
            // progressBarProcess
            // 
            this.progressBarProcess.Location = new System.Drawing.Point(24, 176);
            this.progressBarProcess.Name = "progressBarProcess";
            this.progressBarProcess.Size = new System.Drawing.Size(496, 16);
            this.progressBarProcess.Step = 5;
            this.progressBarProcess.TabIndex = 3;
            // 
            // btnStart
            // 
            this.btnStart.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnStart.Location = new System.Drawing.Point(280, 208);
            this.btnStart.Name = "btnStart";
            this.btnStart.TabIndex = 4;
            this.btnStart.Text = "Start";
            this.btnStart.Click += new System.EventHandler(this.btnStart_Click);
            // 
            // btnStop
            // 
            this.btnStop.Enabled = false;
            this.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnStop.Location = new System.Drawing.Point(440, 208);
            this.btnStop.Name = "btnStop";
            this.btnStop.TabIndex = 5;
            this.btnStop.Text = "Stop";
            this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
            // 
            // lblProgress
            // 
            this.lblProgress.Location = new System.Drawing.Point(24, 96);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblProgress.Size = new System.Drawing.Size(496, 16);
            this.lblProgress.TabIndex = 2;
            this.lblProgress.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            this.lblProgress.Visible = false;
            // 
            // lblFileName
            // 
            this.lblFileName.Location = new System.Drawing.Point(24, 120);
            this.lblFileName.Name = "lblFileName";
            this.lblFileName.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblFileName.Size = new System.Drawing.Size(496, 32);
            this.lblFileName.TabIndex = 22;
            this.lblFileName.Visible = false;
            // 
            // lblRuleName
            // 
            this.lblRuleName.Location = new System.Drawing.Point(24, 160);
            this.lblRuleName.Name = "lblRuleName";
            this.lblRuleName.Size = new System.Drawing.Size(288, 16);
            this.lblRuleName.TabIndex = 23;
            // 
            // btnSkip
            // 
            this.btnSkip.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnSkip.Location = new System.Drawing.Point(360, 208);
            this.btnSkip.Name = "btnSkip";
            this.btnSkip.TabIndex = 24;
            this.btnSkip.Text = "Skip";
            this.btnSkip.Click += new System.EventHandler(this.btnSkip_Click);
            // 
            // lblTimeElapsed
            // 
            this.lblTimeElapsed.Location = new System.Drawing.Point(24, 240);
            this.lblTimeElapsed.Name = "lblTimeElapsed";
            this.lblTimeElapsed.Size = new System.Drawing.Size(256, 16);
            this.lblTimeElapsed.TabIndex = 25;
            this.lblTimeElapsed.Text = "Time Elapsed:";
            // 
            // lblTimeRemaining
            // 
            this.lblTimeRemaining.Location = new System.Drawing.Point(24, 264);
            this.lblTimeRemaining.Name = "lblTimeRemaining";
            this.lblTimeRemaining.Size = new System.Drawing.Size(256, 16);
            this.lblTimeRemaining.TabIndex = 26;
            this.lblTimeRemaining.Text = "Time Remaining:";
            // 
            // lblMatched
            // 
            this.lblMatched.Location = new System.Drawing.Point(24, 288);
            this.lblMatched.Name = "lblMatched";
            this.lblMatched.Size = new System.Drawing.Size(488, 56);
            this.lblMatched.TabIndex = 27;
            this.lblMatched.Text = "Files Found:";
            // 
            // FrmProgress
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(546, 427);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lblMatched,
            this.picLogo,
            this.lblDescription,
            this.lblTitle,
            this.picBackGround,
            this.lblTimeRemaining,
            this.lblTimeElapsed,
            this.btnSkip,
            this.lblRuleName,
            this.lblFileName,
            this.lblProgress,
            this.btnStop,
            this.btnStart,
            this.progressBarProcess});
            this.Name = "FrmProgress";
            this.VisibleChanged += new System.EventHandler(this.FrmProgress_VisibleChanged);
            this.ResumeLayout(false);

		}
		#endregion
		
		/// <summary>
		/// Next stays disabled until a run finishes.
		/// </summary>
		protected void MyInitializeComponent()
		{
			this.IsNextEnabled = false;
		}

        private void btnStart_Click(object sender, System.EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            btnStop.Enabled = true;
            btnStart.Enabled = false;

            this.IsBackEnabled = this.IsCloseEnabled = false;

            // DoEvents below repaints this text before Execute blocks the UI thread.
            lblProgress.Text = "Determining File Paths (this can take a few minutes)";
            // The handlers are removed after Execute returns. A new delegate with the same target
            // and method compares equal, so the -= lines remove these subscriptions.
            Job.GetCurrentJob().FileProcessed += new FileProcessedEventHandler(Job_FileProcessed);
            Job.GetCurrentJob().FileMatched += new FileMatchedEventHandler(Job_FileMatched);
            lblMatched.Text = "";
            lblProgress.Visible = true;
            lblFileName.Visible = true;
            Application.DoEvents();
            // The stop request is cleared before each run so that a Stop from an earlier run does
            // not end this one.
            Job.GetCurrentJob().ResetKillJob();
            startTime = DateTime.Now;
            ExecutionResult result = Job.GetCurrentJob().Execute();
            Job.GetCurrentJob().FileProcessed -= new FileProcessedEventHandler(Job_FileProcessed);
            Job.GetCurrentJob().FileMatched -= new FileMatchedEventHandler(Job_FileMatched);

            if (result == ExecutionResult.Successful)
            {
                lblFileName.Text = "Execution complete.";
                IsNextEnabled = true;
            }
            else
            {
                // An aborted run clears the progress bar, and Next stays disabled.
                lblProgress.Text = "Job execution aborted";
                this.progressBarProcess.Value = 0;
            }


            btnStop.Enabled = false;
            btnStart.Enabled = true;
            IsNextEnabled = IsCloseEnabled = true;
            this.Cursor = Cursors.Default;
            Speaker.Beep();

            // Only a successful run moves straight on to the finished form.
            if (result == ExecutionResult.Successful)
            {
            
                this.IsBackEnabled = this.IsCloseEnabled = true;
                this.OnNext();
            }
		}

        private void Job_FileMatched(object sender, System.EventArgs e, int iFilesMatched, string sFileName, string sRuleName)
        {
            lblMatched.Text = "File Matched: " + iFilesMatched + "\n" + sFileName;
        }

        private void Job_FileProcessed(object sender, System.EventArgs e, int iFilesProcessed, string sFileName, string sRuleName)
        {
            
            // The total is read on every event rather than cached, because file paths are only
            // determined once the run starts.
            int iTotalFiles = Job.GetCurrentJob().ExecutionFileCount;
           
            if (iFilesProcessed < iTotalFiles)
            {
                lblProgress.Text = "Now processing file " + iFilesProcessed + " of " + iTotalFiles;
                this.lblFileName.Text = sFileName;
                this.lblRuleName.Text = sRuleName;
            }
            else
            {
                lblProgress.Text = "Processed " + iTotalFiles + " files.";
                lblFileName.Text = "Writing results to database ...";
                lblRuleName.Text = "";
            }

            // Maximum is set before Value because a Value above Maximum throws.
            progressBarProcess.Maximum = iTotalFiles;
            progressBarProcess.Value = iFilesProcessed;
            
            // The total is checked first to avoid dividing by zero. For example, 10 of 40 files
            // shows as "25 %" with p0 formatting.
            if (iTotalFiles > 0)
                this.Text = string.Format("{1:p0} Completed - {0}", Job.GetCurrentJob().JobName + " - "+CodeAuditorApplication.gstrProductName, ((double)iFilesProcessed)/((double)iTotalFiles));
              
            TimeSpan ts = DateTime.Now - startTime;
            lblTimeElapsed.Text = "Time Elapsed: " + ts.ToString();
            // The remaining time scales elapsed time by the files left. For example, 30 seconds
            // for 10 of 40 files gives 30 × (40/10 − 1) = 90 seconds.
            ts = new TimeSpan((long)(ts.Ticks * ((double)iTotalFiles / (double)iFilesProcessed - 1.0)));
            lblTimeRemaining.Text = "Time Remaining: " + ts.ToString(); 

            // This pumps queued messages so the labels repaint and Stop or Skip clicks are handled
            // while Execute is still running.
            Application.DoEvents();
        }

        

        protected virtual void OnStart()
        {
            btnStart.Enabled = false;
            btnStop.Enabled = true;
        }

        protected virtual void OnStop()
        {
            // Stop is enabled only during a run, which enables Start itself once Execute returns.
            btnStart.Enabled = !btnStop.Enabled;
            btnStop.Enabled = false;
            IsBackEnabled = IsCloseEnabled = true;
            // This runs inside a DoEvents call made from a job event, so Execute returns to
            // btnStart_Click afterwards.
            Job.GetCurrentJob().CommitSuicide();
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            OnStop();
		}

		protected override void OnBack()
		{
            FrmScheduler frmScheduler = FrmScheduler.GetFrmScheduler;

            // The next form takes this form's position, so the wizard appears to change page in
            // place.
            frmScheduler.Location = this.Location;
            frmScheduler.UserApplication = app;
            frmScheduler.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
            frmScheduler.Show();
			this.Hide();
		}

		protected override void OnNext()
		{

            FrmFinished frmFinished = FrmFinished.GetFrmFinished;

            frmFinished.Location = this.Location;
            frmFinished.UserApplication = app;
            frmFinished.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
            frmFinished.Show();
			this.Hide();
		}

        private void btnSkip_Click(object sender, System.EventArgs e)
        {
            // Any running job is stopped, then the form jumps to the finished form without waiting
            // for results.
            OnStop();
            OnNext();
        }

        private void chkSchedule_CheckedChanged(object sender, System.EventArgs e)
        {
        }

        private void chkSchedule_Click(object sender, EventArgs e)
        {
        
        }

        private void FrmProgress_VisibleChanged(object sender, EventArgs e)
        {
            // The bar is reset both when the page is shown and when it is hidden.
            this.progressBarProcess.Value = 0;
        }
        
	}
}
