using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Net;

namespace CYVETO.CodeAuditor.Business.DataAccess
{
	/// <summary>
	/// What an export writes out of a database.
	/// </summary>
	public enum ExportMode
	{
		ExportData
	}

	/// <summary>
	/// Writes each table of a database as an HTML table file into a new folder under
	/// BaseOutputDirectory, so the tables can be checked like the files of a folder.
	/// </summary>
	public class AccessExporter
	{
		public string BaseOutputDirectory;
		public ExportMode ExportMode;
		private string _lastOutputDirectory;

		/// <summary>
		/// The folder the last export wrote.
		/// </summary>
		public string LastOutputDirectory
		{
			get { return _lastOutputDirectory; }
		}

		public void Export(string path)
		{
			OleDbConnection conn = new OleDbConnection(CommonCode.GetDbConnString(path));
			try
			{
				conn.Open();
				string dir = System.IO.Path.Combine(BaseOutputDirectory,
					System.IO.Path.GetFileNameWithoutExtension(path) + "_" + DateTime.Now.ToString("yyyyMMddHHmmssfff"));
				Directory.CreateDirectory(dir);
				foreach (DataRow tableRow in conn.GetSchema("Tables").Rows)
				{
					string table = tableRow["TABLE_NAME"].ToString();
					DataTable data = new DataTable(table);
					new OleDbDataAdapter("SELECT * FROM [" + table + "]", conn).Fill(data);
					WriteHtmlTable(System.IO.Path.Combine(dir, table + ".htm"), data);
				}
				_lastOutputDirectory = dir;
			}
			finally
			{
				conn.Close();
			}
		}

		private static void WriteHtmlTable(string file, DataTable data)
		{
			using (StreamWriter writer = new StreamWriter(file, false))
			{
				writer.WriteLine("<html><head><title>{0}</title></head><body><table border=\"1\">", WebUtility.HtmlEncode(data.TableName));
				writer.Write("<tr>");
				foreach (DataColumn column in data.Columns)
					writer.Write("<th>{0}</th>", WebUtility.HtmlEncode(column.ColumnName));
				writer.WriteLine("</tr>");
				foreach (DataRow row in data.Rows)
				{
					writer.Write("<tr>");
					foreach (object value in row.ItemArray)
						writer.Write("<td>{0}</td>", WebUtility.HtmlEncode(Convert.ToString(value)));
					writer.WriteLine("</tr>");
				}
				writer.WriteLine("</table></body></html>");
			}
		}
	}
}
