/*
 * Carries image data handed out with an event: a stream, two float dimensions and a list of filter
 * names. All four are copied from a FaxImageDecoder when the object is created. Afterwards the
 * stream and the dimensions can be replaced through setters, while the filter names can only be
 * read.
 */
using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using System.Security;
using System.Windows.Forms;
using System.Xml.Serialization;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;

internal sealed class ImageDataEventArgs : EventArgs
{
	internal ImageDataEventArgs(FaxImageDecoder decoder)
	{
		this.stream = decoder.GetPrimaryStream();
		// Width is taken from the decoder's X resolution and height from its Y resolution.
		this.width = decoder.GetXResolution();
		this.height = decoder.GetYResolution();
		// The array reference is stored as returned, and GetFilters hands back that same array.
		this.filters = decoder.GetOwnerNames();
	}

	public Stream GetStream()
	{
		return this.stream;
	}

	public void SetStream(Stream value)
	{
		this.stream = value;
	}

	public float GetWidth()
	{
		return this.width;
	}

	public void SetWidth(float value)
	{
		this.width = value;
	}

	public float GetHeight()
	{
		return this.height;
	}

	public void SetHeight(float value)
	{
		this.height = value;
	}

	public string[] GetFilters()
	{
		return this.filters;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal Stream stream;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal float width;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal float height;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	internal string[] filters;
}
