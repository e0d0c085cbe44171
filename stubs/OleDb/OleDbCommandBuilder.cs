// Stand-in for the Jet (Access) OLE DB provider behind System.Data.OleDb, which Mono
// does not implement. Mono.Data.Sqlite's command builder makes the commands.
using System;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	/// <summary>
	/// Gives an adapter the INSERT, UPDATE and DELETE commands for the single table its SELECT
	/// reads, made from that table's columns and primary key when the adapter first updates.
	/// </summary>
	public class OleDbCommandBuilder : IDisposable
	{
		private SqliteCommandBuilder _builder;

		public OleDbCommandBuilder(OleDbDataAdapter adapter)
		{
			_builder = new SqliteCommandBuilder(adapter.Inner);
		}

		public void Dispose()
		{
			_builder.Dispose();
		}
	}
}
