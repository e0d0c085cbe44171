// Stand-in for the Jet (Access) OLE DB provider behind System.Data.OleDb, which Mono
// does not implement. Reads the rows of a Mono.Data.Sqlite reader.
using System;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	/// <summary>
	/// Forward-only reader over a query's rows.
	/// </summary>
	public class OleDbDataReader : IDisposable
	{
		private SqliteDataReader _reader;

		internal OleDbDataReader(SqliteDataReader reader)
		{
			_reader = reader;
		}

		public object this[int ordinal]
		{
			get { return _reader[ordinal]; }
		}

		public bool Read()
		{
			return _reader.Read();
		}

		public bool IsDBNull(int ordinal)
		{
			return _reader.IsDBNull(ordinal);
		}

		public string GetString(int ordinal)
		{
			return _reader.GetString(ordinal);
		}

		public void Close()
		{
			_reader.Close();
		}

		public void Dispose()
		{
			_reader.Dispose();
		}
	}
}
