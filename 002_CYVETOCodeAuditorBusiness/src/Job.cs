using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Net;
using System.Diagnostics;
using System.Xml;

using CYVETO.CodeAuditor.Misc;
using CYVETO.CodeAuditor.Business.DataAccess;
using System.Text.RegularExpressions;
using TaskScheduler;

namespace CYVETO.CodeAuditor.Business
{

	/// <summary>
	/// This class represents the Job entity.
	/// A job is the link that holds paths (folder, file, urls) with the rules to be applied
	/// to those paths.
	/// </summary>
	public class Job
	{
        #region Job Scheduling Member variables
        /// <summary>
        /// Scheduled task name is this prefix, the job name and the suffix, so renaming a job loses
        /// the link to its existing task.
        /// </summary>
        private const string taskPrefix = "CYVETO.CodeAuditor - ";
        private const string taskSuffix = ".job";
        #endregion

        #region Events
        /// <summary>
        /// Handlers receive the running counters and the current file and rule names, read at the
        /// moment the event is raised.
        /// </summary>
        public event FileProcessedEventHandler FileProcessed;
		public event FileMatchedEventHandler FileMatched;

		public void OnFileProcessed(EventArgs e)
		{
			
			if (null != FileProcessed)
				FileProcessed(this, e, m_iFilesProcessed, m_sFileName, m_sRuleName);
		}

		public void OnFileMatched(EventArgs e)
		{
			
			if (null != FileMatched)
				FileMatched(this, e, m_iFilesMatched, m_sFileName, m_sRuleName);
		}
		#endregion Events

		#region ExecutionStatsData
		/// <summary>
		/// Filled in only at the end of a run that finishes; an aborted run leaves the previous
		/// values in place.
		/// </summary>
		public class ExecutionStatsData 
		{
			public DateTime StartTime;
			public DateTime EndTime;
			public TimeSpan TimeTaken;
			public int FailedRules;
			public int FailedFiles;
			public int ErrorsMatched;
			public int FilesProcessed;
			public int FileCount;
			public int ExecutedRules;
			public int RuleCount;
		}

		private ExecutionStatsData _executionStats;
		/// <summary>
		/// Created lazily, so before the first run every field holds its default value.
		/// </summary>
		public ExecutionStatsData ExecutionStats
		{
			get
			{
				
				if (_executionStats == null)
					_executionStats = new ExecutionStatsData();
				return _executionStats;
			}
		}
		#endregion ExecutionStatsData

		#region Data Holders
		/// <summary>
		/// Cached job for GetCurrentJob; SetCurrentJob replaces it with a fresh wrapper around the
		/// chosen row.
		/// </summary>
		private static Job g_job;
		private CodeAuditorDataSet.JobRow m_job;
		
		private int m_iFileCount = 0;
		private int m_iFilesProcessed = 0;
		private int m_iFilesMatched = 0;
		private string m_sFileName = "";
		private bool m_bKillJob = false;
		private string m_sRuleName = "";
        private DateTime m_timeStart = new DateTime();
        private DateTime m_timeEnd = new DateTime();
		#endregion Data Holders

        #region private Data
        // E-mail settings
        private string m_emailTo=string.Empty;
        private string m_emailCc=string.Empty;
        private string m_emailBcc=string.Empty;
        private string m_emailSubject = string.Empty;
        private bool m_hasEmail = false;
        #endregion

        /// <summary>
		/// Constructor
		/// </summary>
		private Job(CodeAuditorDataSet.JobRow row)
		{
			m_job = row;
		    LoadEmailProperties();
		    
            CodeAuditorDataSet.JobRuleDataTable jr = ((CodeAuditorDataSet)row.Table.DataSet).JobRule;
            jr.RowChanged += new DataRowChangeEventHandler(jr_RowChanged);
		}

