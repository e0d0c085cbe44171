/*
 * Wraps the Win32 MessageBeep call so the UI can play system sounds. The parameterless Beep plays
 * the MB_OK tone and returns whether the call succeeded.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace CYVETO.CodeAuditor.WindowsUI
{
	/// <summary>
	/// Summary description for Speaker.
	/// </summary>
	class Speaker
	{
		[DllImport("user32.dll",EntryPoint="MessageBeep")]
		public static extern bool Beep(Tones tone);
		public static bool Beep()
		{
			return Beep(Tones.MB_OK);
		}

		[Flags]
		public enum Tones
		{
			MB_OK = 0x00000000,
			MB_ICONHAND = 0x00000010,
			MB_ICONQUESTION = 0x00000020,
			MB_ICONEXCLAMATION = 0x00000030,
			MB_ICONASTERISK = 0x00000040,
		};
	}
}
