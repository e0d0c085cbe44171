/*
 * Collects one scan location for the current job: a folder, a single file, or a file path paired
 * with a root URL, plus a recursion flag and a filter. The radio buttons drive CheckStates, which
 * enables the URL fields and recursion and sets the help label. The TextChanged handlers keep OK
 * enabled only while the needed boxes are non-blank. On OK, SavePath either creates a new Path
 * under the job taken from Job.GetCurrentJob or writes into the one passed through CurrentPath,
 * depending on EditMode. The radio, browse, test and cancel controls skip validation so they still
 * work while a Validating handler holds focus.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Summary description for FrmChooseFileType.
	/// </summary>
	public class FrmChooseFileType : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		private FolderBrowser folderBrowser1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Button btnDel;
		private System.Windows.Forms.Button btnEdit;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.TextBox txtPathException;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Button btnTestWebSite;
		private System.Windows.Forms.CheckBox chkRecurse;
		private System.Windows.Forms.TextBox txtUrl;
		private System.Windows.Forms.Label lblUrl;
		private System.Windows.Forms.Label lblLocalPath;
		private System.Windows.Forms.Button btnChooseFile;
		private System.Windows.Forms.TextBox txtLocation;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.RadioButton optFile;
		private System.Windows.Forms.RadioButton optFolder;
		private System.Windows.Forms.RadioButton optURL;
		private System.Windows.Forms.Label lblAddException;
		private System.Windows.Forms.Label lblCurExceptions;
		private System.Windows.Forms.TextBox tbException;
		private System.Windows.Forms.ListBox lstExceptions;
		private System.Windows.Forms.ErrorProvider errorp;
		private System.Windows.Forms.Label lblPathDescription;

		/// <summary>
		/// The path being edited: supplied through CurrentPath in edit mode, or created by SavePath
		/// otherwise; null until one of these happens.
		/// </summary>
		private CYVETO.CodeAuditor.Business.Path m_oCurrentPath = null;
		/// <summary>
		/// Job captured when the form's visibility changes; SavePath creates new paths under it.
		/// </summary>
		private CYVETO.CodeAuditor.Business.Job m_oJob = null;
		/// <summary>
		/// When true, SavePath updates the existing path instead of creating one, and Cancel leaves
		/// it in place.
		/// </summary>
		private bool m_bEditMode = false;
		//
		// Required designer variable.
		private System.ComponentModel.Container components = null;


		public FrmChooseFileType()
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
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.folderBrowser1 = new FolderBrowser();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.tbException = new System.Windows.Forms.TextBox();
			this.btnDel = new System.Windows.Forms.Button();
			this.btnEdit = new System.Windows.Forms.Button();
			this.btnAdd = new System.Windows.Forms.Button();
			this.lstExceptions = new System.Windows.Forms.ListBox();
			this.lblAddException = new System.Windows.Forms.Label();
			this.lblCurExceptions = new System.Windows.Forms.Label();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.txtPathException = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.btnTestWebSite = new System.Windows.Forms.Button();
			this.chkRecurse = new System.Windows.Forms.CheckBox();
			this.txtUrl = new System.Windows.Forms.TextBox();
			this.lblUrl = new System.Windows.Forms.Label();
			this.lblLocalPath = new System.Windows.Forms.Label();
			this.btnChooseFile = new System.Windows.Forms.Button();
			this.txtLocation = new System.Windows.Forms.TextBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.optFile = new System.Windows.Forms.RadioButton();
			this.optFolder = new System.Windows.Forms.RadioButton();
			this.optURL = new System.Windows.Forms.RadioButton();
			this.lblPathDescription = new System.Windows.Forms.Label();
			this.errorp = new System.Windows.Forms.ErrorProvider();
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnOk
			// 
			this.btnOk.Enabled = false;
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOk.Location = new System.Drawing.Point(320, 328);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(64, 24);
			this.btnOk.TabIndex = 13;
			this.btnOk.Text = "&OK";
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.CausesValidation = false;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(400, 328);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(64, 24);
			this.btnCancel.TabIndex = 14;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// folderBrowser1
			// 
			this.folderBrowser1.DirectoryPath = "";
			this.folderBrowser1.ShowTextBox = true;
			this.folderBrowser1.ValidateUserInput = true;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.tbException);
			this.groupBox1.Controls.Add(this.btnDel);
			this.groupBox1.Controls.Add(this.btnEdit);
			this.groupBox1.Controls.Add(this.btnAdd);
			this.groupBox1.Controls.Add(this.lstExceptions);
			this.groupBox1.Controls.Add(this.lblAddException);
			this.groupBox1.Controls.Add(this.lblCurExceptions);
			this.groupBox1.Location = new System.Drawing.Point(8, 184);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(456, 136);
			this.groupBox1.TabIndex = 28;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Exceptions";
			this.groupBox1.Visible = false;
			// 
			// tbException
			// 
			this.tbException.Location = new System.Drawing.Point(72, 16);
			this.tbException.Name = "tbException";
			this.tbException.Size = new System.Drawing.Size(296, 20);
			this.tbException.TabIndex = 30;
			this.tbException.Text = "";
			this.tbException.TextChanged += new System.EventHandler(this.tbException_TextChanged);
			// 
			// btnDel
			// 
			this.btnDel.Enabled = false;
			this.btnDel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnDel.Location = new System.Drawing.Point(376, 80);
			this.btnDel.Name = "btnDel";
			this.btnDel.TabIndex = 29;
			this.btnDel.Text = "&Remove";
			this.btnDel.Click += new System.EventHandler(this.btnDel_Click);
			// 
			// btnEdit
			// 
			this.btnEdit.Enabled = false;
			this.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnEdit.Location = new System.Drawing.Point(376, 48);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.TabIndex = 28;
			this.btnEdit.Text = "&Edit";
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// 
			// btnAdd
			// 
			this.btnAdd.Enabled = false;
			this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnAdd.Location = new System.Drawing.Point(376, 16);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.TabIndex = 27;
			this.btnAdd.Text = "&Add";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// lstExceptions
			// 
			this.lstExceptions.Location = new System.Drawing.Point(72, 40);
			this.lstExceptions.Name = "lstExceptions";
			this.lstExceptions.Size = new System.Drawing.Size(296, 82);
			this.lstExceptions.TabIndex = 26;
			this.lstExceptions.SelectedIndexChanged += new System.EventHandler(this.lstExceptions_SelectedIndexChanged);
			// 
			// lblAddException
			// 
			this.lblAddException.Location = new System.Drawing.Point(8, 16);
			this.lblAddException.Name = "lblAddException";
			this.lblAddException.Size = new System.Drawing.Size(64, 32);
			this.lblAddException.TabIndex = 31;
			this.lblAddException.Text = "New exceptions";
			// 
			// lblCurExceptions
			// 
			this.lblCurExceptions.Location = new System.Drawing.Point(8, 48);
			this.lblCurExceptions.Name = "lblCurExceptions";
			this.lblCurExceptions.Size = new System.Drawing.Size(64, 32);
			this.lblCurExceptions.TabIndex = 32;
			this.lblCurExceptions.Text = "Current Exceptions";
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.txtPathException);
			this.groupBox2.Controls.Add(this.label5);
			this.groupBox2.Controls.Add(this.btnTestWebSite);
			this.groupBox2.Controls.Add(this.chkRecurse);
			this.groupBox2.Controls.Add(this.txtUrl);
			this.groupBox2.Controls.Add(this.lblUrl);
			this.groupBox2.Controls.Add(this.lblLocalPath);
			this.groupBox2.Controls.Add(this.btnChooseFile);
			this.groupBox2.Controls.Add(this.txtLocation);
			this.groupBox2.Location = new System.Drawing.Point(8, 48);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(456, 136);
			this.groupBox2.TabIndex = 29;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Path name";
			// 
			// txtPathException
			// 
			this.txtPathException.Location = new System.Drawing.Point(72, 104);
			this.txtPathException.Name = "txtPathException";
			this.txtPathException.Size = new System.Drawing.Size(296, 20);
			this.txtPathException.TabIndex = 27;
			this.txtPathException.Text = "";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 104);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(48, 16);
			this.label5.TabIndex = 26;
			this.label5.Text = "Filter:";
			// 
			// btnTestWebSite
			// 
			this.btnTestWebSite.CausesValidation = false;
			this.btnTestWebSite.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnTestWebSite.Location = new System.Drawing.Point(376, 64);
			this.btnTestWebSite.Name = "btnTestWebSite";
			this.btnTestWebSite.Size = new System.Drawing.Size(40, 20);
			this.btnTestWebSite.TabIndex = 25;
			this.btnTestWebSite.Text = "&Test";
			this.btnTestWebSite.Click += new System.EventHandler(this.btnTestWebSite_Click);
			// 
			// chkRecurse
			// 
			this.chkRecurse.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.chkRecurse.Location = new System.Drawing.Point(72, 40);
			this.chkRecurse.Name = "chkRecurse";
			this.chkRecurse.Size = new System.Drawing.Size(120, 16);
			this.chkRecurse.TabIndex = 24;
			this.chkRecurse.Text = "Search subfolders";
			// 
			// txtUrl
			// 
			this.txtUrl.Enabled = false;
			this.txtUrl.Location = new System.Drawing.Point(72, 64);
			this.txtUrl.Name = "txtUrl";
			this.txtUrl.Size = new System.Drawing.Size(296, 20);
			this.txtUrl.TabIndex = 23;
			this.txtUrl.Text = "";
			this.txtUrl.Validating += new System.ComponentModel.CancelEventHandler(this.txtUrl_Validating);
			this.txtUrl.TextChanged += new System.EventHandler(this.txtLocationUrl_TextChanged);
			// 
			// lblUrl
			// 
			this.lblUrl.Enabled = false;
			this.lblUrl.Location = new System.Drawing.Point(8, 64);
			this.lblUrl.Name = "lblUrl";
			this.lblUrl.Size = new System.Drawing.Size(48, 16);
			this.lblUrl.TabIndex = 22;
			this.lblUrl.Text = "URL:";
			// 
			// lblLocalPath
			// 
			this.lblLocalPath.Location = new System.Drawing.Point(8, 16);
			this.lblLocalPath.Name = "lblLocalPath";
			this.lblLocalPath.Size = new System.Drawing.Size(64, 16);
			this.lblLocalPath.TabIndex = 19;
			this.lblLocalPath.Text = "Folder:";
			// 
			// btnChooseFile
			// 
			this.btnChooseFile.CausesValidation = false;
			this.btnChooseFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnChooseFile.Location = new System.Drawing.Point(376, 16);
			this.btnChooseFile.Name = "btnChooseFile";
			this.btnChooseFile.Size = new System.Drawing.Size(40, 20);
			this.btnChooseFile.TabIndex = 21;
			this.btnChooseFile.Text = "...";
			this.btnChooseFile.Click += new System.EventHandler(this.btnChooseFile_Click);
			// 
			// txtLocation
			// 
			this.txtLocation.Location = new System.Drawing.Point(72, 16);
			this.txtLocation.Name = "txtLocation";
			this.txtLocation.Size = new System.Drawing.Size(296, 20);
			this.txtLocation.TabIndex = 20;
			this.txtLocation.Text = "";
			this.txtLocation.Validating += new System.ComponentModel.CancelEventHandler(this.txtLocation_Validating);
			this.txtLocation.TextChanged += new System.EventHandler(this.txtLocationUrl_TextChanged);
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.optFile);
			this.groupBox3.Controls.Add(this.optFolder);
			this.groupBox3.Controls.Add(this.optURL);
			this.groupBox3.Location = new System.Drawing.Point(8, 8);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(168, 40);
			this.groupBox3.TabIndex = 30;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "Path Type";
			// 
			// optFile
			// 
			this.optFile.CausesValidation = false;
			this.optFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.optFile.Location = new System.Drawing.Point(120, 16);
			this.optFile.Name = "optFile";
			this.optFile.Size = new System.Drawing.Size(40, 16);
			this.optFile.TabIndex = 7;
			this.optFile.Text = "File";
			this.optFile.CheckedChanged += new System.EventHandler(this.CheckedChanged);
			// 
			// optFolder
			// 
			this.optFolder.CausesValidation = false;
			this.optFolder.Checked = true;
			this.optFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.optFolder.Location = new System.Drawing.Point(8, 16);
			this.optFolder.Name = "optFolder";
			this.optFolder.Size = new System.Drawing.Size(56, 16);
			this.optFolder.TabIndex = 5;
			this.optFolder.TabStop = true;
			this.optFolder.Text = "Folder";
			this.optFolder.CheckedChanged += new System.EventHandler(this.CheckedChanged);
			// 
			// optURL
			// 
			this.optURL.CausesValidation = false;
			this.optURL.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.optURL.Location = new System.Drawing.Point(64, 16);
			this.optURL.Name = "optURL";
			this.optURL.Size = new System.Drawing.Size(56, 16);
			this.optURL.TabIndex = 6;
			this.optURL.Text = "URL";
			this.optURL.CheckedChanged += new System.EventHandler(this.CheckedChanged);
			// 
			// lblPathDescription
			// 
			this.lblPathDescription.Location = new System.Drawing.Point(176, 16);
			this.lblPathDescription.Name = "lblPathDescription";
			this.lblPathDescription.Size = new System.Drawing.Size(288, 32);
			this.lblPathDescription.TabIndex = 31;
			// 
			// errorp
			// 
			this.errorp.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
			this.errorp.ContainerControl = this;
			this.errorp.DataMember = "";
			// 
			// FrmChooseFileType
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(474, 360);
			this.Controls.Add(this.lblPathDescription);
			this.Controls.Add(this.groupBox3);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FrmChooseFileType";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Choose File Type";
			this.VisibleChanged += new System.EventHandler(this.FrmChooseFileType_VisibleChanged);
			this.groupBox1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The form closes only when SavePath reports success, and it is hidden rather than closed,
		/// so the instance is not disposed here.
		/// </summary>
		private void btnOk_Click(object sender, System.EventArgs e)
		{
			if	(SavePath())
			{
				this.DialogResult = DialogResult.OK;
				this.Hide();
			}
		}

		private void btnChooseFile_Click(object sender, System.EventArgs e)
		{
			// File mode uses a standard open-file dialog, disposed after use; Folder and URL modes
			// both browse for a folder, starting from the current text.
			if (this.optFile.Checked)
			{
				OpenFileDialog dialog = new OpenFileDialog();
				dialog.Filter = "All files (*.*)|*.*";
				if (dialog.ShowDialog(this) == DialogResult.OK)
					this.txtLocation.Text = dialog.FileName;
				dialog.Dispose();
			}
			else
			{
			
				folderBrowser1.DirectoryPath = this.txtLocation.Text;
				// An OK with an empty DirectoryPath leaves the box unchanged.
				if (DialogResult.OK == folderBrowser1.ShowDialog(this) && folderBrowser1.DirectoryPath != "")
					this.txtLocation.Text = folderBrowser1.DirectoryPath;
			}
		}

		private void txtLocationUrl_TextChanged(object sender, System.EventArgs e)
		{
			BtnOKEnabled();
		}

		private void BtnOKEnabled()
		{
			// Example: a location of "  " trims to "", so OK is disabled; with URL selected,
			// "C:\src" as the location and a blank URL, OK also stays disabled.
			this.btnOk.Enabled = this.txtLocation.Text.Trim() != ""
				&& (!this.optURL.Checked || this.txtUrl.Text.Trim() != "")
				;
		}

		private void btnTestWebSite_Click(object sender, System.EventArgs e)
		{
			CommonCode.CheckURL(this.txtUrl.Text);
		}

		private void OnLoad()
		{
			CYVETO.CodeAuditor.Business.Job oJob = Job.GetCurrentJob();		
			// VisibleChanged fires on both show and hide, so this reference check means
			// CheckStates only reruns when the current job has changed.
			if (object.ReferenceEquals(m_oJob, oJob))
				// already loaded the same job; avoid reloading
				return;
			m_oJob = oJob;

			CheckStates();
		}

		protected bool SavePath()
		{
			// While hidden, nothing is written and the call still reports success.
			if (!this.Visible)
				return true;

			if (!m_bEditMode) {
				// new entry
				m_oCurrentPath = Business.Path.CreateNew(m_oJob);
			}
			m_oCurrentPath.PathLocation = this.txtLocation.Text;
			// Recurse is kept only for Folder and URL; a ticked box with File selected saves
			// false.
			m_oCurrentPath.Recurse		= (this.optURL.Checked || this.optFolder.Checked) && this.chkRecurse.Checked;
			// RootUrl is cleared for every type except Url, so a URL left in the box is not
			// saved.
			m_oCurrentPath.RootUrl		= this.optURL.Checked ? this.txtUrl.Text : null;
			m_oCurrentPath.PathException = this.txtPathException.Text;
			// If no radio button is checked, PathType keeps its previous value.
			if (this.optFolder.Checked)	m_oCurrentPath.PathType		= PathTypes.Folder;
			else if (this.optFile.Checked)	m_oCurrentPath.PathType		= PathTypes.File;
			else if (this.optURL.Checked)	m_oCurrentPath.PathType		= PathTypes.Url;

			return true;
		}

		private void CheckedChanged(object sender, System.EventArgs e)
		{	
			CheckStates();
			BtnOKEnabled();
		}

		private void CheckStates()
		{
			lblUrl.Enabled = optURL.Checked;
			txtUrl.Enabled = optURL.Checked;
			btnTestWebSite.Enabled = optURL.Checked;

			if (optURL.Checked)
			{
				lblPathDescription.Visible = true;
				lblPathDescription.Text = "In order to scan files from URL please provide the file path and the URL";
			}
			else if (optFile.Checked)
			{
				lblPathDescription.Visible = true;
				lblPathDescription.Text = "This will scan the URL inside the XenuLink file (.xen)." + Environment.NewLine
				+ "This will extract and scan the code inside Access file.";
			}
			else
			{
				lblPathDescription.Visible = false;
				lblPathDescription.Text = "";
			}
			
			// URL mode also labels the location box "Folder:".
			lblLocalPath.Text = optFile.Checked ? "File: " : "Folder: ";
			chkRecurse.Enabled = this.optURL.Checked || optFolder.Checked;
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			lstExceptions.Items.Add(tbException.Text);
			tbException.Clear();
			// Clear fires tbException_TextChanged, which re-enables Add, so Add must be disabled
			// after the Clear.
			btnAdd.Enabled = false;
		}

		private void tbException_TextChanged(object sender, System.EventArgs e)
		{
			btnAdd.Enabled = true;
			// While a list item is selected, each keystroke replaces that item in place with the
			// box text, so edits show in the list as they are typed.
			int i = lstExceptions.SelectedIndex;
			if (i != -1)
			{
				lstExceptions.Items.RemoveAt(i);
				lstExceptions.Items.Insert(i, tbException.Text);
			}
		}

		private void lstExceptions_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			btnEdit.Enabled = true;
			btnDel.Enabled = true;
		}

		private void btnEdit_Click(object sender, System.EventArgs e)
		{
			// Copying the item into the box means later typing overwrites that same item through
			// tbException_TextChanged.
			tbException.Text = lstExceptions.SelectedItem.ToString();
		}

		private void btnDel_Click(object sender, System.EventArgs e)
		{
			lstExceptions.Items.Remove(lstExceptions.SelectedItem);
			// The buttons are reset only once the list is empty; otherwise they keep their current
			// state.
			if (lstExceptions.Items.Count == 0)
			{
				btnAdd.Enabled = false;
				btnEdit.Enabled = false;
				btnDel.Enabled = false;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Only a path this form created in new mode is deleted; a path passed in for editing
			// is left alone.
			if (!m_bEditMode && m_oCurrentPath != null)
				m_oCurrentPath.Delete();
		}

		private void txtLocation_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			errorp.SetError(this.txtLocation, "");
			// Cancel starts true so the early return keeps focus in the box; only the final else
			// releases it.
			e.Cancel = true;
			if (this.optFile.Checked || this.optFolder.Checked)
				if (this.txtLocation.Text.Trim() == string.Empty)
				{
					errorp.SetError(this.txtLocation, "The path is required.");
					return;
				}
			// CheckUNC is false whenever URL is selected, so URL mode always shows this prompt;
			// answering Yes accepts a path that does not exist.
			if (!CheckUNC() && DialogResult.Yes != MessageBox.Show("The path doesn't exist.\n\nDo you want to use it anyway?", "Oops", MessageBoxButtons.YesNo, MessageBoxIcon.Warning))
				errorp.SetError(this.txtLocation, "Sorry, the path doesn't exist.");
			else
				e.Cancel = false;
		}

		private bool CheckUNC()
		{
			string szPath = this.txtLocation.Text;
			if (szPath.Length == 0)
				return false;
			// Example: "~\src" becomes Application.StartupPath followed by "\src".
			if (szPath.StartsWith("~"))
				szPath = Application.StartupPath + szPath.Substring(1);

			return (this.optFile.Checked && new System.IO.FileInfo(szPath).Exists)
				|| (this.optFolder.Checked && new System.IO.DirectoryInfo(szPath).Exists);
		}

		private void txtUrl_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			errorp.SetError(this.txtUrl, "");
			// A URL is required only when the URL type is selected.
			if (this.optURL.Checked && this.txtUrl.Text.Trim() == string.Empty)	{
                errorp.SetError(this.txtUrl, "The path is required.");
                e.Cancel = true;
            }
		}
		
		private void FrmChooseFileType_VisibleChanged(object sender, System.EventArgs e)
		{
			OnLoad();
		}

		public CYVETO.CodeAuditor.Business.Path CurrentPath
		{
			get	{ return m_oCurrentPath;	}
			set	{
				m_oCurrentPath = value;
				// Each radio assignment fires CheckedChanged, which refreshes the field states and
				// the OK button before the text boxes are filled.
				CYVETO.CodeAuditor.Business.PathTypes iEditType = m_oCurrentPath.PathType;
				this.optFolder.Checked		= iEditType == PathTypes.Folder;
				this.optFile.Checked		= iEditType == PathTypes.File;
				this.optURL.Checked			= iEditType == PathTypes.Url;
				this.txtLocation.Text		= m_oCurrentPath.PathLocation;
				this.txtUrl.Text			= m_oCurrentPath.RootUrl;
				this.chkRecurse.Checked		= m_oCurrentPath.Recurse;
				this.txtPathException.Text	= m_oCurrentPath.PathException;
			}
		}
		public bool EditMode
		{
		
			// Write-only; it decides whether SavePath creates a new path or updates CurrentPath,
			// so set it before the user presses OK.
			set	{ m_bEditMode = value;	}
		}
	}
}