		public static Job CreateNew()
		{
			// Only names like "New Job 7" take part.
			Regex regEx = new Regex(@"^New Job (\d+)$", RegexOptions.IgnoreCase);
			Match m;
			int iHighestJob = 1;
			int iTemp;
			int iJobID = 0;

			CodeAuditorDataSet.JobDataTable dtJobs = CodeAuditorApplication.App.CodeAuditorDst.Job;

			foreach( CodeAuditorDataSet.JobRow jobRow in dtJobs.Rows )
			{
				m = regEx.Match( jobRow.JobName );
				if (m.Success)
				{
					iTemp = int.Parse( m.Groups[1].Value );
					if (iHighestJob <= iTemp)
						iHighestJob = iTemp + 1;
				}

				// The new ID is the highest existing JobID plus one; an empty table gives 0.
				if (iJobID == 0 || iJobID <= jobRow.JobID)
					iJobID = jobRow.JobID + 1;
			}

			
			CodeAuditorDataSet.JobRow newRow = dtJobs.NewJobRow();

			newRow.JobID = iJobID;
			// The number is one more than the highest "New Job" number, so jobs 1 and 4 give "New
			// Job 5", and no matches give "New Job 1".
			newRow.JobName = string.Format("New Job {0}", iHighestJob);
			newRow.JobNote = string.Empty;

			newRow.DateCreated = DateTime.Now;
			newRow.DateUpdated = DateTime.Now;
			newRow.EmpCreated = Environment.UserName + "/" + Environment.MachineName;
			newRow.EmpUpdated = Environment.UserName + "/" + Environment.MachineName;
			dtJobs.AddJobRow(newRow);

			return new Job(newRow);
		}

		/// <summary>
		/// Returns the row
		/// </summary>
		public CodeAuditorDataSet.JobRow JobRow
		{
			get { return m_job; }
		}

		/// <summary>
		/// Gets the list of file/folder/URL paths associated with this Job.
		/// </summary>
		public  Path[] Paths
		{
			get
			{
				return Path.GetPathList( this );
			}
		}

		/// <summary>
		/// Gets the list of associated job_rules
		/// </summary>
		public  JobRule[] JobRules
		{
			get
			{
				return JobRule.GetJobRuleList( this );
			}
		}

		/// <summary>
		/// Gets the Universal Naming Convention of the network paths
		/// included in this Job.
		/// </summary>
		public string UNC
		{
			get
			{
				if (m_job == null)
					return string.Empty;

				System.Text.StringBuilder str = new System.Text.StringBuilder();

				foreach (CodeAuditorDataSet.PathRow dataRow in m_job.GetPathRows())
				{
					if (dataRow.PathType == (int) PathTypes.Folder)
					{
						str.Append(dataRow.PathLoc);
						str.Append(",");
					}
				}

				// The trailing comma is dropped, so the paths "a" and "b" give "a,b".
				if (str.Length == 0)
					return string.Empty;
				else
					return str.ToString(0, str.Length - 1);				
			}
		}

		/// <summary>
		/// Gets the URLs included in this Job.
		/// </summary>
		public string URL
		{
			get
			{
				if (m_job == null)
					return string.Empty;

				System.Text.StringBuilder str = new System.Text.StringBuilder();

				foreach (CodeAuditorDataSet.PathRow dataRow in m_job.GetPathRows())
				{
					if (dataRow.PathType == (int) PathTypes.Url)
					{
						str.Append(dataRow.RootUrl);
						str.Append(",");
					}
				}

				// This joins RootUrl, not PathLoc, so the list shows the public address of each
				// URL path.
				if (str.Length == 0)
					return string.Empty;
				else
					return str.ToString(0, str.Length - 1);
			}
		}

		/// <summary>
		/// Gets the list of all jobs in the system.
		/// </summary>
		public static JobCollection GetJobList()
		{
			CodeAuditorDataSet.JobDataTable Data = CodeAuditorApplication.App.CodeAuditorDst.Job;
			JobCollection jobCollection = new JobCollection();
			
			for (int i = 0; i < Data.Count; i++)
				jobCollection.Add( new Job((CodeAuditorDataSet.JobRow) Data.Rows[i] ));

			return jobCollection;
		}

		/// <summary>
		/// Sets the last used Job where a Job is only considered used
		/// if executed.
		/// </summary>
		/// <param name="job">The Job that was executed.</param>
		public static void SetCurrentJob(Job job)
		{
			SetCurrentJob(job.JobId);
		}

