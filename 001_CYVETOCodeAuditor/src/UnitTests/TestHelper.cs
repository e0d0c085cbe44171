using System;
using System.Reflection;
using System.Windows.Forms;

namespace CYVETO.CodeAuditor.UnitTests
{
	/// <summary>
	/// Provides access to protected resources in order to exercise them
	/// using the nUnit framework.
	/// </summary>
	public class TestHelper
	{
		/// <summary>
		/// NonPublic flags let tests build objects whose constructors are not public. args must
		/// match one constructor's parameters.
		/// </summary>
		public static object CreateInstance(Type t, object[] args, BindingFlags flags)
		{
			return Activator.CreateInstance(
				t,
				flags,
				null,
				args,
				null);
		}
		/// <summary>
		/// Uses Reflection to retrieve a field
		/// </summary>
		/// <remarks>This method is useful for testing purposes
		/// to retrieve info the tester should not ordinarilly
		/// be privvy to.
		/// </remarks>
		public static object GetField(object o, string member, BindingFlags flags)
		{
			Type t = o.GetType();
			FieldInfo fi = t.GetField(member, flags);
			// A missing field and a field that holds null both return null.
			if (fi == null)
				return null;
			return fi.GetValue(o);
		}
		public static string ToString(object o)
		{
			// Null prints as "<null>" so console output shows it.
			if (o == null)
				return "<null>";
			return o.ToString();
		}
	}
}
