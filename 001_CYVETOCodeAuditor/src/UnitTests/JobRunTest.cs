/*
 * Runs jobs and single rules that replace text, then checks the files on disk and the Report rows.
 * NewDir makes temporary folders and records them in the static dirs list, which DeleteDirs
 * empties after each test; RuleStepTest reuses these helpers. The Interactive replace mode opens
 * FrmReplacePrompt during Execute or Rule.Check. AnswerPrompts therefore runs the work while a
 * Windows Forms timer finds that dialog and drives its controls. The timer's ticks need the STA
 * apartment set on the fixture and a running message loop, such as the one a modal dialog runs.
 */
using System;
using System.Collections.Generic;
using DataRow = System.Data.DataRow;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using BPath = CYVETO.CodeAuditor.Business.Path;
using IOPath = System.IO.Path;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Running a job: replacing (interactive and without asking), stopping from the prompt, the
	/// HTML validator's input file, and the names of files from folder and URL paths.
	/// </summary>
	[TestFixture, Apartment(ApartmentState.STA)]
	public class JobRunTest
	{
		/// <summary>
		/// Static so the static NewDir can add to it and other fixtures can share it; DeleteDirs
		/// deletes every folder in it.
		/// </summary>
		private static List<string> dirs = new List<string>();

		[TearDown]
		public static void DeleteDirs()
		{
			foreach (string dir in dirs)
				Directory.Delete(dir, true);
			// Clears the list so the next test does not try to delete the same folders again.
			dirs.Clear();
		}

		/// <summary>A new temp folder holding the given name/content pairs.</summary>
		internal static string NewDir(params string[] files)
		{
			string dir = IOPath.Combine(IOPath.GetTempPath(), "ca-jobrun-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			dirs.Add(dir);
			// files holds name and content pairs: even indexes are names and odd ones are
			// contents, so ("a.txt", "foo\n") writes one file.
			for (int i = 0; i < files.Length; i += 2)
				File.WriteAllText(IOPath.Combine(dir, files[i]), files[i + 1]);
			return dir;
		}

		internal static Rule ReplaceRule(string search, string replace, ReplaceModes mode)
		{
			Rule r = Rule.CreateNew();
			r.SearchString = search;
			r.FileFilter = "*.txt";
			// ShouldExist false together with ShouldReplace true makes each match something to
			// report and replace, and only *.txt files are checked.
			r.ShouldExist = false;
			r.ShouldReplace = true;
			r.ReplaceString = replace;
			r.ReplaceMode = mode;
			return r;
		}

		internal static Job NewJob(PathTypes type, string loc, params Rule[] rules)
		{
			Job job = Job.CreateNew();
			BPath p = BPath.CreateNew(job);
			p.PathType = type;
			p.PathLocation = loc;
			foreach (Rule r in rules)
				JobRule.CreateNew(job, r);
			// Saved before the run, as in BusinessTest's NewJob.
			CodeAuditorApplication.App.TrySave();
			return job;
		}

		internal static DataRow[] ReportRows(Job job)
		{
			// No sort order is given, so tests that look at several rows compare them as sets with
			// AreEquivalent.
			return CodeAuditorApplication.App.CodeAuditorDst.Report.Select("JobID = " + job.JobId);
		}

		/// <summary>
		/// Runs run while a timer answers every open FrmReplacePrompt with answer (by its control
		/// names); returns how many prompts were answered.
		/// </summary>
		internal static int AnswerPrompts(Action<Form> answer, Action run)
		{
			return AnswerPrompts<FrmReplacePrompt>(answer, run);
		}

		/// <summary>
		/// Runs run while a timer answers every open dialog of type T, the last opened first, with
		/// answer; returns how many were answered.
		/// </summary>
		internal static int AnswerPrompts<T>(Action<Form> answer, Action run) where T : Form
		{
			int prompts = 0;
			// An exception thrown by answer inside a tick is kept here and rethrown once run
			// returns, so it becomes the test's failure.
			Exception error = null;
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
			// Every 100 ms a tick looks for a visible form of type T; ticks only fire while a
			// message loop runs, such as a modal dialog's.
			timer.Interval = 100;
			timer.Tick += delegate
			{
				// LastOrDefault takes the most recently opened matching form, so a dialog opened
				// from another dialog is answered first.
				Form f = Application.OpenForms.Cast<Form>().LastOrDefault(x => x is T && x.Visible);
				// No such dialog is open on this tick, so nothing is counted.
				if (f == null) return;
				prompts++;
				// If answer throws, the dialog is cancelled so that its modal call returns and run
				// can finish.
				try { answer(f); }
				catch (Exception ex) { error = ex; f.DialogResult = DialogResult.Cancel; }
			};
			timer.Start();
			try { run(); }
			finally { timer.Stop(); timer.Dispose(); }
			if (error != null) throw error;
			return prompts;
		}

		/// <summary>
		/// Controls[button] looks only at the form's direct children, not inside nested containers.
		/// </summary>
		internal static void Click(Form f, string button) { ((Button)f.Controls[button]).PerformClick(); }

		[Test]
		public void ReplaceWithoutAskingChangesEveryFile()
		{
			string dir = NewDir("a.txt", "foo\n", "b.txt", "bar\nfoo\n");
			// Butcher mode replaces without showing a prompt.
			Job job = NewJob(PathTypes.Folder, dir, ReplaceRule("foo", "x", ReplaceModes.Butcher));

			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			Assert.AreEqual("x\n", File.ReadAllText(IOPath.Combine(dir, "a.txt")));
			Assert.AreEqual("bar\nx\n", File.ReadAllText(IOPath.Combine(dir, "b.txt")));
			// ReplacedLines holds the line of each file's match: 1 for a.txt, and 2 for b.txt,
			// whose foo is on its second line.
			CollectionAssert.AreEquivalent(new[] { "1", "2" }, ReportRows(job).Select(r => r["ReplacedLines"]));
		}

		[Test]
		public void SecondReplacingRuleKeepsTheFirstRulesChanges()
		{
			string dir = NewDir("a.txt", "class A\n{\n  Console.WriteLine(\"hi\");\n  // TODO second\n}\n");
			// The file is read once per rule, and the second rule's write must still hold the
			// first rule's change.
			Rule todo = ReplaceRule("TODO", "DONE", ReplaceModes.Butcher);
			// The search string is a regular expression, so the dot and the parenthesis are
			// escaped.
			Rule console = ReplaceRule(@"Console\.WriteLine\(", "Debug.WriteLine(", ReplaceModes.Butcher);
			Job job = NewJob(PathTypes.Folder, dir, todo, console);

			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			Assert.AreEqual("class A\n{\n  Debug.WriteLine(\"hi\");\n  // DONE second\n}\n", File.ReadAllText(IOPath.Combine(dir, "a.txt")));
			CollectionAssert.AreEquivalent(new[] { todo.RuleId + " 4", console.RuleId + " 3" },
				ReportRows(job).Select(r => r["RuleID"] + " " + r["ReplacedLines"]));
		}

		[Test]
		public void PromptChoiceForTheRuleLastsAcrossFiles()
		{
			string dir = NewDir("a.txt", "foo a\n", "b.txt", "foo b\n");
			Job job = NewJob(PathTypes.Folder, dir, ReplaceRule("foo", "x", ReplaceModes.Interactive));
			// Starts as Aborted so that the assert shows Execute really returned Successful.
			ExecutionResult result = ExecutionResult.Aborted;

			int prompts = AnswerPrompts(f =>
			{
				((RadioButton)f.Controls["optReplaceAll"]).Checked = true;
				((ComboBox)f.Controls["cboReplaceAll"]).SelectedIndex = 1; // In this rule
				// Replace all with cboReplaceAll index 1 (in this rule) also changes b.txt without
				// a second prompt, so prompts ends at 1.
				Click(f, "btnOk");
			}, () => result = job.Execute());

			Assert.AreEqual(ExecutionResult.Successful, result);
			Assert.AreEqual(1, prompts);
			Assert.AreEqual("x a\n", File.ReadAllText(IOPath.Combine(dir, "a.txt")));
			Assert.AreEqual("x b\n", File.ReadAllText(IOPath.Combine(dir, "b.txt")));
		}

		[Test]
		public void ProceedReplacesTheMatch()
		{
			string dir = NewDir("a.txt", "one\ntwo foo\n");
			string file = IOPath.Combine(dir, "a.txt");
			Rule rule = ReplaceRule("foo", "x", ReplaceModes.Interactive);
			CheckResult cr = null;

			int prompts = AnswerPrompts(f =>
			{
				((RadioButton)f.Controls["optReplaceInstance"]).Checked = true;
				Click(f, "btnOk");
			}, () => cr = rule.Check(File.ReadAllText(file), file));

			Assert.AreEqual(1, prompts);
			Assert.AreEqual("one\ntwo x\n", File.ReadAllText(file));
			Assert.AreEqual("2", cr.ReplaceLineNo.ToString());
		}

		[Test]
		public void ReplaceEveryMatchInOneFile()
		{
			string dir = NewDir("a.txt", "foo foo foo\nfoo\n");
			string file = IOPath.Combine(dir, "a.txt");
			Rule rule = ReplaceRule("f(o)o", "<$1>", ReplaceModes.Butcher);

			CheckResult cr = rule.Check(File.ReadAllText(file), file);

			Assert.AreEqual("<o> <o> <o>\n<o>\n", File.ReadAllText(file));
			Assert.AreEqual("1, 1, 1, 2", cr.ReplaceLineNo.ToString());
		}

		[Test]
		public void StopProcessAbortsTheRun()
		{
			string dir = NewDir("a.txt", "foo a\n", "b.txt", "foo b\n");
			Job job = NewJob(PathTypes.Folder, dir, ReplaceRule("foo", "x", ReplaceModes.Interactive));
			ExecutionResult result = ExecutionResult.Successful;

			// Stop on the first prompt aborts the whole run, so both files are left unchanged.
			int prompts = AnswerPrompts(f => Click(f, "btnStop"), () => result = job.Execute());

			Assert.AreEqual(ExecutionResult.Aborted, result);
			Assert.AreEqual(1, prompts);
			Assert.AreEqual("foo a\n", File.ReadAllText(IOPath.Combine(dir, "a.txt")));
			Assert.AreEqual("foo b\n", File.ReadAllText(IOPath.Combine(dir, "b.txt")));
		}

		[Test]
		public void ValidateHtmlRunsTidyOnTheFile()
		{
			Rule rule = Rule.CreateNew();
			// A ValidateHtml rule has no search string, and the run writes the validator's output
			// into the report row's Notes.
			rule.CheckWhat = RuleCheckWhat.ValidateHtml;
			rule.FileFilter = "*.htm";
			// page.htm holds only a bare paragraph, so the validator warns that the DOCTYPE is
			// missing.
			Job job = NewJob(PathTypes.Folder, NewDir("page.htm", "<p>x"), rule);

			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			string notes = (string)ReportRows(job).Single()["Notes"];
			StringAssert.Contains("Warning: missing <!DOCTYPE> declaration", notes);
		}

		[Test]
		public void FolderAndUrlPathsNameTheRealFiles()
		{
			string dir = NewDir("index.htm", "foo\n");
			Rule rule = Rule.CreateNew();
			rule.SearchString = "foo";
			rule.FileFilter = "*.htm";
			rule.ShouldExist = false;
			Job job = NewJob(PathTypes.Folder, dir, rule);
			BPath url = BPath.CreateNew(job);
			url.PathType = PathTypes.Url;
			// The same folder is added a second time as a URL path: its location ends in a slash,
			// and RootUrl is the folder's file URI, so its file is reported as RootUrl +
			// "/index.htm".
			url.PathLocation = dir + "/";
			url.RootUrl = new Uri(dir).AbsoluteUri;
			CodeAuditorApplication.App.TrySave();

			// The folder path was set as dir but reads back ending in a slash, and its report name
			// is built on that as dir + "/index.htm".
			Assert.AreEqual(dir + "/", job.Paths[0].PathLocation);
			Assert.AreEqual(ExecutionResult.Successful, job.Execute());
			// Each of the two paths reports index.htm once under the same rule ID.
			CollectionAssert.AreEquivalent(
				new[] { rule.RuleId + " " + dir + "/index.htm", rule.RuleId + " " + url.RootUrl + "/index.htm" },
				ReportRows(job).Select(r => r["RuleID"] + " " + r["FileName"]));
		}
	}
}
