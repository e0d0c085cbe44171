using System;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// The kinds of location a path can point to.
	/// </summary>
	public enum PathTypes
	{
		File = 1,
		Folder = 2,
		Url = 3
	}


	/// <summary>
	/// Wraps one row of the Path table; every property reads or writes that row directly, so
	/// changes show up in the shared dataset without any save step here.
	/// </summary>
	public class Path
	{
		private CodeAuditorDataSet.PathRow m_path;
		private Regex m_rePathException;

		private Path(CodeAuditorDataSet.PathRow row)
		{
			m_path = row;
		}
	    

        /// <summary>
        /// Create a new instance of a path with default values
        /// </summary>
        /// <param name="job">Job that this path should be associated with.</param>
        /// <returns>The new path object.</returns>
        public static Path CreateNew(Job job)
        {
            // Work out the next ID to use for the new path
            int nextId = 0;
            CodeAuditorDataSet.PathDataTable pathDataTable = CodeAuditorApplication.App.CodeAuditorDst.Path;
            // The next ID is one past the highest PathID in the table, so with IDs 3 and 7 the new
            // row gets 8; an empty table gives 0.
            foreach (CodeAuditorDataSet.PathRow path in pathDataTable.Rows)
                if (nextId == 0 || nextId <= path.PathID)
                    nextId = path.PathID + 1;

            // Create the new path row with default values
            CodeAuditorDataSet.PathRow row = pathDataTable.NewPathRow();
            row.PathID = nextId;
            row.JobID = job.JobId;
            row.PathEnabled = true;
            row.PathException = string.Empty;
            row.PathLoc = string.Empty;
            row.PathRecurse = false;
            row.RootUrl = string.Empty;

            // The row joins the shared table at once, so a later CreateNew sees this ID and moves
            // past it.
            pathDataTable.AddPathRow(row);
            return new Path(row);
        }


        /// <summary>
        /// Get all the paths that uses this job.
        /// </summary>
        /// <param name="job">The job used to lookup the paths in database.</param>
        /// <returns>The list of paths that uses this job</returns>
        public static Path[] GetPathList(Job job)
        {
            // A null job yields null rather than an empty array, so callers must check for null.
            if (job == null) return null;

            CodeAuditorDataSet.PathRow[] rows = job.JobRow.GetPathRows();
			Path[] paths = new Path[rows.Length];

			for (int i=0; i<paths.Length; i++)
                paths[i] = new Path(rows[i]);

			return paths;
        }


		#region Properties

		/// <summary>
		/// Gets and sets the id of the path row.
		/// </summary>
		public int PathId
		{
            get { return m_path.PathID; }
            set { m_path.PathID = value; }
		}


		/// <summary>
		/// Gets and sets the path name stored in the path row.
		/// </summary>
		public string PathLocation
		{
			get 
			{
                if (m_path.IsPathLocNull()) return string.Empty;
                
                string path = string.Empty;
                path = m_path.PathLoc;
                // A leading "~" marks a path stored relative to the startup folder; it is expanded
                // here and written back that way by the setter.
                if (path.StartsWith("~")) 
                    path = Application.StartupPath + path.Substring(1);
                // Folder paths always come back with a trailing separator so callers can append a
                // file name directly.
                if (PathType == PathTypes.Folder && !path.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                    path += System.IO.Path.DirectorySeparatorChar;
                
                return path;
			}
		    set 
			{
                string path = value; 
                // The prefix test ignores case, so "C:\App\x" under a startup path of "c:\app" is
                // stored as "~\x".
                if (path.ToLower().StartsWith(Application.StartupPath.ToLower()))
                    path = "~" + path.Substring(Application.StartupPath.Length);
                m_path.PathLoc = path;
			}
		}


		/// <summary>
		/// Gets and sets the path type stored in the path row.
		/// </summary>
		public PathTypes PathType
		{
            // The stored short is cast to the enum without a range check, so a value other than 1,
            // 2 or 3 passes through unchanged.
            get { return (PathTypes)m_path.PathType; }
            set { m_path.PathType = (short)value; }
		}


		
		/// <summary>
		/// Gets and sets the recurse flag stored in the path row.
		/// </summary>
		public bool Recurse
		{
            get { return m_path.PathRecurse; }
            set { m_path.PathRecurse = value; }
		}



		/// <summary>
		/// Gets and sets the enabled flag of the path row.
		/// </summary>
		public bool Enabled
		{
            get { return m_path.PathEnabled; }
            set { m_path.PathEnabled = value; }
		}


		/// <summary>
		/// Gets and sets the root url stored in the path row.
		/// </summary>
		public string RootUrl
		{
			get { return m_path.IsRootUrlNull() ? string.Empty : m_path.RootUrl; }
			set { m_path.RootUrl = value; }
		}



		/// <summary>
		/// Gets and sets path exception stored in the path row.
		/// </summary>
		public string PathException
		{
			get { return m_path.IsPathExceptionNull() ? string.Empty : m_path.PathException; }
			set { m_path.PathException = value; }
		}

		#endregion



		/// <summary>
		/// Create a regular expression instance based on the PathException
		/// </summary>
		/// <returns>true if the regex is made successfully, otherwise false.</returns>
		public bool MakeFilter()
		{
			try {
				// ExplicitCapture makes unnamed groups non-capturing; IgnoreCase lets path
				// exceptions match regardless of case.
				m_rePathException = new Regex(m_path.PathException, RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture);
			}
			catch {
				// A pattern that does not parse leaves no filter, and Filter then treats every
				// path as not excepted.
				m_rePathException = null;
				return false;
			}
			return true;
		}


		/// <summary>
		/// Filter the given path against the path expression
		/// </summary>
		/// <param name="sPath">Path to compare against the the path expression.</param>
		/// <returns>true if the given path matched the path expression.</returns>
		public bool Filter(string sPath)
		{
			// If path exception is not defined then (in a way) everything is an exception..
            if (m_path.IsPathExceptionNull() || m_path.PathException == null || m_path.PathException == "")
                return false;

			// The regex is built once on first use, so later edits to PathException are not seen
			// until MakeFilter is called again.
			if (m_rePathException == null && !MakeFilter()) return false;

			return m_rePathException.IsMatch(sPath);
		}


		public void Delete()
		{
			m_path.Delete();
		}
	}
}
