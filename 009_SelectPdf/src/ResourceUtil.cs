/*
 * Helpers for this assembly's embedded resources, plus single-character tests. BuildResourceUri
 * builds a relative URI from two fixed fragments around the assembly's simple name.
 * OpenResourceStream looks up a manifest resource by its exact name and returns null if there is
 * none. IsNewline matches only '\n', not '\r'.
 */
using System.IO;
using System.Reflection;

internal static class ResourceUtil
{
	public static global::System.Uri BuildResourceUri(string a)
	{
		return new global::System.Uri(StringResolver.Decode(-75671065) + new global::System.Reflection.AssemblyName(typeof(ResourceUtil).Assembly.FullName).Name + StringResolver.Decode(-75588281) + a, global::System.UriKind.Relative);
	}

	public static global::System.IO.Stream OpenResourceStream(string a)
	{
		global::System.Reflection.Assembly executingAssembly = global::System.Reflection.Assembly.GetExecutingAssembly();
		string text = a;
		return executingAssembly.GetManifestResourceStream(text);
	}

	public static bool IsNewline(char a)
	{
		return a == '\n';
	}

	public static bool IsTab(char a)
	{
		return a == '\t';
	}

	public static bool IsSpace(char a)
	{
		return a == ' ';
	}
}
