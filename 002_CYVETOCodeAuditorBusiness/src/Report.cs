using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;

namespace CYVETO.CodeAuditor.Business
{
    /// <summary>
    /// Different types of report available.
    /// </summary>
    public enum ReportType
    {
        /// <summary>
        /// The standard report shows a list of all non matched rules for a particular job.
        /// </summary>
        StandardReport,
        /// <summary>
        /// The summary report shows statistics of an executed job.
        /// </summary>
        SummaryReport
    }



    /// <summary>
    /// Picks the report class for a report type; the stats argument is not passed on, because each
    /// report reads the stats from the job.
    /// </summary>
    public class ReportFactory
    {
        /// <summary>
        /// Factory method to create different kind of report instance.
        /// </summary>
        /// <param name="reportType">The type of the report to create.</param>
        /// <param name="job">The job that was executed and used in the report.</param>
        /// <param name="stats">The overall execution result after a job has finished.</param>
        public static Report Create(ReportType reportType, Job job, Job.ExecutionStatsData stats)
        {
            switch (reportType)
            {
                case ReportType.StandardReport:
                    return new StandardReport(job);
                case ReportType.SummaryReport:
                    return new SummaryReport(job);
                default:
                    throw new ArgumentException("The report type specified is not known.", "reportType");
            }
        }
    }



    /// <summary>
    /// Base of all reports; it holds the job's execution stats and builds the shared Summary
    /// element from them.
    /// </summary>
    public abstract class Report
    {
        private Job.ExecutionStatsData _stats;
        private XmlElement _summary;


        /// <summary>
        /// This method will gather the relevant job statistics and will create another XmlElement
        /// that will then be added to the Xml result by each derived classes.
        /// </summary>
        /// <returns>The XmlElement that represents a result summary of the job execution.</returns>
        protected XmlElement GetSummary()
        {
            // The summary is built once and cached, so later changes to the stats do not show up
            // in this report instance.
            if (_summary == null)
            {
                // The element belongs to a scratch document, so callers must ImportNode it before
                // appending it to their own document.
                XmlDocument doc = new XmlDocument();
			    _summary = doc.CreateElement("Summary");

                _summary.SetAttribute("StartTime", _stats.StartTime.ToString());
                _summary.SetAttribute("EndTime", _stats.EndTime.ToString());
                _summary.SetAttribute("TimeTaken", _stats.TimeTaken.ToString());
                _summary.SetAttribute("FailedRules", _stats.FailedRules.ToString());
                _summary.SetAttribute("FailedFiles", _stats.FailedFiles.ToString());
                _summary.SetAttribute("ErrorsMatched", _stats.ErrorsMatched.ToString());
                _summary.SetAttribute("FilesProcessed", _stats.FilesProcessed.ToString());
                _summary.SetAttribute("FileCount", _stats.FileCount.ToString());
                _summary.SetAttribute("ExecutedRules", _stats.ExecutedRules.ToString());
                _summary.SetAttribute("RuleCount", _stats.RuleCount.ToString());
            }
            return _summary;
        }



        /// <summary>
        /// This method will save the execution result to a Xml file given it's path.
        /// </summary>
        /// <param name="targetFile">The target file name (fullpath).</param>
        /// <param name="xslFile">The xsl file that will be included in the second line of the output file.</param>
        public abstract void SaveToXml(string targetFile, string xslFile);

        /// <summary>
        /// This method will transform the Xml execution result by the given xsl file and spit out an output in html format.
        /// </summary>
        /// <param name="xslFile">The xsl file which will be used to tranform the Xml output result.</param>
        /// <returns>The transformed html result.</returns>
        public abstract string TransformReport(string xslFile);

        protected Report(Job job)
        {
            // The stats are taken from the job when the report is created, so a report should be
            // made after the run has finished.
            _stats = job.ExecutionStats;
        }
    }

    

	/// <summary>
	/// Report of the rows matched for one job, together with the job, its paths, rules, rule
	/// exceptions and job-rule links.
	/// </summary>
	public class StandardReport : Report
	{
		private CodeAuditorDataSet _codeAuditorData;
        private Job _job;

