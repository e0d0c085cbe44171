using System;
using System.Text.RegularExpressions;
using System.IO;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Misc;

namespace CYVETO.CodeAuditor.Business
{
    /// <summary>
    /// When a particular matched occurence has been encountered, the engine will prompt the user with a dialog
    /// so the user can tell the application what action to take. This session based replace option is handy
    /// when a user needs to replace the matched occurences by different actions when it's encountered. Right
    /// now, this option will persist only throughout the session.
    /// </summary>
    public enum SessionReplaceModes
    {
        /// <summary>
        /// Dialog exists to ask user what to do.
        /// </summary>
        Normal,
        /// <summary>
        /// This action skips the file and move it to the next matched file.
        /// </summary>
        SkipFile,
        /// <summary>
        /// This action skips the current rule and move it to the next matched rule.
        /// </summary>
        SkipRule,
        /// <summary>
        /// This action skips the current instance in a file and move it to the next matched instance.
        /// </summary>
        SkipInstance,
        /// <summary>
        /// This action replaces any instances in the current file without prompting dialog.
        /// </summary>
        ButcherFile,
        /// <summary>
        /// This action replaces any instances for the current rule without prompting dialog. This will
        /// then only retore to a normal mode when a new rule is encountered.
        /// </summary>
        ButcherRule,
        /// <summary>
        /// This action replaces every matched instance in all files without prompting dialog.
        /// </summary>
        ButcherAllFiles
    }



    /// <summary>
    /// This enumeration contains the replace modes available in the ReplaceModes radio group in the
    /// rules editor. If replace is not selected, the itnernal default is set to Interactive. If replace
    /// is selected, the user is given choice whether to have a dialog prompt when a matched occurence is
    /// found or simply replace it without a second glance.
    /// </summary>
    public enum ReplaceModes
    {
        /// <summary>
        /// Prompt the user when a matched occurence has been encountered prior to replacing the string.
        /// </summary>
        Interactive,
        /// <summary>
        /// Replace the matched occurence with the given replacement string without prompting the user.
        /// </summary>
        Butcher
    }



    /// <summary>
    /// This enumeration specifies what will be checked when rule verification is being done. Typically
    /// it will check the file contents against the rule, but in some instance, the user might just want
    /// to check the filename instead, i.e. enforcement of default.aspx. Additionally the user can specify
    /// to run the MS Html Validator to check for common html syntax errors.
    /// </summary>
    public enum RuleCheckWhat
    { 
        /// <summary>
        /// Check the rule against the content of a file.
        /// </summary>
        FileContents,
        /// <summary>
        /// Check the rule against the file name only.
        /// </summary>
        FileName,
        /// <summary>
        /// Use the MS Html Validator to check for common html syntax errors.
        /// </summary>
        ValidateHtml
    }



	/// <summary>
	/// Represents a CodeAduitor rule. Contains all the values that defines a
	/// rule and their values, backed by a CodeAuditorDataSet.RuleRow object. Also performs checking
	/// and replacing text using the defined rules, using a RegEx object.
	/// </summary>
	public class Rule
	{
        /// <summary>
        /// This string contains a comment that will be recognised by the Code Auditor when
        /// seen as the second line in the file. If the comment is found, the file will be skipped
        /// by the rule checking operation.
        /// </summary>
        private const string SKIP_FILE = "CYVETO Code Auditor - Ignore this page";

        /// <summary>
        /// This string contains a comment that will be recognised by the Code Auditor when seen
        /// in a line prior to the lineno that matched. If the comment is found, the line that matched
        /// will be skipped.
        /// </summary>
        private const string SKIP_NEXT_LINE = "CYVETO Code Auditor - Ignore next line";
        

		/// <summary>
		/// The session replace mode lives on the Rule object, so it lasts between files for as long
		/// as this instance is reused.
		/// </summary>
		private CodeAuditorDataSet.RuleRow m_rule;
		private SessionReplaceModes m_iSessionReplaceMode;
		private Regex m_reMainRegex;

		/// <summary>Raised when the SearchString property has been modified.</summary>
		public EventHandler SearchStringChanged;
        public delegate void ShouldReplaceChangedHandler();
        /// <summary>Raised when the ShouldReplace property has been modified.</summary>
        public ShouldReplaceChangedHandler ShouldReplaceChanged;
        public delegate void CheckWhatChangedHandler();
        /// <summary>Raised when the CheckWhat property has been modified.</summary>
        public CheckWhatChangedHandler CheckWhatChanged;
        
