// Stand-in for the Jet (Access) OLE DB provider behind System.Data.OleDb, which Mono
// does not implement. Fills and updates through a Mono.Data.Sqlite adapter.
using System;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	/// <summary>
	/// Fills datasets from a SELECT and writes their changes back with the commands an
	/// OleDbCommandBuilder makes. A closed connection is opened for the call and closed again.
	/// </summary>
	public class OleDbDataAdapter : IDisposable
	{
		private SqliteDataAdapter _adapter;

		public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection)
		{
			_adapter = new SqliteDataAdapter(selectCommandText, selectConnection.Inner);
		}

		internal SqliteDataAdapter Inner
		{
			get { return _adapter; }
		}

		/// <summary>
		/// Maps the source table "Table" to a dataset table, for Fill(DataSet) and Update(DataSet).
		/// </summary>
		public DataTableMappingCollection TableMappings
		{
			get { return _adapter.TableMappings; }
		}

		public int Fill(DataSet dataSet)
		{
			return _adapter.Fill(dataSet);
		}

		public int Fill(DataSet dataSet, string srcTable)
		{
			return _adapter.Fill(dataSet, srcTable);
		}

		public int Fill(DataTable dataTable)
		{
			return _adapter.Fill(dataTable);
		}

		public int Update(DataSet dataSet)
		{
			return _adapter.Update(dataSet);
		}

		public void Dispose()
		{
			_adapter.Dispose();
		}
	}
}
