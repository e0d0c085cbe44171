using System;
using System.Data;
using System.Data.SqlClient;
using CYVETO.CodeAuditor.Misc;
using CYVETO.CodeAuditor.Business.DataAccess;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// This class represents the JobRule entity.
	/// A JobRule is the defines if the given Rule is applicable
	/// or not to the given Job.
	/// </summary>
	public class JobRule
	{
		#region Data
        protected Rule m_rule;
		private CodeAuditorDataSet.JobRuleRow m_jobRule;
		#endregion

		private JobRule(CodeAuditorDataSet.JobRuleRow row)
		{
			m_jobRule = row;      
            // Each JobRule wraps its own new Rule, so changes made to RuleData do not carry over
            // to other JobRule instances.
            m_rule = new Rule(row.RuleRow);
		}

		public static JobRule CreateNew(Job job, Rule rule)
		{
			CodeAuditorDataSet.JobRuleDataTable Data = CodeAuditorApplication.App.CodeAuditorDst.JobRule;

			CodeAuditorDataSet.JobRuleRow newRow = Data.NewJobRuleRow();
			int iCounter = 0;

			// The new ID is one more than the highest JobRuleID in all jobs, or 0 for an empty
			// table; the same rule can be added twice.
			foreach( CodeAuditorDataSet.JobRuleRow drSearch in Data.Rows )
			{
				if (iCounter == 0 || iCounter <= drSearch.JobRuleID)
					iCounter = drSearch.JobRuleID + 1;
			}

			newRow.JobRuleID = iCounter;
			newRow.JobID = job.JobId;
			newRow.RuleID = rule.RuleId;
			newRow.IsEnabled = true;
			newRow.JobRuleNote = string.Empty;
			newRow.DateCreated = newRow.DateUpdated = DateTime.Now;
			newRow.EmpCreated = newRow.EmpUpdated = Environment.UserName + "/" + Environment.MachineName;
			Data.AddJobRuleRow(newRow);

			return new JobRule(newRow);
		}

		public static JobRule[] GetJobRuleList(Job job)
		{
			if (job == null)
				return null;

			CodeAuditorDataSet.JobRuleRow[] selectedRows = job.JobRow.GetJobRuleRows();
			JobRule[] jobRules = new JobRule[ selectedRows.Length ];

			for(int i = 0; i < jobRules.Length; i++)
				jobRules[i] = new JobRule( selectedRows[i] );

			return jobRules;
		}

        /// <summary>
        /// Gets the name of the associated Rule.
        /// </summary>
        public string RuleName
        {
            get
            {
                return m_rule.RuleName;
            }
        }

        /// <summary>
        /// Gets the Id of the associated Rule.
        /// </summary>
        public int RuleId
        {
            get 
            {
                return m_rule.RuleId;
            }
        }

        /// <summary>
        /// Gets or sets whether the Rule is in execution or not.
        /// </summary>
		public bool IsEnabled
		{
			get
			{
				return m_jobRule.IsEnabled;
			}
			set
			{
				m_jobRule.IsEnabled = value;
			}
		}

        /// <summary>
        /// Gets the associated Rule.
        /// </summary>
        public Rule RuleData
        {
            get 
            {
                return m_rule;
            }
        }

        /// <summary>
        /// Removes this JobRule.
        /// </summary>
        public void Delete()
        {
            // Only marks the row deleted in the dataset; the Rule it uses stays in place.
            m_jobRule.Delete();
        }
    }
}