		/// <summary>
		/// SetCurrentJob
		/// </summary>
		public static void SetCurrentJob(int jobId)
		{
			CodeAuditorApplication app = CodeAuditorApplication.App;
			
			CodeAuditorDataSet.JobDataTable Data = app.CodeAuditorDst.Job;
			CodeAuditorDataSet.JobRow dataRow = Data.FindByJobID(jobId);

			if (dataRow == null)
				throw new ArgumentException("JobId doesn't exist.");
			
			g_job = new Job(dataRow);			
			// The choice is persisted, so GetCurrentJob and GetCurrentPosition can restore it
			// after a restart.
			app.Config.WriteAttribute("LastJobId", jobId.ToString());
		}

		/// <summary>
		/// GetCurrentJob
		/// </summary>
		public static Job GetCurrentJob()
		{
			if (g_job != null)
				return g_job;

			CodeAuditorApplication app = CodeAuditorApplication.App;
			// Throws if the LastJobId attribute is missing or not a number.
			int iJobId = int.Parse( app.Config.ReadAttribute("LastJobId"));
			CodeAuditorDataSet.JobDataTable Data = CodeAuditorApplication.App.CodeAuditorDst.Job;
			CodeAuditorDataSet.JobRow jobRow = Data.FindByJobID(iJobId);

			if (jobRow == null)
				throw new ArgumentException("JobId doesn't exist");

			g_job = new Job(jobRow);
			return g_job;
		}

		/// <summary>
		/// Gets the position of the current Job in the Jobs table.
		/// </summary>
		/// <returns>The position of the current Job in the Jobs table.</returns>
		public static int GetCurrentPosition()
		{
			CodeAuditorApplication app = CodeAuditorApplication.App;
			int jobId = Int32.Parse( app.Config.ReadAttribute("LastJobId"));
			CodeAuditorDataSet.JobDataTable table = CodeAuditorApplication.App.CodeAuditorDst.Job;

			for(int i = 0; i < table.Count; i++)
			{
				if(table[i].JobID == jobId)
					return i;
			}

			// An unknown stored ID falls back to the first row; only an empty table throws.
			if(table.Count == 0)
				throw new ArgumentException("JobId doesn't exist");
			else
				return 0;

		}

		public void Delete()
		{
			//
			// Delete report
			//
			foreach( CodeAuditorDataSet.ReportRow reportRow in m_job.GetReportRows() )
				reportRow.Delete();

			//
			// Delete job row
			//
			m_job.Delete();
		}

        /// <summary>
        /// Ensures this Job can be corretly deleted
        /// </summary>
        public bool CanDelete()
        {
        	// Delete removes only report rows, so paths and job rules must be removed before it is
        	// called.
        	return m_job.GetJobRuleRows().Length == 0 && m_job.GetPathRows().Length == 0;
        }

		public void ResetKillJob()
		{
			m_bKillJob = false;
		}

		/// <summary>
		/// Sets the flag that Execute polls before each path and each file; Execute clears it when
		/// it aborts.
		/// </summary>
		public void CommitSuicide()
		{
			m_bKillJob = true;
		}

		#region Load
		private void CheckFile(Rule item, string sFileContents, string file)
		{
			CheckResult result = item.Check(sFileContents, file);
		}
		#endregion Load