        /// <summary>
		/// Configuration options for the RegEx object, the default is set to:
		/// RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.Compiled | RegexOptions.Singleline
		/// </summary>
		private RegexOptions m_reoConfig = RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.Compiled | RegexOptions.Singleline;


		/// <summary>
		/// Constructor that takes a CodeAuditorDataSet.RuleRow to initialise the new instance with.
		/// </summary>
		/// <param name="row">The row to initialise with.</param>
		public Rule(CodeAuditorDataSet.RuleRow row)
		{
			m_rule = row;
			// A search string that does not parse throws here, because the constructor does not
			// catch the error as the setter does.
			m_reMainRegex = new Regex(SearchString, m_reoConfig);
		}


		/// <summary>
		/// Creates a new rule with a new unique Rule ID, and default name.
		/// </summary>
		public static Rule CreateNew()
		{
			int ruleNo = 1;
            int testRuleNo;
            int nextId = 0;
            // Finds names like "New Rule 4" so the new default name uses the next number; "New
            // Rule 4" and "New Rule 9" give "New Rule 10".
            Regex newRegex = new Regex(@"^New Rule (\d+)$", RegexOptions.IgnoreCase);
            Match match;

			CodeAuditorDataSet.RuleDataTable ruleDataTable = CodeAuditorApplication.App.CodeAuditorDst.Rule;
			foreach (CodeAuditorDataSet.RuleRow rule in ruleDataTable.Rows) {
				match = newRegex.Match(rule.RuleName);
				if (match.Success) {
                    testRuleNo = int.Parse(match.Groups[1].Value);
                    if (ruleNo <= testRuleNo)
                    {
                        ruleNo = testRuleNo + 1;
                    }
				}
                // Rule IDs follow the same max-plus-one scheme as paths, so IDs 1 to 5 give 6.
                if (nextId == 0 || nextId <= rule.RuleID)
                    nextId = rule.RuleID + 1;
			}
			CodeAuditorDataSet.RuleRow rl = ruleDataTable.NewRuleRow();
			rl.RuleID = nextId;
            rl.RuleName = string.Format("New Rule {0}", ruleNo);
			rl.RuleNote = string.Empty;
			rl.CheckWhat = (short) RuleCheckWhat.FileContents;
            rl.DateCreated = rl.DateUpdated = DateTime.Now;
            rl.EmpCreated = rl.EmpUpdated = Environment.UserName + "/" + Environment.MachineName;
			ruleDataTable.AddRuleRow(rl);
			return new Rule(rl);
		}

        
        /// <summary>
        /// Replaces the given text using a RegEx object will all the RegEx settings, optionally
        /// giving the match count and the count of matches to skip.
        /// </summary>
        public string Replace(string strText, string strReplace, int count, int startAt)
        {
            // With no compiled regex the result is an empty string, not the input, so callers
            // writing this back would clear the file.
            if (m_reMainRegex == null) return "";

            try
            {
                // Count 1 with startAt set to a match index replaces just that one occurrence in
                // the working text.
                return m_reMainRegex.Replace(strText, strReplace, count, startAt);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }



		/// <summary>
		/// This is the main method for checking file content etc against the rule.
		/// It is equivalent to an algorithm of checking several parts of a rule against a
		/// string agaist a matching method to check that it should and shouldn't exist etc, 
        /// then it checks to see whether it should or shouldn't replace.
        /// Returns a CheckResult that contains information about what it matched.
		/// </summary>
		/// <param name="sFileContents">The string to check agaist the rule.</param>
        /// <param name="sFileName">The file name and path to replace in (if required).</param>
        /// <returns>A CheckResult that contains information about what was matched.</returns>
		public CheckResult Check(string sFileContents, string sFileName)
		{
			// The new text this rule will create (set to the original when replacing)
			string strNewText = "";

            // The result of this check
            CheckResult result = new CheckResult();
            result.RuleId = m_rule.RuleID;
	            
            // if it contains a "skip this file comment", quit straight away
            if (CheckWhat == RuleCheckWhat.FileContents && sFileContents.IndexOf('\n') > 0 && sFileContents.IndexOf(SKIP_FILE, 0, sFileContents.IndexOf('\n')) >= 0) {
                result.ResultCode = CheckCodes.FileIgnored;
                return result;
            }



            // pass the appropriate string to the RegEx object
            Match m = m_reMainRegex.Match(CheckWhat == RuleCheckWhat.FileContents ? sFileContents : sFileName);

			bool bMatchSuccess = false;
			bool bExceptMatchSuccess = false;

			// test shouldexist
			bMatchSuccess = m.Success;
			// A rule exception applies when its match result equals its ShouldExist flag; the
			// first one that applies cancels the rule for this file.
			foreach (RuleException exception in Exceptions) {
				// Exception patterns are built on every check with IgnoreCase only, so they lack
				// the Multiline and Singleline options of the main pattern.
				Regex rexcept = new Regex(exception.SearchString, RegexOptions.IgnoreCase);
				Match m2;
				if (exception.SearchIn)
					m2 = rexcept.Match(sFileName);
				else
					m2 = rexcept.Match(sFileContents);
				if (exception.ShouldExist == m2.Success) {
					bExceptMatchSuccess = true;
					break;
				}
			}

			if (bMatchSuccess && !bExceptMatchSuccess) {


				// Keeps track of the number of characters that were added to the file contents conviently keeping
				// track of how the actual file result has changed. This variable will track the character count
				// of code added to the original string. This will allow us to compute the actual lineno in the file
				// contents when replacing occurs.
				int iCharCount = 0;

				// Variable to keep track of occurences that was replaced.
				bool bReplacedInFile = false;

	
				// set text if it's replacing
				if (ShouldReplace)
					strNewText = sFileContents;


				// do something with the matches
				if( CheckWhat != RuleCheckWhat.FileName && bMatchSuccess != ShouldExist )
				{
                    while (m.Success) {

                        // Reset line number counter
                        int tempCharCount = 0;
                        int lineno = 0;

                        // Skip any lines that should be ignored
                        if (sFileContents.IndexOf(SKIP_NEXT_LINE) > 0)
                        {
                            // The search goes back two newlines, so the marker must sit on the
                            // line just above the match or earlier on the match's own line.
                            int start = sFileContents.LastIndexOf('\n', m.Index);
                            if (start > 0) start = sFileContents.LastIndexOf('\n', start - 1);
                            // The position test is greater than 0, so a marker at the very start
                            // of the searched range is ignored.
                            if(sFileContents.IndexOf(SKIP_NEXT_LINE, start > -1 ? start : 0, m.Index - start) > 0) {
                                m = m.NextMatch();
                                continue;
                            }
                        }
                            

						// Create a handle to the new text we are going to replace and save into the file system.
						// If we are checking whether the rule should replace or not an instance of the file contents
						// will be replaced successively based on the matched rules. Whereas, if we are not checking
						// whether it should replace, the file contents will remain intact as the new text handle
						// contains the default matched value string.
						string strNewTextCopy = (ShouldReplace && m_iSessionReplaceMode != SessionReplaceModes.SkipFile && m_iSessionReplaceMode != SessionReplaceModes.SkipRule) ? strNewText : sFileContents;


						// So if we are checking whether it should replace, we need to
						while (tempCharCount < m.Index + iCharCount && tempCharCount > -1) {
							// The first search starts at the text's first character, so a break
							// there counts too.
							int searchFrom = lineno == 0 ? 0 : tempCharCount + 1;
							int linebreakpos = strNewTextCopy.IndexOf('\n', searchFrom, m.Index - tempCharCount + iCharCount);
							// If no '\n' is found in range it falls back to '\r', so files with
							// bare CR line ends still count lines.
							if (linebreakpos == -1) linebreakpos = strNewTextCopy.IndexOf('\r', searchFrom, m.Index - tempCharCount + iCharCount);
							tempCharCount = linebreakpos;
							lineno++;
						}
						// A match on the first line finds no break before it, so the count is
						// raised to 1.
						if (lineno == 0) {
							lineno = 1;
						}
						result.LineNo.Add(lineno);
		
						// check if needs to show prompt to user.
						if( ShouldReplace && m_iSessionReplaceMode != SessionReplaceModes.SkipFile && m_iSessionReplaceMode != SessionReplaceModes.SkipRule)
						{
							// Butcher mode switches the session to ButcherAllFiles, so the user is
							// not prompted again on later files while this rule object stays in
							// use.
							if (ReplaceMode == ReplaceModes.Butcher)
								m_iSessionReplaceMode = SessionReplaceModes.ButcherAllFiles;

                            // Prepare the modal form object to show to user when
                            // needs to replace something.
                            FrmReplacePrompt frmReplacePrompt = null;
                            
                            // Trigger the replace text dialog only if the modes is not any of them below.
                            // SkipFile means ignore remaining text occurences in a file and move on to the next file.
                            // SkipRule means ignore remaining text occurences in a file and move on to next rule.
                            // ButcherFile means replace any occurence matched in this file without prompting the user.
                            // ButcherRule means replace any occurences matched until having move to new rule.
                            // Otherwise the modes are either,
                            //      SkipInstance - which means just ignore this instance and move on to the next one.
                            //      ButcherAllFiles - which means replace all occurences matched in all files without prompting the user.
							if(m_iSessionReplaceMode != SessionReplaceModes.ButcherAllFiles
                                && m_iSessionReplaceMode != SessionReplaceModes.ButcherFile
                                && m_iSessionReplaceMode != SessionReplaceModes.ButcherRule)
                            {
								frmReplacePrompt = new FrmReplacePrompt(this, strNewText, m, iCharCount, sFileName, lineno);
								frmReplacePrompt.ShowDialog();
                                // The mode chosen in the dialog, such as SkipFile or ButcherRule,
                                // governs the rest of this file and possibly later ones.
                                m_iSessionReplaceMode = frmReplacePrompt.ReplaceMode;
                            }

                            // At this point, we can either invoke the modal form object, or the user has chosen to
                            // ButcherAllFiles and the system will not prompt the form and just replace it. This logic
                            // gets invoked only if we are required to either prompt the user or they have chosen to
                            // skip the form without butchering (aka not just skip instance) all files.
							if (frmReplacePrompt == null || frmReplacePrompt.DialogResult == DialogResult.Yes) {
								if( m_iSessionReplaceMode != SessionReplaceModes.SkipFile && m_iSessionReplaceMode != SessionReplaceModes.SkipRule) {
									bReplacedInFile = true;
									// Insert the replaced lineno into the lineno replaced list
									result.ReplaceLineNo.Add(lineno);
									strNewText = Replace(strNewText,
                                        (frmReplacePrompt == null ? ReplaceString : frmReplacePrompt.ReplaceText), 1, m.Index + iCharCount);
									// Increment the character count to keep track of how
									// much the file contents have changed.

                                    iCharCount += m.Result(frmReplacePrompt == null ? ReplaceString : frmReplacePrompt.ReplaceText).Length - m.Length;
								}
							} else if(frmReplacePrompt.DialogResult == DialogResult.Abort) {
								// Abort stops at once, before anything is written, so earlier
								// replacements in this file are lost.
								result.ResultCode = CheckCodes.BailOut;
								frmReplacePrompt.Dispose();
                                return result;
							}
							if (frmReplacePrompt != null)
								frmReplacePrompt.Dispose();
						} 

						// Keep checking the next match
						m = m.NextMatch();
					}
					
					// Turn off the skipfile and rule replace mode when next file is encountered.
					if (m_iSessionReplaceMode == SessionReplaceModes.SkipFile ||
                        m_iSessionReplaceMode == SessionReplaceModes.ButcherFile)
                    {
                        // File-scoped modes end with the file; rule-scoped and all-files modes
                        // carry over to the next Check call.
                        m_iSessionReplaceMode = SessionReplaceModes.Normal;
                    }

					// Write new contents of file back to file
					if (ShouldReplace) {
						if (bReplacedInFile == true)
						{
                            // The file is overwritten only when at least one replacement was made;
                            // the writer uses its default encoding, which may differ from the
                            // file's original encoding.
                            StreamWriter s = new StreamWriter(sFileName, false);
                            s.Write(strNewText);
                            s.Close();
						}
					}
				}
			}
	
			// Return the number of matches
			if (!bExceptMatchSuccess){
				// CheckTrue means the rule was broken: a match where none should exist, or no
				// match where one is required.
				if (bMatchSuccess && !ShouldExist) {
					// A content rule whose matches were all skipped by the next-line marker
					// records no line numbers, so the file counts as ignored.
					if (CheckWhat != RuleCheckWhat.FileContents || result.LineNo.Count > 0) {
                        result.ResultCode = CheckCodes.CheckTrue;
                    } else {
                        if (!bMatchSuccess && ShouldExist)
                        {
                            result.ResultCode = CheckCodes.CheckTrue;
                        }
                        else
                        {
                            result.ResultCode = CheckCodes.FileIgnored;
                        }
                    }
				} else if (!bMatchSuccess && ShouldExist) {
					result.ResultCode = CheckCodes.CheckTrue;
				} else {
					result.ResultCode = CheckCodes.CheckFalse;
				}
			}else if (bExceptMatchSuccess)
				result.ResultCode = CheckCodes.FileIgnored;
			else
                result.ResultCode = CheckCodes.CheckFalse;
	
            return result;
		}


        /// <summary>
        /// Returns a collection of the entire rules this instance knows about.
        /// </summary>
        /// <returns>array of known rules</returns>
        public static Rule[] GetRuleList()
        {
            // Only rules with a positive RuleID are listed.
            System.Data.DataRow[] rows = CodeAuditorApplication.App.CodeAuditorDst.Rule.Select("RuleID > 0");
            Rule[] results = new Rule[rows.Length];

	    	for (int i=0; i<results.Length; i++) 
	    		results[i] = new Rule((CodeAuditorDataSet.RuleRow) rows[i]);

		    return results;
        }



        /// <summary>
        /// Tests that this rule's filter (this.FileFilters) matches wildcard filter filters in a file.
        /// Basically if the filter is "*.aspx;*.asp;-inc*", then it checks the file against these 3 items.
        /// </summary>
        /// <param name="sFile">The file name to check the filter against.</param>
        /// <returns>True if it should be proceed further, false to exclude this file from a rule.</returns>
        public bool MatchesFilter(string sFile)
        {
            bool bMatched = false;
            string sFileName = System.IO.Path.GetFileName(sFile);

            if (sFileName.Length > 0)
            {
                foreach (string s in FileFilters)
                {
                    // Scrub the filter and make sure filter is actually running
                    string filter = s.Trim();

                    // A leading "-" marks an exclusion mask; a match on it rejects the file at
                    // once, whatever the earlier masks matched.
                    bool isExclusion = (filter.StartsWith("-"));
                    if (isExclusion)
                        filter = filter.Remove(0, 1);

                    if (filter.Length == 0) continue;
                
                    // Check the filter and see if it's matching
                    bool isMatched = CommonCode.CheckFilter(filter, sFileName);
                    if (isMatched)
                    {
                        if (isExclusion) return false;
                    }
                    // The file passes only if some mask includes it; with filter "*.aspx;-inc*",
                    // "inc1.aspx" is rejected and "a.aspx" accepted.
                    bMatched = (bMatched ? true : isMatched);
                }
            }
            return bMatched;
        }


        /// <summary>
        /// Get the rule name instead of the (class) fullname.
        /// </summary>
        /// <returns>The rule name.</returns>
        public override string ToString()
        {
            return RuleName;
        }



		#region Properties

		/// <summary>
		/// Gets or sets the ID of this rule.
		/// </summary>
		public int RuleId
		{
            get { return m_rule.RuleID; }
            set { m_rule.RuleID = value; }
		}


		/// <summary>
		/// Gets or sets the name of this rule.
		/// </summary>
		public string RuleName
		{
			get { return m_rule.IsRuleNameNull() ? string.Empty : m_rule.RuleName; }
			set { m_rule.RuleName = value; }
		}

		/// <summary>
		/// Gets or sets the search string of this rule (to search with).
		/// </summary>
		public string SearchString
		{
			get { return m_rule.IsSearchStringNull() ? string.Empty : m_rule.SearchString; }
			set  
            { 
                // ValidateHtml rules ignore changes to the search string, so set CheckWhat before
                // SearchString.
                if (CheckWhat != RuleCheckWhat.ValidateHtml)
                {
                    try
                    {
                        // The regex is compiled before the row is updated, so an invalid pattern
                        // leaves both the old regex and the old value, while the event still
                        // fires.
                        m_reMainRegex = new Regex(value, m_reoConfig);
                        m_rule.SearchString = value;
                    }
                    catch (ArgumentException)
                    {
                        // Do nothing, just don't set the value.
                    }
                    if (SearchStringChanged != null) SearchStringChanged(this, EventArgs.Empty);
                }                
            }
		}


        /// <summary>
        /// Gets or sets the file filter for this rule.
        /// </summary>
        public string FileFilter
        {
            get { return m_rule.IsFileFilterNull() ? string.Empty : m_rule.FileFilter; }
            set { m_rule.FileFilter = value; }
        }


        /// <summary>
        /// Gets or sets the file filter for this rule, split on ; or , and returned as an array.
        /// </summary>
        public string[] FileFilters
        {
            get
            {
                // An empty filter string gives one empty element, which still counts as a filter
                // for IsValid, though MatchesFilter skips it.
                return m_rule.IsFileFilterNull() ? 
                    new string[0] : 
                    m_rule.FileFilter.Split(';', ',');
            }
            set { m_rule.FileFilter = String.Join(";", value); }
        }
    

		/// <summary>
		/// Gets or sets whether this rule should exist or not.
		/// </summary>
		public bool ShouldExist
		{
			// A null ShouldExist counts as true.
			get { return m_rule.IsShouldExistNull() || m_rule.ShouldExist; }
			set { m_rule.ShouldExist = value; }
		}


		/// <summary>
		/// Gets or sets whether this rule should replace any matches found.
		/// </summary>
		public bool ShouldReplace
		{
			get { return m_rule.IsShouldReplaceNull() ? false : m_rule.ShouldReplace; }
			set 
            { 
                m_rule.ShouldReplace = value;
                if (ShouldReplaceChanged != null)
                    ShouldReplaceChanged();
            }
		}



		/// <summary>
		/// Gets or sets the string to replace matched occurences with.
		/// </summary>
		public string ReplaceString {
			get { return m_rule.IsReplaceStringNull() ? string.Empty : m_rule.ReplaceString; }
			set { m_rule.ReplaceString = value; }
		}



		/// <summary>
		/// Gets or sets the replace mode of this rule.
		/// </summary>
		public ReplaceModes ReplaceMode
		{
            get { return m_rule.IsReplaceModeNull() ? ReplaceModes.Interactive : (ReplaceModes) m_rule.ReplaceMode; }
            set { m_rule.ReplaceMode = (short) value; }
		}
	

		/// <summary>
		/// Gets or sets the session based replace mode of this rule.
		/// </summary>
		public SessionReplaceModes SessionReplaceMode
		{
			get { return m_iSessionReplaceMode; }
			set { m_iSessionReplaceMode = value; }
		}



		/// <summary>
		/// Gets or sets the note for this rule.
		/// </summary>
		public string Note
		{
			get { return m_rule.IsRuleNoteNull() ? string.Empty : m_rule.RuleNote; }
			set { m_rule.RuleNote = value; }
		}


		/// <summary>
		/// Gets or sets the RuleCheckWhat defines what's checked for in a file. I.e. the
		/// filename or contents.
		/// </summary>
		public RuleCheckWhat CheckWhat
		{
            get { return m_rule.IsCheckWhatNull() ? RuleCheckWhat.FileContents : (RuleCheckWhat) m_rule.CheckWhat; }
            set
            {
                m_rule.CheckWhat = (short)value;
                if (CheckWhatChanged != null)
                    CheckWhatChanged();
            }
		}


		/// <summary>
		/// Gets whether this rule is a valid one.
		/// </summary>
		public bool IsValid
		{
			get {
                string ruleName = RuleName;
				RuleCheckWhat whatToCheck = CheckWhat;
				string searchString = SearchString;
				string[] fileFilters = FileFilters;

                return (ruleName != null && ruleName != ""
						&& (whatToCheck == RuleCheckWhat.ValidateHtml || (searchString != null && searchString != ""))
						&& fileFilters != null && fileFilters.Length > 0);
			}
		}


        /// <summary>
        /// Gets all exceptions that are defined inside this rule.
        /// </summary>
		public RuleException[] Exceptions
		{
            // A new array of wrappers is built on every read, so Check rebuilds it for every file.
            get { return RuleException.GetRuleExceptionList(m_rule); }
		}


        /// <summary>
        /// Gets the rule row that backs this rule.
        /// </summary>
		public CodeAuditorDataSet.RuleRow RuleRow
		{
            get { return m_rule; }
		}

		#endregion
	}
}
