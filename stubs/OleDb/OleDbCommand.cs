// Stand-in for the Jet (Access) OLE DB provider behind System.Data.OleDb, which Mono
// does not implement. Commands run on Mono.Data.Sqlite with their SQL unchanged.
using System;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	/// <summary>
	/// An SQL command with '?' placeholders, which take the parameters in the order they were
	/// added.
	/// </summary>
	public class OleDbCommand : IDisposable
	{
		private SqliteCommand _command = new SqliteCommand();
		private OleDbConnection _connection;
		private OleDbParameterCollection _parameters;

		public OleDbCommand()
		{
			_parameters = new OleDbParameterCollection(_command.Parameters);
		}

		public OleDbCommand(string cmdText, OleDbConnection connection) : this()
		{
			CommandText = cmdText;
			Connection = connection;
		}

		public string CommandText
		{
			get { return _command.CommandText; }
			set { _command.CommandText = value; }
		}

		public OleDbConnection Connection
		{
			get { return _connection; }
			set
			{
				_connection = value;
				_command.Connection = value == null ? null : value.Inner;
			}
		}

		public OleDbParameterCollection Parameters
		{
			get { return _parameters; }
		}

		public OleDbDataReader ExecuteReader()
		{
			return new OleDbDataReader(_command.ExecuteReader());
		}

		public object ExecuteScalar()
		{
			return _command.ExecuteScalar();
		}

		public int ExecuteNonQuery()
		{
			return _command.ExecuteNonQuery();
		}

		public void Dispose()
		{
			_command.Dispose();
		}
	}
}
