/*
 * Static string helpers: a Split on a literal separator, a copy of any list into a string array,
 * and Splice, which copies characters between two indices in either direction.
 */
using System;
using System.Collections.Specialized;
using System.Text;
using System.Collections;
using System.Web;

namespace Utility
{
	public class StringUtil
	{

		#region String

		/// <summary>
		/// Matches the separator literally and keeps empty pieces, so "a,,b" split on "," gives
		/// "a", "", "b". A string without the separator comes back as a single element.
		/// </summary>
		public static string[] Split(string str, string seperator) 
		{
			int current = 0;
			StringCollection elements = new StringCollection();
			while(true) 
			{
				int index = str.IndexOf(seperator, current);
				if(index == -1)
					break;
				elements.Add(str.Substring(current, index - current));
				current = index + seperator.Length;
			}
			elements.Add(str.Substring(current));
			return ToStringArray(elements);
		}

		public static string[] ToStringArray(IList objects) 
		{
			string[] array = new string[objects.Count];
			for(int i = 0; i < objects.Count; i++)
				array[i] = objects[i].ToString();
			return array;
		}

		/// <summary>
		/// Negative indices count from the end, Int32.MaxValue means the length, and end is
		/// exclusive. For "abcdef", (1, 4) gives "bcd" and (-1, 0) walks backwards from 5 to 1
		/// giving "fedcb"; equal indices give an empty string.
		/// </summary>
		public static string Splice(string str, int start, int end) 
		{
			if (start == Int32.MaxValue) start = str.Length;
			if (start < 0) start += str.Length;
			if (end == Int32.MaxValue) end = str.Length;
			if (end < 0) end += str.Length;			
			int direction = start < end ? 1 : -1;

			StringBuilder buffer = new StringBuilder();
			for(int i = start; direction > 0 ? i < end : i > end; i += direction)
				buffer.Append(str[i]);
			return buffer.ToString();
		}

		#endregion
	}
}
