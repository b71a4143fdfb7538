/*
 * Wraps a native script holder as a JavaScript action: the public constructor creates the holder
 * from script text through DocumentEngine, and FromNativeScript wraps a holder that already
 * exists. The JavaScript property reads and writes the text through the holder and replaces any
 * native exception with a PdfDocumentException.
 */
using System.Runtime.CompilerServices;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.Sql;
using Microsoft.Win32.SafeHandles;
using Newtonsoft.Json;
using System.Data.Common;
using System.Security.Cryptography;


namespace SelectPdf
{
	/// <summary>
	/// An action that causes the viewer application to execute a Javascript script.
	/// </summary>
	public partial class PdfActionJavaScript : PdfAction
	{
		internal INameHolder nativeScript;

		public string JavaScript
		{
			get
			{
				string javaScript = null;
				try
				{
					javaScript = nativeScript.Script();
				}
				catch
				{
					throw new PdfDocumentException("Internal error. Can not get javascript from PDF action.");
				}
				return javaScript;
			}
			// Unlike the constructor, the setter does not reject null; the value goes straight to
			// the native holder.
			set
			{
				try
				{
					nativeScript.Script(value);
				}
				catch
				{
					throw new PdfDocumentException("Internal error. Can not set javascript to PDF action.");
				}
			}
		}

		public PdfActionJavaScript(string javaScript)
		{
			// Only null fails here; an empty string is passed on to DocumentEngine.
			if (javaScript == null)
			{
				throw new PdfDocumentException("JavaScript can not be null.");
			}
			try
			{
				nativeScript = DocumentEngine.owj(javaScript);
			}
			catch
			{
				throw new PdfDocumentException("Internal error. Can not create action JavaScript.");
			}
		}

		/// <summary>
		/// Used for scripts that already exist natively; the holder is stored as given, without
		/// checks.
		/// </summary>
		internal static PdfActionJavaScript FromNativeScript(INameHolder nameHolder)
		{
			return new PdfActionJavaScript
			{
				nativeScript = nameHolder
			};
		}
	}
}
