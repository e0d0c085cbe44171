/*
 * Runs an external validator on one file and keeps its standard error text and exit code for
 * callers to read after StartTidy. The executable and arguments come from Settings.xml in the
 * application folder, defaulting to Tidy.exe with -q and the quoted filename.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace CYVETO.CodeAuditor.Business
{
	public class HtmlTidyAccess
	{
		public HtmlTidyAccess( string sFilename )
		{
			m_sFilename = sFilename;
		}
		public void StartTidy()
		{
			Process ProcessObj = new Process();
			string sPath = AppDomain.CurrentDomain.BaseDirectory;
			sPath = System.IO.Path.Combine(sPath, "Settings.xml");
			XMLSettings xs = new XMLSettings( sPath );
			string sExe = xs.ReadAttribute( "ValidatorExecutable" ) ;
			if(sExe=="") sExe=System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tidy.exe");

			string sArg = xs.ReadAttribute( "ValidatorArguments" );
			if(sArg=="") sArg ="-q \"" + m_sFilename + "\"";

			// With no executable it returns silently, leaving ResultText and ResponseCode as they
			// were, which is null and zero on a first call.
			if(!File.Exists(sExe))
				return;
			ProcessObj.StartInfo = new ProcessStartInfo();
			ProcessObj.StartInfo.FileName = sExe;
			// Each %s in configured arguments becomes the quoted filename; the default has none.
			ProcessObj.StartInfo.Arguments = sArg.Replace("%s","\"" + this.m_sFilename + "\"");
			ProcessObj.StartInfo.RedirectStandardError = true;
			ProcessObj.StartInfo.UseShellExecute = false;
			ProcessObj.StartInfo.CreateNoWindow = true;
			ProcessObj.Start();
			// Standard error is drained before waiting, so a full pipe cannot stall the child.
			StreamReader stdError = ProcessObj.StandardError;
			m_sResultText = stdError.ReadToEnd();
			ProcessObj.WaitForExit( 1000 );
			m_iResponseCode = ProcessObj.ExitCode;
			ProcessObj.Close();
		}
		protected string m_sResultText;
		public string ResultText
		{
			get
			{
				return m_sResultText;
			}
		}
		protected int m_iResponseCode;
		public int ResponseCode
		{
			get
			{
				return m_iResponseCode;
			}
		}
		protected string m_sFilename;
	}
}
