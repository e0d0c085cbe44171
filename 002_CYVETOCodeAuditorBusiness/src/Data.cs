using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Collections;
using CYVETO.CodeAuditor.Business;


namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// This class is designed, ultimately, to be able to access any db that supports
	/// the OleDb interface.
	/// Currently in its current state it is designed soley to identify an MS Access db
	/// via its xml ini file and connect to it using the Microsoft JET OLE DB provider.
	/// </summary>
	public class Data
	{
		/// <summary>
		/// One adapter per table, in the same order as tables; index i of one array must match
		/// index i of the other.
		/// </summary>
		private OleDbDataAdapter[] _das;
		private string[] tables = new string[] {"Rule", "Job", "JobRule", "Path", "RuleException", "Report"};

		public Data()
		{
			//create connection string and dataset
			string connectionString = CommonCode.GetDbConnString();
			// Adapters share one connection that stays closed; Fill and Update open and close it
			// as needed.
			ReloadDataSet(connectionString);
			_isValid = true;
		}

		public void ReloadDataSet(string connectionString)
		{
			OleDbConnection conn = new OleDbConnection(connectionString);
			_das = new OleDbDataAdapter[tables.Length];
			for(int i = 0; i < tables.Length; i++)
			{
				_das[i] = new OleDbDataAdapter(string.Format("SELECT * FROM [{0}]", tables[i]), conn);
				// The command builder generates insert, update and delete commands for the
				// adapter; it only needs to exist, so the local is not kept.
				OleDbCommandBuilder cb = new OleDbCommandBuilder(_das[i]);
				_das[i].TableMappings.Add("Table", tables[i]);
			}
		}

        /// <summary>
        /// Any failure stops filling the remaining tables and marks the object invalid instead of
        /// throwing.
        /// </summary>
        public void LoadDataSet(CodeAuditorDataSet dst)
		{
			try
			{
				for(int i = 0; i < _das.Length; i++)
				{
                    Console.Out.WriteLine(tables[i]);
					_das[i].Fill(dst);
				}
			}
			catch(Exception ex)
			{
                Console.Out.WriteLine(ex.Message);
				_isValid = false;
			}
		}


		private bool _isValid;
		public bool IsValid
		{
			get { return _isValid; }
		}


		public void SaveDataSet(CodeAuditorDataSet dst)
		{
			try
			{
				// Only the changed rows are sent, and each row is accepted as it is written. On
				// failure the errors are written to the console and thrown, so only the rows not
				// yet written remain pending in dst.
				if(dst.HasChanges())
				{
					// Each adapter writes the table mapped to its own name; tables are written in
					// array order, so parents in the list precede children.
					for(int i = 0; i < _das.Length; i++)
						_das[i].Update(dst);
					dst.AcceptChanges();
				}
			}
			catch(Exception ex)
			{
				Console.Out.WriteLine(ex.Message);
				if(dst.HasErrors)
				{
                    foreach(DataTable table in dst.Tables)
					{
						if(!table.HasErrors)
							continue;

						foreach(DataRow row in table.GetErrors())
							foreach(DataColumn col in row.GetColumnsInError())
                                Console.Out.WriteLine(row.GetColumnError(col));
					}

				}
				throw;
			}
		}


		/// <summary>
		/// The job's report rows in the dataset are deleted and saved before the new results are
		/// added. The results queue is read but not emptied.
		/// </summary>
		public void SaveReport(CodeAuditorDataSet.JobRow job, CodeAuditorDataSet dst, Queue results)
		{
			//delete all associated report lines
			for(int i = dst.Report.Rows.Count - 1; i >= 0; i--)
				if(dst.Report[i].JobID == job.JobID)
					dst.Report.Rows[i].Delete();
			SaveDataSet(dst);
			
			CodeAuditorDataSet.ReportRow row;
			CodeAuditorDataSet.ReportDataTable table = dst.Report;
			foreach( CheckResult cr in results )
			{
				row = table.NewReportRow();
				row.JobID = job.JobID;
				row.FileName = cr.Filename;
				row.LineNumber = cr.LineNo.ToString();
				row.ReplacedLines = cr.ReplaceLineNo.ToString();
				row.RuleID = cr.RuleId;
				row.Notes = cr.Notes;
				row.DateCreated = row.DateUpdated = DateTime.Now;
				row.EmpCreated = row.EmpUpdated = System.Environment.MachineName;
				table.AddReportRow(row);
			}
			SaveDataSet(dst);
		}

		/// <summary>
		/// Counts distinct file names reported for the job; any error returns 0, so a failure looks
		/// like a clean job.
		/// </summary>
		public int FailedFiles(CodeAuditorDataSet.JobRow job)
		{
			//create connection string
			string connectionString = CommonCode.GetDbConnString();
			OleDbConnection conn = new OleDbConnection(connectionString);
			try
			{
				OleDbCommand sqlComm = 
					new OleDbCommand( "SELECT COUNT(*) FROM (SELECT DISTINCT Report.FileName\r\n" +
					"\t\t\t\t\t  FROM Report \r\n" +
					"\t\t\t\t\t  WHERE JobID = ?)", conn);
				sqlComm.Parameters.Add("@JobID", job.JobID);
				conn.Open();
				return Convert.ToInt32(sqlComm.ExecuteScalar().ToString());
			}
			catch
			{
				return 0;
			}
			finally
			{
				conn.Close();
			}
		}

		/// <summary>
		/// Counts distinct rule IDs reported for the job, with the same 0-on-error behaviour as
		/// FailedFiles.
		/// </summary>
		public int FailedRules(CodeAuditorDataSet.JobRow job)
		{
			//create connection string
			string connectionString = CommonCode.GetDbConnString();
			OleDbConnection conn = new OleDbConnection(connectionString);
			try
			{
				OleDbCommand sqlComm = 
					new OleDbCommand( "SELECT COUNT(*) FROM (SELECT DISTINCT Report.RuleID\r\n" +
					"\t\t\t\t\t  FROM Report \r\n" +
					"\t\t\t\t\t  WHERE JobID = ?)", conn);
				sqlComm.Parameters.Add("@JobID", job.JobID);
				conn.Open();
				return Convert.ToInt32(sqlComm.ExecuteScalar().ToString());
			}
			catch
			{
				return 0;
			}
			finally
			{
				conn.Close();
			}
		}

	}
}
