/*
 * Drives FrmRuleSelection, made through its non-public constructor, on a job from ShowRuleStep.
 * That job is given the rules passed in, saved and made current before the form is shown modeless.
 * Dialogs the step opens are answered with JobRunTest.AnswerPrompts, and the tests then read the
 * rules back from the Business classes. SetUp keeps the current job, and TearDown restores it and
 * deletes any folders made with JobRunTest.NewDir.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using CYVETO.CodeAuditor.WindowsUI;
using IOPath = System.IO.Path;
using ReportType = CYVETO.CodeAuditor.WindowsUI.ReportType;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// The rules step (FrmRuleSelection, an instance of the test's own on a job of its own) and
	/// the report's file name.
	/// </summary>
	[TestFixture, Apartment(ApartmentState.STA)]
	public class RuleStepTest
	{
		/// <summary>
		/// The job that was current before the test, put back by TearDown.
		/// </summary>
		private Job oldJob;

		[SetUp]
		public void SetUp() { oldJob = Job.GetCurrentJob(); }

		/// <summary>Settings.xml keeps the current job, so it is set back to one the seed holds.</summary>
		[TearDown]
		public void TearDown() { Job.SetCurrentJob(oldJob); JobRunTest.DeleteDirs(); }

		private static Form ShowRuleStep(params Rule[] rules)
		{
			Job job = Job.CreateNew();
			foreach (Rule rule in rules)
				JobRule.CreateNew(job, rule);
			CodeAuditorApplication.App.TrySave();
			Job.SetCurrentJob(job);
			// Passing true to Activator.CreateInstance lets it use a non-public parameterless
			// constructor.
			Form frm = (Form)Activator.CreateInstance(typeof(FrmRuleSelection), true);
			frm.Show();
			return frm;
		}

		/// <summary>
		/// Searches nested containers as well; a name that is not found throws on index 0.
		/// </summary>
		private static Control Find(Form frm, string name) { return frm.Controls.Find(name, true)[0]; }

		[Test]
		public void DeletedExceptionIsSaved()
		{
			Rule rule = Rule.CreateNew();
			RuleException.CreateNew(rule);
			using (Form frm = ShowRuleStep(rule))
			{
				((TabControl)Find(frm, "tabControl1")).SelectedIndex = 2; // Exceptions
				// The exception made above is shown before the delete.
				Assert.AreEqual(1, rule.Exceptions.Length);
				((Button)Find(frm, "btnDelException")).PerformClick();
				try
				{
					Assert.AreEqual(0, rule.Exceptions.Length);
					// GetChanges returning null means no changes are pending, so the delete has
					// already been saved.
					Assert.IsNull(CodeAuditorApplication.App.CodeAuditorDst.RuleException.GetChanges());
					// Adding a new exception after the delete must not throw; the finally block
					// then saves it.
					Assert.DoesNotThrow(() => RuleException.CreateNew(rule));
				}
				finally { CodeAuditorApplication.App.TrySave(); }
			}
		}

		[Test]
		public void DeletingTheOnlyRuleDisablesNext()
		{
			using (Form frm = ShowRuleStep(Rule.CreateNew()))
			{
				Assert.IsTrue(Find(frm, "btnNext").Enabled);
				// AnswerPrompts<Form> answers the last visible form of any type, here the
				// confirmation the delete opens, with its AcceptButton.
				JobRunTest.AnswerPrompts<Form>(box => box.AcceptButton.PerformClick(),
					() => ((Button)Find(frm, "btnDelRule")).PerformClick());
				Assert.AreEqual(0, JobRule.GetJobRuleList(Job.GetCurrentJob()).Length);
				// With no rules left, Next is disabled.
				Assert.IsFalse(Find(frm, "btnNext").Enabled);
			}
		}

		[Test]
		public void EditAfterAddGoesToTheNewRuleOnly()
		{
			Rule first = Rule.CreateNew();
			string firstName = first.RuleName;
			using (Form frm = ShowRuleStep(first))
			{
				JobRunTest.AnswerPrompts<FrmAddRule>(add =>
				{
					((RadioButton)Find(add, "optNewRule")).Checked = true;
					((Button)Find(add, "btnOk")).PerformClick();
				}, () => ((Button)Find(frm, "btnAddRule")).PerformClick());

				Control txtRuleName = Find(frm, "txtRuleName");
				// Focus moves into the name box and out again so its binding writes the new name,
				// which must reach the added rule and not the first one.
				WizardStepsTest.FocusOn(txtRuleName);
				txtRuleName.Text = "Console calls";
				WizardStepsTest.FocusOn(Find(frm, "cmbFileFilter"));

				JobRule[] rules = JobRule.GetJobRuleList(Job.GetCurrentJob());
				Assert.AreEqual(2, rules.Length);
				Assert.AreEqual(firstName, rules[0].RuleName);
				Assert.AreEqual("Console calls", rules[1].RuleName);
			}
		}

		[Test]
		public void WhatTheRegexDialogsReturnIsKeptInTheRule()
		{
			Rule rule = JobRunTest.ReplaceRule("TODO", "DONE", ReplaceModes.Interactive);
			using (Form frm = ShowRuleStep(rule, Rule.CreateNew()))
			{
				JobRunTest.AnswerPrompts<WindowsUI.REWizard.FrmRegularExpressionWizard>(wizard =>
				{
					// The wizard's pattern and the replace editor's FIXED must still be in the
					// rule after the selection moves to the other rule in lstRules.
					Find(wizard, "txtPattern").Text = "TO[D]O";
					((Button)Find(wizard, "btnOk")).PerformClick();
				}, () => ((Button)Find(frm, "btnEditSearchString")).PerformClick());
				((TabControl)Find(frm, "tabControl1")).SelectedIndex = 1; // Replace
				JobRunTest.AnswerPrompts<FrmEditRegex>(edit =>
				{
					Find(edit, "txtReplaceString").Text = "FIXED";
					((Button)Find(edit, "btnOk")).PerformClick();
				}, () => ((Button)Find(frm, "btnEditReplaceString")).PerformClick());

				((ListBox)Find(frm, "lstRules")).SelectedIndex = 1;

				Assert.AreEqual("TO[D]O", rule.SearchString);
				Assert.AreEqual("FIXED", rule.ReplaceString);
			}
		}

		[Test]
		public void SearchAndExceptionsPagesHoldTheirControls()
		{
			using (Form frm = ShowRuleStep(Rule.CreateNew()))
				foreach (string name in new[] { "tabPage1", "tabPage3" })
				{
					Control page = Find(frm, name);
					// Every control on the two pages must lie inside its page's client area.
					foreach (Control control in page.Controls)
						Assert.IsTrue(page.ClientRectangle.Contains(control.Bounds), name + ": " + control.Name + " " + control.Bounds);
				}
		}

		[Test]
		public void ReplaceWithoutAskingReachesTheRule()
		{
			Rule rule = JobRunTest.ReplaceRule("foo", "x", ReplaceModes.Interactive);
			using (Form frm = ShowRuleStep(rule))
			{
				((TabControl)Find(frm, "tabControl1")).SelectedIndex = 1; // Replace
				ComboBox cbo = (ComboBox)Find(frm, "cboReplaceMode");
				// Index 1 of cboReplaceMode is Butcher; WriteValue pushes the binding into the
				// rule without waiting for focus to leave.
				cbo.SelectedIndex = 1;
				cbo.DataBindings["SelectedIndex"].WriteValue();
				Assert.AreEqual(ReplaceModes.Butcher, rule.ReplaceMode);
			}
		}

		[Test]
		public void ReportOfAJobNamedWithABackslash()
		{
			Job job = Job.CreateNew();
			// The backslash is dropped from the report file name, so a job named Intranet\Portal 5
			// gives "IntranetPortal 5 - Standard Report.xml".
			job.JobName = @"Intranet\Portal " + job.JobId;
			CodeAuditorApplication.App.TrySave();
			string dir = JobRunTest.NewDir();

			string xml = new ReportController(job).GenerateReport(ReportType.Standard, dir);

			Assert.AreEqual(IOPath.Combine(dir, "IntranetPortal " + job.JobId + " - Standard Report.xml"), xml);
			Assert.IsTrue(File.Exists(xml));
		}
	}
}
