using System;
using System.Windows.Forms;

using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using CYVETO.CodeAuditor.WindowsUI;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Drives the rule step's dialogs, FrmAddRule and FrmEditException, as the user would, on a
	/// job of the test's own. The dialogs are shown modeless and OK is clicked, because a modal
	/// dialog would stop an unattended run.
	/// </summary>
	[TestFixture]
	public class RuleDialogsTest
	{
		private Job m_oOldJob;
		private Job m_oJob;

		[SetUp]
		public void SetUp()
		{
			m_oOldJob = Job.GetCurrentJob();
			m_oJob = Job.CreateNew();
			Job.SetCurrentJob(m_oJob);
		}

		/// <summary>
		/// Settings.xml keeps the current job, so it is set back to one the seed holds.
		/// </summary>
		[TearDown]
		public void TearDown()
		{
			Job.SetCurrentJob(m_oOldJob);
		}

		private static Control Find(Form form, string name)
		{
			Control[] found = form.Controls.Find(name, true);
			Assert.AreEqual(1, found.Length, "Control '" + name + "' not found.");
			return found[0];
		}

		private static void ClickOk(Form form)
		{
			((Button) Find(form, "btnOk")).PerformClick();
		}

		[Test]
		public void AddExistingAndNewRule()
		{
			using (FrmAddRule frm = new FrmAddRule(CodeAuditorApplication.App))
			{
				frm.Show();
				ListBox lstRules = (ListBox) Find(frm, "lstRules");
				for (int i = 0; i < lstRules.Items.Count; i++)
					if (((Rule) lstRules.Items[i]).RuleId == 1)
						lstRules.SelectedIndex = i;
				ClickOk(frm);
				Assert.AreEqual(DialogResult.OK, frm.DialogResult);
			}

			using (FrmAddRule frm = new FrmAddRule(CodeAuditorApplication.App))
			{
				frm.Show();
				// A rule the job already has is not offered again.
				foreach (Rule rule in ((ListBox) Find(frm, "lstRules")).Items)
					Assert.AreNotEqual(1, rule.RuleId);
				((RadioButton) Find(frm, "optNewRule")).Checked = true;
				ClickOk(frm);
				Assert.AreEqual(DialogResult.OK, frm.DialogResult);
			}

			JobRule[] jobRules = JobRule.GetJobRuleList(m_oJob);
			Assert.AreEqual(2, jobRules.Length);
			Assert.AreEqual("TODO comments", jobRules[0].RuleName);
			Assert.IsTrue(jobRules[1].RuleId > 1);
			StringAssert.StartsWith("New Rule", jobRules[1].RuleName);
			Assert.IsTrue(jobRules[1].IsEnabled);
		}

		[Test]
		public void AddThenEditException()
		{
			Rule rule = Rule.CreateNew();
			JobRule.CreateNew(m_oJob, rule);

			using (FrmEditException frm = new FrmEditException(ExceptionFormUse.AddException, rule))
			{
				frm.Show();
				Find(frm, "txtExceptionName").Text = "Generated code";
				// A wrong regular expression is refused: the dialog stays open and adds nothing.
				Find(frm, "txtSearchString").Text = @"\.designer\.cs(";
				ClickOk(frm);
				Assert.AreNotEqual(DialogResult.OK, frm.DialogResult);
				Assert.AreEqual(0, rule.Exceptions.Length);

				Find(frm, "txtSearchString").Text = @"\.designer\.cs$";
				ClickOk(frm);
				Assert.AreEqual(DialogResult.OK, frm.DialogResult);
			}

			Assert.AreEqual(1, rule.Exceptions.Length);
			RuleException exception = rule.Exceptions[0];
			Assert.AreEqual("Generated code", exception.ExceptionName);
			Assert.AreEqual(@"\.designer\.cs$", exception.SearchString);
			Assert.IsTrue(exception.SearchIn, "New exceptions look in the file name.");
			Assert.IsTrue(exception.ShouldExist);

			using (FrmEditException frm = new FrmEditException(ExceptionFormUse.EditException, exception))
			{
				frm.Show();
				Assert.AreEqual("Generated code", Find(frm, "txtExceptionName").Text);
				Find(frm, "txtSearchString").Text = "auto-generated";
				((ComboBox) Find(frm, "cmbSearchIn")).SelectedIndex = 1;
				((ComboBox) Find(frm, "cmbShouldExist")).SelectedIndex = 1;
				ClickOk(frm);
				Assert.AreEqual(DialogResult.OK, frm.DialogResult);
			}

			Assert.AreEqual(1, rule.Exceptions.Length);
			exception = rule.Exceptions[0];
			Assert.AreEqual("Generated code", exception.ExceptionName);
			Assert.AreEqual("auto-generated", exception.SearchString);
			Assert.IsFalse(exception.SearchIn, "Index 1 is the file contents.");
			Assert.IsFalse(exception.ShouldExist);
		}
	}
}
