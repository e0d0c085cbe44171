using System;
using System.Collections;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// The outcome of checking one file against one rule: the rule, the file, the result code,
	/// notes and the lines matched and replaced.
	/// </summary>
	public class CheckResult
	{
		public int RuleId;
		public string Filename;
		public CheckCodes ResultCode;
		public string Notes;
		public LineNumbers LineNo = new LineNumbers();
		public LineNumbers ReplaceLineNo = new LineNumbers();

		/// <summary>
		/// Line numbers in the order found; ToString gives them as stored in the report, "3, 7".
		/// </summary>
		public class LineNumbers
		{
			private ArrayList _lines = new ArrayList();

			public void Add(int lineNo)
			{
				_lines.Add(lineNo);
			}

			public int Count
			{
				get { return _lines.Count; }
			}

			public override string ToString()
			{
				return string.Join(", ", Array.ConvertAll(_lines.ToArray(), new Converter<object, string>(Convert.ToString)));
			}
		}
	}
}
