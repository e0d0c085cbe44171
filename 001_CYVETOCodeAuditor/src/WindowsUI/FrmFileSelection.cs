/*
 * Runs the wizard step where the user picks the files, folders and URLs that the current job will
 * check, shown as a list with a checkbox on each row. One shared instance is created on first use
 * of GetFrmFileSelection and is shown and hidden as the user moves between steps. On Load and on
 * each visibility change, OnLoad rebuilds the list with DataBind only when the current job has
 * changed. Each row's Tag holds its Path, which the edit, delete and check handlers read back.
 * Next is offered only while some path is enabled, and it leads to the rule selection step.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	public class FrmFileSelection : FrmBase
	{
		private System.Windows.Forms.ListView lvPaths;
		private System.Windows.Forms.ColumnHeader lvcolPath;
		private System.Windows.Forms.ColumnHeader lvcolType;
		private System.Windows.Forms.Label lblSelected;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnRemove;
		private System.Windows.Forms.ImageList ilPaths;
		private System.Windows.Forms.ColumnHeader lvcolEnabled;
		private CYVETO.CodeAuditor.WindowsUI.FolderBrowser fb;
		private System.Windows.Forms.Button btnEdit;
		private System.Windows.Forms.ColumnHeader lvcolFilter;

		/// <summary>
		/// Shared instance, created lazily by GetFrmFileSelection and kept alive between steps.
		/// </summary>
		private static FrmFileSelection this_form;
		/// <summary>
		/// Job whose paths the list currently shows; OnLoad compares it by reference to skip
		/// rebinding when the job is unchanged.
		/// </summary>
		private Job job;

		public static FrmFileSelection GetFrmFileSelection
		{			
			get
			{
				if( this_form == null )
				{
					this_form = new FrmFileSelection();
				}
				return this_form;
			}
		}

		private void EnableEditRemoveButton()
		{
			// MultiSelect is off, so at most one row can be selected, and Edit and Delete need
			// exactly that one.
			btnEdit.Enabled = btnRemove.Enabled = lvPaths != null && lvPaths.Items.Count>0 && lvPaths.SelectedItems.Count > 0;
		}

		private FrmFileSelection()
		{
			InitializeComponent();
		}

		private System.ComponentModel.IContainer components = null;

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
			this.components = new System.ComponentModel.Container();
			this.lvPaths = new System.Windows.Forms.ListView();
			this.lvcolEnabled = new System.Windows.Forms.ColumnHeader();
			this.lvcolPath = new System.Windows.Forms.ColumnHeader();
			this.lvcolFilter = new System.Windows.Forms.ColumnHeader();
			this.lvcolType = new System.Windows.Forms.ColumnHeader();
			this.ilPaths = new System.Windows.Forms.ImageList(this.components);
			this.lblSelected = new System.Windows.Forms.Label();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.fb = new CYVETO.CodeAuditor.WindowsUI.FolderBrowser();
			this.btnEdit = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblDescription
			// 
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.TabIndex = 1;
			this.lblDescription.Text = "In this step you can select folders, individual files and URLs for checking by Co" +
				"de Auditor";
			// 
			// lblTitle
			// 
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.TabIndex = 0;
			this.lblTitle.Text = "Select Files";
			// 
			// picLogo
			// 
			this.picLogo.Location = new System.Drawing.Point(470, 8);
			this.picLogo.Name = "picLogo";
			// 
			// picBackGround
			// 
			this.picBackGround.Name = "picBackGround";
			this.picBackGround.Size = new System.Drawing.Size(552, 70);
			// 
			// lvPaths
			// 
			this.lvPaths.CheckBoxes = true;
			this.lvPaths.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																					   this.lvcolEnabled,
																					   this.lvcolPath,
																					   this.lvcolFilter,
																					   this.lvcolType});
			this.lvPaths.FullRowSelect = true;
			this.lvPaths.GridLines = true;
			this.lvPaths.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lvPaths.HideSelection = false;
			this.lvPaths.Location = new System.Drawing.Point(16, 96);
			this.lvPaths.MultiSelect = false;
			this.lvPaths.Name = "lvPaths";
			this.lvPaths.Size = new System.Drawing.Size(512, 224);
			this.lvPaths.TabIndex = 3;
			this.lvPaths.View = System.Windows.Forms.View.Details;
			this.lvPaths.DoubleClick += new System.EventHandler(this.lvPaths_DoubleClick);
			this.lvPaths.SelectedIndexChanged += new System.EventHandler(this.lvPaths_SelectedIndexChanged);
			this.lvPaths.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvPaths_ItemCheck);
			// 
			// lvcolEnabled
			// 
			this.lvcolEnabled.Text = "Enabled";
			this.lvcolEnabled.Width = 55;
			// 
			// lvcolPath
			// 
			this.lvcolPath.Text = "Path";
			this.lvcolPath.Width = 300;
			// 
			// lvcolFilter
			// 
			this.lvcolFilter.Text = "Filter";
			this.lvcolFilter.Width = 80;
			// 
			// lvcolType
			// 
			this.lvcolType.Text = "Type";
			this.lvcolType.Width = 50;
			// 
			// ilPaths
			// 
			this.ilPaths.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit;
			this.ilPaths.ImageSize = new System.Drawing.Size(16, 16);
			this.ilPaths.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// lblSelected
			// 
			this.lblSelected.Location = new System.Drawing.Point(16, 80);
			this.lblSelected.Name = "lblSelected";
			this.lblSelected.Size = new System.Drawing.Size(496, 16);
			this.lblSelected.TabIndex = 2;
			this.lblSelected.Text = "This list box contains the files you have selected. To add or delete an item, use" +
				" the buttons below";
			// 
			// btnAdd
			// 
			this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnAdd.Location = new System.Drawing.Point(288, 328);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(72, 24);
			this.btnAdd.TabIndex = 5;
			this.btnAdd.Text = "&Add";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnRemove.Location = new System.Drawing.Point(448, 328);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.Size = new System.Drawing.Size(72, 24);
			this.btnRemove.TabIndex = 6;
			this.btnRemove.Text = "&Delete";
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// fb
			// 
			this.fb.DirectoryPath = "";
			this.fb.ShowNetworkFolders = true;
			this.fb.ShowTextBox = true;
			this.fb.StartLocation = CYVETO.CodeAuditor.WindowsUI.FolderBrowser.FolderID.MyComputer;
			this.fb.ValidateUserInput = true;
			// 
			// btnEdit
			// 
			this.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnEdit.Location = new System.Drawing.Point(368, 328);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Size = new System.Drawing.Size(72, 24);
			this.btnEdit.TabIndex = 5;
			this.btnEdit.Text = "&Edit";
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// 
			// FrmFileSelection
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(546, 427);
			this.Controls.Add(this.btnEdit);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.lblSelected);
			this.Controls.Add(this.lvPaths);
			this.Name = "FrmFileSelection";
			this.Load += new System.EventHandler(this.FrmFileSelection_Load);
			this.VisibleChanged += new System.EventHandler(this.FrmFileSelection_VisibleChanged);
			this.Controls.SetChildIndex(this.lvPaths, 0);
			this.Controls.SetChildIndex(this.lblSelected, 0);
			this.Controls.SetChildIndex(this.btnAdd, 0);
			this.Controls.SetChildIndex(this.btnRemove, 0);
			this.Controls.SetChildIndex(this.btnEdit, 0);
			this.Controls.SetChildIndex(this.picBackGround, 0);
			this.Controls.SetChildIndex(this.lblTitle, 0);
			this.Controls.SetChildIndex(this.lblDescription, 0);
			this.Controls.SetChildIndex(this.picLogo, 0);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// VisibleChanged fires on both show and hide, so this runs often; the reference check
		/// makes repeated calls for the same job return without touching the list.
		/// </summary>
		private void OnLoad()
		{
			Job newJob = Job.GetCurrentJob();
			if (job == newJob)
			{
				return;
			}
			else
			{
				job = newJob;
			}
		
			DataBind();

			// Autoselect the first item, if possible.
			// This way we can set the "default" button.
			if (lvPaths.Items.Count > 0)
			{
				lvPaths.Items[0].Selected = true;
			}

			EnableEditRemoveButton();
		}

		private bool EnableDoNext
		{
			get
			{
				// Reads the Enabled flags of the job's Path objects rather than the list
				// checkboxes, and returns false for a job with no paths.
				foreach(Path p in Path.GetPathList(job))
				{
					if(p.Enabled)
						return true;
				}

				return false;
			}
		}

		private void DataBind()
		{
			// Clears and rebuilds every row, so any selection is lost and callers reselect
			// afterwards.
			Path[] paths = Path.GetPathList(job);

			lvPaths.Items.Clear();

			ListViewItem item;
			
			foreach(Path p in paths)
			{
				switch(p.PathType)
				{
					case PathTypes.File:
						// Checked is set before the item joins the list, so the ItemCheck handler
						// does not run during binding; "*" marks a recursive path, e.g. folder X
						// with Recurse shows "X*".
						item = new ListViewItem(new string[]{"",p.PathLocation+(p.Recurse?"*":""),p.PathException,("File")},0);
						item.Tag = p;
						item.Checked = p.Enabled;
						lvPaths.Items.Add(item);
						break;

					case PathTypes.Folder:
						item = new ListViewItem(new string[]{"",p.PathLocation+(p.Recurse?"*":""),p.PathException,("Folder")},1);
						item.Tag = p;
						item.Checked = p.Enabled;
						lvPaths.Items.Add(item);
						break;

					case PathTypes.Url:
						item = new ListViewItem(new string[]{"",p.RootUrl+(p.Recurse?"/*":"") + " -> " + p.PathLocation,p.PathException, ("URL")},2);
						item.Tag = p;
						item.Checked = p.Enabled;
						lvPaths.Items.Add(item);
						break;
				}

			}
			IsNextEnabled = EnableDoNext;
			EnableEditRemoveButton();
		}
		protected override void OnBack()
		{
					
			FrmJobs f = FrmJobs.GetFrmJobs;
			f.Location = this.Location;
			f.UserApplication = app;
			f.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
			f.Show();

			this.Hide();
		}

		protected override void OnNext()
		{
			// Uses the checked rows of the list, while the Next button state comes from
			// EnableDoNext.
			if (lvPaths.CheckedItems.Count>0)
			{
				FrmRuleSelection f = FrmRuleSelection.GetFrmRuleSelection;
				f.Location = this.Location;
				f.UserApplication = app;
				f.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
				f.Show();
				this.Hide();
			}
		}

		/// <summary>
		/// The dialog edits the selected Path in place, and the list is rebuilt only when it
		/// returns OK.
		/// </summary>
		private void EditItem()
		{
			if (lvPaths.SelectedItems.Count == 0)
				return;

			Path pathEntry = (Path)lvPaths.SelectedItems[0].Tag;

			FrmChooseFileType f = new FrmChooseFileType();
			f.CurrentPath = pathEntry;
			f.EditMode = true;
			f.ShowDialog(this);
			f.Dispose();

			if (f.DialogResult != DialogResult.OK) return;

			DataBind();
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			try
			{
				FrmChooseFileType f = new FrmChooseFileType();
				f.ShowDialog(this);
				f.Dispose();

				if (f.DialogResult != DialogResult.OK) return;
				DataBind();

				// After adding, the last row is selected; any error from the dialog or rebinding
				// is shown as a warning.
				if (lvPaths.Items.Count > 0)
					lvPaths.Items[lvPaths.Items.Count-1].Selected = true;
			}
			catch(Exception ex)
			{
				MessageBox.Show("The following error was encountered while trying to create a path entry:\n\n"
					+ ex.Message, "Oops",
					MessageBoxButtons.OK,
					MessageBoxIcon.Warning);
			}
		}

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			if (lvPaths.SelectedItems.Count == 0)
				return;

			Path p = (Path)lvPaths.SelectedItems[0].Tag;

			if(MessageBox.Show("Are you sure you want to remove this item?","Confirming...",
				MessageBoxButtons.YesNo,
				MessageBoxIcon.Warning)==DialogResult.No)
			{
				return;
			}

			// The index is captured before DataBind replaces the rows. If the deleted row was
			// last, the previous one is selected: with 3 rows, deleting index 2 leaves 2 rows, so
			// itemIndex becomes 1.
			int itemIndex = lvPaths.SelectedItems[0].Index;

			p.Delete();
			DataBind();
			app.TrySave();

			if (lvPaths.Items.Count > 0)
			{
				if (itemIndex >= lvPaths.Items.Count)
					itemIndex--;

				lvPaths.Items[itemIndex].Selected = true;
			}
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			if (!e.Cancel)
			{
				base.OnClosing(e);
			}
		}

		private void FrmFileSelection_VisibleChanged(object sender, System.EventArgs e)
		{
			OnLoad();			
		}

		/// <summary>
		/// ItemCheck fires before the checkbox changes, so the new state is read from NewValue.
		/// </summary>
		private void lvPaths_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
		{
			bool enable = e.NewValue == System.Windows.Forms.CheckState.Checked;

			Path p = (Path)lvPaths.Items[e.Index].Tag;
			
			// Selects the toggled row so that Edit and Delete act on it.
			if(lvPaths.SelectedIndices.Count == 0 || lvPaths.SelectedIndices[0] != e.Index)
				lvPaths.Items[e.Index].Selected = true;

			// Disabled rows are greyed only when toggled here, because DataBind sets no colour.
			lvPaths.Items[e.Index].ForeColor = enable?SystemColors.WindowText:SystemColors.ControlDark;			
			p.Enabled = enable;
			IsNextEnabled=EnableDoNext;
		}

		private void btnEdit_Click(object sender, System.EventArgs e)
		{
			EditItem();
		}

		private void lvPaths_DoubleClick(object sender, System.EventArgs e)
		{
			EditItem();
		}

		private void FrmFileSelection_Load(object sender, EventArgs e)
		{
			OnLoad();
		}

		private void lvPaths_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			EnableEditRemoveButton();
		}

	}
}
