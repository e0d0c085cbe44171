/*
 * Each test sets a filter on one new rule and asks MatchesFilter about a file under /src/web/, so
 * the masks are matched against the file name alone. SetUp makes the rule and TearDown deletes its
 * row.
 */
using NUnit.Framework;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// A rule's file filters: masks separated by ';' or ',', each matching the whole file name,
	/// with '-' for an exclusion.
	/// </summary>
	[TestFixture]
	public class RuleFilterTest
	{
		private Rule rule;

		[SetUp]
		public void SetUp() { rule = Rule.CreateNew(); }

		[TearDown]
		public void TearDown() { rule.RuleRow.Delete(); }

		private bool Matches(string filter, string file)
		{
			rule.FileFilter = filter;
			return rule.MatchesFilter("/src/web/" + file);
		}

		[Test]
		public void PlusInAMaskIsLiteral()
		{
			Assert.IsTrue(Matches("*.c++", "main.c++"));
			Assert.IsFalse(Matches("*.c++", "main.cc"));
		}

		[Test]
		public void MaskMatchesTheWholeName()
		{
			Assert.IsTrue(Matches("default.aspx", "default.aspx"));
			Assert.IsFalse(Matches("default.aspx", "mydefault.aspx"));
			// -inc* excludes names that start with inc, so princess.aspx, which only contains inc,
			// still matches.
			Assert.IsTrue(Matches("*.aspx;-inc*", "princess.aspx"));
			Assert.IsFalse(Matches("*.aspx;-inc*", "inc1.aspx"));
		}

		[Test]
		public void CommaSeparatesMasks()
		{
			Assert.IsTrue(Matches("*.aspx,*.asp", "a.asp"));
			Assert.IsTrue(Matches("*.aspx, *.asp", "a.aspx"));
			Assert.IsFalse(Matches("*.aspx,*.asp", "a.htm"));
		}
	}
}