		#region Execute
		/// <summary>
		/// First the paths are expanded into a queue of file names or URIs, then every enabled rule
		/// is applied to each one. Errors and matches go into one queue, which is saved as the
		/// report only if the run is not aborted.
		/// </summary>
		public ExecutionResult Execute()
		{
			m_iFilesProcessed = 0;
			m_iFilesMatched = 0;
			m_timeStart = DateTime.Now;
			
			// Save First
			CodeAuditorApplication.App.TrySave();

			Queue qErrors = new Queue();
			Queue qFiles = new Queue();

			foreach( Path path in this.Paths )
			{
				string sExt;

				// An abort here returns before anything is saved, so no report is written for the
				// run.
				if (m_bKillJob)
				{
					m_bKillJob = false;
					return ExecutionResult.Aborted;
				}

				if (path.Enabled == false)
				{
					continue;
				}

				switch(path.PathType)
				{
					case PathTypes.File:										
						sExt = System.IO.Path.GetExtension(path.PathLocation);
						if(sExt == null) sExt = string.Empty;
						
						switch (sExt)
						{
							// The .xen file itself is checked, and so is every file, ftp, http or
							// https address it lists. Entries that are not valid URIs are dropped.
							case ".xen":
							//
							// XEN file ... process it
							//
								// Add the original xen file to the list
								qFiles.Enqueue(path.PathLocation);
								
								XenuReader xenuReader = null;

								try 
								{
									// Create the URL file collection
									xenuReader = new XenuReader( path.PathLocation );
        					
									// Add to the file collection
									while (xenuReader.CanRead) 
									{
										try 
										{
											// Build the URI
											Uri uri = new Uri( xenuReader.Read() );
											
											// Enqueue legal URI schemes
											if ( uri.Scheme == Uri.UriSchemeFile || 
												uri.Scheme == Uri.UriSchemeFtp ||
												uri.Scheme == Uri.UriSchemeHttp ||
												uri.Scheme == Uri.UriSchemeHttps ) 
											{
												qFiles.Enqueue( uri.AbsoluteUri );
											}
										} 
										catch ( UriFormatException  ) 
										{
											// Probably have an invalid RawURI
										}
									}
								}
								finally
								{
									if (xenuReader != null)
										xenuReader.Close();
								}
								break;
							
							case ".mde":
							case ".mdb":
							case ".adp":
								//  1. Export tables to HTML table format
								//  2. Enqueue new directory as a path
								try
								{
									AccessExporter accessExporter = new AccessExporter();
									// Tables are exported under the "temp" folder next to the
									// executable and then read like an ordinary folder without
									// recursion.
									accessExporter.BaseOutputDirectory = System.IO.Path.Combine(Application.StartupPath, "temp");
									accessExporter.ExportMode = ExportMode.ExportData;
									accessExporter.Export( path.PathLocation );
									
									Queue q = GetFiles( accessExporter.LastOutputDirectory, false, path, qErrors );

									foreach(object q2 in q)
										qFiles.Enqueue(q2);
								}
								catch(Exception ex)
								{
									System.Diagnostics.Debug.Write(ex);
									CheckResult cr = new CheckResult();
									// Negative rule IDs mark failures that are not rule results:
									// -1 is a file that could not be loaded, -2 a folder that was
									// not found, and -3 an export that failed.
									cr.RuleId = -3; //Code for exporting access data failed
									cr.Filename = path.PathLocation;
									cr.ResultCode = CheckCodes.HttpUnknownError;
									cr.Notes = ex.Message;
									qErrors.Enqueue(cr);
								}
								break;						

							default:
								qFiles.Enqueue(path.PathLocation);
								break;
						}
					break;

					case PathTypes.Folder:
						//
						// Include recurse variable
						//
						try 
						{
							Queue qtmpFiles = GetFiles(path.PathLocation, path.Recurse, path, qErrors);

							// Add to the list
							foreach(object tmpFile in qtmpFiles) 
							{
								qFiles.Enqueue(tmpFile);
							}
						}
						catch
						{
							// If the folder cannot be listed, the folder path is queued as if it
							// were a single file.
							qFiles.Enqueue(path.PathLocation);
						}
						break;

					case PathTypes.Url:
						try
						{
							Queue qtmpFiles = GetFiles(path.PathLocation, path.Recurse, path, qErrors);
							
							// Add to the list
							foreach(string tmpFile in qtmpFiles) 
							{
								int x = path.PathLocation.Length;
								if (!path.PathLocation.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
									x = x + 1;
								StringBuilder strUrl = new StringBuilder();
								strUrl.Append(path.RootUrl);
								if (!path.RootUrl.EndsWith("/"))
									strUrl.Append("/");
								strUrl.Append(tmpFile.Substring(x));
								strUrl.Replace('\\', '/');
								qFiles.Enqueue(strUrl.ToString());
							}
						}
						catch(Exception ex)
						{
							// A path that cannot be listed is reported, as a missing folder is.
							CheckResult cr = new CheckResult();
							cr.RuleId = -2;
							cr.Filename = path.PathLocation;
							cr.ResultCode = CheckCodes.FileAccessFailed;
							cr.Notes = ex.Message;
							qErrors.Enqueue(cr);
						}
						break;
				}
			}

			//
			// Calculate results for each file
			//
			IEnumerator eFile = qFiles.GetEnumerator();
			WebClient oWebClient = new WebClient();

			JobRule[] jobrules = JobRules;
			// Counted after expansion, so this includes XEN entries and exported tables, not just
			// the configured paths.
			m_iFileCount = qFiles.Count;
			
			while( eFile.MoveNext() )
			{
				if (m_bKillJob)
				{
					m_bKillJob = false;     
					return ExecutionResult.Aborted;
				}
				m_iFilesProcessed++;
				string file = (string) eFile.Current;
				// Every queued entry must parse as an absolute URI; a relative entry throws here
				// and ends the whole run.
				Uri uri = new Uri(file);
				
				m_sFileName = file;
                // Pumps the UI message loop so progress events are shown and an abort click can
                // set the kill flag.
                Application.DoEvents();
				string sFileContents = "";
				string loadedFilename = "";
				CheckResult cr=null;
				bool bApplicable = false;


				// For each rule. we have to check if it matches
				// the filter
				foreach( JobRule jobRule in jobrules )
				{
					if (!jobRule.IsEnabled)
					{
						continue;
					}

					Rule rule = jobRule.RuleData;

					if (rule.MatchesFilter(file))
					{
						bApplicable = true;
						if (rule.CheckWhat == RuleCheckWhat.FileName)
						{
							continue;
						}
						if (loadedFilename != file)
						{
							try
							{
								StreamReader oStreamReader = new StreamReader(oWebClient.OpenRead(file));
								sFileContents = oStreamReader.ReadToEnd();
								oStreamReader.Close();
								loadedFilename = file;
							}
							catch (Exception exError)
							{
								bApplicable = false;
								Debug.Write(exError);
								cr = new CheckResult();
								cr.RuleId = -1; //Code for cannot load file
								cr.Filename = file;
								cr.ResultCode = CheckCodes.HttpUnknownError;
								cr.Notes = exError.Message;
								qErrors.Enqueue(cr);
							}
							// Stops after the first load attempt; later rules reuse the contents
							// loaded here.
							break;					
						}
					}
				}	
				if (!bApplicable)
				{
					continue;
				}
		
				foreach( JobRule jobRule in jobrules )
				{
					if (!jobRule.IsEnabled)
					{
						continue;
					}
					Rule rule = jobRule.RuleData;
					m_sRuleName = rule.RuleName;
					OnFileProcessed( EventArgs.Empty );
					
					if (rule.MatchesFilter(file))
					{
						switch(rule.CheckWhat)
						{
							case RuleCheckWhat.FileContents :
							case RuleCheckWhat.FileName :								
								cr = rule.Check(sFileContents, file);							
								if (cr.ResultCode == CheckCodes.BailOut)
									return ExecutionResult.Aborted;
								// The next rules check the text as this rule's replacements left it.
								if (cr.ReplaceLineNo.Count > 0)
									sFileContents = File.ReadAllText(file);
								if (cr.ResultCode == CheckCodes.FileIgnored)
								{
									// Should be not inserted into the table
									// File has been ignored due to a finding.ignoreline file
									continue;
								}
								if ((uri.Scheme == Uri.UriSchemeHttp) || (uri.Scheme == Uri.UriSchemeHttps))
									cr.Notes = "HTML output from the Web Server. Not source code";
								else
									cr.Notes = " ";
								// Anything but CheckFalse is recorded, including non-match codes
								// other than FileIgnored and BailOut.
								if (cr.ResultCode != CheckCodes.CheckFalse)
								{
									cr.Filename = file;
									m_iFilesMatched++;
									OnFileMatched( EventArgs.Empty );
									qErrors.Enqueue(cr);
								}
								break;

							case RuleCheckWhat.ValidateHtml:                                
								// Export file to output file(s) to %temp%
								string path;
								// One fixed temp file is reused for every HTML check, so runs at
								// the same time overwrite each other's input.
								path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "CyvetoCa_TempValidatorFile.htm");
								System.IO.StreamWriter sr = new System.IO.StreamWriter(path, false);
								sr.Write(sFileContents);
								sr.Flush();
								sr.Close();
								HtmlTidyAccess tidyAccess = new HtmlTidyAccess(path);
								tidyAccess.StartTidy();

								// Store the result of validation
								if (tidyAccess.ResultText == null || tidyAccess.ResultText == "")
								{
									// Should be not inserted into the table
									continue;
								}
								else
								{
                                    CheckResult crHtmlVal = new CheckResult();
                                    crHtmlVal.Filename = file;
                                    crHtmlVal.Notes = (tidyAccess.ResultText == "")
                                        ? "Document validated successfully!!"
                                        : tidyAccess.ResultText;
                                    
                                    // Code to identify the HTML validated
                                    crHtmlVal.RuleId = rule.RuleId;

                                    m_iFilesMatched++;
                                    OnFileMatched(EventArgs.Empty);
                                    qErrors.Enqueue(crHtmlVal);
								}
								break;
								
							default:
								continue;
						}
					}
				}
			}

			int iRuleCount = 0;
			foreach (JobRule jobRule in JobRules)
			{
				if (jobRule.IsEnabled)
					iRuleCount++;
			}
			CodeAuditorApplication.App.DataAccess.SaveReport(m_job, CodeAuditorApplication.App.CodeAuditorDst, qErrors);

            //-----------------------------------------------------------------
            // We need to generate some stats about the rule
            //-----------------------------------------------------------------

            m_timeEnd = DateTime.Now;
			Data da = CodeAuditorApplication.App.DataAccess;
			ExecutionStats.StartTime = m_timeStart;
			ExecutionStats.EndTime = m_timeEnd;
			ExecutionStats.TimeTaken = m_timeEnd - m_timeStart;
			// These counts are read after SaveReport, so they reflect the report just stored.
			ExecutionStats.FailedFiles = da.FailedFiles( m_job );
			ExecutionStats.FailedRules = da.FailedRules( m_job );
			ExecutionStats.ErrorsMatched = m_iFilesMatched;
			ExecutionStats.FilesProcessed = m_iFilesProcessed;
			ExecutionStats.FileCount = m_iFileCount;
			ExecutionStats.ExecutedRules = iRuleCount;
			ExecutionStats.RuleCount = JobRules.Length;

			return ExecutionResult.Successful;
		}

