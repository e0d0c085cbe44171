/*
 * Builds a CodeAuditorApplication before each test and checks that the database file named by the
 * DbPath setting is not read-only. The configuration's private filePath is printed to help
 * diagnose a failure, and TestHelper prints <null> when that field does not exist.
 */
using System;
using System.IO;
using System.Reflection;

using NUnit.Framework;
using CYVETO.CodeAuditor.Business;
using CYVETO.CodeAuditor.WindowsUI;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Summary description for TorteRiaTest.
	/// </summary>
	[TestFixture]
	public class TorteRiaTest
	{
		CodeAuditorApplication _ca;

		[SetUp]
		public void Init()
		{
			// The constructor is looked up with NonPublic binding only, and both of its arguments
			// are passed as true.
			_ca = TestHelper.CreateInstance(
				typeof(CodeAuditorApplication), new object [] {true, true},
				BindingFlags.Instance | BindingFlags.NonPublic) as CodeAuditorApplication;
		}

		[Ignore("Not testing registration because it is another seperate project.")]
		[Test]
		public void HasRegistration()
		{
		}
		
		[Test]
		public void DataBaseWritable()
		{
			string dbPath = _ca.Config.ReadAttribute("DbPath");
			Console.WriteLine("DBPath:" + dbPath);
			Console.WriteLine(
				"XMLPath:" +
				TestHelper.ToString(TestHelper.GetField(_ca.Config, "filePath", 
				BindingFlags.NonPublic | BindingFlags.Instance)));

			FileInfo fi = new FileInfo(dbPath);
			Assert.IsTrue((fi.Attributes & FileAttributes.ReadOnly) == 0);
		}
	}
}
