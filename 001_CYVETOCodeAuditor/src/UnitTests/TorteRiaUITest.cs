/*
 * Drives the startup wizard through its real forms. It finds buttons by Name, clicks them, and
 * prints each step and the jobs form's controls to the console.
 */
using System;
using System.Resources;
using System.Windows.Forms;

using NUnit.Framework;
using Microsoft.Win32;
using CYVETO.CodeAuditor.WindowsUI;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Tests the CYVETO Code Auditor User Interface
	/// </summary>
	[TestFixture]
	public class TorteRiaUITest
	{
		/// <summary>
		/// Obtains a control on a window via a search on the Control.Name property
		/// </summary>
		private Control FindControlByName(Control f, string n)
		{

			// Searches depth-first and logs every comparison. Nested calls return null so the
			// outer loop keeps looking, and only the call made on a Form fails the test when
			// nothing matches.
			foreach(Control c in f.Controls)
			{
				Console.WriteLine("? " + c.Name + " == " + n);
				if (c.Name == n)
					return c;
				if (c.Controls.Count > 0)
				{    Control d = FindControlByName(c, n);
					if (d != null)
						return d;
				}
			}
			if (f is Form)
				Assert.IsTrue(false, "Control '" + n + "' not found.");
			return null;
		}

		[Test]
		public void FrmJobTest() 
		{ 
			WindowsUI.FrmStartup frmStartup = WindowsUI.FrmStartup.GetFrmStartup;

			((Button)FindControlByName(frmStartup, "btnNext")).PerformClick();
			Console.WriteLine("frmStartup.Next - OK");

			WindowsUI.FrmJobs jobsForm = WindowsUI.FrmJobs.GetFrmJobs;

			((Button)FindControlByName(jobsForm, "btnNext")).PerformClick();
			Console.WriteLine("jobsForm.Next - OK");

			foreach(Control c in jobsForm.Controls)
				Console.WriteLine(c.Name + " : " + c.Text);
		}
	}
}
