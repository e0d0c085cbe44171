using System;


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
}