		/// <summary>
		/// This function will return a list of files within a
		/// sDir folder. It can choose to filter the results,
		/// recurse through subfolders and filter the folders.
		/// </summary>
		protected Queue GetFiles(string sDir, bool bRecurse, Path oPath, Queue qResults)
		{
			// Returns matching files depth first. A missing directory is logged to qResults as
			// error -2 and gives an empty queue.
			Queue qRet = new Queue();


			if (!Directory.Exists(sDir))
			{
				CheckResult cr = new CheckResult();
				cr.RuleId = -2; //Code for folder not found
				cr.Filename = sDir;
				cr.ResultCode = CheckCodes.FileNotFound;
				cr.Notes = "File/Folder does not exist";
				qResults.Enqueue(cr);
				return qRet;
			}
    

			string[] saFiles = Directory.GetFiles(sDir);
			
			//
			// Add files
			//
			foreach( string sFile in saFiles )
				if (!oPath.Filter(sFile))
					qRet.Enqueue(sFile);
			
			if (bRecurse)
			{
				//
				// Recurse through directories
				//
				string[] saDirs = Directory.GetDirectories(sDir);

				foreach(string sSubDir in saDirs)
				{
					if (!oPath.Filter(sSubDir))
					{
						Queue qTmp = GetFiles(sSubDir, bRecurse, oPath, qResults);

						IEnumerator ie = qTmp.GetEnumerator();
						while(ie.MoveNext())
							qRet.Enqueue(ie.Current);
					}
				}
			}
			
			return qRet;
		}
		#endregion Execute

