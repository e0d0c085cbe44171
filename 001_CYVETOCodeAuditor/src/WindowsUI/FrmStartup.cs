/*
 * Shows the wizard's welcome page as a single form that is created lazily. The constructor builds
 * the designer controls and then replaces the title, the wizard name and the version label. Next
 * hands the shared application object to the jobs form, opens that form at the same screen
 * position and hides this page. Link clicks either open a web page through xdg-open or call the
 * application's update routine.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI 
{
	public class FrmStartup: FrmBase
	{
		internal System.Windows.Forms.CheckBox chkShowWelcomeForm;
		internal System.Windows.Forms.Label lblWizardName;
		internal System.Windows.Forms.PictureBox PictureBox2;
		internal System.Windows.Forms.Label lblVersion;
		private System.Windows.Forms.LinkLabel linkLabel1;
		private System.Windows.Forms.LinkLabel txtInfo;
		private System.Windows.Forms.LinkLabel linkLabel2;
		private System.Windows.Forms.Label label2;

		/// <summary>
		/// Backs GetFrmStartup. The form is created on first access and reused afterwards, so its
		/// state persists while it is hidden.
		/// </summary>
		private static FrmStartup this_form;

		public static FrmStartup GetFrmStartup
		{
			get
			{
				if (this_form == null)
					this_form = new FrmStartup();
				return this_form;
			}
			// No Set Accessor
		}

		private System.ComponentModel.IContainer components = null;

		private FrmStartup()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			//Put Any code needed to initialize form in here
			MyInitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// This method is required for Windows Form Designer support. Do not 
		/// modify the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FrmStartup));
			this.chkShowWelcomeForm = new System.Windows.Forms.CheckBox();
			this.lblWizardName = new System.Windows.Forms.Label();
			this.PictureBox2 = new System.Windows.Forms.PictureBox();
			this.lblVersion = new System.Windows.Forms.Label();
			this.linkLabel1 = new System.Windows.Forms.LinkLabel();
            this.txtInfo = new System.Windows.Forms.LinkLabel();
            this.linkLabel2 = new System.Windows.Forms.LinkLabel();
            this.label2 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblDescription
            // 
            this.lblDescription.BackColor = System.Drawing.Color.Red;
            this.lblDescription.Visible = true;
            // 
            // lblTitle
            // 
            this.lblTitle.BackColor = System.Drawing.Color.Red;
            this.lblTitle.Visible = true;
            // 
            // picLogo
            // 
            this.picLogo.BackColor = System.Drawing.Color.Red;
            this.picLogo.Location = new System.Drawing.Point(472, 16);
            this.picLogo.Size = new System.Drawing.Size(56, 24);
            this.picLogo.Visible = true;
            // 
            // picBackGround
            // 
            this.picBackGround.Size = new System.Drawing.Size(552, 70);
            this.picBackGround.Visible = true;
            // 
            // chkShowWelcomeForm
            // 
            this.chkShowWelcomeForm.Name = "chkShowWelcomeForm";
            this.chkShowWelcomeForm.TabIndex = 31;
            // 
            // lblWizardName
            // 
            this.lblWizardName.Name = "lblWizardName";
            this.lblWizardName.TabIndex = 30;
            // 
            // PictureBox2
            // 
            this.PictureBox2.BackColor = System.Drawing.SystemColors.Window;
            this.PictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox2.Image")));
            this.PictureBox2.Name = "PictureBox2";
            this.PictureBox2.Size = new System.Drawing.Size(552, 384);
            this.PictureBox2.TabIndex = 24;
            this.PictureBox2.TabStop = false;
            // 
            // lblVersion
            // 
            this.lblVersion.Location = new System.Drawing.Point(8, 392);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(100, 16);
            this.lblVersion.TabIndex = 23;
            this.lblVersion.Text = "Version 1.16";
            // 
            // linkLabel1
            // 
            this.linkLabel1.Location = new System.Drawing.Point(8, 408);
            this.linkLabel1.Name = "linkLabel1";
            this.linkLabel1.TabIndex = 28;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = "Check for Update";
            this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
            // 
            // txtInfo
            // 
            this.txtInfo.BackColor = System.Drawing.SystemColors.Window;
            this.txtInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((Byte)(0)));
            this.txtInfo.LinkArea = new System.Windows.Forms.LinkArea(417, 4);
            this.txtInfo.Location = new System.Drawing.Point(184, 56);
            this.txtInfo.Name = "txtInfo";
            this.txtInfo.Size = new System.Drawing.Size(336, 264);
            this.txtInfo.TabIndex = 32;
            this.txtInfo.TabStop = true;
            this.txtInfo.Text = "Automate your Code Reviews with CYVETO Code Auditor \r\n\r\nAs a project or" +
                " company grows, managing code standards throughout your team becomes virtually" +
                " impossible. But consistent code is crucial to future development and maintenan" +
                "ce. Built in C#, CYVETO Code Auditor lets you take control of your code and automa" +
                "tically review your web apps and projects - giving you more opportunity to spend" +
                " time where it really matters.   More";
            this.txtInfo.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.txtInfo_LinkClicked);
            // 
            // linkLabel2
            // 
            this.linkLabel2.Location = new System.Drawing.Point(176, 72);
            this.linkLabel2.Name = "linkLabel2";
            this.linkLabel2.Size = new System.Drawing.Size(280, 240);
            this.linkLabel2.TabIndex = 0;
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.SystemColors.Window;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((Byte)(0)));
            this.label2.Location = new System.Drawing.Point(184, 16);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(336, 24);
            this.label2.TabIndex = 33;
            this.label2.Text = "Welcome to CYVETO Code Auditor";
            // 
            // FrmStartup
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(544, 424);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.label2,
                                                                          this.txtInfo,
                                                                          this.linkLabel1,
                                                                          this.PictureBox2,
                                                                          this.lblVersion,
                                                                          this.lblWizardName,
                                                                          this.chkShowWelcomeForm,
                                                                          this.picBackGround,
                                                                          this.lblDescription,
                                                                          this.lblTitle,
                                                                          this.picLogo});
            this.Name = "FrmStartup";
            this.Load += new System.EventHandler(this.FrmStartup_Load);
            this.ResumeLayout(false);

        }
		#endregion
      
		/// <summary>
		/// Runs after InitializeComponent because it writes to the controls that call creates. Any
		/// exception is swallowed, so one failing step leaves the remaining controls at their
		/// designer values.
		/// </summary>
		private void MyInitializeComponent()
		{
			try
			{

				lblWizardName.Text = "Welcome to " + Application.ProductName;

				IsBackEnabled = false;

				this.Text = System.Windows.Forms.Application.ProductName;

				chkShowWelcomeForm.Visible = false;
				lblDescription.Visible = false;
				lblWizardName.Visible = true;
				lblVersion.Text = "Version " + CodeAuditorApplication.gstrVersion;

			}
			catch
			{ }

		}

		private void lnkKB_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			try 
			{
                System.Diagnostics.Process.Start("xdg-open", e.Link.LinkData.ToString());
			}
			catch (Exception ex)
			{
				MessageBox .Show (ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
			}
			this.Focus();
		}

		protected override void OnNext()
		{
			FrmJobs frmJobs = FrmJobs.GetFrmJobs;
			frmJobs.UserApplication = FrmBase.app;
			frmJobs.Location = this.Location;
			frmJobs.Show() ;

			Hide() ;
		}

		private void btnAbout_Click(object sender, System.EventArgs e)
		{
			if  (app != null)
				app.About();
		}

		private void FrmStartup_Load(object sender, System.EventArgs e)
		{
			// Disables the first item under the first top-level menu of this page. This indexing
			// throws if that menu has no items.
			this.Menu.MenuItems[0].MenuItems[0].Enabled=false;
		}

		private void linkLabel1_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// app may be null, in which case the click does nothing.
			if (app != null)
				app.Update();
		}

		private void txtInfo_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			System.Diagnostics.Process.Start("xdg-open", "http://www.vendor.example/codeauditor/");
		}
	}
}
