using System;
using System.Windows.Forms;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// The program's start, and the error message the steps show.
	/// </summary>
	public class CodeAuditorForm
	{
		/// <summary>
		/// Shows an error to the user.
		/// </summary>
		public static void ApplicationError(IWin32Window owner, Exception ex)
		{
			MessageBox.Show(owner, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		[STAThread]
		public static int Main(string[] args)
		{
			CodeAuditorApplication app = CodeAuditorApplication.App;

			// A scheduled run, started with the job's ReRunArguments: "/Job:<name>" "/Email".
			string jobName = null;
			bool email = false;
			foreach (string arg in args)
			{
				if (arg.StartsWith("/Job:", StringComparison.OrdinalIgnoreCase))
					jobName = arg.Substring("/Job:".Length);
				else if (string.Compare(arg, "/Email", true) == 0)
					email = true;
			}
			if (jobName != null)
			{
				if (!app.CheckRegistration(true))
					return 1;
				return RunJob(jobName, email);
			}

			if (!app.CheckRegistration(false))
				return 1;

			FrmStartup.GetFrmStartup.Show();
			Application.Run();
			return 0;
		}

		/// <summary>
		/// Runs the named job without the wizard and, with email, mails its standard report. It
		/// becomes the current job, as a run in the wizard makes it. Errors go to standard error;
		/// the exit code is 0 only when the run (and the mail) worked.
		/// </summary>
		private static int RunJob(string jobName, bool email)
		{
			try
			{
				CodeAuditorDataSet.JobRow jobRow = null;
				foreach (CodeAuditorDataSet.JobRow row in CodeAuditorApplication.App.CodeAuditorDst.Job.Rows)
					if (row.JobName == jobName)
						jobRow = row;
				if (jobRow == null)
				{
					Console.Error.WriteLine("There is no job named \"" + jobName + "\".");
					return 2;
				}

				Job.SetCurrentJob(jobRow.JobID);
				Job job = Job.GetCurrentJob();
				if (job.Execute() != ExecutionResult.Successful)
				{
					Console.Error.WriteLine("The job \"" + jobName + "\" was aborted.");
					return 1;
				}

				if (email)
				{
					if (job.HasEmail)
						new ReportController(job).SendReportEmail(ReportType.Standard);
					else
						Console.Error.WriteLine("The job \"" + jobName + "\" has no e-mail settings; no report was sent.");
				}
				return 0;
			}
			catch (Exception ex)
			{
				Console.Error.WriteLine(ex.Message);
				return 1;
			}
		}
	}
}