		/// <summary>
		/// Gets the Job's ID.
		/// </summary>
		public int JobId
		{
			get { return m_job.JobID; }
		}

		/// <summary>
		/// Tests if job_name is a valid job name
		/// </summary>
		public static bool CheckJobName(Job job, string sJobName)
		{
			// Names are compared after trimming and with case, but the setter stores the untrimmed
			// value.
			sJobName = sJobName.Trim();
			
			if (sJobName.Length == 0)
				throw new ArgumentException("Job name can not be empty.");

			// Throws instead of returning false, so the setter's false branch is never reached.
			foreach (CodeAuditorDataSet.JobRow row in job.m_job.Table.Rows)
			{
				if (row == job.m_job)
					continue;

				if (row.JobName == sJobName)
					throw new ArgumentException("Job name has to be unique.");
			}
			
			return true;
		}
		
		public string JobName
		{
			get 
			{
				return m_job.JobName;
			}
			set 
			{
				if (CheckJobName(this, value) == false)
					return;

				m_job.JobName = value;
				//- Nasty hack to get the job name in the treenode to update
				if (JobCountChanged != null)
					JobCountChanged(this, new EventArgs());
			}
		}


		public string Notes
		{
			get 
			{
				return m_job.JobNote;
			}
			set 
			{
				m_job.JobNote = value;
			}
		}

