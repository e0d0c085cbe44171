/*
 * Lets the user choose the master database file, then pick, add, rename or delete a job before
 * moving to the next step. On load it reads the stored database path from app.Config. Only when
 * that file exists and the data layer reports it valid does it bind the job list to the combo box
 * and edit boxes through the form's BindingContext. Editing the path (tracked by bDirty and
 * checked on Validating) or picking a file in the dialog reloads the database and rebinds. Back,
 * Next and Cancel each call Save first, which stores the selected job and the path.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using CYVETO.CodeAuditor.Business;
using Path = System.IO.Path;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// The constructor is private, so the shown code creates an instance only through GetFrmJobs,
	/// and callers share that one form.
	/// </summary>
	public class FrmJobs : FrmBase
	{
		#region Component/Constructor/Destructor

		private System.Windows.Forms.ToolTip tpJobs;
		private System.Windows.Forms.TextBox txtJobName;
		private System.Windows.Forms.TextBox txtJobNotes;
		private System.Windows.Forms.Label lblJobUNC;
		private System.Windows.Forms.TextBox txtUNC;
		private System.Windows.Forms.Label lblJobSelect;
		private System.Windows.Forms.Label lblJobName;
		private System.Windows.Forms.Label lblJobNotes;
		private System.Windows.Forms.Label lblJobURL;
		private System.Windows.Forms.Label lblConnectionString;
		private System.Windows.Forms.TextBox txtURL;
		private System.Windows.Forms.TextBox txtConnectionString;
		private System.Windows.Forms.Button btnAddJob;
		private System.Windows.Forms.Button btnDeleteJob;
        private System.Windows.Forms.ComboBox cboJobs;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtDbPath;
        private System.Windows.Forms.Button btnChooseDb;
        private System.Windows.Forms.Label lblBadPath;
        private System.Windows.Forms.ErrorProvider errorp;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        /// <summary>
        /// Set by every TextChanged on txtDbPath after load and cleared by a successful
        /// ReloadDatabase, so Validating reloads only a path the user actually edited.
        /// </summary>
        private bool bDirty = false;
        private Panel panelJob;
        /// <summary>
        /// Created lazily by GetFrmJobs; HasFormInstanceLoaded reports whether it exists without
        /// creating it.
        /// </summary>
        private static FrmJobs this_form;
        /// <summary>
        /// Replaced on every DataBind and null until a valid database has been bound; EnableDoNext
        /// and Save check for null before using BindingContext.
        /// </summary>
        private JobCollection jobs;

        /// <summary>
        /// Creates the form on first access and returns that same instance on each later access.
        /// </summary>
        public static FrmJobs GetFrmJobs
        {
            get
            {
                if (this_form == null)
                    this_form = new FrmJobs();
                return this_form;
            }
        }

        public static bool HasFormInstanceLoaded
        {
            get
            {
                return this_form != null;
            }
        }



		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		private FrmJobs()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            lblDescription.Text = "Select a predefined job to execute, you can also modify the job's basic information";
            lblDescription.Visible = true;
            lblTitle.Text = "Select Job";
            lblTitle.Visible = true;
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            // Call parent method
            base.Dispose(disposing);
		}
		#endregion

		#region InitializeComponent
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblJobSelect = new System.Windows.Forms.Label();
            this.txtJobName = new System.Windows.Forms.TextBox();
            this.lblJobName = new System.Windows.Forms.Label();
            this.lblJobNotes = new System.Windows.Forms.Label();
            this.txtJobNotes = new System.Windows.Forms.TextBox();
            this.tpJobs = new System.Windows.Forms.ToolTip(this.components);
            this.lblJobUNC = new System.Windows.Forms.Label();
            this.txtUNC = new System.Windows.Forms.TextBox();
            this.txtURL = new System.Windows.Forms.TextBox();
            this.lblJobURL = new System.Windows.Forms.Label();
            this.txtConnectionString = new System.Windows.Forms.TextBox();
            this.lblConnectionString = new System.Windows.Forms.Label();
            this.btnAddJob = new System.Windows.Forms.Button();
            this.btnDeleteJob = new System.Windows.Forms.Button();
            this.txtDbPath = new System.Windows.Forms.TextBox();
            this.cboJobs = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.btnChooseDb = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.lblBadPath = new System.Windows.Forms.Label();
            this.errorp = new System.Windows.Forms.ErrorProvider();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.panelJob = new System.Windows.Forms.Panel();
            this.panelJob.SuspendLayout();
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
            // lblJobSelect
            // 
            this.lblJobSelect.BackColor = System.Drawing.SystemColors.Control;
            this.lblJobSelect.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblJobSelect.Location = new System.Drawing.Point(8, 8);
            this.lblJobSelect.Name = "lblJobSelect";
            this.lblJobSelect.Size = new System.Drawing.Size(88, 16);
            this.lblJobSelect.TabIndex = 6;
            this.lblJobSelect.Text = "Select Job:";
            // 
            // txtJobName
            // 
            this.txtJobName.BackColor = System.Drawing.SystemColors.Window;
            this.txtJobName.ForeColor = System.Drawing.SystemColors.ControlText;
            this.txtJobName.Location = new System.Drawing.Point(80, 40);
            this.txtJobName.Name = "txtJobName";
            this.txtJobName.Size = new System.Drawing.Size(416, 20);
            this.txtJobName.TabIndex = 11;
            this.txtJobName.Text = "";
            this.txtJobName.Validating += new System.ComponentModel.CancelEventHandler(this.txtJobName_Validating);
            // 
            // lblJobName
            // 
            this.lblJobName.BackColor = System.Drawing.SystemColors.Control;
            this.lblJobName.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblJobName.Location = new System.Drawing.Point(8, 40);
            this.lblJobName.Name = "lblJobName";
            this.lblJobName.Size = new System.Drawing.Size(64, 16);
            this.lblJobName.TabIndex = 10;
            this.lblJobName.Text = "Job Name:";
            // 
            // lblJobNotes
            // 
            this.lblJobNotes.BackColor = System.Drawing.SystemColors.Control;
            this.lblJobNotes.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblJobNotes.Location = new System.Drawing.Point(8, 64);
            this.lblJobNotes.Name = "lblJobNotes";
            this.lblJobNotes.Size = new System.Drawing.Size(64, 16);
            this.lblJobNotes.TabIndex = 17;
            this.lblJobNotes.Text = "Job Notes:";
            // 
            // txtJobNotes
            // 
            this.txtJobNotes.BackColor = System.Drawing.SystemColors.Window;
            this.txtJobNotes.ForeColor = System.Drawing.SystemColors.ControlText;
            this.txtJobNotes.Location = new System.Drawing.Point(80, 64);
            this.txtJobNotes.Multiline = true;
            this.txtJobNotes.Name = "txtJobNotes";
            this.txtJobNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtJobNotes.Size = new System.Drawing.Size(416, 104);
            this.txtJobNotes.TabIndex = 18;
            this.txtJobNotes.Text = "";
            // 
            // lblJobUNC
            // 
            this.lblJobUNC.BackColor = System.Drawing.Color.Red;
            this.lblJobUNC.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblJobUNC.Location = new System.Drawing.Point(24, 312);
            this.lblJobUNC.Name = "lblJobUNC";
            this.lblJobUNC.Size = new System.Drawing.Size(72, 16);
            this.lblJobUNC.TabIndex = 13;
            this.lblJobUNC.Text = "File Path(s):";
            this.tpJobs.SetToolTip(this.lblJobUNC, "Default File Paths that this job will scan.");
            this.lblJobUNC.Visible = false;
            // 
            // txtUNC
            // 
            this.txtUNC.BackColor = System.Drawing.Color.Red;
            this.txtUNC.ForeColor = System.Drawing.SystemColors.ControlText;
            this.txtUNC.Location = new System.Drawing.Point(96, 312);
            this.txtUNC.Name = "txtUNC";
            this.txtUNC.ReadOnly = true;
            this.txtUNC.Size = new System.Drawing.Size(416, 20);
            this.txtUNC.TabIndex = 14;
            this.txtUNC.Text = "\\\\files.example\\share\\*;\\\\files.example\\projects\\*";
            this.tpJobs.SetToolTip(this.txtUNC, "Default File Paths that this job will scan.");
            this.txtUNC.Visible = false;
            // 
            // txtURL
            // 
            this.txtURL.BackColor = System.Drawing.Color.Red;
            this.txtURL.ForeColor = System.Drawing.SystemColors.ControlText;
            this.txtURL.Location = new System.Drawing.Point(96, 336);
            this.txtURL.Name = "txtURL";
            this.txtURL.ReadOnly = true;
            this.txtURL.Size = new System.Drawing.Size(416, 20);
            this.txtURL.TabIndex = 16;
            this.txtURL.Text = "http://files.example/share/*;http://files.example/projects/";
            this.tpJobs.SetToolTip(this.txtURL, "Default URL Paths that this job will scan.");
            this.txtURL.Visible = false;
            // 
            // lblJobURL
            // 
            this.lblJobURL.BackColor = System.Drawing.Color.Red;
            this.lblJobURL.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblJobURL.Location = new System.Drawing.Point(24, 336);
            this.lblJobURL.Name = "lblJobURL";
            this.lblJobURL.Size = new System.Drawing.Size(72, 16);
            this.lblJobURL.TabIndex = 15;
            this.lblJobURL.Text = "URL Path(s):";
            this.tpJobs.SetToolTip(this.lblJobURL, "Default URL Paths that this job will scan.");
            this.lblJobURL.Visible = false;
            // 
            // txtConnectionString
            // 
            this.txtConnectionString.BackColor = System.Drawing.Color.Red;
            this.txtConnectionString.ForeColor = System.Drawing.SystemColors.ControlText;
            this.txtConnectionString.Location = new System.Drawing.Point(96, 376);
            this.txtConnectionString.Name = "txtConnectionString";
            this.txtConnectionString.ReadOnly = true;
            this.txtConnectionString.Size = new System.Drawing.Size(368, 20);
            this.txtConnectionString.TabIndex = 34;
            this.txtConnectionString.Text = "(some SQL Server connecton string)";
            this.tpJobs.SetToolTip(this.txtConnectionString, "Default URL Paths that this job will scan.");
            this.txtConnectionString.Visible = false;
            // 
            // lblConnectionString
            // 
            this.lblConnectionString.BackColor = System.Drawing.Color.Red;
            this.lblConnectionString.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblConnectionString.Location = new System.Drawing.Point(24, 376);
            this.lblConnectionString.Name = "lblConnectionString";
            this.lblConnectionString.Size = new System.Drawing.Size(72, 16);
            this.lblConnectionString.TabIndex = 33;
            this.lblConnectionString.Text = "Connection:";
            this.tpJobs.SetToolTip(this.lblConnectionString, "Default URL Paths that this job will scan.");
            this.lblConnectionString.Visible = false;
            // 
            // btnAddJob
            // 
            this.btnAddJob.BackColor = System.Drawing.SystemColors.Window;
            this.btnAddJob.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnAddJob.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnAddJob.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnAddJob.Location = new System.Drawing.Point(376, 8);
            this.btnAddJob.Name = "btnAddJob";
            this.btnAddJob.Size = new System.Drawing.Size(56, 23);
            this.btnAddJob.TabIndex = 8;
            this.btnAddJob.Text = "&Add";
            this.tpJobs.SetToolTip(this.btnAddJob, "Add New Job");
            this.btnAddJob.Click += new System.EventHandler(this.btnAddJob_Click);
            // 
            // btnDeleteJob
            // 
            this.btnDeleteJob.BackColor = System.Drawing.SystemColors.Window;
            this.btnDeleteJob.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnDeleteJob.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnDeleteJob.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnDeleteJob.Location = new System.Drawing.Point(440, 8);
            this.btnDeleteJob.Name = "btnDeleteJob";
            this.btnDeleteJob.Size = new System.Drawing.Size(56, 23);
            this.btnDeleteJob.TabIndex = 9;
            this.btnDeleteJob.Text = "&Delete";
            this.tpJobs.SetToolTip(this.btnDeleteJob, "Delete Selected Job(s)");
            this.btnDeleteJob.Click += new System.EventHandler(this.btnDeleteJob_Click);
            // 
            // txtDbPath
            // 
            this.txtDbPath.Location = new System.Drawing.Point(96, 88);
            this.txtDbPath.Name = "txtDbPath";
            this.txtDbPath.Size = new System.Drawing.Size(384, 20);
            this.txtDbPath.TabIndex = 3;
            this.txtDbPath.Text = "This database could not be located. Please select a valid path.";
            this.tpJobs.SetToolTip(this.txtDbPath, "This database holds the information regarding your jobs, rules and the last repor" +
                    "t.  Certain specific tables are required - use only the default Access MDB, or " +
                    "a modified/shared version of it.");
            this.txtDbPath.Validating += new System.ComponentModel.CancelEventHandler(this.txtDbPath_Validating);
            // 
            // cboJobs
            // 
            this.cboJobs.BackColor = System.Drawing.SystemColors.Window;
            this.cboJobs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboJobs.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cboJobs.Location = new System.Drawing.Point(80, 8);
            this.cboJobs.Name = "cboJobs";
            this.cboJobs.Size = new System.Drawing.Size(288, 21);
            this.cboJobs.TabIndex = 7;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(24, 88);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(64, 32);
            this.label1.TabIndex = 2;
            this.label1.Text = "Master Database:";
            // 
            // btnChooseDb
            // 
            this.btnChooseDb.CausesValidation = false;
            this.btnChooseDb.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnChooseDb.Location = new System.Drawing.Point(488, 88);
            this.btnChooseDb.Name = "btnChooseDb";
            this.btnChooseDb.Size = new System.Drawing.Size(24, 20);
            this.btnChooseDb.TabIndex = 4;
            this.btnChooseDb.Text = "...";
            this.btnChooseDb.Click += new System.EventHandler(this.btnChooseDb_Click);
            // 
            // label2
            // 
            this.label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.label2.Location = new System.Drawing.Point(8, 176);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(528, 2);
            this.label2.TabIndex = 5;
            // 
            // lblBadPath
            // 
            this.lblBadPath.ForeColor = System.Drawing.Color.Red;
            this.lblBadPath.Location = new System.Drawing.Point(96, 109);
            this.lblBadPath.Name = "lblBadPath";
            this.lblBadPath.Size = new System.Drawing.Size(424, 16);
            this.lblBadPath.TabIndex = 35;
            this.lblBadPath.Text = "This database could not be located. Please select a valid path.";
            this.lblBadPath.Visible = false;
            // 
            // errorp
            // 
            this.errorp.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
            this.errorp.ContainerControl = this;
            this.errorp.DataMember = "";
            // 
            // label3
            // 
            this.label3.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.label3.Location = new System.Drawing.Point(96, 128);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(424, 48);
            this.label3.TabIndex = 36;
            this.label3.Text = "This is the database that you use to save all your settings and rules.\r\nCompanies" +
                " and groups move the mdb file to a network shared drive so that everyone can use" +
                " the same rules.";
            // 
            // label4
            // 
            this.label4.BackColor = System.Drawing.Color.Red;
            this.label4.Location = new System.Drawing.Point(24, 296);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(224, 16);
            this.label4.TabIndex = 37;
            this.label4.Text = "Summary of files scanned.";
            this.label4.Visible = false;
            // 
            // panelJob
            // 
            this.panelJob.Controls.Add(this.btnAddJob);
            this.panelJob.Controls.Add(this.btnDeleteJob);
            this.panelJob.Controls.Add(this.cboJobs);
            this.panelJob.Controls.Add(this.lblJobSelect);
            this.panelJob.Controls.Add(this.lblJobNotes);
            this.panelJob.Controls.Add(this.txtJobNotes);
            this.panelJob.Controls.Add(this.txtJobName);
            this.panelJob.Controls.Add(this.lblJobName);
            this.panelJob.Location = new System.Drawing.Point(16, 184);
            this.panelJob.Name = "panelJob";
            this.panelJob.Size = new System.Drawing.Size(512, 176);
            this.panelJob.TabIndex = 38;
            // 
            // FrmJobs
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(544, 424);
            this.Controls.Add(this.panelJob);
            this.Controls.Add(this.txtDbPath);
            this.Controls.Add(this.txtURL);
            this.Controls.Add(this.txtUNC);
            this.Controls.Add(this.txtConnectionString);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.lblBadPath);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.btnChooseDb);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblJobURL);
            this.Controls.Add(this.lblJobUNC);
            this.Controls.Add(this.lblConnectionString);
            this.Name = "FrmJobs";
            this.Load += new System.EventHandler(this.FrmJobs_Load);
            this.Controls.SetChildIndex(this.lblConnectionString, 0);
            this.Controls.SetChildIndex(this.lblJobUNC, 0);
            this.Controls.SetChildIndex(this.lblJobURL, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.btnChooseDb, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.lblBadPath, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.txtConnectionString, 0);
            this.Controls.SetChildIndex(this.txtUNC, 0);
            this.Controls.SetChildIndex(this.txtURL, 0);
            this.Controls.SetChildIndex(this.txtDbPath, 0);
            this.Controls.SetChildIndex(this.picBackGround, 0);
            this.Controls.SetChildIndex(this.lblTitle, 0);
            this.Controls.SetChildIndex(this.lblDescription, 0);
            this.Controls.SetChildIndex(this.picLogo, 0);
            this.Controls.SetChildIndex(this.panelJob, 0);
            this.panelJob.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region Private Methods
        
        /// <summary>
        /// Writes nothing when no list is bound or no job is selected (Position -1), so DbPath is
        /// only stored together with a selected job. Failures are shown to the user and passed to
        /// ApplicationError, not rethrown, so the caller's navigation still goes ahead.
        /// </summary>
        private void Save()
        {
            try
            {
                // Write current job
                if (jobs != null && 
                    this.BindingContext[jobs].Position != -1)
                {
                    Job.SetCurrentJob((Job)this.BindingContext[jobs].Current);
                    app.Config.WriteAttribute("DbPath", txtDbPath.Text);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Settings can not be saved.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                CodeAuditorForm.ApplicationError(this, ex);
            }
        }

	    /// <summary>
	    /// Hands the startup form this form's app and screen position so it appears where this one
	    /// was.
	    /// </summary>
	    protected override void OnBack()
		{
            Save();

			FrmStartup frm_startup = FrmStartup.GetFrmStartup;
            frm_startup.UserApplication = app;
			frm_startup.Location = this.Location;
			frm_startup.Show();
			this.Hide();
		}

        protected override void OnNext()
		{
            Save();
						
			FrmFileSelection frm_file_selection = FrmFileSelection.GetFrmFileSelection;
			frm_file_selection.Location = this.Location;
            frm_file_selection.UserApplication = app;
            // The title reads the current job that Save has just stored.
            frm_file_selection.Text = Job.GetCurrentJob().JobName + " - "
                + CodeAuditorApplication.gstrProductName;
            frm_file_selection.Show();
			this.Hide();
		}

		/// <summary>
		/// Fetches a fresh job list on each call and binds the combo and text boxes to that same
		/// list object. They therefore share one CurrencyManager, so choosing a job in the combo
		/// moves the text boxes to it. Next is enabled only while a job is selected.
		/// </summary>
		private void DataBind()
		{
            jobs = Job.GetJobList();
            cboJobs.DataSource = jobs;
            cboJobs.DisplayMember = "JobCount";
            // Mono's CurrencyManager hands a renamed job's ItemChanged on to no list control.
            jobs.ListChanged += delegate { cboJobs.Invalidate(); };

            ChangeBinding(txtJobName.DataBindings, "Text", jobs, "JobName");
            ChangeBinding(txtJobNotes.DataBindings, "Text", jobs, "Notes");
            ChangeBinding(txtUNC.DataBindings, "Text", jobs, "UNC");
            ChangeBinding(txtURL.DataBindings, "Text", jobs, "URL");

            IsNextEnabled = EnableDoNext;
        }
		#endregion

        #region Event Handlers

        private void FrmJobs_Load(object sender, System.EventArgs e)
        {
            OnLoad();
        }

        private void OnLoad()
        {
            string dbpath= app.Config.ReadAttribute("DbPath");
            txtDbPath.Text = dbpath;
            txtDbPath.TextChanged += new EventHandler(txtDbPath_TextChanged);
            if (IsValidDatabasePath(dbpath))
                if (IsValidDatabase())
                {
                    // IsValidateDbPath reloads the database, and ReloadDatabase already binds and
                    // selects the first job. DataBind then runs again, and the stored current
                    // position replaces that first-job selection.
                    IsValidateDbPath();
                    DataBind();
                    this.BindingContext[jobs].Position = Job.GetCurrentPosition();
                }
        }

        private void btnAddJob_Click(object sender, System.EventArgs e)
        {
            Job.CreateNew();
            DataBind();
            // The new job is taken to be the last row. For example, 3 jobs before Add give a Count
            // of 4, so Position becomes 3. Focus then goes to the name box so the user can rename
            // the job.
            this.BindingContext[jobs].Position = app.CodeAuditorDst.Job.Count-1;
            txtJobName.SelectAll();
            txtJobName.Focus();
        }

        private void btnDeleteJob_Click(object sender, System.EventArgs e)
        {
            // With no job left there is nothing to delete.
            if (!EnableDoNext)
                return;
            if (MessageBox.Show("Are you sure you want to remove this job?", "Confirming...", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)==DialogResult.No)
                return;

            Job job = (Job) this.BindingContext[jobs].Current;
            // The index is captured before deleting so the selection stays in place after
            // rebinding. Deleting position 2 of 3 leaves Length 2; since 2 >= 2 it moves to 1.
            // Deleting position 0 of 3 stays at 0.
            int oldPosition = this.BindingContext[jobs].Position;
            if (!job.CanDelete())
            {
                MessageBox.Show("There are related rules or paths - please delete them first", "Oops", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            job.Delete();
            // The removal is saved before DataBind fetches a new list.
            app.TrySave();
            DataBind();

            if (oldPosition >= jobs.Length )
                oldPosition--;
            this.BindingContext[jobs].Position = oldPosition;
        }

        /// <summary>
        /// True only when a list is bound and a job is selected; it drives the Next button and
        /// guards Delete.
        /// </summary>
        private bool EnableDoNext
        {
            get
            {
                if (jobs == null) 
                    return false;
                return this.BindingContext[jobs].Position != -1;
            }
        }


        private void btnChooseDb_Click(object sender, System.EventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog();
            try
            {
                // A malformed path makes FileInfo throw; that is ignored so the dialog still
                // opens, just without a starting folder.
                FileInfo file_info = new FileInfo(txtDbPath.Text);
                if (file_info.Exists)
                    ofd.InitialDirectory = file_info.DirectoryName;
            }
            catch
            {}
            ofd.Filter = "Access Databases (*.mdb)|*.mdb";
            if (ofd.ShowDialog()!=DialogResult.OK)
                return;
            // btnChooseDb has CausesValidation false, so clicking it does not run txtDbPath
            // validation on the old text first.
            if (ReloadDatabase(ofd.FileName))
			{
    			// The handlers are detached while the chosen path is written, so this programmatic
    			// change neither sets bDirty nor triggers a second reload. ReloadDatabase has
    			// already loaded the file.
    			this.txtDbPath.Validating -= new System.ComponentModel.CancelEventHandler(this.txtDbPath_Validating);
    			this.txtDbPath.TextChanged -= new EventHandler(txtDbPath_TextChanged);
				this.txtDbPath.Text = ofd.FileName ;
    			this.txtDbPath.TextChanged += new EventHandler(txtDbPath_TextChanged);
    			this.txtDbPath.Validating += new System.ComponentModel.CancelEventHandler(this.txtDbPath_Validating);
			}
        }
        
        protected override void OnCancel()
        {
            // Saves before the base cancel so the selection is kept.
            Save();
            base.OnCancel();
        }



        #endregion

        #region Other Methods
        /// <summary>
        /// Returns false, after a message, when app.ReloadDatabase rejects the file or anything
        /// throws. On success it refreshes the panel state, rebinds and selects the first job if
        /// there is one.
        /// </summary>
        private bool ReloadDatabase(string dbPath)
        {
            try
            {
                if(!app.ReloadDatabase(dbPath))
                {
					MessageBox.Show("The format of the database " + dbPath + " is incorrect." +
						"  It can not be loaded.", "Oops", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    return false;
                }

                // This runs before DataBind, so the Next state it sets still reflects the old
                // list; DataBind recomputes it.
                IsValidDatabase();
                DataBind();
                if (jobs.Length > 0 )
                    this.BindingContext[jobs].Position = 0;
                // The path box now names the loaded database.
                bDirty = false;
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Oops", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                return false;
            }
        }

		/// <summary>
		/// Enables the job panel only for a valid data layer and returns that same flag.
		/// </summary>
		private bool IsValidDatabase()
		{
			IsNextEnabled = EnableDoNext;
            panelJob.Enabled = app.DataAccess.IsValid;
			return app.DataAccess.IsValid;
		}

        /// <summary>
        /// An empty string is rejected at once. A relative path is resolved against the
        /// executable's folder, e.g. C:\App\Auditor.exe with data\jobs.mdb gives
        /// C:\App\data\jobs.mdb. Any exception, such as one raised by illegal path characters,
        /// counts as invalid.
        /// </summary>
        private bool IsValidDatabasePath(string filePath)
        {
            if (filePath == "")
                return false;

            try
            {
                if (!Path.IsPathRooted(filePath))
                {
                    string strExeFilePath = System.Windows.Forms.Application.ExecutablePath;
                    int intFileNamePos = strExeFilePath.LastIndexOf(Path.DirectorySeparatorChar);
                    if (intFileNamePos >= 0)
                        filePath = strExeFilePath.Substring(0, intFileNamePos)
                            + Path.DirectorySeparatorChar
                            + filePath;
                }

                if (!File.Exists(filePath) )
                    return false;
            }
            catch
            {
                return false;
            }
            return true;
        }

        #endregion

        private void txtJobName_Validating(object sender, CancelEventArgs e)
        {
			try
			{
				// CheckJobName signals a rejected name by throwing. The message goes to the error
				// provider and Cancel keeps focus in the box.
				Job.CheckJobName((Job)this.BindingContext[jobs].Current, txtJobName.Text);
                errorp.SetError(txtJobName, "");
			}
			catch(Exception ex)
			{
                errorp.SetError(txtJobName, ex.Message);
				e.Cancel = true;
			}
        }

        private void txtDbPath_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// An unedited path was already loaded, so it is not checked again.
			if (!bDirty)
				return;
            e.Cancel = !IsValidateDbPath();
        }

        /// <summary>
        /// Runs three checks in order: the file exists, the reload succeeds, and the data layer is
        /// valid. The first failure sets its own error text and returns false; success clears the
        /// error.
        /// </summary>
        private bool IsValidateDbPath()
        {
            if (!IsValidDatabasePath(txtDbPath.Text))
            {
                errorp.SetError(txtDbPath, "This is an invalid path.");
                return false;
            }
                
            if (!ReloadDatabase(txtDbPath.Text))
            {
                errorp.SetError(txtDbPath, "This database was not reloaded successfully.");
                return false;
            }
                

            if (!app.DataAccess.IsValid)
            {
                errorp.SetError(txtDbPath, "This database was not loaded successfully.");
                return false;
            }
                

            errorp.SetError(txtDbPath, "");
            return true;
        }

        private void txtDbPath_TextChanged(object sender, EventArgs e)
        {
			bDirty = true;
        }
	}
}
