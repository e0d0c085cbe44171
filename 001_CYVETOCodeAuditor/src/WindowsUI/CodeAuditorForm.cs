using System;
using System.Windows.Forms;

using CYVETO.CodeAuditor.Business;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// The program's start, and the error message the steps show.
	/// </summary>
	public class CodeAuditorForm
	{
		/// <summary>
		/// Shows an error to the user.
		/// </summary>
		public static void ApplicationError(IWin32Window owner, Exception ex)
		{
			MessageBox.Show(owner, ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		[STAThread]
		public static int Main(string[] args)
		{
			CodeAuditorApplication app = CodeAuditorApplication.App;
			if (!app.CheckRegistration(false))
				return 1;

			FrmStartup.GetFrmStartup.Show();
			Application.Run();
			return 0;
		}
	}
}