		/// <summary>
		/// Gets the number of files checked by this Job.
		/// </summary>
		public int ExecutionFileCount
		{
			get
			{
				return m_iFileCount;
			}
		}

		public string JobCount
		{
			get
			{
				return ToString();
			}
		}

		public EventHandler JobCountChanged;

		private void jr_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			if (JobCountChanged != null)
				JobCountChanged(sender, new EventArgs());
		}

        public override string ToString()
        {
            return string.Format("{0} ({1} rules)",
                m_job.JobName,
                m_job.GetJobRuleRows().Length);
        }

		public override int GetHashCode() { return m_job.GetHashCode(); }
		/// <summary>
		/// Two Jobs are equal when they wrap the same row; anything else is not equal.
		/// </summary>
		public override bool Equals(object obj) { return obj is Job && m_job.Equals(((Job)obj).m_job); }

        public Report CreateReport(ReportType reportType)
        {
            return ReportFactory.Create(reportType, this, this.ExecutionStats);
        }

        #region Job Scheduling
        public bool HasSchedule
        {
            get
            {
                try
                {
                    // Get Tasks path
                    //
                    ScheduledTasks st = new ScheduledTasks();
                    string[] tn = st.GetTaskNames();
                    // Compared without case because task names may come back with different
                    // casing.
                    string taskName = taskPrefix.ToLower() + JobName.ToLower() + taskSuffix.ToLower();

                    for (int i = 0; i != tn.Length; ++i)
                        if (tn[i].ToLower() == taskName)
                            return true;

                    return false;
                }
                catch
                {
                    return false;
                }
            }
        }

        public string ScheduleString
        {
            get
            {
                if (!HasSchedule) return String.Empty;

                try
                {
                    // Get Tasks path
                    //
                    ScheduledTasks st = new ScheduledTasks();
                    string taskName = taskPrefix + JobName + taskSuffix;
                    Task nt = st.OpenTask(taskName);

                    if (nt == null) return string.Empty;
                    taskName = "";

                    foreach (Trigger trg in nt.Triggers)
                        taskName += trg.ToString() + Environment.NewLine;

                    return taskName;
                }
                catch
                {
                    return String.Empty;
                }
            }
        }

        public bool EditSchedule()
        {
            try
            {
                // Get Tasks path
                //
                ScheduledTasks st = new ScheduledTasks();
                string[] tn = st.GetTaskNames();
                Task nt;
                string realTaskName = taskPrefix + JobName + taskSuffix;
                // Decided before creating the task, so cancelling the dialog deletes only a task
                // made here.
                bool ntIsNew = !HasSchedule;

                // Open the existing task or create a new one
                //
                if (!ntIsNew)
                    nt = st.OpenTask(realTaskName);
                else
                    nt = st.CreateTask(realTaskName);

                nt.ApplicationName = Application.ExecutablePath;
                nt.Parameters = ReRunArguments;
                nt.WorkingDirectory = Application.StartupPath;
                nt.Comment = "Created by " + Application.ProductName;

                // Saved before the dialog, which needs a stored task to edit.
                nt.Save();

                if (nt.DisplayPropertySheet(Task.PropPages.Task | Task.PropPages.Schedule) == false)
                {
                    if (ntIsNew) st.DeleteTask(nt.Name);
                    return false;
                }

                nt.Save();
                return true;
            }
            catch { return false; }
        }

        public void DeleteSchedule()
        {
            ScheduledTasks st = new ScheduledTasks();
            string[] tn = st.GetTaskNames();
            string taskName = taskPrefix + JobName + taskSuffix;

            if (HasSchedule)
            {
                st.DeleteTask(taskName);
            }
        }
        #endregion

        #region Email Properties

        /// <summary>
        /// Get/set whether Job has email parameters set or not
        /// </summary>
        public bool HasEmail
        {
            set { m_hasEmail=value;}
            get {return m_hasEmail;}
        }

