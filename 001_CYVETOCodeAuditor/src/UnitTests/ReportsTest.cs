using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using CYVETO.CodeAuditor.WindowsUI;
using BPath = CYVETO.CodeAuditor.Business.Path;
using BReportType = CYVETO.CodeAuditor.Business.ReportType;
using IOPath = System.IO.Path;
using ReportType = CYVETO.CodeAuditor.WindowsUI.ReportType;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Reports, their e-mail, schedules and the scheduled run (/Job:), on jobs of their own.
	/// </summary>
	[TestFixture, Apartment(ApartmentState.STA)]
	public class ReportsTest
	{
		private ArrayList dirs = new ArrayList();
		private string ruleName;

		private string NewDir()
		{
			string dir = IOPath.Combine(IOPath.GetTempPath(), "ca-reports-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			dirs.Add(dir);
			return dir;
		}

		[TearDown]
		public void Cleanup()
		{
			foreach (string dir in dirs)
				Directory.Delete(dir, true);
			dirs.Clear();
		}

		/// <summary>
		/// A new job with a TODO rule of its own over a folder whose a.txt has TODO on lines 2 and
		/// 4, run.
		/// </summary>
		private Job RunNewJob()
		{
			string dir = NewDir();
			File.WriteAllText(IOPath.Combine(dir, "a.txt"), "one\n// TODO first\nthree\nTODO second\n");
			Job job = Job.CreateNew();
			BPath path = BPath.CreateNew(job);
			path.PathType = PathTypes.Folder;
			path.PathLocation = dir;
			Rule rule = Rule.CreateNew();
			rule.RuleName = ruleName = "TODO notes " + rule.RuleId;
			rule.SearchString = "TODO";
			rule.FileFilter = "*.txt";
			rule.ShouldExist = false;
			JobRule.CreateNew(job, rule);
			CodeAuditorApplication.App.TrySave();
			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			return job;
		}

		[Test]
		public void GenerateReportWritesXmlNamingItsStylesheet()
		{
			Job job = RunNewJob();

			string xmlPath = new ReportController(job).GenerateReport(ReportType.Standard, NewDir());

			XmlDocument doc = new XmlDocument();
			doc.Load(xmlPath);
			XmlProcessingInstruction pi = (XmlProcessingInstruction) doc.SelectSingleNode("processing-instruction('xml-stylesheet')");
			string href = new Uri(Regex.Match(pi.Data, "href='([^']*)'").Groups[1].Value).LocalPath;
			Assert.AreEqual("StandardReport.xslt", IOPath.GetFileName(href));
			Assert.IsTrue(File.Exists(href), href);
			XmlNode report = doc.SelectSingleNode("/CodeAuditorDataSet/Report");
			StringAssert.EndsWith("a.txt", report["FileName"].InnerText);
			Assert.AreEqual("2, 4", report["LineNumber"].InnerText);
			Assert.AreEqual(ruleName, report["RuleName"].InnerText);
		}

		[Test]
		public void TransformReportGivesHtmlOfBothTypes()
		{
			Job job = RunNewJob();
			string xsl = IOPath.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports", "Xsl");

			string standard = job.CreateReport(BReportType.StandardReport).TransformReport(IOPath.Combine(xsl, "StandardReport.xslt"));
			string summary = job.CreateReport(BReportType.SummaryReport).TransformReport(IOPath.Combine(xsl, "EmailTemplate.xslt"));

			// Grouped by file and by rule: each group is headed by its file or rule and lists the
			// other.
			StringAssert.IsMatch("<h3>[^<]*a\\.txt</h3>", standard);
			StringAssert.IsMatch("<td>[^<]*a\\.txt</td>", standard);
			StringAssert.Contains("<h3>" + ruleName + "</h3>", standard);
			StringAssert.Contains("<td>" + ruleName + "</td>", standard);
			StringAssert.Contains("<td>2, 4</td>", standard);
			StringAssert.StartsWith("<html>", summary.Trim());
			StringAssert.Contains(job.ExecutionStats.StartTime.ToString(), summary);
		}

		[Test]
		public void SendReportEmailDeliversSummaryAndAttachments()
		{
			Job job = RunNewJob();
			job.HasEmail = true;
			job.EmailTo = "auditor@example.org";
			job.EmailSubject = "Report " + Guid.NewGuid().ToString("N");

			new ReportController(job).SendReportEmail(ReportType.Standard);

			string message = FindMail(job.EmailSubject);
			StringAssert.Contains(job.ExecutionStats.StartTime.ToString(), message);
			foreach (string name in new string[] {"ft_cyveto.gif", "reportCyvetoLogo.gif", "plus.gif", "minus.gif", "DetailedReport.htm"})
				StringAssert.Contains("filename=\"" + name + "\"", message);
			Match detailed = Regex.Match(message, "filename=\"DetailedReport.htm\"\r?\n(?:[^\r\n]+\r?\n)*\r?\n([A-Za-z0-9+/=\r\n]+)");
			StringAssert.Contains(ruleName, Encoding.UTF8.GetString(Convert.FromBase64String(detailed.Groups[1].Value)));
		}

		/// <summary>
		/// The message with that subject in the mail stand-in's folder (stubs/smtp).
		/// </summary>
		private static string FindMail(string subject)
		{
			string dir = Environment.GetEnvironmentVariable("CYVETO_MAIL_DIR");
			if (dir == null || dir == "")
			{
				string state = Environment.GetEnvironmentVariable("XDG_STATE_HOME");
				if (state == null || state == "")
					state = IOPath.Combine(Environment.GetEnvironmentVariable("HOME"), ".local", "state");
				dir = IOPath.Combine(state, "cyveto-mail");
			}
			foreach (string file in Directory.GetFiles(IOPath.Combine(dir, "new")))
			{
				string message = File.ReadAllText(file);
				if (message.IndexOf("Subject: " + subject) >= 0)
					return message;
			}
			Assert.Fail("No mail with the subject " + subject + " in " + dir);
			return null;
		}

		[Test]
		public void EditScheduleMakesTaskThatRerunsTheJob()
		{
			string oldDir = Environment.GetEnvironmentVariable("TASKSCHEDULER_DIR");
			Environment.SetEnvironmentVariable("TASKSCHEDULER_DIR", NewDir());
			try
			{
				Job job = Job.CreateNew();
				string taskName = "CYVETO.CodeAuditor - " + job.JobName;
				using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer())
				{
					// Accepts the stand-in's property sheet once it is open.
					timer.Interval = 100;
					timer.Tick += delegate
					{
						foreach (Form form in Application.OpenForms)
							if (form.Text == taskName && form.AcceptButton != null)
							{
								timer.Stop();
								form.AcceptButton.PerformClick();
								return;
							}
					};
					timer.Start();
					Assert.IsTrue(job.EditSchedule());
				}

				Assert.IsTrue(job.HasSchedule);
				StringAssert.Contains("every day", job.ScheduleString);
				Assert.AreEqual(job.ReRunArguments, new TaskScheduler.ScheduledTasks().OpenTask(taskName).Parameters);
				job.DeleteSchedule();
				Assert.IsFalse(job.HasSchedule);
			}
			finally
			{
				Environment.SetEnvironmentVariable("TASKSCHEDULER_DIR", oldDir);
			}
		}

		/// <summary>
		/// Runs the program in a copy of its folder (the folder of the tests), so the run has a
		/// database and a trial file of its own; the seed's first job gets a folder and rule there.
		/// </summary>
		[Test]
		public void JobStartRunsTheNamedJobAndRefusesAnUnknownOne()
		{
			string program = NewDir();
			CopyFolder(AppDomain.CurrentDomain.BaseDirectory, program);
			string files = NewDir();
			File.WriteAllText(IOPath.Combine(files, "a.txt"), "one\n// TODO first\n");
			Sqlite(program,
				"INSERT INTO Path (PathID, JobID, PathType, PathLoc, PathRecurse, PathEnabled, PathException, RootUrl) " +
				"SELECT IFNULL(MAX(PathID), 0) + 1, 1, 2, '" + files + "', 0, 1, '', '' FROM Path;" +
				"INSERT INTO JobRule (JobRuleID, JobID, RuleID, IsEnabled, JobRuleNote) " +
				"SELECT IFNULL(MAX(JobRuleID), 0) + 1, 1, 1, 1, '' FROM JobRule;");
			string jobName = Sqlite(program, "SELECT JobName FROM Job WHERE JobID = 1;");

			Assert.AreEqual(0, Start(program, "\"/Job:" + jobName + "\""));
			Assert.AreEqual("2", Sqlite(program, "SELECT LineNumber FROM Report WHERE JobID = 1 AND FileName LIKE '%a.txt';"));
			Assert.AreNotEqual(0, Start(program, "\"/Job:No such job\""));
		}

		private static void CopyFolder(string from, string to)
		{
			foreach (string dir in Directory.GetDirectories(from))
				CopyFolder(dir, IOPath.Combine(to, IOPath.GetFileName(dir)));
			Directory.CreateDirectory(to);
			foreach (string file in Directory.GetFiles(from))
				File.Copy(file, IOPath.Combine(to, IOPath.GetFileName(file)));
		}

		/// <summary>
		/// Runs the SQL on the database in that folder with sqlite3 and gives its output, trimmed.
		/// </summary>
		internal static string Sqlite(string folder, string sql)
		{
			ProcessStartInfo info = new ProcessStartInfo("sqlite3", "CodeAuditor.mdb");
			info.WorkingDirectory = folder;
			info.UseShellExecute = false;
			info.RedirectStandardInput = info.RedirectStandardOutput = true;
			using (Process process = Process.Start(info))
			{
				process.StandardInput.Write(sql);
				process.StandardInput.Close();
				string output = process.StandardOutput.ReadToEnd();
				process.WaitForExit();
				Assert.AreEqual(0, process.ExitCode, sql);
				return output.Trim();
			}
		}

		/// <summary>
		/// Runs the program in that folder with the arguments and gives its exit code.
		/// </summary>
		private static int Start(string folder, string arguments)
		{
			ProcessStartInfo info = new ProcessStartInfo("mono", "CYVETO.CodeAuditor.exe " + arguments);
			info.WorkingDirectory = folder;
			info.UseShellExecute = false;
			info.RedirectStandardOutput = info.RedirectStandardError = true;
			info.EnvironmentVariables["MONO_IOMAP"] = "all";
			// A user of its own (home folder, application data, registry), so the run's trial use
			// is counted there and not in the account that runs the tests.
			info.EnvironmentVariables["HOME"] = folder;
			info.EnvironmentVariables.Remove("XDG_CONFIG_HOME");
			using (Process process = Process.Start(info))
			{
				process.StandardOutput.ReadToEndAsync();
				string errors = process.StandardError.ReadToEnd();
				Assert.IsTrue(process.WaitForExit(120000), "The program did not end: " + arguments);
				Console.WriteLine(arguments + " -> " + process.ExitCode + " " + errors);
				return process.ExitCode;
			}
		}
	}
}
