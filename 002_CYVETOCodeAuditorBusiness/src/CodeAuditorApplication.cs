using System;
using System.Windows.Forms;


namespace CYVETO.CodeAuditor.Business
{
	
	/// <summary>
	/// Result codes of checking a file against a rule.
	/// </summary>
	public enum CheckCodes
	{
        /// <summary>
        /// Ordering matters where values are stored or compared as numbers; CheckTrue is 0 and
        /// BailOut makes the run stop.
        /// </summary>
        CheckTrue, CheckFalse, FileNotFound, FileAccessFailed, HttpFileNotFound, HttpUnknownError, FileIgnored, BailOut
	}

    public enum ExecutionResult
    {
        /// <summary>
        /// Aborted is 0, so a default-initialised result reads as Aborted.
        /// </summary>
        Aborted, Successful

    }


    /// <summary>
    /// Raised when a file has been matched by a rule.
    /// </summary>
    public delegate void FileMatchedEventHandler(object src, EventArgs e, int iFilesMatched, string sFileName, string sRuleName);

    /// <summary>
    /// Raised when a file has been processed by a rule.
    /// </summary>
    public delegate void FileProcessedEventHandler(object src, EventArgs e, int iFilesProcessed, string sFileName, string sRuleName);

    /// <summary>
    /// The one application object: the settings file, the data access and the dataset that the
    /// wizard's steps and the business classes share.
    /// </summary>
    public class CodeAuditorApplication
    {
        public const string gstrProductName = "CYVETO Code Auditor";
        public static readonly string gstrVersion = typeof(CodeAuditorApplication).Assembly.GetName().Version.ToString(2);

        private static CodeAuditorApplication _app;
        private XMLSettings _config;
        private Data _dataAccess;
        private CodeAuditorDataSet _codeAuditorDst;
        private CaldeVan.Registration _registration;
        private const string DocumentationLink = "http://www.vendor.example/codeauditor/";
        private const string ProductsLink = "http://www.vendor.example/";
        private const string DownloadLink = "http://www.vendor.example/download";

        /// <summary>
        /// Reads the settings file beside the program and, with loadData, opens the database it
        /// names and loads the dataset.
        /// </summary>
        private CodeAuditorApplication(bool loadConfig, bool loadData)
        {
            if (loadConfig)
                _config = new XMLSettings(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Settings.xml"));
            if (loadData)
                LoadData();
            _registration = new CaldeVan.Registration(CaldeVan.enumRegisterType.Uses, 30, gstrProductName, gstrVersion,
                "Rules on file contents and names, HTML validation, replacing, reports, e-mail and schedules",
                DocumentationLink, ProductsLink);
        }

        public static CodeAuditorApplication App
        {
            get
            {
                if (_app == null)
                    _app = new CodeAuditorApplication(true, true);
                return _app;
            }
        }

        public XMLSettings Config
        {
            get { return _config; }
        }

        public Data DataAccess
        {
            get { return _dataAccess; }
        }

        public CodeAuditorDataSet CodeAuditorDst
        {
            get { return _codeAuditorDst; }
        }

        private void LoadData()
        {
            _dataAccess = new Data();
            _codeAuditorDst = new CodeAuditorDataSet();
            _dataAccess.LoadDataSet(_codeAuditorDst);
        }

        /// <summary>
        /// Saves the dataset's changes; a failure is shown to the user, not thrown.
        /// </summary>
        public void TrySave()
        {
            try
            {
                _dataAccess.SaveDataSet(_codeAuditorDst);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, gstrProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// The trial check: silent for a scheduled run, else with the registration wizard. The
        /// program goes on only when it answers Registered or Trialling.
        /// </summary>
        public bool CheckRegistration(bool silent)
        {
            // The status comes back encrypted with the library's key of 32 zero bytes.
            string status = _registration.Decrypt(_registration.IsRegistered(silent), new byte[32]);
            return status == "Registered" || status == "Trialling";
        }

        /// <summary>
        /// Shows the about page.
        /// </summary>
        public void About()
        {
            _registration.ShowAbout();
        }

        /// <summary>
        /// Opens the download page on the desktop (xdg-open: Mono's shell execute does not reach it).
        /// </summary>
        public void Update()
        {
            System.Diagnostics.Process.Start("xdg-open", DownloadLink);
        }

        /// <summary>
        /// Points the settings at another database and loads it; returns whether it loaded.
        /// </summary>
        public bool ReloadDatabase(string dbPath)
        {
            _config.WriteAttribute("DbPath", dbPath);
            LoadData();
            return _dataAccess.IsValid;
        }
    }
}