        /// <summary>
        /// Constructs a standard report.
        /// </summary>
        /// <param name="job">The job that was executed.</param>
		public StandardReport(Job job) : base(job)
        {
			_job = job;

			// Create a new connection object
			OleDbConnection conn = new OleDbConnection();

			// The connection is closed in finally even if a fill fails, though the half-filled
			// dataset stays in the field.
			try 
			{
				// Set connection string
				conn.ConnectionString = CommonCode.GetDbConnString();
				// Open connection to the database
				conn.Open();


				// Fetch all matched report entried in the report table
                OleDbDataAdapter dataAdapter = new OleDbDataAdapter(
                    "SELECT " +
                        "FileName, LineNumber, ReplacedLines, Notes, RuleName, SearchString, CheckWhat " +
                    "FROM " +
                        "Report INNER JOIN Rule ON Report.RuleID = Rule.RuleID " +
                    "WHERE " +
                        "JobID=" + _job.JobId + " ORDER BY FileName", conn);

				// Create a new typed dataset (which is based on the CodeAuditor.xsd) to hold the report data.
				_codeAuditorData = new CodeAuditorDataSet(); 
				// Constraints are switched off because only part of the related tables is loaded,
				// and reports or rules would otherwise fail their foreign keys.
				_codeAuditorData.EnforceConstraints = false;

				// Populate all the relevant data from the database and fill them inside the dataset
				dataAdapter.Fill(_codeAuditorData, "Report");

				// Get the job
				dataAdapter = new OleDbDataAdapter("SELECT * FROM Job WHERE JobID=" + _job.JobId, conn);
				dataAdapter.Fill(_codeAuditorData, "Job");

				// Get all paths
				dataAdapter = new OleDbDataAdapter("SELECT * FROM Path WHERE JobID=" + _job.JobId, conn);
				dataAdapter.Fill(_codeAuditorData, "Path");


                // Rules and exceptions are copied from the in-memory dataset rather than queried,
                // so unsaved edits to the job's rules appear in the report.
                CodeAuditorDataSet data = CodeAuditorApplication.App.CodeAuditorDst;
                foreach (DataRow jobRuleRow in data.JobRule.Select("JobID=" + job.JobId))
                {
                    CodeAuditorDataSet.JobRuleRow jobRule = (CodeAuditorDataSet.JobRuleRow) jobRuleRow;
                    // ImportRow copies the row into this report's own dataset, so the report is
                    // not tied to the live rows.
                    _codeAuditorData.Rule.ImportRow(data.Rule.FindByRuleID(jobRule.RuleID));

                    foreach (DataRow ruleExceptionRow in data.RuleException.Select("RuleID=" + jobRule.RuleID))
                    {
                        _codeAuditorData.RuleException.ImportRow(ruleExceptionRow);
                    }

                    _codeAuditorData.JobRule.ImportRow(jobRule);
                }
			}
			finally 
			{
				// Always make sure we close the database connection
				conn.Close();
			}
		}


		public override void SaveToXml(string targetFile, string xslFile)
		{
			// Xml version of the result
			XmlDocument resultSet = new XmlDocument();
		    
			// set namespace to empty so it doesn't get added to the output
			_codeAuditorData.Namespace = "";
		    
			// Load the dataset contents to an XML document
			resultSet.LoadXml(_codeAuditorData.GetXml());
			
			// Get the summary element
			XmlElement summary = GetSummary();


			// Add the summary element to the main xml document
			resultSet.DocumentElement.AppendChild(resultSet.ImportNode(summary, true));


		    
			// add xml header and stylesheet
			resultSet.InsertBefore(resultSet.CreateProcessingInstruction("xml",
				"version='1.0' standalone='yes'"), resultSet.DocumentElement);
			// The stylesheet instruction lets a browser opening the saved XML render it through
			// xslFile.
			resultSet.InsertBefore(resultSet.CreateProcessingInstruction("xml-stylesheet", "type='text/xsl' href='" + xslFile + "'"),
				resultSet.DocumentElement);
		    
              
			// Save the entire xml result document to the file specified in the target file
			resultSet.Save(targetFile);
		}


		public override string TransformReport(string xslFile)
		{
			// load stylesheet
			XslTransform xslt = new XslTransform();
			xslt.Load(xslFile);

			// Xml version of the result
			XmlDocument resultSet = new XmlDocument();
		    
			// set namespace to empty so it doesn't get added to the output
			_codeAuditorData.Namespace = "";
		    
			// Load the dataset contents to an XML document
			resultSet.LoadXml(_codeAuditorData.GetXml());
			
			// Get the summary element
			XmlElement summary = GetSummary();

			// Add the summary element to the main xml document
			resultSet.DocumentElement.AppendChild(resultSet.ImportNode(summary, true));

			// transform
			XsltArgumentList arg = new XsltArgumentList();
			// The stylesheet receives "../" as RootPath, which it can use to build relative links.
			arg.AddParam("RootPath", "", "../");
			StringWriter sw = new StringWriter();
			// The output is written to a string rather than a file; callers decide where to put
			// the HTML.
			xslt.Transform(resultSet, arg, sw, null);
		    
			return sw.ToString();
		}
	}


	/// <summary>
	/// Report that holds only the run statistics; it supports the HTML transform but not saving to
	/// XML.
	/// </summary>
	public class SummaryReport : Report
	{
		private Job.ExecutionStatsData _stats;

		public SummaryReport(Job job) : base(job)
		{
		    _stats = job.ExecutionStats;
		}

		public override void SaveToXml(string targetFile, string xslFile)
		{
			throw new NotSupportedException();
		}

		public override string TransformReport(string xslFile)
		{
			// Xml version of the result
			XmlDocument resultSet = new XmlDocument();
			// The document holds only a Report root with the Summary beneath it, with no rule or
			// match data.
			resultSet.AppendChild(resultSet.CreateElement("Report"));
			XmlElement summary = GetSummary();
			resultSet.DocumentElement.AppendChild(resultSet.ImportNode(summary, true));

			// Transform it with xsl
			XslTransform xslt = new XslTransform();
			StringBuilder Output = new StringBuilder();
			StringWriter sw = new StringWriter(Output);
			xslt.Load(xslFile);
			XsltArgumentList arg = new XsltArgumentList();
			// MakeHtmlHeader tells the stylesheet to produce a full HTML page header around the
			// summary.
			arg.AddParam("MakeHtmlHeader", "", "True");
			xslt.Transform(resultSet, arg, sw, null);
			return Output.ToString();
		}
	}
}
