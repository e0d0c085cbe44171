/*
 * Tells an exception form whether it adds an exception or edits one.
 */
namespace CYVETO.CodeAuditor.WindowsUI
{
	public enum ExceptionFormUse
	{
		AddException,
		EditException
	}
}
