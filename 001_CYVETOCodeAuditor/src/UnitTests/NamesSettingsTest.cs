/*
 * Checks that Job.CreateNew and Rule.CreateNew still give names of the form New Job n and New Rule
 * n when an existing name only starts like one, such as "New Job 2 (copy)". Also checks that a
 * setting the database did not hold before is stored by Settings.Save, reading it back with the
 * sqlite3 command-line tool.
 */
using System;
using System.Diagnostics;
using System.Text;
using NUnit.Framework;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Default names of new jobs and rules, and settings saved for the first time.
	/// </summary>
	[TestFixture]
	public class NamesSettingsTest
	{
		[Test]
		public void NewJobAfterANameLikeNewJob2Copy()
		{
			Job named = Job.CreateNew();
			named.JobName = "New Job 2 (copy)";
			try
			{
				Job job = null;
				// CreateNew must not throw on an existing name that has extra text after its
				// number.
				Assert.DoesNotThrow(() => job = Job.CreateNew());
				StringAssert.IsMatch(@"^New Job \d+$", job.JobName);
				job.JobRow.Delete();
			}
			finally { named.JobRow.Delete(); }
		}

		[Test]
		public void NewRuleAfterANameLikeNewRule2b()
		{
			Rule named = Rule.CreateNew();
			named.RuleName = "New Rule 2b";
			try
			{
				Rule rule = null;
				Assert.DoesNotThrow(() => rule = Rule.CreateNew());
				StringAssert.IsMatch(@"^New Rule \d+$", rule.RuleName);
				rule.RuleRow.Delete();
			}
			finally { named.RuleRow.Delete(); }
		}

		[Test]
		public void NewSettingIsSaved()
		{
			Settings.SetValue("New Setting", "mail.example.com");
			Settings.Save();

			// The assert expects the value stored as the Base64 of its ASCII bytes, not as plain
			// text.
			ProcessStartInfo psi = new ProcessStartInfo("sqlite3", "\"" +
				System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CodeAuditor.mdb") +
				"\" \"SELECT [Value] FROM Settings WHERE [Name]='New Setting'\"");
			psi.UseShellExecute = false;
			psi.RedirectStandardOutput = true;
			Process p = Process.Start(psi);
			string stored = p.StandardOutput.ReadToEnd().Trim();
			p.WaitForExit();
			Assert.AreEqual(Convert.ToBase64String(Encoding.ASCII.GetBytes("mail.example.com")), stored);
		}
	}
}
