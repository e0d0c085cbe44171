using System;
using CYVETO.CodeAuditor.Misc;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// Wraps one RuleException row; the rule it belongs to is set by RuleID.
	/// </summary>
	public class RuleException
	{
		private CodeAuditorDataSet.RuleExceptionRow m_row;

		private RuleException(CodeAuditorDataSet.RuleExceptionRow row)
		{
			m_row = row;
		}
		

		public static RuleException[] GetRuleExceptionList(CodeAuditorDataSet.RuleRow rule)
		{
			CodeAuditorDataSet.RuleExceptionRow[] rows = rule.GetRuleExceptionRows();
			RuleException[] results = new RuleException[rows.Length];

			for (int i=0; i<results.Length; i++) 
				results[i] = new RuleException(rows[i]);
			
			return results;
		}

		public static RuleException CreateNew(Rule rule)
		{
            // Work out the next ID to use for the new rule exception
            int nextId = 0;
            CodeAuditorDataSet.RuleExceptionDataTable excDataTable = CodeAuditorApplication.App.CodeAuditorDst.RuleException;
            // Exception IDs are one past the highest in the table, the same as rules and paths.
            foreach (CodeAuditorDataSet.RuleExceptionRow exc in excDataTable.Rows)
                if (nextId == 0 || nextId <= exc.RuleExceptionID)
                    nextId = exc.RuleExceptionID + 1;

			CodeAuditorDataSet.RuleExceptionRow excRow = excDataTable.NewRuleExceptionRow();
			excRow.RuleExceptionID = nextId;
			excRow.RuleID = rule.RuleId;
			// New exceptions match against the file name by default, since true means file name.
			excRow.SearchIn = true;
			excRow.SearchString = string.Empty;
			excRow.ExceptionName = string.Empty;
            excRow.DateCreated = excRow.DateUpdated = DateTime.Now;
            excRow.EmpCreated = excRow.EmpUpdated = Environment.UserName + "/" + Environment.MachineName;
			excDataTable.AddRuleExceptionRow(excRow);
			return new RuleException(excRow);
		}


		/// <summary>
		/// Gets or sets the rule exception ID of this rule exception.
		/// </summary>
		public int ExceptionId
		{
            get { return m_row.RuleExceptionID; }
            set { m_row.RuleExceptionID = value; }
		}

		/// <summary>
		/// Gets or sets the name of the rule exception.
		/// </summary>
		public string ExceptionName
		{
			// Unlike Rule, these getters do not check for null, so reading a null column throws.
			get { return m_row.ExceptionName; }
			set { m_row.ExceptionName = value; }
		}

		/// <summary>
		/// Gets or sets the search string of the rule exception.
		/// </summary>
		public string SearchString
		{
			get { return m_row.SearchString; }
			set { m_row.SearchString = value; }
		}

		/// <summary>
		/// Gets or sets whether the search should match in this rule exception.
		/// </summary>
		public bool ShouldExist
		{
			get { return m_row.ShouldExist; }
			set { m_row.ShouldExist = value; }
		}

		/// <summary>
		/// Gets or sets whether the search should be run against the file name or file contents.
		/// True = file name.
		/// </summary>
		public bool SearchIn
		{
			get { return m_row.SearchIn; }
			set { m_row.SearchIn = value; }
		}


		public void Delete()
		{
			m_row.Delete();
		}
	}
}
