// Stand-in for the Jet (Access) OLE DB provider behind System.Data.OleDb, which Mono
// does not implement. The "Access database" is an SQLite file, opened through Mono.Data.Sqlite.
using System;
using System.Data;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
	/// <summary>
	/// A connection to the database file named by the connection string's Data Source; the
	/// provider and any other keys are ignored.
	/// </summary>
	public class OleDbConnection : IDisposable
	{
		private string _connectionString = "";
		private SqliteConnection _connection = new SqliteConnection();

		public OleDbConnection()
		{
		}

		public OleDbConnection(string connectionString)
		{
			ConnectionString = connectionString;
		}

		internal SqliteConnection Inner
		{
			get { return _connection; }
		}

		public string ConnectionString
		{
			get { return _connectionString; }
			set
			{
				_connectionString = value == null ? "" : value;
				DbConnectionStringBuilder given = new DbConnectionStringBuilder();
				given.ConnectionString = _connectionString;
				object dataSource;
				if(!given.TryGetValue("Data Source", out dataSource))
					throw new ArgumentException("The connection string names no Data Source.");

				// Windows paths keep working: backslashes become the system's separator.
				string file = dataSource.ToString();
				if(System.IO.Path.DirectorySeparatorChar == '/')
					file = file.Replace('\\', '/');

				// Like Jet, a missing file is an error rather than a new empty database.
				SqliteConnectionStringBuilder sqlite = new SqliteConnectionStringBuilder();
				sqlite.DataSource = file;
				sqlite.FailIfMissing = true;
				_connection.ConnectionString = sqlite.ConnectionString;
			}
		}

		public void Open()
		{
			_connection.Open();
			try
			{
				// SQLite reads the file lazily; reading its catalogue now makes a file that is
				// not a database fail here, as Jet's Open does.
				using(SqliteCommand check = new SqliteCommand("SELECT COUNT(*) FROM sqlite_master", _connection))
					check.ExecuteScalar();
			}
			catch
			{
				_connection.Close();
				throw;
			}
		}

		public void Close()
		{
			_connection.Close();
		}

		/// <summary>
		/// "Tables" lists the user tables in a TABLE_NAME column (TABLE_TYPE is "TABLE"), leaving
		/// out SQLite's own sqlite_ tables. Other collections come from SQLite as they are.
		/// </summary>
		public DataTable GetSchema(string collectionName)
		{
			if(string.Compare(collectionName, "Tables", StringComparison.OrdinalIgnoreCase) != 0)
				return _connection.GetSchema(collectionName);

			DataTable tables = new DataTable("Tables");
			tables.Columns.Add("TABLE_NAME", typeof(string));
			tables.Columns.Add("TABLE_TYPE", typeof(string));
			using(SqliteCommand cmd = new SqliteCommand(
				"SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite\\_%' ESCAPE '\\' ORDER BY name", _connection))
			using(SqliteDataReader reader = cmd.ExecuteReader())
			{
				while(reader.Read())
					tables.Rows.Add(reader.GetString(0), "TABLE");
			}
			return tables;
		}

		public void Dispose()
		{
			_connection.Dispose();
		}
	}
}
