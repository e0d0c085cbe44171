/*
 * Exercises the Settings store and the XMLSettings file wrapper. Setup writes a known key before
 * each test and TearDown passes null to remove it, so GetValue can rely on that key; passing null
 * to SetValue is also the delete path that DeleteValue checks.
 */
using NUnit.Framework;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Tests the Settings persistence object.
	/// </summary>
	[TestFixture]
	public class SettingsTest
	{
		[SetUp]
		public void Setup()
		{
			// Ensure an existing setting for
			//   Settings.GetValue("Existing Setting")
			// is available
			Settings.SetValue("Existing Setting", "Any Value");
		}

		[TearDown]
		public void TearDown()
		{
			// Tidy up the new value added.
			Settings.SetValue("Existing Setting", null);
		}

		[Test]
		public void GetValue()
		{
			Assert.IsTrue(Settings.GetValue("Existing Setting") == "Any Value");
		}

		[Test]
		public void SetValue()
		{
			Settings.SetValue("New Value", "Hello");
			Assert.IsTrue(Settings.GetValue("New Value") == "Hello");
		}

		[Test]
		public void DeleteValue()
		{
			Settings.SetValue("New Value", null);
			Assert.IsNull(Settings.GetValue("New Value"), "Value not deleted.");
		}

		[Test]
		public void EmptySettingsFileIsRecreated()
		{
			// GetTempFileName leaves an empty file on disk, so this checks that a write into a
			// zero-length settings file succeeds and that a second XMLSettings instance reads the
			// value back.
			string file = System.IO.Path.GetTempFileName();
			try
			{
				new XMLSettings(file).WriteAttribute("DbPath", "x.mdb");
				Assert.AreEqual("x.mdb", new XMLSettings(file).ReadAttribute("DbPath"));
			}
			finally { System.IO.File.Delete(file); }
		}
	}
}
