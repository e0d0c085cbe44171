using System.Collections;
using System.IO;
using System.Text.RegularExpressions;

namespace CYVETO.CodeAuditor.Misc
{
	/// <summary>
	/// Reads a link checker's saved site list (.xen): the absolute addresses it holds, in order.
	/// </summary>
	public class XenuReader
	{
		private static readonly Regex reAddress = new Regex(@"[a-zA-Z][a-zA-Z0-9+.\-]*://[^\s""'<>]+");
		private Queue _addresses = new Queue();

		public XenuReader(string path)
		{
			using (StreamReader reader = new StreamReader(path))
			{
				foreach (Match m in reAddress.Matches(reader.ReadToEnd()))
					_addresses.Enqueue(m.Value);
			}
		}

		public bool CanRead
		{
			get { return _addresses.Count > 0; }
		}

		/// <summary>
		/// Returns the next address.
		/// </summary>
		public string Read()
		{
			return (string) _addresses.Dequeue();
		}

		public void Close()
		{
			_addresses.Clear();
		}
	}
}
