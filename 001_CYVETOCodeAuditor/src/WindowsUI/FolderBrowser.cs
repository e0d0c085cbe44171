using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Lets the user pick a folder, over WinForms' FolderBrowserDialog.
	/// </summary>
	public class FolderBrowser : Component
	{
		/// <summary>
		/// Where browsing starts.
		/// </summary>
		public enum FolderID
		{
			MyComputer
		}

		private string _directoryPath = "";
		public bool ShowNetworkFolders;
		public bool ShowTextBox;
		public bool ValidateUserInput;
		public FolderID StartLocation = FolderID.MyComputer;

		/// <summary>
		/// The folder shown first, and after OK the one chosen.
		/// </summary>
		public string DirectoryPath
		{
			get { return _directoryPath; }
			set { _directoryPath = value; }
		}

		public DialogResult ShowDialog(IWin32Window owner)
		{
			using (FolderBrowserDialog dialog = new FolderBrowserDialog())
			{
				dialog.RootFolder = Environment.SpecialFolder.MyComputer;
				dialog.SelectedPath = _directoryPath;
				DialogResult result = dialog.ShowDialog(owner);
				if (result == DialogResult.OK)
					_directoryPath = dialog.SelectedPath;
				return result;
			}
		}
	}
}
