using System.Collections;
using System.Data.OleDb;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// Static settings class to mimic the way the registry works.
	/// This creates an in memory version of the desired settings from
	/// the table Settings.
	/// Settings.Save() will write the in memory data back to the
	/// database.
	/// </summary>
	public class Settings
	{
		/// <summary>
		/// Private constructor, so no instances of this can be created
		/// </summary>
		private Settings() {}

		/// <summary>
		/// Loads every setting once, on first use of the class. Values are stored Base64-encoded
		/// ASCII; null or empty values are skipped, so GetValue returns "" for them. A duplicate
		/// name throws from Hashtable.Add, and any exception here makes the type unusable for the
		/// rest of the process.
		/// </summary>
		static Settings()
		{
			_settings = new Hashtable();
			
			OleDbCommand cmd = new OleDbCommand();
			try
			{
				// Select Settings from database
				cmd.CommandText = "SELECT [Name], [Value] FROM Settings";
				cmd.Connection = new OleDbConnection(CommonCode.GetDbConnString());
				cmd.Connection.Open();
				OleDbDataReader reader = cmd.ExecuteReader();

				// Populate Hashtable
				while(reader.Read())
				{
					if(reader.IsDBNull(1) == true)
						continue;
					string encVal = reader.GetString(1);
				
					if(encVal == null || encVal == "")
					{
						continue;
					}
					else
					{
						// ASCII decoding turns any non-ASCII byte into '?', so only ASCII values
						// survive a save and reload.
						_settings.Add(reader[0].ToString(), new SettingValue(System.Text.Encoding.ASCII.GetString((System.Convert.FromBase64String(encVal)))));
					}
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				if(cmd.Connection != null)
					cmd.Connection.Close();
			}
		}

		/// <summary>
		/// Tracks whether a value changed after loading so Save writes only modified entries.
		/// Values from the constructor start clean; any set, even to the same text, marks them
		/// dirty.
		/// </summary>
		class SettingValue
		{
			private string _Value;
			public string Value
			{
				get { return _Value; }
				set { _Value = value; _IsDirty = true; }
			}

			private bool _IsDirty;
			public bool IsDirty
			{
				get { return _IsDirty; }
			}

			public SettingValue(string value)
			{
				_Value = value;
				_IsDirty = false;
			}

			public override string ToString()
			{
				return Value;
			}
			
		}

		private static Hashtable _settings;

		/// <summary>
		/// Gets a value
		/// </summary>
		/// <param name="name">The setting name</param>
		/// <returns>The setting's value</returns>
		public static string GetValue(string name)
		{
			// Missing names read as "", never null.
			if(_settings[name] == null)
				return "";
			else
				return ((SettingValue)_settings[name]).Value;
		}

		/// <summary>
		/// Sets a value
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		public static void SetValue(string name, string value)
		{
			if(!_settings.ContainsKey(name))
				_settings.Add(name, new SettingValue(value));
			// Setting the value marks it dirty, so Save writes new names too.
			((SettingValue)_settings[name]).Value = value;
		}

		/// <summary>
		/// Save any changes to disk
		/// </summary>
		public static void Save()
		{
			OleDbCommand cmd = new OleDbCommand();

			try
			{
				// Open new connection
				cmd.Connection = new OleDbConnection(CommonCode.GetDbConnString());
				cmd.Connection.Open();

				// For each of the dirty settings
				foreach (string name in _settings.Keys)
				{
					SettingValue val = (SettingValue)_settings[name];
					if(val.IsDirty == false)
						continue;
					if(val.Value != null)
					{
						// Put the raw setting through a conversion for storing
						string value = System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(val.Value));

						// Determine if we want to UPDATE or INSERT the setting
						cmd.CommandText = "UPDATE Settings SET [Value]=? WHERE [Name]=?";
						cmd.Parameters.Clear();
						cmd.Parameters.Add("@Value", value);
						cmd.Parameters.Add("@Name", name);
						if(cmd.ExecuteNonQuery() == 0)
						{
							// INSERT the setting
							cmd.CommandText = "INSERT INTO Settings ([Name], [Value]) VALUES (?, ?)";
							cmd.Parameters.Clear();
							cmd.Parameters.Add("@Name", name);
							cmd.Parameters.Add("@Value", value);
							cmd.ExecuteNonQuery();
						}
					}
					else
					{
						// value is null, so this setting must be deleted from the table
						cmd.CommandText = "DELETE FROM Settings WHERE [Name]=?;";
						cmd.Parameters.Clear();
						cmd.Parameters.Add("@Name", name);
						cmd.ExecuteNonQuery();
					}
				}
			}
			catch
			{
				// rethrow exception, but take time to make sure connection is closed
				throw;
			}
			finally
			{
				if(cmd.Connection != null)
					cmd.Connection.Close();
			}
		}
	}
}
