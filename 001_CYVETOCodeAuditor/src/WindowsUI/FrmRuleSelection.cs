/*
 * Lets the user edit the rules of the current job as one step of a wizard, then move back to file
 * selection or on to the scheduler. The form appears or becomes visible, which runs OnLoad. OnLoad
 * calls DataBind whenever the current job has changed. DataBind fetches the job's rules into
 * jobRules and binds the rule list, the editors on the four tabs and the exceptions grid to that
 * one array. The BindingContext position of jobRules therefore decides which rule every editor
 * shows. Add and delete handlers change the rules or exceptions, saving deletions through
 * app.TrySave, and then rebind. Next stays enabled only while at least one rule is enabled.
 */
namespace CYVETO.CodeAuditor.WindowsUI
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using CYVETO.CodeAuditor.Business;

	/// <summary>
	/// Summary description for FrmRuleSelection
	/// </summary>
	public class FrmRuleSelection : FrmBase
	{
		private System.Drawing.Rectangle rectListItemSize = Rectangle.Empty;
		private System.Drawing.Bitmap bmpFileContents = null;
		private System.Drawing.Bitmap bmpFileName = null;
		private System.Drawing.Bitmap bmpValidateHtml = null;
		private System.Windows.Forms.Label lblRuleName;
		private System.Windows.Forms.TextBox txtSearchString;
		private System.Windows.Forms.Label lblFileFilter;
		private System.Windows.Forms.ComboBox cmbCheckWhat;
		private System.Windows.Forms.ListBox lstRules;
		private System.Windows.Forms.TextBox txtRuleName;
		private System.Windows.Forms.Button btnAddException;
		private System.Windows.Forms.Button btnDelException;
		private System.Windows.Forms.Button btnAddRule;
		private System.Windows.Forms.Button btnDelRule;
		private System.Windows.Forms.CheckBox chkEnabled;
		private System.Windows.Forms.Button button1;
		private System.Windows.Forms.Button button2;
		private System.Windows.Forms.Button button3;
		private System.Windows.Forms.Label lblSearchString;
		private System.Windows.Forms.ToolTip ttTips;
		private System.Windows.Forms.ComboBox cmbFileFilter;
		private System.Windows.Forms.Label lblReplaceString;
		private System.Windows.Forms.TextBox txtReplaceString;
		private System.Windows.Forms.CheckBox chkShouldReplace;
		private System.Windows.Forms.Label lblReplaceMode;
		private System.Windows.Forms.ComboBox cboReplaceMode;
		private System.Windows.Forms.Button btnEditSearchString;
		private System.Windows.Forms.Button btnEditReplaceString;
		private System.Windows.Forms.ComboBox cmdShouldExist;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label lblRulesCount;
		private System.Windows.Forms.Button btnFileNameTip;
		private System.Windows.Forms.TabPage tabPage3;
		private System.Windows.Forms.Panel panelReplace;
		private System.Windows.Forms.TabPage tabPage4;
		private System.Windows.Forms.TextBox txtNotes;
		private System.Windows.Forms.Label lblNotes;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Button btnEditException;
		private System.Windows.Forms.DataGrid lstExceptions;
		private System.Windows.Forms.DataGridTableStyle dataGridTableStyle1;
		private System.Windows.Forms.DataGridTextBoxColumn dataGridTextBoxColumn1;
		private System.Windows.Forms.DataGridBoolColumn dataGridBoolColumn2;
		private System.Windows.Forms.DataGridBoolColumn dataGridBoolColumn1;
		private System.Windows.Forms.ErrorProvider errorp;
		/// <summary>
		/// The single instance, created on first use of GetFrmRuleSelection and reused each time
		/// the wizard comes back to this step.
		/// </summary>
		private static FrmRuleSelection this_form;
		public static FrmRuleSelection GetFrmRuleSelection
		{
			get
			{
				if (this_form == null)
					this_form = new FrmRuleSelection();

				return this_form;
			}
		}

		/// <summary>
		/// Rebuilt by every DataBind, so all bindings must be remade against the new array; its
		/// BindingContext position is the rule being edited.
		/// </summary>
		private CYVETO.CodeAuditor.Business.JobRule[] jobRules;
		/// <summary>
		/// The job last bound; OnLoad compares it with the current job so that showing the form
		/// again keeps the selection and any edits in place.
		/// </summary>
		private Job job;

		/// <summary>
		/// Private, so the form is only reached through GetFrmRuleSelection.
		/// </summary>
		private FrmRuleSelection()
		{
			InitializeComponent();
			lblTitle.Text = "Select Rules";
			lblDescription.Text = "Add the rules this job checks its files against, and set what each rule looks for and where.";
			// The list draws each rule with the image of what it checks.
			bmpFileContents = (Bitmap) button1.Image;
			bmpFileName = (Bitmap) button2.Image;
			bmpValidateHtml = (Bitmap) button3.Image;
		}

		/// <summary>
		/// Mono's TabControl gives its pages their new size as soon as it is scaled, so a page would
		/// stretch its anchored controls before they are scaled too; the pages lay out once all is
		/// scaled.
		/// </summary>
		protected override void ScaleCore(float dx, float dy)
		{
			foreach (TabPage page in tabControl1.TabPages)
				page.SuspendLayout();
			base.ScaleCore(dx, dy);
			foreach (TabPage page in tabControl1.TabPages)
				page.ResumeLayout();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FrmRuleSelection));
			this.lblRuleName = new System.Windows.Forms.Label();
			this.txtRuleName = new System.Windows.Forms.TextBox();
			this.lblSearchString = new System.Windows.Forms.Label();
			this.txtSearchString = new System.Windows.Forms.TextBox();
			this.lblFileFilter = new System.Windows.Forms.Label();
			this.cmbCheckWhat = new System.Windows.Forms.ComboBox();
			this.lblRulesCount = new System.Windows.Forms.Label();
			this.btnAddRule = new System.Windows.Forms.Button();
			this.btnDelRule = new System.Windows.Forms.Button();
			this.lstRules = new System.Windows.Forms.ListBox();
			this.btnAddException = new System.Windows.Forms.Button();
			this.btnDelException = new System.Windows.Forms.Button();
			this.btnEditException = new System.Windows.Forms.Button();
			this.chkEnabled = new System.Windows.Forms.CheckBox();
			this.button1 = new System.Windows.Forms.Button();
			this.button2 = new System.Windows.Forms.Button();
			this.button3 = new System.Windows.Forms.Button();
			this.ttTips = new System.Windows.Forms.ToolTip(this.components);
			this.lblReplaceString = new System.Windows.Forms.Label();
			this.txtReplaceString = new System.Windows.Forms.TextBox();
			this.chkShouldReplace = new System.Windows.Forms.CheckBox();
			this.lblReplaceMode = new System.Windows.Forms.Label();
			this.cboReplaceMode = new System.Windows.Forms.ComboBox();
			this.cmbFileFilter = new System.Windows.Forms.ComboBox();
			this.btnEditSearchString = new System.Windows.Forms.Button();
			this.btnEditReplaceString = new System.Windows.Forms.Button();
			this.cmdShouldExist = new System.Windows.Forms.ComboBox();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.btnFileNameTip = new System.Windows.Forms.Button();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.panelReplace = new System.Windows.Forms.Panel();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.lstExceptions = new System.Windows.Forms.DataGrid();
			this.dataGridTableStyle1 = new System.Windows.Forms.DataGridTableStyle();
			this.dataGridTextBoxColumn1 = new System.Windows.Forms.DataGridTextBoxColumn();
			this.dataGridBoolColumn1 = new System.Windows.Forms.DataGridBoolColumn();
			this.dataGridBoolColumn2 = new System.Windows.Forms.DataGridBoolColumn();
			this.label2 = new System.Windows.Forms.Label();
			this.tabPage4 = new System.Windows.Forms.TabPage();
			this.txtNotes = new System.Windows.Forms.TextBox();
			this.lblNotes = new System.Windows.Forms.Label();
			this.errorp = new System.Windows.Forms.ErrorProvider();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.panelReplace.SuspendLayout();
			this.tabPage3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.lstExceptions)).BeginInit();
			this.tabPage4.SuspendLayout();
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
			// lblRuleName
			// 
			this.lblRuleName.Location = new System.Drawing.Point(8, 32);
			this.lblRuleName.Name = "lblRuleName";
			this.lblRuleName.Size = new System.Drawing.Size(72, 16);
			this.lblRuleName.TabIndex = 1;
			this.lblRuleName.Text = "Rule Name:";
			// 
			// txtRuleName
			// 
			this.txtRuleName.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.txtRuleName.Location = new System.Drawing.Point(80, 32);
			this.txtRuleName.MaxLength = 50;
			this.txtRuleName.Name = "txtRuleName";
			this.txtRuleName.Size = new System.Drawing.Size(256, 20);
			this.txtRuleName.TabIndex = 2;
			this.txtRuleName.Text = "";
			// 
			// lblSearchString
			// 
			this.lblSearchString.Location = new System.Drawing.Point(8, 80);
			this.lblSearchString.Name = "lblSearchString";
			this.lblSearchString.Size = new System.Drawing.Size(72, 16);
			this.lblSearchString.TabIndex = 6;
			this.lblSearchString.Text = "Search for:";
			// 
			// txtSearchString
			// 
			this.txtSearchString.AcceptsReturn = true;
			this.txtSearchString.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.txtSearchString.Location = new System.Drawing.Point(80, 80);
			this.txtSearchString.Multiline = true;
			this.txtSearchString.Name = "txtSearchString";
			this.txtSearchString.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtSearchString.Size = new System.Drawing.Size(256, 88);
			this.txtSearchString.TabIndex = 7;
			this.txtSearchString.Text = "";
			this.txtSearchString.Validating += new System.ComponentModel.CancelEventHandler(this.txtSearchString_Validating);
			// 
			// lblFileFilter
			// 
			this.lblFileFilter.Location = new System.Drawing.Point(8, 56);
			this.lblFileFilter.Name = "lblFileFilter";
			this.lblFileFilter.Size = new System.Drawing.Size(56, 16);
			this.lblFileFilter.TabIndex = 3;
			this.lblFileFilter.Text = "Search in:";
			// 
			// cmbCheckWhat
			// 
			this.cmbCheckWhat.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.cmbCheckWhat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbCheckWhat.Items.AddRange(new object[] {
																												"In File Contents",
																												"In Path and File Name",
																												"Do Validate HTML"});
			this.cmbCheckWhat.Location = new System.Drawing.Point(192, 168);
			this.cmbCheckWhat.Name = "cmbCheckWhat";
			this.cmbCheckWhat.Size = new System.Drawing.Size(144, 21);
			this.cmbCheckWhat.TabIndex = 10;
			this.cmbCheckWhat.SelectedIndexChanged += new System.EventHandler(this.cmbCheckWhat_SelectedIndexChanged);
			// 
			// lblRulesCount
			// 
			this.lblRulesCount.Location = new System.Drawing.Point(8, 80);
			this.lblRulesCount.Name = "lblRulesCount";
			this.lblRulesCount.Size = new System.Drawing.Size(160, 16);
			this.lblRulesCount.TabIndex = 0;
			this.lblRulesCount.Text = "Rules";
			// 
			// btnAddRule
			// 
			this.btnAddRule.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnAddRule.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnAddRule.Location = new System.Drawing.Point(6, 336);
			this.btnAddRule.Name = "btnAddRule";
			this.btnAddRule.TabIndex = 2;
			this.btnAddRule.Text = "Add";
			this.btnAddRule.Click += new System.EventHandler(this.btnAddRule_Click);
			// 
			// btnDelRule
			// 
			this.btnDelRule.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.btnDelRule.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnDelRule.Location = new System.Drawing.Point(81, 336);
			this.btnDelRule.Name = "btnDelRule";
			this.btnDelRule.Size = new System.Drawing.Size(72, 23);
			this.btnDelRule.TabIndex = 3;
			this.btnDelRule.Text = "Delete";
			this.btnDelRule.Click += new System.EventHandler(this.btnDelRule_Click);
			// 
			// lstRules
			// 
			this.lstRules.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left));
			this.lstRules.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.lstRules.HorizontalScrollbar = true;
			this.lstRules.ItemHeight = 18;
			this.lstRules.Location = new System.Drawing.Point(8, 96);
			this.lstRules.Name = "lstRules";
			this.lstRules.Size = new System.Drawing.Size(144, 238);
			this.lstRules.TabIndex = 1;
			this.lstRules.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.ListBox_DrawItem);
			// 
			// btnAddException
			// 
			this.btnAddException.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.btnAddException.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnAddException.Location = new System.Drawing.Point(288, 24);
			this.btnAddException.Name = "btnAddException";
			this.btnAddException.Size = new System.Drawing.Size(72, 24);
			this.btnAddException.TabIndex = 2;
			this.btnAddException.Text = "Add";
			this.btnAddException.Click += new System.EventHandler(this.btnAddException_Click);
			// 
			// btnDelException
			// 
			this.btnDelException.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.btnDelException.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnDelException.Location = new System.Drawing.Point(288, 88);
			this.btnDelException.Name = "btnDelException";
			this.btnDelException.Size = new System.Drawing.Size(72, 24);
			this.btnDelException.TabIndex = 4;
			this.btnDelException.Text = "Delete";
			this.btnDelException.Click += new System.EventHandler(this.btnDelException_Click);
			// 
			// btnEditException
			// 
			this.btnEditException.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.btnEditException.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnEditException.Location = new System.Drawing.Point(288, 56);
			this.btnEditException.Name = "btnEditException";
			this.btnEditException.Size = new System.Drawing.Size(72, 24);
			this.btnEditException.TabIndex = 3;
			this.btnEditException.Text = "Edit";
			this.btnEditException.Click += new System.EventHandler(this.btnEditException_Click);
			// 
			// chkEnabled
			// 
			this.chkEnabled.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chkEnabled.Location = new System.Drawing.Point(8, 8);
			this.chkEnabled.Name = "chkEnabled";
			this.chkEnabled.Size = new System.Drawing.Size(72, 16);
			this.chkEnabled.TabIndex = 0;
			this.chkEnabled.Text = "Enabled";
			this.chkEnabled.CheckedChanged += new System.EventHandler(this.chkEnabled_CheckedChanged);
			// 
			// button1
			// 
			this.button1.BackColor = System.Drawing.Color.Red;
			this.button1.Image = ((System.Drawing.Image)(resources.GetObject("button1.Image")));
			this.button1.Location = new System.Drawing.Point(40, 392);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(24, 24);
			this.button1.TabIndex = 52;
			this.button1.Visible = false;
			// 
			// button2
			// 
			this.button2.BackColor = System.Drawing.Color.Red;
			this.button2.Image = ((System.Drawing.Image)(resources.GetObject("button2.Image")));
			this.button2.Location = new System.Drawing.Point(16, 392);
			this.button2.Name = "button2";
			this.button2.Size = new System.Drawing.Size(24, 24);
			this.button2.TabIndex = 53;
			this.button2.Visible = false;
			// 
			// button3
			// 
			this.button3.BackColor = System.Drawing.Color.Red;
			this.button3.Image = ((System.Drawing.Image)(resources.GetObject("button3.Image")));
			this.button3.Location = new System.Drawing.Point(64, 392);
			this.button3.Name = "button3";
			this.button3.Size = new System.Drawing.Size(24, 24);
			this.button3.TabIndex = 53;
			this.button3.Visible = false;
			// 
			// lblReplaceString
			// 
			this.lblReplaceString.BackColor = System.Drawing.SystemColors.Control;
			this.lblReplaceString.Location = new System.Drawing.Point(8, 56);
			this.lblReplaceString.Name = "lblReplaceString";
			this.lblReplaceString.Size = new System.Drawing.Size(80, 16);
			this.lblReplaceString.TabIndex = 2;
			this.lblReplaceString.Text = "Replace With:";
			// 
			// txtReplaceString
			// 
			this.txtReplaceString.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.txtReplaceString.Location = new System.Drawing.Point(8, 72);
			this.txtReplaceString.Multiline = true;
			this.txtReplaceString.Name = "txtReplaceString";
			this.txtReplaceString.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtReplaceString.Size = new System.Drawing.Size(328, 88);
			this.txtReplaceString.TabIndex = 3;
			this.txtReplaceString.Text = "";
			// 
			// chkShouldReplace
			// 
			this.chkShouldReplace.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.chkShouldReplace.BackColor = System.Drawing.SystemColors.Control;
			this.chkShouldReplace.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chkShouldReplace.Location = new System.Drawing.Point(8, 7);
			this.chkShouldReplace.Name = "chkShouldReplace";
			this.chkShouldReplace.Size = new System.Drawing.Size(64, 17);
			this.chkShouldReplace.TabIndex = 0;
			this.chkShouldReplace.Text = "Replace";
			this.chkShouldReplace.CheckedChanged += new System.EventHandler(this.chkShouldReplace_CheckedChanged);
			// 
			// lblReplaceMode
			// 
			this.lblReplaceMode.BackColor = System.Drawing.SystemColors.Control;
			this.lblReplaceMode.Location = new System.Drawing.Point(8, 8);
			this.lblReplaceMode.Name = "lblReplaceMode";
			this.lblReplaceMode.Size = new System.Drawing.Size(96, 16);
			this.lblReplaceMode.TabIndex = 0;
			this.lblReplaceMode.Text = "Replace Method:";
			// 
			// cboReplaceMode
			// 
			this.cboReplaceMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboReplaceMode.Items.AddRange(new object[] {
																												"Interactive (recommended)",
																												"Without asking (be careful)"});
			this.cboReplaceMode.Location = new System.Drawing.Point(8, 24);
			this.cboReplaceMode.Name = "cboReplaceMode";
			this.cboReplaceMode.Size = new System.Drawing.Size(160, 21);
			this.cboReplaceMode.TabIndex = 1;
			// 
			// cmbFileFilter
			// 
			this.cmbFileFilter.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.cmbFileFilter.Items.AddRange(new object[] {
																											 "*.htm*;*.aspx;*.asp",
																											 "*.c;*.cpp;*.cxx;*.c++;*.h",
																											 "*.cs",
																											 "*.js",
																											 "*.vb;*.vbs",
																											 "*.txt",
																											 "*.xml;*.xhtml;",
																											 "*.iss",
																											 "*.css",
																											 "*.xsl",
																											 "*.sql",
																											 "*.vbproj",
																											 "*.csproj",
																											 "*.wse",
																											 "*.java",
																											 "*.jsp",
																											 "*.ini"});
			this.cmbFileFilter.Location = new System.Drawing.Point(80, 56);
			this.cmbFileFilter.Name = "cmbFileFilter";
			this.cmbFileFilter.Size = new System.Drawing.Size(256, 21);
			this.cmbFileFilter.TabIndex = 4;
			this.cmbFileFilter.Text = "*.htm*;*.aspx;*.asp*";
			// 
			// btnEditSearchString
			// 
			this.btnEditSearchString.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnEditSearchString.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnEditSearchString.Location = new System.Drawing.Point(344, 80);
			this.btnEditSearchString.Name = "btnEditSearchString";
			this.btnEditSearchString.Size = new System.Drawing.Size(22, 22);
			this.btnEditSearchString.TabIndex = 8;
			this.btnEditSearchString.Text = "...";
			this.btnEditSearchString.Click += new System.EventHandler(this.btnEditSearchString_Click);
			// 
			// btnEditReplaceString
			// 
			this.btnEditReplaceString.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnEditReplaceString.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnEditReplaceString.Location = new System.Drawing.Point(344, 72);
			this.btnEditReplaceString.Name = "btnEditReplaceString";
			this.btnEditReplaceString.Size = new System.Drawing.Size(22, 22);
			this.btnEditReplaceString.TabIndex = 4;
			this.btnEditReplaceString.Text = "...";
			this.btnEditReplaceString.Click += new System.EventHandler(this.btnEditReplaceString_Click);
			// 
			// cmdShouldExist
			// 
			this.cmdShouldExist.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.cmdShouldExist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmdShouldExist.Items.AddRange(new object[] {
																												"Should Exist",
																												"Should Not Exist"});
			this.cmdShouldExist.Location = new System.Drawing.Point(80, 168);
			this.cmdShouldExist.Name = "cmdShouldExist";
			this.cmdShouldExist.Size = new System.Drawing.Size(112, 21);
			this.cmdShouldExist.TabIndex = 9;
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Controls.Add(this.tabPage3);
			this.tabControl1.Controls.Add(this.tabPage4);
			this.tabControl1.Location = new System.Drawing.Point(160, 96);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(376, 272);
			this.tabControl1.TabIndex = 4;
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.btnFileNameTip);
			this.tabPage1.Controls.Add(this.txtRuleName);
			this.tabPage1.Controls.Add(this.cmbFileFilter);
			this.tabPage1.Controls.Add(this.lblSearchString);
			this.tabPage1.Controls.Add(this.chkEnabled);
			this.tabPage1.Controls.Add(this.txtSearchString);
			this.tabPage1.Controls.Add(this.lblRuleName);
			this.tabPage1.Controls.Add(this.lblFileFilter);
			this.tabPage1.Controls.Add(this.btnEditSearchString);
			this.tabPage1.Controls.Add(this.cmdShouldExist);
			this.tabPage1.Controls.Add(this.cmbCheckWhat);
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(368, 246);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Search";
			// 
			// btnFileNameTip
			// 
			this.btnFileNameTip.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnFileNameTip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnFileNameTip.Location = new System.Drawing.Point(344, 56);
			this.btnFileNameTip.Name = "btnFileNameTip";
			this.btnFileNameTip.Size = new System.Drawing.Size(22, 22);
			this.btnFileNameTip.TabIndex = 5;
			this.btnFileNameTip.Text = "?";
			this.btnFileNameTip.Click += new System.EventHandler(this.btnFileNameTip_Click);
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.panelReplace);
			this.tabPage2.Controls.Add(this.chkShouldReplace);
			this.tabPage2.Location = new System.Drawing.Point(4, 22);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(368, 246);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Replace";
			// 
			// panelReplace
			// 
			this.panelReplace.Controls.Add(this.lblReplaceString);
			this.panelReplace.Controls.Add(this.txtReplaceString);
			this.panelReplace.Controls.Add(this.btnEditReplaceString);
			this.panelReplace.Controls.Add(this.lblReplaceMode);
			this.panelReplace.Controls.Add(this.cboReplaceMode);
			this.panelReplace.Location = new System.Drawing.Point(0, 24);
			this.panelReplace.Name = "panelReplace";
			this.panelReplace.Size = new System.Drawing.Size(368, 176);
			this.panelReplace.TabIndex = 1;
			// 
			// tabPage3
			// 
			this.tabPage3.Controls.Add(this.lstExceptions);
			this.tabPage3.Controls.Add(this.label2);
			this.tabPage3.Controls.Add(this.btnAddException);
			this.tabPage3.Controls.Add(this.btnDelException);
			this.tabPage3.Controls.Add(this.btnEditException);
			this.tabPage3.Location = new System.Drawing.Point(4, 22);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Size = new System.Drawing.Size(368, 246);
			this.tabPage3.TabIndex = 2;
			this.tabPage3.Text = "Exceptions";
			// 
			// lstExceptions
			// 
			this.lstExceptions.CaptionVisible = false;
			this.lstExceptions.DataMember = "";
			this.lstExceptions.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.lstExceptions.Location = new System.Drawing.Point(8, 24);
			this.lstExceptions.Name = "lstExceptions";
			this.lstExceptions.Size = new System.Drawing.Size(272, 216);
			this.lstExceptions.TabIndex = 5;
			this.lstExceptions.TableStyles.AddRange(new System.Windows.Forms.DataGridTableStyle[] {
																																					 this.dataGridTableStyle1});
			this.lstExceptions.DataSourceChanged += new System.EventHandler(this.lstExceptions_DataSourceChanged);
			// 
			// dataGridTableStyle1
			// 
			this.dataGridTableStyle1.DataGrid = this.lstExceptions;
			this.dataGridTableStyle1.GridColumnStyles.AddRange(new System.Windows.Forms.DataGridColumnStyle[] {
																																					 this.dataGridTextBoxColumn1,
																																					 this.dataGridBoolColumn1,
																																					 this.dataGridBoolColumn2});
			this.dataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dataGridTableStyle1.MappingName = "RuleException[]";
			// 
			// dataGridTextBoxColumn1
			// 
			this.dataGridTextBoxColumn1.Format = "";
			this.dataGridTextBoxColumn1.FormatInfo = null;
			this.dataGridTextBoxColumn1.HeaderText = "Search String";
			this.dataGridTextBoxColumn1.MappingName = "SearchString";
			this.dataGridTextBoxColumn1.Width = 75;
			// 
			// dataGridBoolColumn1
			// 
			this.dataGridBoolColumn1.AllowNull = false;
			this.dataGridBoolColumn1.FalseValue = false;
			this.dataGridBoolColumn1.HeaderText = "Search In";
			this.dataGridBoolColumn1.MappingName = "SearchIn";
			this.dataGridBoolColumn1.NullValue = ((object)(resources.GetObject("dataGridBoolColumn1.NullValue")));
			this.dataGridBoolColumn1.TrueValue = true;
			this.dataGridBoolColumn1.Width = 75;
			// 
			// dataGridBoolColumn2
			// 
			this.dataGridBoolColumn2.AllowNull = false;
			this.dataGridBoolColumn2.FalseValue = false;
			this.dataGridBoolColumn2.HeaderText = "Should Exist";
			this.dataGridBoolColumn2.MappingName = "ShouldExist";
			this.dataGridBoolColumn2.NullValue = ((object)(resources.GetObject("dataGridBoolColumn2.NullValue")));
			this.dataGridBoolColumn2.TrueValue = true;
			this.dataGridBoolColumn2.Width = 75;
			// 
			// label2
			// 
			this.label2.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.label2.Location = new System.Drawing.Point(8, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(64, 16);
			this.label2.TabIndex = 0;
			this.label2.Text = "Exceptions:";
			// 
			// tabPage4
			// 
			this.tabPage4.Controls.Add(this.txtNotes);
			this.tabPage4.Controls.Add(this.lblNotes);
			this.tabPage4.Location = new System.Drawing.Point(4, 22);
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.Size = new System.Drawing.Size(368, 246);
			this.tabPage4.TabIndex = 3;
			this.tabPage4.Text = "Notes";
			// 
			// txtNotes
			// 
			this.txtNotes.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.txtNotes.Location = new System.Drawing.Point(8, 24);
			this.txtNotes.Multiline = true;
			this.txtNotes.Name = "txtNotes";
			this.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtNotes.Size = new System.Drawing.Size(352, 160);
			this.txtNotes.TabIndex = 1;
			this.txtNotes.Text = "";
			// 
			// lblNotes
			// 
			this.lblNotes.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.lblNotes.Location = new System.Drawing.Point(8, 8);
			this.lblNotes.Name = "lblNotes";
			this.lblNotes.Size = new System.Drawing.Size(64, 16);
			this.lblNotes.TabIndex = 0;
			this.lblNotes.Text = "Notes:";
			// 
			// errorp
			// 
			this.errorp.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
			this.errorp.ContainerControl = this;
			// 
			// FrmRuleSelection
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(544, 425);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.button2);
			this.Controls.Add(this.button1);
			this.Controls.Add(this.lstRules);
			this.Controls.Add(this.btnDelRule);
			this.Controls.Add(this.lblRulesCount);
			this.Controls.Add(this.btnAddRule);
			this.Controls.Add(this.button3);
			this.Name = "FrmRuleSelection";
			this.Load += new System.EventHandler(this.FrmRuleSelection_Load);
			this.VisibleChanged += new System.EventHandler(this.FrmRuleSelection_VisibleChanged);
			this.Controls.SetChildIndex(this.button3, 0);
			this.Controls.SetChildIndex(this.btnAddRule, 0);
			this.Controls.SetChildIndex(this.lblRulesCount, 0);
			this.Controls.SetChildIndex(this.btnDelRule, 0);
			this.Controls.SetChildIndex(this.lstRules, 0);
			this.Controls.SetChildIndex(this.button1, 0);
			this.Controls.SetChildIndex(this.button2, 0);
			this.Controls.SetChildIndex(this.tabControl1, 0);
			this.Controls.SetChildIndex(this.picBackGround, 0);
			this.Controls.SetChildIndex(this.lblTitle, 0);
			this.Controls.SetChildIndex(this.lblDescription, 0);
			this.Controls.SetChildIndex(this.picLogo, 0);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.panelReplace.ResumeLayout(false);
			this.tabPage3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.lstExceptions)).EndInit();
			this.tabPage4.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Puts the file selection form at this form's position and hands it the application. Its
		/// title becomes the job name and the product name, and it is shown before this form hides.
		/// </summary>
		protected override void OnBack()
		{
			FrmFileSelection frmFileSelection = FrmFileSelection.GetFrmFileSelection;
			frmFileSelection.Location = this.Location;
			frmFileSelection.UserApplication = app;
			frmFileSelection.Text = Job.GetCurrentJob().JobName + " - " + CodeAuditorApplication.gstrProductName;
			frmFileSelection.Show();
			this.Hide();
		}

		/// <summary>
		/// Same hand-over as OnBack, but forward to the scheduler form.
		/// </summary>
		protected override void OnNext()
		{
			FrmScheduler frmScheduler = FrmScheduler.GetFrmScheduler;
			frmScheduler.Location = this.Location;
			frmScheduler.UserApplication = app;
			frmScheduler.Text = Job.GetCurrentJob().JobName + " - " +  CodeAuditorApplication.gstrProductName;
			frmScheduler.Show();
			this.Hide();
		}

		private void DataBind()
		{
			// Fetches a fresh array on every call, so rules added or deleted since the last call
			// appear in the list.
			jobRules = JobRule.GetJobRuleList(job);
			lstRules.DataSource = jobRules;
			// With no rules the editor tabs and Next are disabled and no bindings are made, so
			// nothing binds to an empty array.
			tabControl1.Enabled = jobRules.Length > 0;
			if (jobRules.Length == 0)
			{
				EnableNext();
				return;
			}

			ChangeBinding(chkEnabled.DataBindings, "Checked", jobRules, "IsEnabled");
			ChangeBinding(txtRuleName.DataBindings, "Text", jobRules, "RuleData.RuleName");
			ChangeBinding(cmbFileFilter.DataBindings, "Text", jobRules, "RuleData.FileFilter");
			ChangeBinding(txtSearchString.DataBindings, "Text", jobRules, "RuleData.SearchString");
			ChangeBinding(cmdShouldExist.DataBindings, "SelectedIndex", jobRules, "RuleData.ShouldExist");
			// The format handler turns the rule's bool into a combo index and the parse handler
			// turns it back; see RuleDataShouldExistFormat.
			ChangeBinding(cmdShouldExist.DataBindings, "SelectedIndex", jobRules, "RuleData.ShouldExist", new ConvertEventHandler(RuleDataShouldExistFormat), new ConvertEventHandler(RuleDataShouldExistParse));
			// Only parse is given: the enum already formats to its number, and parse casts the
			// chosen index back to the enum.
			ChangeBinding(cmbCheckWhat.DataBindings, "SelectedIndex", jobRules, "RuleData.CheckWhat", null, new ConvertEventHandler(RuleDataCheckWhatParse));
			ChangeBinding(txtNotes.DataBindings, "Text", jobRules, "RuleData.Note");
			ChangeBinding(chkShouldReplace.DataBindings, "Checked", jobRules, "RuleData.ShouldReplace");
			ChangeBinding(panelReplace.DataBindings, "Enabled", jobRules, "RuleData.ShouldReplace");
			ChangeBinding(cboReplaceMode.DataBindings, "SelectedIndex", jobRules, "RuleData.ReplaceMode", null, new ConvertEventHandler(RuleDataReplaceModeParse));
			ChangeBinding(txtReplaceString.DataBindings, "Text", jobRules, "RuleData.ReplaceString");
			// The grid shows the Exceptions of whichever rule is current, and it follows the list
			// when the selection moves.
			ExceptionDataBind();

			// Needs the grid's new data source, so it runs after ExceptionDataBind.
			EnableEditRemoveExceptions();
			EnableNext();
		}

		private void ExceptionDataBind()
		{
			ChangeBinding(lstExceptions.DataBindings, "DataSource", jobRules, "RuleData.Exceptions");
		}

		private void OnLoad()
		{
			Job current = Job.GetCurrentJob();

			// Both Load and VisibleChanged call this, so hiding and reshowing the form for the
			// same job does no rebinding.
			if (this.job == current)
				return;

			this.job = current;
			DataBind();

			if (jobRules.Length > 0)
				this.BindingContext[jobRules].Position = 0;

		}

		private void ListBox_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
		{
			// Index is -1 when the list has no items to draw.
			if (e.Index == -1)
				return;

			JobRule rule = (JobRule) lstRules.Items[e.Index];

			e.DrawBackground();

			Bitmap image = null;
			switch(rule.RuleData.CheckWhat)
			{
				case RuleCheckWhat.FileContents:
					image = bmpFileContents;
					break;
				case RuleCheckWhat.FileName:
					image = bmpFileName;
					break;
				case RuleCheckWhat.ValidateHtml:
					image = bmpValidateHtml;
					break;
				default:
					// A rule whose CheckWhat matches none of the three cases stops the drawing
					// with this exception.
					throw new InvalidOperationException("CheckWhat has wrong data");
			}

			Brush brush;
			// Selected rows use highlight text. Other rows are normal text when the rule is
			// enabled, or dark grey with strikeout when it is disabled.
			if ((e.State & DrawItemState.Selected) > 0)
			{
				brush = SystemBrushes.HighlightText;
			}
			else
			{
				if (rule.IsEnabled)
				{
					brush = SystemBrushes.ControlText;
				}
				else
				{
					brush = SystemBrushes.ControlDark;
				}
			}

			FontStyle fontStyle = (rule.IsEnabled) ? FontStyle.Regular : FontStyle.Strikeout;
			// Icon in a 16x16 box at the row's left edge; the name starts at x = 18, just past it.
			e.Graphics.DrawImage(image, new Rectangle(1, e.Bounds.Y + 1, 16, 16));
			using (Font font = new Font(this.Font, fontStyle))
				e.Graphics.DrawString(rule.RuleName, font, brush, 18, e.Bounds.Y + 2);
			e.DrawFocusRectangle();

			// Widens the horizontal scroll range to the longest name seen. For example, a name
			// measuring 100.6 px gives (int)100.6 + 18 = 118, and the range only ever grows.
			SizeF drawSize = e.Graphics.MeasureString(rule.RuleName, this.Font);
			int width = (int) drawSize.Width + 18;
			if (width > this.lstRules.HorizontalExtent)
				this.lstRules.HorizontalExtent = width;
		}

		private void btnAddException_Click(object sender, System.EventArgs e)
		{
			// Current is the rule selected in the list; the dialog adds the exception to that
			// rule's data.
			JobRule rule = (JobRule) this.BindingContext[jobRules].Current;
			if (rule == null)
				return;

			FrmEditException frm = new FrmEditException(ExceptionFormUse.AddException, rule.RuleData);
			frm.ShowDialog(this);
			if (frm.DialogResult != DialogResult.OK)
				return;

			// Rebinds only on OK, so a cancelled dialog leaves the grid as it was.
			ExceptionDataBind();
		}

		private void btnEditException_Click(object sender, System.EventArgs e)
		{
			if (lstExceptions.DataSource == null)
				return;

			// Position is -1 when the grid has no current row, e.g. when the rule has no
			// exceptions.
			if (this.BindingContext[lstExceptions.DataSource].Position == -1)
				return;

			CYVETO.CodeAuditor.Business.RuleException ruleException = this.BindingContext[lstExceptions.DataSource].Current as CYVETO.CodeAuditor.Business.RuleException;
			FrmEditException frm = new FrmEditException(ExceptionFormUse.EditException, ruleException);
			frm.ShowDialog(this);
			if (frm.DialogResult != DialogResult.OK)
				return;

			ExceptionDataBind();
		}

		private void btnDelException_Click(object sender, System.EventArgs e)
		{
			if (lstExceptions.DataSource == null)
				return;

			if (this.BindingContext[lstExceptions.DataSource].Position == -1)
				return;

			//Record being Deleted
			CYVETO.CodeAuditor.Business.RuleException ruleException = this.BindingContext[lstExceptions.DataSource].Current as CYVETO.CodeAuditor.Business.RuleException;

			//Deletes Record
			ruleException.Delete();
			// The deletion is saved right away, before the grid is rebound.
			app.TrySave();

			//Updates the List
			ExceptionDataBind();

			EnableEditRemoveExceptions();
		}

		private void btnAddRule_Click(object sender, System.EventArgs e)
		{
			// The list is rebound whatever the dialog returns.
			FrmAddRule frm = new FrmAddRule(app);
			frm.ShowDialog(this);
			DataBind();

			//Select the last rule because it's what has just been added
			if (lstRules.Items.Count > 0)
				lstRules.SelectedIndex = lstRules.Items.Count-1;

			EnableNext();
		}

		private void btnDelRule_Click(object sender, System.EventArgs e)
		{
			if (jobRules == null || jobRules.Length == 0)
				return;
			
			if (MessageBox.Show("Do you want to remove this rule from the current job?",
				"Remove Rule?" , MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				return;

			CYVETO.CodeAuditor.Business.JobRule rule = (CYVETO.CodeAuditor.Business.JobRule) this.BindingContext[jobRules].Current;
			// Position is kept so the selection can stay near the deleted rule. For example,
			// deleting the third of three rules leaves oldPosition 2, which the clamp below turns
			// into 1, the new last rule.
			int oldPosition = this.BindingContext[jobRules].Position;
			rule.Delete();
			app.TrySave();

			DataBind();
			// With no rules left DataBind has already disabled the tabs, and no position can be
			// set.
			if (jobRules == null || jobRules.Length == 0)
				return;

			if (oldPosition >= jobRules.Length)
				oldPosition = jobRules.Length - 1;

			this.BindingContext[jobRules].Position = oldPosition;
		}

		private bool CheckEnabled()
		{
			// An empty array returns false, so Next stays disabled until a rule exists and is
			// enabled.
			foreach(JobRule rule in jobRules)
				if (rule.IsEnabled)
					return true;

			return false;
		}

		private void EnableNext()
		{
			IsNextEnabled = CheckEnabled();
		}

		private void cmbCheckWhat_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Moving focus out of the combo and back makes it validate, which writes the new index
			// into the rule. The refresh then redraws the list with the new icon.
			lstRules.Focus();
			cmbCheckWhat.Focus();
			lstRules.Refresh();
		}

		private void lstExceptions_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			EnableEditRemoveExceptions();
		}

		private void EnableEditRemoveExceptions()
		{
			if (lstExceptions.DataSource == null)
				return;

			// Edit and Delete are both enabled only while the grid has a current row.
			btnEditException.Enabled = btnDelException.Enabled = this.BindingContext[lstExceptions.DataSource].Position != -1;
		}

		private void btnEditSearchString_Click(object sender, System.EventArgs e)
		{
			REWizard.FrmRegularExpressionWizard frmREWizard = new REWizard.FrmRegularExpressionWizard(this.txtSearchString.Text);

			if(frmREWizard.ShowDialog() != DialogResult.OK)
				return;
			
			this.txtSearchString.Text = frmREWizard.RegEx;
			// Setting Text in code does not validate the box, so the value is written to the rule
			// explicitly.
			this.txtSearchString.DataBindings["Text"].WriteValue();
		}

		private void btnEditReplaceString_Click(object sender, System.EventArgs e)
		{
			FrmEditRegex frmRegex = new FrmEditRegex(txtReplaceString.Text);
			if (frmRegex.ShowDialog() != DialogResult.OK)
				return;

			txtReplaceString.Text = frmRegex.RegEx;
			// Written to the rule explicitly for the same reason as the search string.
			txtReplaceString.DataBindings["Text"].WriteValue();
		}

		private void FrmRuleSelection_VisibleChanged(object sender, System.EventArgs e)
		{
			OnLoad();
		}
	
		private void RefreshComponent()
		{

		}

		private void btnFileNameTip_Click(object sender, System.EventArgs e)
		{
			MessageBox.Show("You can seperate different file names with semi-colon (;) or commas (,).", "Tip - " + Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		private void chkEnabled_CheckedChanged(object sender, System.EventArgs e)
		{
			// Validate commits the check to the rule first, so EnableNext counts the new IsEnabled
			// value.
			this.Validate();
			EnableNext();
		}

		private void FrmRuleSelection_Load(object sender, System.EventArgs e)
		{
			OnLoad();
		}

		private void RuleDataShouldExistFormat(object sender, System.Windows.Forms.ConvertEventArgs e)
		{
			// should exist = false invert it to comply with the combo box indexes
			e.Value = (((bool) e.Value) == false) ? 1 : 0;
		}

		private void RuleDataShouldExistParse(object sender, System.Windows.Forms.ConvertEventArgs e)
		{
			// revert the effect of RuleDataShouldExistFormat
			e.Value = (((int) e.Value) != 0) ? false : true;
		}

		private void RuleDataCheckWhatParse(object sender, System.Windows.Forms.ConvertEventArgs e)
		{
			// Index 0, 1 or 2 becomes the enum value of the same number, so the combo items must
			// stay in the enum's order.
			e.Value = (RuleCheckWhat) e.Value;
		}

		private void RuleDataReplaceModeParse(object sender, System.Windows.Forms.ConvertEventArgs e)
		{
			e.Value = (ReplaceModes) e.Value;
		}

		private void chkShouldReplace_CheckedChanged(object sender, System.EventArgs e)
		{
			// Commits the check at once, so the panel bound to the same ShouldReplace value
			// enables or disables straight away.
			this.Validate();
		}
	
		private void lstExceptions_DataSourceChanged(object sender, System.EventArgs e)
		{
			EnableEditRemoveExceptions();
		}

		private void txtSearchString_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Clears the previous error first, so a now-valid pattern shows no error.
			errorp.SetError(txtSearchString, "");

			//Validating that the Regular Expression field wasn't blank
			if (txtSearchString.Text.Length == 0)
			{
				e.Cancel = true;
				errorp.SetError(txtSearchString, "The regular expression pattern cannot be empty.");
			}
			else
			{
				try
				{
					// The Regex constructor throws ArgumentException for a pattern it cannot
					// parse; the instance itself is not used.
					System.Text.RegularExpressions.Regex rg = new System.Text.RegularExpressions.Regex(this.txtSearchString.Text);

				}
				catch(System.ArgumentException)
				{
					// Answering Yes keeps focus in the box with the error shown. Answering No lets
					// focus leave, and the pattern stays as typed.
					if (MessageBox.Show(
						string.Format("The regular expression pattern is invalid.{0}{1}{0}{0}Do you want to correct it?", Environment.NewLine, this.txtSearchString.Text),
						"Oops",
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Warning) == DialogResult.Yes)
					{
						errorp.SetError(txtSearchString, "The regular expression pattern is invalid.");
						e.Cancel = true;
						return;
					}
				}
			}
		}
	}
}