        /// <summary>
        /// Email Recipients
        /// </summary>
        public string EmailTo
        {
            set { m_emailTo = value; }
            get { return m_emailTo; }
        }
        /// <summary>
        /// CC Recipients
        /// </summary>
        public string EmailCc
        {
            set { m_emailCc = value; }
            get { return m_emailCc; }
        }
        /// <summary>
        /// BCC Recipients
        /// </summary>
        public string EmailBcc
        {
            set { m_emailBcc = value; }
            get { return m_emailBcc; }
        }
        /// <summary>
        /// Email Subject
        /// </summary>
        public string EmailSubject
        {
            set { m_emailSubject = value; }
            get {
                // Null or empty falls back to a subject that includes the job name.
                if (m_emailSubject == null || m_emailSubject == String.Empty)
                    return "CYVETO Code Auditor Report - " + JobName;
                else
                    return m_emailSubject;
            }
        }

        /// <summary>
        /// Outputs XML string representing Email Properties of Job
        /// </summary>
        /// <returns>XML formatted string</returns>
        private string GetEmailProperties()
        {
            XmlDocument ep = new XmlDocument();

            if (m_hasEmail == true)
            {
                ep.AppendChild(ep.CreateElement("Email"));
                ep.DocumentElement.SetAttribute("EmailTo", m_emailTo);
                ep.DocumentElement.SetAttribute("EmailCc", m_emailCc);
                ep.DocumentElement.SetAttribute("EmailBcc", m_emailBcc);
                ep.DocumentElement.SetAttribute("EmailSubject", m_emailSubject);
                
                return ep.DocumentElement.OuterXml;
            }
            // With e-mail turned off, an empty string is stored, and loading it leaves HasEmail
            // false.
            return "";
        }
        #region Read Email Properties From Database
        /// <summary>
        /// Load email properties
        /// </summary>
        public void LoadEmailProperties()
        {
            if (m_job.IsEmailXmlNull())
                return;
            SetEmailProperties(m_job.EmailXml);
        }
        #endregion

        #region Save Email Properties to CodeAuditorDataSet.JobRow
        /// <summary>
        /// SaveEmailProperties
        /// </summary>
        public void SaveEmailProperties()
        {
        	this.m_job.EmailXml= this.GetEmailProperties();
        }

        #endregion

        #region Set Email Properties From String (XML)
        private void SetEmailProperties(string emailXml)
        {
            if ((emailXml == null) || (emailXml == ""))
                return;

            try
            {
                XmlDocument ep = new XmlDocument();
                // A null resolver stops the stored XML from loading external entities or DTDs.
                ep.XmlResolver = null;
                ep.LoadXml(emailXml);
                
                m_emailTo=ep.DocumentElement.GetAttribute("EmailTo");
                m_emailCc = ep.DocumentElement.GetAttribute("EmailCc");
                m_emailBcc = ep.DocumentElement.GetAttribute("EmailBcc");
                m_emailSubject = ep.DocumentElement.GetAttribute("EmailSubject");
                // Any well-formed XML counts as e-mail set, even if some attributes are missing;
                // missing ones read as empty strings.
                m_hasEmail = true;
            }
            catch
            {
                m_hasEmail = false;
            }
        }
        #endregion

        #region EmailReport
        /// <summary>
        /// EmailReport -- send email using input parameters from .job and current report
        /// </summary>
        public void EmailReport(ReportType reportType)
        {
        }
        #endregion
        #endregion
        #region Rerun Jobs

        /// <summary>
        /// Lists the arguments required to rerun job
        /// </summary>
        public string ReRunArguments
        {
            get
            {
                // Each argument is quoted so that job names with spaces survive parsing on the
                // command line.
                return "\"/Job:" + JobName + "\" \"/Email\"";
            }
        }
        /// <summary>
        /// Customize command-line to provide parameters to rerun job
        /// </summary>
        public string ReRunBatchFile
        {
            get
            {
                // The program's path is quoted so that a folder with spaces stays one command.
                string bat = "\"{0}\" {1}\n" +
                "rem run explorer on the report"
                ;
                return String.Format(bat,
                Application.ExecutablePath,
                ReRunArguments
                );
            }
        }

        #endregion

    }
}
