// Stand-in for the Jet (Access) OLE DB provider behind System.Data.OleDb, which Mono
// does not implement. Parameters are handed to Mono.Data.Sqlite.
using System;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	/// <summary>
	/// The parameters of a command. As with Jet, names are only labels: the values bind to the
	/// '?' placeholders by position.
	/// </summary>
	public class OleDbParameterCollection
	{
		private SqliteParameterCollection _parameters;

		internal OleDbParameterCollection(SqliteParameterCollection parameters)
		{
			_parameters = parameters;
		}

		public void Add(string parameterName, object value)
		{
			// Left unnamed, so SQLite binds it to the next anonymous '?'.
			SqliteParameter parameter = new SqliteParameter();
			parameter.Value = value == null ? DBNull.Value : value;
			_parameters.Add(parameter);
		}

		public void Clear()
		{
			_parameters.Clear();
		}
	}
}
