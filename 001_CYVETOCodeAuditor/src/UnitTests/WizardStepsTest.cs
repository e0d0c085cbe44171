/*
 * Drives the wizard's step forms through their own controls, found by name, on jobs and files each
 * test makes, and checks the shared application's data set afterwards. SetUp records the current
 * job and makes a fresh temporary folder, and TearDown puts the job back and deletes the folder,
 * so each test's files live under dir. The shared step forms are shown, used and hidden again, so
 * the next test finds them closed. FocusOn pumps the message queue, so moving the focus runs the
 * left control's validation and binding as a click or Tab would. Handlers that are not public are
 * reached by reflection.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using CYVETO.CodeAuditor.WindowsUI;
using Path = CYVETO.CodeAuditor.Business.Path;
using Rule = CYVETO.CodeAuditor.Business.Rule;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// The wizard's steps, driven through their own controls on jobs of the tests' own.
	/// </summary>
	[TestFixture, Apartment(ApartmentState.STA)]
	public class WizardStepsTest
	{
		/// <summary>
		/// The job that was current before the test; TearDown makes it current again.
		/// </summary>
		private Job oldJob;
		private string dir;

		[SetUp]
		public void SetUp()
		{
			oldJob = Job.GetCurrentJob();
			// The "N" format gives the GUID as 32 hex digits with no dashes, so each test gets a
			// folder name of its own.
			dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ca-wizard-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
		}

		/// <summary>Settings.xml keeps the current job, so it is set back to one the seed holds.</summary>
		[TearDown]
		public void TearDown()
		{
			Job.SetCurrentJob(oldJob);
			// The delete is recursive, so files the tests wrote (a.cs, the copied database) go
			// with the folder.
			Directory.Delete(dir, true);
		}

		private static Control Find(Control frm, string name)
		{
			// The search covers all descendants and takes the first match; an unknown name leaves
			// an empty array, so [0] throws and the test fails there.
			return frm.Controls.Find(name, true)[0];
		}

		private static Job CurrentNewJob()
		{
			// The job is saved before it is made current.
			Job job = Job.CreateNew();
			CodeAuditorApplication.App.TrySave();
			Job.SetCurrentJob(job);
			return job;
		}

		/// <summary>
		/// The name box's own check, as leaving the box runs it; true when the name is refused.
		/// </summary>
		private static bool NameRefused(FrmJobs frm, string name)
		{
			// Setting Text alone does not validate, so the handler is called directly with fresh
			// args whose Cancel starts false; Cancel set to true afterwards means the name was
			// refused.
			Find(frm, "txtJobName").Text = name;
			CancelEventArgs e = new CancelEventArgs();
			typeof(FrmJobs).GetMethod("txtJobName_Validating", BindingFlags.Instance | BindingFlags.NonPublic)
				.Invoke(frm, new object[] {frm, e});
			return e.Cancel;
		}

		[Test]
		public void AddJobAndRenameIt()
		{
			FrmJobs frm = FrmJobs.GetFrmJobs;
			frm.Show();
			// The count is taken first, so the check holds whatever jobs earlier tests left
			// behind.
			int jobs = CodeAuditorApplication.App.CodeAuditorDst.Job.Count;
			((Button) Find(frm, "btnAddJob")).PerformClick();
			Assert.AreEqual(jobs + 1, CodeAuditorApplication.App.CodeAuditorDst.Job.Count);

			Assert.IsTrue(NameRefused(frm, " "));
			Assert.IsTrue(NameRefused(frm, "Sample Job"));
			// A name built from the count is accepted, e.g. "Renamed 3" when three jobs existed
			// before the add.
			Assert.IsFalse(NameRefused(frm, "Renamed " + jobs));
			// Validating does not commit the text; WriteValue pushes it into the bound row, the
			// new job's row at the end of the table.
			Find(frm, "txtJobName").DataBindings["Text"].WriteValue();
			CodeAuditorDataSet.JobDataTable table = CodeAuditorApplication.App.CodeAuditorDst.Job;
			Assert.AreEqual("Renamed " + jobs, table[table.Count - 1].JobName);
			frm.Hide();
		}

		/// <summary>
		/// Puts the focus on a control as a click or Tab does; the control left is validated.
		/// </summary>
		internal static void FocusOn(Control control)
		{
			control.Focus();
			// Focus only queues the change; DoEvents lets Leave, Validating and the binding update
			// run before the test goes on.
			Application.DoEvents();
		}

		[Test]
		public void RenameAfterAddChangesTheSelectedJobOnly()
		{
			FrmJobs frm = FrmJobs.GetFrmJobs;
			frm.Show();
			Button add = (Button) Find(frm, "btnAddJob");
			add.PerformClick();
			// Two adds leave an earlier new job whose name must stay unchanged, which catches a
			// rename that hits the wrong row.
			add.PerformClick();
			CodeAuditorDataSet.JobDataTable table = CodeAuditorApplication.App.CodeAuditorDst.Job;
			string before = table[table.Count - 2].JobName;
			// The name comes from the row count, e.g. "Audit 12" when the table holds 12 jobs.
			string name = "Audit " + table.Count;
			Control txtJobName = Find(frm, "txtJobName");
			// The add moves the focus, and DoEvents lets that happen before Focused is read.
			Application.DoEvents();
			Assert.IsTrue(txtJobName.Focused, "Add puts the focus in the name box.");
			txtJobName.Text = name;
			FocusOn(Find(frm, "txtJobNotes"));

			Assert.AreEqual(name, table[table.Count - 1].JobName);
			Assert.AreEqual(before, table[table.Count - 2].JobName);
			// The job list shows the name with the job's rule count, which is "(0 rules)" for a
			// new job.
			Assert.AreEqual(name + " (0 rules)", Find(frm, "cboJobs").Text);
			Assert.AreEqual(name, txtJobName.Text);
			frm.Hide();
		}

		[Test]
		public void EmptyDatabaseChosenInThePathBoxKeepsItsNewJob()
		{
			File.Copy(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CodeAuditor.mdb"), System.IO.Path.Combine(dir, "CodeAuditor.mdb"));
			// Copies the database from the test output folder, and the statements empty its Job,
			// JobRule, Path and Report tables, so the chosen database holds no jobs.
			ReportsTest.Sqlite(dir, "DELETE FROM Job; DELETE FROM JobRule; DELETE FROM Path; DELETE FROM Report;");
			// The configured database path is kept so that finally can reload it.
			string dbPath = CodeAuditorApplication.App.Config.ReadAttribute("DbPath");
			FrmJobs frm = FrmJobs.GetFrmJobs;
			frm.Show();
			try
			{
				Control txtDbPath = Find(frm, "txtDbPath");
				// The box gets the focus first, so that leaving it after typing runs its check and
				// loads the new database.
				FocusOn(txtDbPath);
				txtDbPath.Text = System.IO.Path.Combine(dir, "CodeAuditor.mdb");
				FocusOn(Find(frm, "txtJobNotes"));
				Assert.AreEqual(0, CodeAuditorApplication.App.CodeAuditorDst.Job.Count);

				// Any prompt the delete raises is answered through its accept button.
				JobRunTest.AnswerPrompts<Form>(box => box.AcceptButton.PerformClick(),
					() => ((Button) Find(frm, "btnDeleteJob")).PerformClick());
				((Button) Find(frm, "btnAddJob")).PerformClick();
				FocusOn(txtDbPath);
				FocusOn(Find(frm, "txtJobNotes"));
				// Focusing and leaving the path box again without changing it must keep the job
				// that was just added; a reload would drop it.
				Assert.AreEqual(1, CodeAuditorApplication.App.CodeAuditorDst.Job.Count, "Leaving the unchanged path box reloads nothing.");
			}
			finally
			{
				frm.Hide();
				// This runs even when an assertion fails, so later tests work on the configured
				// database again.
				CodeAuditorApplication.App.ReloadDatabase(dbPath);
			}
		}

		[Test]
		public void AddFolderPath()
		{
			Job job = CurrentNewJob();
			using (FrmChooseFileType frm = new FrmChooseFileType())
			{
				frm.Show();
				Find(frm, "txtLocation").Text = dir;
				((Button) Find(frm, "btnOk")).PerformClick();
				Assert.AreEqual(DialogResult.OK, frm.DialogResult);
			}
			Assert.AreEqual(1, job.Paths.Length);
			Assert.AreEqual(PathTypes.Folder, job.Paths[0].PathType);
			// Only the start of the stored location is checked against dir.
			StringAssert.StartsWith(dir, job.Paths[0].PathLocation);
			Assert.IsFalse(job.CanDelete(), "A job that still has paths cannot be deleted.");
		}

		[Test]
		public void EmailSettingsSurviveAReload()
		{
			Job job = CurrentNewJob();
			FrmScheduler frm = FrmScheduler.GetFrmScheduler;
			frm.Show();
			((CheckBox) Find(frm, "chkEmail")).Checked = true;
			Find(frm, "txtEmailTo").Text = "someone@example.com";
			((Button) Find(frm, "btnNext")).PerformClick();
			FrmProgress.GetFrmProgress.Hide();

			CodeAuditorApplication reloaded = (CodeAuditorApplication) TestHelper.CreateInstance(
				typeof(CodeAuditorApplication), new object[] {true, true}, BindingFlags.Instance | BindingFlags.NonPublic);
			StringAssert.Contains("someone@example.com", reloaded.CodeAuditorDst.Job.FindByJobID(job.JobId).EmailXml);
		}

		[Test]
		public void CheckingReplaceEnablesItsSettings()
		{
			Job job = CurrentNewJob();
			Rule rule = Rule.CreateNew();
			JobRule.CreateNew(job, rule);
			// Passing true allows the form's non-public constructor.
			using (Form frm = (Form) Activator.CreateInstance(typeof(FrmRuleSelection), true))
			{
				frm.Show();
				((TabControl) Find(frm, "tabControl1")).SelectedIndex = 1;
				CheckBox replace = (CheckBox) Find(frm, "chkShouldReplace");
				// The check box is made the active control, as a click would make it, before it is
				// checked.
				frm.ActiveControl = replace;
				replace.Checked = true;
				Assert.IsTrue(rule.ShouldReplace);
				Assert.IsTrue(Find(frm, "panelReplace").Enabled);
			}
		}

		[Test]
		public void StartRunsTheJobAndMovesOnToFinished()
		{
			File.WriteAllText(System.IO.Path.Combine(dir, "a.cs"), "// TODO\n");
			Job job = CurrentNewJob();
			Path path = Path.CreateNew(job);
			path.PathType = PathTypes.Folder;
			path.PathLocation = dir;
			Rule rule = Rule.CreateNew();
			rule.SearchString = "TODO";
			rule.FileFilter = "*.cs";
			JobRule.CreateNew(job, rule);

			FrmProgress frm = FrmProgress.GetFrmProgress;
			frm.Show();
			((Button) Find(frm, "btnStart")).PerformClick();

			Assert.IsTrue(FrmFinished.GetFrmFinished.Visible);
			Assert.IsFalse(frm.Visible);
			// The filter reads, e.g., "JobID=7".
			Assert.AreEqual(1, CodeAuditorApplication.App.CodeAuditorDst.Report.Select("JobID=" + job.JobId).Length);
			FrmFinished.GetFrmFinished.Hide();
		}

		[Test]
		public void StopThenStartDuringARunStartsNoSecondRun()
		{
			File.WriteAllText(System.IO.Path.Combine(dir, "a.txt"), "TODO\n");
			// Two files make FileProcessed fire after the first while the second is still to do.
			File.WriteAllText(System.IO.Path.Combine(dir, "b.txt"), "TODO\n");
			Rule rule = Rule.CreateNew();
			rule.SearchString = "TODO";
			rule.FileFilter = "*.txt";
			Job.SetCurrentJob(JobRunTest.NewJob(PathTypes.Folder, dir, rule));
			FrmProgress frm = FrmProgress.GetFrmProgress;
			frm.Show();
			bool clicked = false;
			Job.GetCurrentJob().FileProcessed += delegate
			{
				// The handler fires for each file; the flag makes Stop and then Start be clicked
				// once, during the run.
				if (clicked) return;
				clicked = true;
				((Button) Find(frm, "btnStop")).PerformClick();
				((Button) Find(frm, "btnStart")).PerformClick();
			};

			((Button) Find(frm, "btnStart")).PerformClick();

			// The run ends as aborted, and the second Start begins no run, so the finished step
			// stays hidden.
			Assert.AreEqual("Job execution aborted", Find(frm, "lblProgress").Text);
			Assert.IsFalse(FrmFinished.GetFrmFinished.Visible);
			FrmFinished.GetFrmFinished.Hide();
			frm.Hide();
		}
	}
}
