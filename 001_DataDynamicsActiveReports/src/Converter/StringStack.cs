/*
 * Stack of objects that returns the earliest-pushed non-empty string it holds (ToArray lists the
 * top first), or an empty string when there is none.
 */
using System.Collections;
namespace DataDynamics.ActiveReports.Converter
{
	internal class StringStack : System.Collections.Stack
	{
		internal StringStack()
		{
		}

		internal string GetNonNull()
		{
			object o;
			object[] os = ToArray();
			for (int i = Count - 1; i >= 0; i--)
			{
				o = os[i];
				if (o != null && o is string && ((string)o).Length > 0)
					return o as string;
			}
			return "";
		}
	}
}
