/*
 * Shows one match of a rule inside a file, lets the user edit the replacement text and choose how
 * the session goes on, and hands the choice back through ReplaceText, ReplaceMode and
 * DialogResult. Init stores the rule, the file text and the match span, and shows about three
 * lines of context around the match in txtOccurrence. Each edit of txtReplaceString runs the
 * rule's Replace on the stored text and shows the result in txtChanges through FillTextBox. On
 * load the last chosen mode is read from Settings.xml in the program folder, and Proceed writes
 * the new choice back there.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.IO;
using CYVETO.CodeAuditor.Misc;


namespace CYVETO.CodeAuditor.Business
{
    /// <summary>
    /// DialogResult is Yes for every Proceed choice except skipping one instance, which gives No;
    /// Stop gives Abort.
    /// </summary>
    public class FrmReplacePrompt : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label lblPrompt1;
        private System.Windows.Forms.Label lblPrompt2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.TextBox txtReplaceString;
        private System.Windows.Forms.RadioButton optReplaceInstance;
        private System.Windows.Forms.RadioButton optSkip;
        private System.Windows.Forms.RadioButton optReplaceAll;
        private System.Windows.Forms.ComboBox cboReplaceAll;
        private System.Windows.Forms.ComboBox cboSkip;
        private System.Windows.Forms.Button btnStop;
        private System.Windows.Forms.Label lblFilename;
        private System.Windows.Forms.Button btnOpen;
        private System.ComponentModel.Container components = null;

        private Rule m_rRule;
        private string m_sFileContents;
        private string m_sFilename;
        /// <summary>
        /// Start of the match in m_sFileContents, with the constructor's offset already added; the
        /// preview also uses it as the replacement start.
        /// </summary>
        private int m_iMatchIndex;
        private int m_iMatchLength;
        /// <summary>
        /// Set only in btnOk_Click; with plain Replace checked it keeps its earlier value.
        /// </summary>
        private SessionReplaceModes m_srmModes;
        /// <summary>
        /// Selection bounds of the match inside txtOccurrence, set only by the six-argument Init.
        /// </summary>
        private int iStartReplacedText;
        private int iEndReplacedText;
        private TextBox txtChanges;
        private TextBox txtOccurrence;
        private Match m_match;

        public FrmReplacePrompt(Rule rule, string sFileContents, Match match, int iReplaceOffset,
                                string sFilename, int iLinebreakNo)
        {
            InitializeComponent();
            m_match = match;
            // The span starts iReplaceOffset characters after match.Index, and every later
            // position uses this shifted value.
            Init(rule, sFileContents, match.Index + iReplaceOffset, match.Length, sFilename);
        }

        public void Init(Rule rule, string sFileContents, int iMatchIndex, int iMatchLength,
                          string sFilename)
        {
            m_rRule = rule;
            m_sFileContents = sFileContents;
            m_iMatchIndex = iMatchIndex;
            m_iMatchLength = iMatchLength;

            lblPrompt1.Text = "Found pattern '" + rule.SearchString + "' in rule '" + rule.RuleName + "'";

            lblFilename.Text = "File '" + sFilename + "'";
            m_sFilename = sFilename;


            int iStart = m_iMatchIndex;
            int iEnd = m_iMatchIndex + m_iMatchLength;

            FillTextBox(sFileContents, txtOccurrence, iStart, iEnd);

            // The fields must already be set here: assigning different text raises TextChanged,
            // whose handler reads them to build the first preview.
            txtReplaceString.Text = rule.ReplaceString;
            txtReplaceString.Focus();
        }

        public void Init(Rule rule, string sFileContents, int iMatchIndex, int iMatchLength, string sFilename, int iLinebreakNo)
        {
            m_rRule = rule;
            m_sFileContents = sFileContents;
            m_iMatchIndex = iMatchIndex;
            m_iMatchLength = iMatchLength;

            lblPrompt1.Text = "Found pattern '" + rule.SearchString + "' in rule '" + rule.RuleName + "', line " + iLinebreakNo;

            lblFilename.Text = "File '" + sFilename + "'";
            m_sFilename = sFilename;

            int iStart = m_iMatchIndex;
            // Unlike the other Init, iEnd is inclusive here and points at the match's last
            // character.
            int iEnd = m_iMatchIndex + m_iMatchLength - 1;
            int i = 0;
            int iExtraLines = 0;
            bool bStartOfString = false;
            // Each of three passes moves iStart back to the previous '\n', or to 0 with
            // bStartOfString set, and counts that step in iExtraLines. It also moves iEnd forward
            // to the next '\n', or to the last character.
            while (++i <= 3)
            {
                int j = 0;
                if (iStart > 0)
                {
                    j = sFileContents.LastIndexOf('\n', iStart - 1);
                    if (j == -1) bStartOfString = true;
                    iStart = (j > -1) ? j : 0;
                    iExtraLines++;
                }
                if (iEnd < sFileContents.Length - 1)
                {
                    j = sFileContents.IndexOf('\n', iEnd + 1);
                    iEnd = (j > -1) ? j : sFileContents.Length - 1;
                }
            }

            // Steps back one so that the pre-increment loop begins at iStart itself.
            if (iStart > -1) iStart--;
            bool bNonLineBreak = false;
            // Skips leading '\n' and '\r' so the shown text starts at its first visible character.
            // Each skipped '\n' takes one from iExtraLines, and the checks on that first character
            // change the count for a preceding '\n' or for a file that starts with a line break.
            while (++iStart < sFileContents.Length)
            {
                switch (sFileContents.Substring(iStart, 1))
                {
                    case "\n":
                        iExtraLines--;
                        break;
                    case "\r":
                        break;
                    default:
                        bNonLineBreak = true;
                        if (iStart > 0 && (sFileContents.Substring(iStart - 1, 1) == "\n" || sFileContents.Substring(iStart - 1, 1) == "\n")) iExtraLines++;
                        if (bStartOfString && (sFileContents.Substring(0, 1) == "\r" || sFileContents.Substring(0, 1) == "\n")) iExtraLines--;
                        break;
                }
                if (bNonLineBreak) { break; }
            }


            // Walks back over trailing '\r' and '\n', then steps forward one, so iEnd becomes an
            // exclusive end just past the last visible character.
            while (--iEnd > 0)
            {
                if (sFileContents.Substring(iEnd, 1) != "\n" && sFileContents.Substring(iEnd, 1) != "\r")
                {
                    iEnd++;
                    break;
                }
            }

            txtOccurrence.Text = sFileContents.Substring(iStart, iEnd - iStart);

            iExtraLines--;
            // The match's offset in the shown text is its file index minus iStart, reduced further
            // by the remaining iExtraLines count.
            iStartReplacedText = m_iMatchIndex - iStart - iExtraLines;
            iEndReplacedText = iStartReplacedText + m_iMatchLength;

            txtOccurrence.Select(iStartReplacedText, iEndReplacedText - iStartReplacedText);

            txtReplaceString.Text = rule.ReplaceString;
            // Leaves no selection in the occurrence box and selects all of the replace text, so
            // typing overwrites the rule's default.
            txtOccurrence.Select(0, 0);
            txtReplaceString.SelectAll();
            txtReplaceString.Focus();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FrmReplacePrompt));
            this.lblPrompt1 = new System.Windows.Forms.Label();
            this.lblPrompt2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtReplaceString = new System.Windows.Forms.TextBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.optReplaceAll = new System.Windows.Forms.RadioButton();
            this.optReplaceInstance = new System.Windows.Forms.RadioButton();
            this.optSkip = new System.Windows.Forms.RadioButton();
            this.cboReplaceAll = new System.Windows.Forms.ComboBox();
            this.cboSkip = new System.Windows.Forms.ComboBox();
            this.btnStop = new System.Windows.Forms.Button();
            this.lblFilename = new System.Windows.Forms.Label();
            this.btnOpen = new System.Windows.Forms.Button();
            this.txtChanges = new System.Windows.Forms.TextBox();
            this.txtOccurrence = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // lblPrompt1
            // 
            this.lblPrompt1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right);
            this.lblPrompt1.Location = new System.Drawing.Point(8, 40);
            this.lblPrompt1.Name = "lblPrompt1";
            this.lblPrompt1.Size = new System.Drawing.Size(512, 16);
            this.lblPrompt1.TabIndex = 0;
            this.lblPrompt1.Text = "Found pattern \'pattern\' in rule \'rule\', line \'xx\'";
            // 
            // lblPrompt2
            // 
            this.lblPrompt2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPrompt2.Location = new System.Drawing.Point(8, 232);
            this.lblPrompt2.Name = "lblPrompt2";
            this.lblPrompt2.Size = new System.Drawing.Size(512, 16);
            this.lblPrompt2.TabIndex = 4;
            this.lblPrompt2.Text = "Your changes will appear as follows:";
            // 
            // label3
            // 
            this.label3.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right);
            this.label3.Location = new System.Drawing.Point(8, 136);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(512, 16);
            this.label3.TabIndex = 2;
            this.label3.Text = "Hilighted text will be replaced with:";
            // 
            // txtReplaceString
            // 
            this.txtReplaceString.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.txtReplaceString.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtReplaceString.HideSelection = false;
            this.txtReplaceString.Location = new System.Drawing.Point(16, 152);
            this.txtReplaceString.Multiline = true;
            this.txtReplaceString.Name = "txtReplaceString";
            this.txtReplaceString.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtReplaceString.Size = new System.Drawing.Size(502, 72);
            this.txtReplaceString.TabIndex = 0;
            this.txtReplaceString.Text = "replacestring";
            this.txtReplaceString.WordWrap = false;
            this.txtReplaceString.TextChanged += new System.EventHandler(this.txtReplaceString_TextChanged);
            // 
            // btnOk
            // 
            this.btnOk.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOk.Location = new System.Drawing.Point(344, 370);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(80, 24);
            this.btnOk.TabIndex = 15;
            this.btnOk.Text = "&Proceed";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // optReplaceAll
            // 
            this.optReplaceAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.optReplaceAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.optReplaceAll.Location = new System.Drawing.Point(24, 354);
            this.optReplaceAll.Name = "optReplaceAll";
            this.optReplaceAll.Size = new System.Drawing.Size(80, 16);
            this.optReplaceAll.TabIndex = 8;
            this.optReplaceAll.Text = "Replace All";
            this.optReplaceAll.CheckedChanged += new System.EventHandler(this.optReplaceInstance_CheckedChanged);
            // 
            // optReplaceInstance
            // 
            this.optReplaceInstance.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.optReplaceInstance.Checked = true;
            this.optReplaceInstance.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.optReplaceInstance.Location = new System.Drawing.Point(24, 330);
            this.optReplaceInstance.Name = "optReplaceInstance";
            this.optReplaceInstance.Size = new System.Drawing.Size(72, 16);
            this.optReplaceInstance.TabIndex = 7;
            this.optReplaceInstance.TabStop = true;
            this.optReplaceInstance.Text = "Replace";
            this.optReplaceInstance.CheckedChanged += new System.EventHandler(this.optReplaceInstance_CheckedChanged);
            // 
            // optSkip
            // 
            this.optSkip.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.optSkip.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.optSkip.Location = new System.Drawing.Point(24, 378);
            this.optSkip.Name = "optSkip";
            this.optSkip.Size = new System.Drawing.Size(48, 16);
            this.optSkip.TabIndex = 11;
            this.optSkip.Text = "Skip";
            this.optSkip.CheckedChanged += new System.EventHandler(this.optReplaceInstance_CheckedChanged);
            // 
            // cboReplaceAll
            // 
            this.cboReplaceAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.cboReplaceAll.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboReplaceAll.Enabled = false;
            this.cboReplaceAll.Items.AddRange(new object[] {
                                                               "In this file",
                                                               "In this rule",
                                                               "All files, all rules"});
            this.cboReplaceAll.Location = new System.Drawing.Point(104, 354);
            this.cboReplaceAll.Name = "cboReplaceAll";
            this.cboReplaceAll.Size = new System.Drawing.Size(128, 21);
            this.cboReplaceAll.TabIndex = 17;
            // 
            // cboSkip
            // 
            this.cboSkip.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.cboSkip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSkip.Enabled = false;
            this.cboSkip.Items.AddRange(new object[] {
                                                         "This instance",
                                                         "This file",
                                                         "This rule"});
            this.cboSkip.Location = new System.Drawing.Point(104, 378);
            this.cboSkip.Name = "cboSkip";
            this.cboSkip.Size = new System.Drawing.Size(128, 21);
            this.cboSkip.TabIndex = 18;
            // 
            // btnStop
            // 
            this.btnStop.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnStop.Location = new System.Drawing.Point(432, 370);
            this.btnStop.Name = "btnStop";
            this.btnStop.Size = new System.Drawing.Size(80, 24);
            this.btnStop.TabIndex = 19;
            this.btnStop.Text = "&Stop Process";
            this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
            // 
            // lblFilename
            // 
            this.lblFilename.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right);
            this.lblFilename.Location = new System.Drawing.Point(8, 8);
            this.lblFilename.Name = "lblFilename";
            this.lblFilename.Size = new System.Drawing.Size(504, 24);
            this.lblFilename.TabIndex = 20;
            this.lblFilename.Text = "File \'filename\'";
            // 
            // btnOpen
            // 
            this.btnOpen.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.btnOpen.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOpen.Location = new System.Drawing.Point(440, 8);
            this.btnOpen.Name = "btnOpen";
            this.btnOpen.TabIndex = 21;
            this.btnOpen.Text = "&Open";
            this.btnOpen.Click += new System.EventHandler(this.btnOpen_Click);
            // 
            // txtChanges
            // 
            this.txtChanges.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.txtChanges.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtChanges.HideSelection = false;
            this.txtChanges.Location = new System.Drawing.Point(16, 248);
            this.txtChanges.Multiline = true;
            this.txtChanges.Name = "txtChanges";
            this.txtChanges.ReadOnly = true;
            this.txtChanges.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtChanges.Size = new System.Drawing.Size(502, 72);
            this.txtChanges.TabIndex = 22;
            this.txtChanges.Text = "replacestring";
            this.txtChanges.WordWrap = false;
            // 
            // txtOccurrence
            // 
            this.txtOccurrence.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.txtOccurrence.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.txtOccurrence.HideSelection = false;
            this.txtOccurrence.Location = new System.Drawing.Point(16, 56);
            this.txtOccurrence.Multiline = true;
            this.txtOccurrence.Name = "txtOccurrence";
            this.txtOccurrence.ReadOnly = true;
            this.txtOccurrence.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtOccurrence.Size = new System.Drawing.Size(502, 72);
            this.txtOccurrence.TabIndex = 23;
            this.txtOccurrence.Text = "replacestring";
            this.txtOccurrence.WordWrap = false;
            // 
            // FrmReplacePrompt
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(528, 413);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.txtOccurrence,
                                                                          this.txtChanges,
                                                                          this.btnOpen,
                                                                          this.lblFilename,
                                                                          this.btnStop,
                                                                          this.cboSkip,
                                                                          this.cboReplaceAll,
                                                                          this.optSkip,
                                                                          this.btnOk,
                                                                          this.optReplaceInstance,
                                                                          this.label3,
                                                                          this.lblPrompt2,
                                                                          this.lblPrompt1,
                                                                          this.txtReplaceString,
                                                                          this.optReplaceAll});
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1024, 800);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(536, 440);
            this.Name = "FrmReplacePrompt";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Replacement Prompt";
            this.Load += new System.EventHandler(this.FrmReplacePrompt_Load);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Shows text from up to three line breaks before iStartPos to up to three after iEndPos,
        /// then highlights the range from iStartPos up to iEndPos. The start lands on a '\n', which
        /// is kept, or on 0. The end lands on a '\n', which Substring cuts off, or on text.Length.
        /// For "a\nb\nMATCH\nc" with the match at 4..9, iStart goes 3, 1, 0 and iEnd goes to 11, so
        /// the selection starts at 4 with length 5.
        /// </summary>
        private void FillTextBox(string text, TextBox textBox, int iStartPos, int iEndPos)
        {
            int iStart = iStartPos;
            int iEnd = iEndPos;
            for (int i = 0; i < 3; i++)
            {
                int j = 0;
                if (iStart > 0)
                {
                    j = text.LastIndexOf('\n', iStart - 1);
                    iStart = (j > -1) ? j : 0;
                }
                if (iEnd < text.Length - 1)
                {
                    j = text.IndexOf('\n', iEnd + 1);
                    iEnd = (j > -1) ? j : text.Length;
                }
            }

            textBox.Text = text.Substring(iStart, iEnd - iStart);

            textBox.SelectionStart = iStartPos - iStart;
            textBox.SelectionLength = iEndPos - iStartPos;

        }

        private void txtReplaceString_TextChanged(object sender, System.EventArgs e)
        {
            string s = "";
            try
            {
                // Example: when a 5-character match is replaced by 3 characters, s is 2 shorter,
                // so the highlight below ends at m_iMatchIndex + 3.
                s = m_rRule.Replace(m_sFileContents, txtReplaceString.Text, 1, m_iMatchIndex);
            }
            catch
            {
                // On any exception the preview keeps its last content.
                return;
            }

            // The highlight covers the replacement: the match's length changed by as much as the
            // text did.
            FillTextBox(s, txtChanges, m_iMatchIndex, m_iMatchIndex + m_iMatchLength + s.Length - m_sFileContents.Length);
        }

        private void btnOk_Click(object sender, System.EventArgs e)
        {
            // The settings file sits in the program's folder.
            string sExecPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml");
            XMLSettings seSettings = new XMLSettings(sExecPath);

            // Yes is the default result; only skipping a single instance changes it to No.
            DialogResult = DialogResult.Yes;

            // The combo index picks the scope. For Replace All, 0, 1 and 2 give file, rule and all
            // files; for Skip they give instance, file and rule. With plain Replace checked no
            // branch matches.
            if (optReplaceAll.Checked && cboReplaceAll.SelectedIndex == 0)
                m_srmModes = SessionReplaceModes.ButcherFile;
            else if (optReplaceAll.Checked && cboReplaceAll.SelectedIndex == 1)
                m_srmModes = SessionReplaceModes.ButcherRule;
            else if (optReplaceAll.Checked && cboReplaceAll.SelectedIndex == 2)
                m_srmModes = SessionReplaceModes.ButcherAllFiles;
            else if (optSkip.Checked && cboSkip.SelectedIndex == 0)
            {
                m_srmModes = SessionReplaceModes.SkipInstance;
                DialogResult = DialogResult.No;
            }
            else if (optSkip.Checked && cboSkip.SelectedIndex == 1)
                m_srmModes = SessionReplaceModes.SkipFile;
            else if (optSkip.Checked && cboSkip.SelectedIndex == 2)
                m_srmModes = SessionReplaceModes.SkipRule;

            // The enum name is stored as text, and FrmReplacePrompt_Load matches that text on the
            // next run.
            seSettings.WriteAttribute("LastReplaceMode", m_srmModes.ToString());

            Close();
        }

        private void FrmReplacePrompt_Load(object sender, System.EventArgs e)
        {
            // Index 0 is the default scope for both lists; the switch below changes it only for
            // the remembered mode.
            cboReplaceAll.SelectedIndex = 0;
            cboSkip.SelectedIndex = 0;

            string sExecPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml");
            XMLSettings seSettings = new XMLSettings(sExecPath);

            // A missing or unknown value falls back to plain Replace. Setting Checked raises
            // CheckedChanged, which enables the matching list.
            switch (seSettings.ReadAttribute("LastReplaceMode"))
            {
                case "SkipInstance":
                    optSkip.Checked = true;
                    break;
                case "ButcherFile":
                    optReplaceAll.Checked = true;
                    break;
                case "ButcherRule":
                    optReplaceAll.Checked = true;
                    cboReplaceAll.SelectedIndex = 1;
                    break;
                case "ButcherAllFiles":
                    optReplaceAll.Checked = true;
                    cboReplaceAll.SelectedIndex = 2;
                    break;
                case "SkipFile":
                    optSkip.Checked = true;
                    cboSkip.SelectedIndex = 1;
                    break;
                case "SkipRule":
                    optSkip.Checked = true;
                    cboSkip.SelectedIndex = 2;
                    break;
                default:
                    optReplaceInstance.Checked = true;
                    break;
            }

        }

        /// <summary>
        /// Shared by all three option buttons: each list is enabled only while its own option is
        /// checked.
        /// </summary>
        private void optReplaceInstance_CheckedChanged(object sender, System.EventArgs e)
        {
            cboReplaceAll.Enabled = optReplaceAll.Checked;
            cboSkip.Enabled = optSkip.Checked;
        }

        public string ReplaceText
        {
            get
            {
                return txtReplaceString.Text;
            }
        }

        public SessionReplaceModes ReplaceMode
        {
            get
            {
                return m_srmModes;
            }
        }



        private void btnStop_Click(object sender, System.EventArgs e)
        {
            // On a form shown with ShowDialog, setting DialogResult closes it, so no Close call is
            // needed.
            DialogResult = DialogResult.Abort;
        }

        private void btnOpen_Click(object sender, System.EventArgs e)
        {

            System.Diagnostics.ProcessStartInfo psInfo = new System.Diagnostics.ProcessStartInfo();
            // Opens the file named in Init in another program, while this dialog stays open.
            psInfo.FileName = m_sFilename;
            try
            {  
                // The "edit" verb is tried first. If Process.Start throws, the desktop opens the
                // file, and a second failure propagates.
                psInfo.Verb = "edit";
                System.Diagnostics.Process.Start( psInfo );
            }
            catch
            {
                System.Diagnostics.Process.Start("xdg-open", "\"" + m_sFilename + "\"");
            }
        }

    }
}
