using System;
using System.Net;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// Edited to handle readonly db files
	/// </summary>
	public class CommonCode
	{
		/// <summary>
		/// Turns a wildcard filter into an anchored, case-insensitive regex. Only '.', '*', '+' and
		/// '$' are escaped, so '?' and other regex characters keep their regex meaning. Example:
		/// "*.cs" becomes "^.*\.cs$", which matches "Main.CS" but not "Main.csx".
		/// </summary>
		public static bool CheckFilter(string sFilter, string sFileName)
		{
			// Dots must be escaped before '*' becomes ".*", or the dot inserted by that step would
			// be escaped as well.
			string searchString = sFilter.Replace(".","\\.");
			searchString = searchString.Replace("*", ".*");
			searchString = searchString.Replace("+", "\\+");
			searchString = searchString.Replace("$", "\\$");
			// Anchored at both ends, so the mask matches the whole file name: "a.cs" does not
			// match "data.cs".
			searchString = "^" + searchString + "$";

			Regex reFilter = new Regex(searchString, RegexOptions.IgnoreCase);
			return reFilter.Match(sFileName).Success;
		}

		public static string GetDbConnString()
		{
			// The settings file sits beside the executing assembly; CodeBase is a file URI, whose
			// local path is the assembly's file.
			string settingsFile = new FileInfo(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath).Directory.FullName;
			settingsFile += "\\Settings.xml";
			XMLSettings settings = new XMLSettings(settingsFile);
			string filepath = settings.ReadAttribute("DbPath");
			
			
			FileInfo fi = new FileInfo(filepath);
			if(!fi.Exists)
				throw new Exception("Database could not be located: " + filepath);

			// manually determine if readonly, because it's not always so
			if((fi.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
				fi.Attributes = (fi.Attributes - (int)FileAttributes.ReadOnly);

			return "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + filepath + ";";
			
		}

		/// <summary>
		/// Overload for an explicit database file; unlike the other overload it does not touch the
		/// read-only flag.
		/// </summary>
		public static string GetDbConnString(string sFilePath)
		{
			if(!File.Exists(sFilePath))
				throw new Exception("Database could not be located");

			return "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + sFilePath + ";";

		}


		/// <summary>
		/// Shows its own message box for success and failure, so callers only need the return
		/// value. Exceptions other than format and web errors propagate to the caller after the
		/// cursor is reset.
		/// </summary>
		public static bool CheckURL(string URL)
		{
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				WebClient client = new WebClient();
				Stream stream = client.OpenRead(URL);
				StreamReader reader = new StreamReader(stream);
				reader.ReadToEnd();
				reader.Close();

				MessageBox.Show("Test was successful.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			catch(UriFormatException uriex)
			{
				MessageBox.Show("The URL format is invalid.\n" + uriex.Message, "Oops",  MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
			catch(WebException wex)
			{
				// A protocol error means the server answered with an error status, so the address
				// itself can be reached.
				if(wex.Status == WebExceptionStatus.ProtocolError)
				{
					MessageBox.Show("There was a protocol error when trying to test this URL, the problem was:\n" + wex.Message + "\nNote, this may be a no index warning and hence not an issue.", "Oops",  MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				else
				{
					MessageBox.Show("There was a problem when trying to test this URL, the returned status was:\n\"" + wex.Status + "\"", "Oops",  MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				return false;
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
			return true;
		}

	}
}
