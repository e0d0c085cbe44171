/*
 * Runs jobs, paths and rules through the Business classes and checks the results. Each test
 * usually builds a job with NewJob, which saves it through CodeAuditorApplication.App.TrySave,
 * then runs Job.Execute and reads the outcome back from the shared Report table through
 * ReportRows. Init makes a fresh temporary folder for the files to scan, and Cleanup deletes it
 * with everything in it. Jobs made by NewJob are not deleted afterwards, so ReportRows filters by
 * JobID to see only the current job's rows.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Xml;

using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using Path = CYVETO.CodeAuditor.Business.Path;
using Rule = CYVETO.CodeAuditor.Business.Rule;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Jobs, paths and rules through the Business classes, on the database beside the tests.
	/// </summary>
	[TestFixture]
	public class BusinessTest
	{
		/// <summary>
		/// Temporary folder for the current test, set by Init and removed by Cleanup.
		/// </summary>
		private string dir;

		[SetUp]
		public void Init()
		{
			// A new GUID in "N" form (32 hex digits, no dashes) keeps the folders of different
			// tests and runs apart.
			dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ca-business-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
		}

		[TearDown]
		public void Cleanup()
		{
			// Recursive delete, so the files a test wrote go with the folder.
			Directory.Delete(dir, true);
		}

		/// <summary>
		/// A new job with one path and one enabled content rule on the given path.
		/// </summary>
		private static Job NewJob(PathTypes type, string location, string filter)
		{
			Job job = Job.CreateNew();
			Path path = Path.CreateNew(job);
			path.PathType = type;
			path.PathLocation = location;
			// A new rule gets no name here, so it keeps the default name that Rule.CreateNew gives
			// it.
			Rule rule = Rule.CreateNew();
			rule.SearchString = "TODO";
			rule.FileFilter = filter;
			rule.ShouldExist = false;
			JobRule.CreateNew(job, rule);
			// Saves the new job, path and rule rows before any test runs or reloads the job.
			CodeAuditorApplication.App.TrySave();
			return job;
		}

		private static DataRow[] ReportRows(Job job)
		{
			// The JobID filter keeps other jobs' rows out, and sorting by FileName gives a stable
			// order for index 0.
			return CodeAuditorApplication.App.CodeAuditorDst.Report.Select("JobID=" + job.JobId, "FileName");
		}

		[Test]
		public void CreatedJobSurvivesSaveAndReload()
		{
			// The jobs step holds the job list, which hears of every change to a job and its rules.
			Job.GetJobList();
			Job job = NewJob(PathTypes.Folder, dir, "*.txt");
			job.JobName = "Saved " + job.JobId;
			CodeAuditorApplication.App.TrySave();

			// A second application object, made through a non-public constructor with the
			// arguments true, true, has its own data set, and the saved job is looked up there by
			// its ID.
			CodeAuditorApplication reloaded = (CodeAuditorApplication) TestHelper.CreateInstance(
				typeof(CodeAuditorApplication), new object[] {true, true}, BindingFlags.Instance | BindingFlags.NonPublic);
			CodeAuditorDataSet.JobRow row = reloaded.CodeAuditorDst.Job.FindByJobID(job.JobId);
			Assert.AreEqual("Saved " + job.JobId, row.JobName);
			// The first path row and first job rule row are the ones NewJob added, because this
			// job has no others.
			Assert.AreEqual(dir, row.GetPathRows()[0].PathLoc);
			Assert.AreEqual("TODO", row.GetJobRuleRows()[0].RuleRow.SearchString);
		}

		[Test]
		public void ExecuteReportsMatchesWithLineNumbers()
		{
			File.WriteAllText(System.IO.Path.Combine(dir, "a.txt"), "one\n// TODO first\nthree\nTODO second\n");
			File.WriteAllText(System.IO.Path.Combine(dir, "b.txt"), "nothing here\n");
			Job job = NewJob(PathTypes.Folder, dir, "*.txt");

			Assert.AreEqual(ExecutionResult.Successful, job.Execute());

			DataRow[] rows = ReportRows(job);
			Assert.AreEqual(1, rows.Length);
			StringAssert.EndsWith("a.txt", (string) rows[0]["FileName"]);
			// The line numbers of every match in one file are joined into a single row as "2, 4".
			Assert.AreEqual("2, 4", rows[0]["LineNumber"]);
			// a.txt breaks the rule and b.txt passes it, which gives one failed file and one
			// failed rule.
			Assert.AreEqual(1, job.ExecutionStats.FailedFiles);
			Assert.AreEqual(1, job.ExecutionStats.FailedRules);

			// The standard report's own query joins the saved rows to their rule.
			string xml = System.IO.Path.Combine(dir, "report.xml");
			// Writes the report XML that names StandardReport.xslt, then the XPath picks the
			// Report element whose RuleName is this job's rule.
			job.CreateReport(ReportType.StandardReport).SaveToXml(xml, "StandardReport.xslt");
			XmlDocument doc = new XmlDocument();
			doc.Load(xml);
			Assert.AreEqual("2, 4", doc.SelectSingleNode("//Report[RuleName='" + job.JobRules[0].RuleName + "']/LineNumber").InnerText);
		}

		[Test]
		public void XenAddressesAndExportedTablesAreChecked()
		{
			string listed = System.IO.Path.Combine(dir, "listed.txt");
			File.WriteAllText(listed, "TODO listed\n");
			string xen = System.IO.Path.Combine(dir, "site.xen");
			File.WriteAllText(xen, "Saved list\n" + new Uri(listed).AbsoluteUri + "\tok\n");
			Job job = NewJob(PathTypes.File, xen, "*.txt");
			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			Assert.AreEqual(new Uri(listed).AbsoluteUri, ReportRows(job)[0]["FileName"]);

			// The seed's rule 1 searches for TODO, so the exported Rule table holds a match.
			string mdb = System.IO.Path.Combine(dir, "copy.mdb");
			// The database beside the tests is copied and used as a file path, and with the *.htm
			// filter its exported tables are what get checked.
			File.Copy("CodeAuditor.mdb", mdb);
			job = NewJob(PathTypes.File, mdb, "*.htm");
			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			StringAssert.EndsWith("Rule.htm", (string) ReportRows(job)[0]["FileName"]);
		}

		[Test]
		public void MissingFolderAndBrokenDatabaseAreReported()
		{
			Job missing = NewJob(PathTypes.Folder, System.IO.Path.Combine(dir, "missing"), "*.txt");
			missing.Execute();
			// A missing folder is reported with RuleID -2; further down, a file that is not a
			// database gets -3.
			Assert.AreEqual(-2, ReportRows(missing)[0]["RuleID"]);

			string mdb = System.IO.Path.Combine(dir, "broken.mdb");
			File.WriteAllText(mdb, "not a database");
			Job job = NewJob(PathTypes.File, mdb, "*.htm");
			job.Execute();
			Assert.AreEqual(-3, ReportRows(job)[0]["RuleID"]);
			// Another job's run keeps this job's report.
			Assert.AreEqual(-2, ReportRows(missing)[0]["RuleID"]);
		}

		[Test]
		public void IgnoreNextLineInAFileThatOpensWithABlankLine()
		{
			File.WriteAllText(System.IO.Path.Combine(dir, "a.txt"), "\nTODO kept\n// CYVETO Code Auditor - Ignore next line\nTODO skipped\n");
			Job job = NewJob(PathTypes.Folder, dir, "*.txt");

			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			Assert.AreEqual("2", ReportRows(job)[0]["LineNumber"]);
		}

		[Test]
		public void RequiredPatternThatIsPresentPasses()
		{
			string file = System.IO.Path.Combine(dir, "a.txt");
			File.WriteAllText(file, "// Copyright\n");
			Rule rule = Rule.CreateNew();
			rule.SearchString = "Copyright";
			rule.ShouldExist = true;

			Assert.AreEqual(CheckCodes.CheckFalse, rule.Check(File.ReadAllText(file), file).ResultCode);
			// Deletes the rule's row so it does not stay in the shared data set.
			rule.RuleRow.Delete();
		}

		[Test]
		public void FailedSaveIsThrownAndWhatWasWrittenIsNotWrittenAgain()
		{
			CodeAuditorDataSet dst = CodeAuditorApplication.App.CodeAuditorDst;
			// The tests' own folder, where ReportsTest.Sqlite opens CodeAuditor.mdb.
			string folder = AppDomain.CurrentDomain.BaseDirectory;
			Rule rule = Rule.CreateNew();
			Job job = Job.CreateNew();
			// Another program took the new job's ID in the database first.
			ReportsTest.Sqlite(folder, "INSERT INTO Job (JobID, JobName) VALUES (" + job.JobId + ", 'taken');");
			// The save must throw because the job's ID is already in the Job table; Assert.Catch
			// accepts any exception type.
			Assert.Catch(() => CodeAuditorApplication.App.DataAccess.SaveDataSet(dst));

			ReportsTest.Sqlite(folder, "DELETE FROM Job WHERE JobID = " + job.JobId + ";");
			// Once the clash is gone, the same data set saves, and the rule created before the
			// failed save is then found in the database.
			CodeAuditorApplication.App.DataAccess.SaveDataSet(dst);
			Assert.AreEqual(rule.RuleName, ReportsTest.Sqlite(folder, "SELECT RuleName FROM Rule WHERE RuleID = " + rule.RuleId + ";"));
			job.JobRow.Delete();
			rule.RuleRow.Delete();
			// Saves the deletions so the test's rows also leave the database.
			CodeAuditorApplication.App.DataAccess.SaveDataSet(dst);
		}
	}
}
