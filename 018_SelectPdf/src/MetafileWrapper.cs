/*
 * Wraps a metafile for playback. Loading converts any non-EMF metafile to EMF through Win32
 * metafile calls, then picks a renderer from the header type. Once a renderer exists, the drawing
 * context is handed to that renderer, and GetSink asks the renderer before its own field.
 * TryPlayback enumerates the records so that each one reaches the renderer's callback, and it
 * reports any failure to the sink.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;

internal sealed class MetafileWrapper : IDisposable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly int intSize;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly int shortSize;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly int floatSize;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Metafile currentMetafile;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private MetafileRenderer renderer;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private IGraphicsContext sink;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool disposed;

	/// <summary>
	/// ConvertToEmf sets this to true when it creates the metafile, and Dispose disposes
	/// currentMetafile only while it is true.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool ownsMetafile;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private IRenderProperties renderProperties;

	[SecuritySafeCritical]
	static MetafileWrapper()
	{
		MetafileWrapper.intSize = Marshal.SizeOf(typeof(int));
		MetafileWrapper.shortSize = Marshal.SizeOf(typeof(short));
		MetafileWrapper.floatSize = Marshal.SizeOf(typeof(float));
	}

	/// <summary>
	/// The metafile is loaded before the sink is set, so SetSink can pass the context to the
	/// renderer created during loading. A null metafile or a null context throws.
	/// </summary>
	public MetafileWrapper(IGraphicsContext graphicsContext, Metafile metafile, IRenderProperties properties)
	{
		if (metafile == null)
			throw new Exception(ResourceStrings.msu(-1997771635));
		this.renderProperties = properties;
		this.LoadMetafile(metafile);
		this.SetSink(graphicsContext);
	}

	public Metafile GetMetafile()
	{
		return this.currentMetafile;
	}

	public void SetMetafile(Metafile metafile)
	{
		this.LoadMetafile(metafile);
	}

	public object GetContent()
	{
		return this.GetRenderer().inb();
	}

	private MetafileRenderer GetRenderer()
	{
		return this.renderer;
	}

	public IGraphicsContext GetSink()
	{
		if (this.GetRenderer().ina() != null)
			return this.GetRenderer().ina();
		return this.sink;
	}

	public void SetSink(IGraphicsContext graphicsContext)
	{
		if (graphicsContext == null)
			throw new Exception(ResourceStrings.msu(-1997771409));
		// The sink field is always written, and when a renderer is present the context also goes
		// to the renderer through imz.
		this.sink = graphicsContext;
		if (this.GetRenderer() != null)
		{
			this.GetRenderer().imz(graphicsContext);
		}
	}

	/// <summary>
	/// The disposed flag makes repeated calls no-ops.
	/// </summary>
	public void Dispose()
	{
		if (!this.disposed)
		{
			if (this.renderer != null)
			{
				this.renderer.Dispose();
				this.renderer = null;
			}
			if (this.ownsMetafile && this.currentMetafile != null)
			{
				this.currentMetafile.Dispose();
				this.currentMetafile = null;
			}
			this.disposed = true;
		}
	}

	public bool TryPlayback()
	{
		bool result = true;
		RectangleF srcRect = new RectangleF(0f, 0f, (float)this.GetMetafile().Width, (float)this.GetMetafile().Height);
		try
		{
			// The 1x1 bitmap supplies a Graphics for EnumerateMetafile, which passes each record
			// to the delegate returned by the renderer's imz(), starting at the origin (0, 0).
			using (Bitmap bitmap = new Bitmap(1, 1))
			{
				using (Graphics graphics = Graphics.FromImage(bitmap))
				{
					graphics.EnumerateMetafile(this.GetMetafile(), srcRect.Location, this.GetRenderer().imz());
				}
			}
		}
		catch (Exception ex)
		{
			// Any exception, including one from the callback, goes to GetSink's HandleException
			// and makes the result false instead of propagating.
			result = false;
			this.GetSink().HandleException(ex);
		}
		return result;
	}

	/// <summary>
	/// Passing the instance that is already loaded does nothing. A different instance replaces
	/// currentMetafile, and its header is re-read after conversion so that the new renderer matches
	/// the EMF that will actually be played.
	/// </summary>
	private void LoadMetafile(Metafile metafile)
	{
		if (metafile == null)
			throw new Exception(ResourceStrings.msu(-1997771635));
		if (this.currentMetafile != metafile)
		{
			MetafileHeader metafileHeader = metafile.GetMetafileHeader();
			if (this.ownsMetafile && this.currentMetafile != null)
				this.currentMetafile.Dispose();
			this.ownsMetafile = false;
			if (!metafileHeader.IsEmfOrEmfPlus())
			{
				this.currentMetafile = this.ConvertToEmf(metafile);
				// ConvertToEmf returns null when reading the bits or building the EMF fails, and
				// that surfaces here as an exception.
				if (this.currentMetafile == null)
					throw new Exception(ResourceStrings.msu(-1997771401));
				metafileHeader = this.currentMetafile.GetMetafileHeader();
			}
			else
			{
				this.currentMetafile = metafile;
			}
			this.CreateRenderer(metafileHeader);
		}
	}

	private void CreateRenderer(MetafileHeader metafileHeader)
	{
		if (metafileHeader == null)
			throw new Exception(ResourceStrings.msu(-1997771425));
		// EMF+ types get EmfPlusRenderer, while EMF and WMF get EmfRenderer with the render
		// properties. WmfPlaceable builds nothing and leaves the renderer field as it was.
		MetafileRenderer previousRenderer = this.renderer;
		switch (metafileHeader.Type)
		{
			case MetafileType.EmfPlusOnly:
			case MetafileType.EmfPlusDual:
				this.renderer = new EmfPlusRenderer();
				break;
			case MetafileType.Emf:
				this.renderer = new EmfRenderer(MetafileType.Emf, this.renderProperties);
				break;
			case MetafileType.Wmf:
				this.renderer = new EmfRenderer(MetafileType.Wmf, this.renderProperties);
				break;
			case MetafileType.WmfPlaceable:
				break;
		}
		if (previousRenderer != null && previousRenderer != this.renderer)
			previousRenderer.Dispose();
		// This runs after the renderer is replaced, so GetSink consults the new renderer first and
		// then the sink field.
		if (this.GetSink() != null)
			this.GetRenderer().imz(this.GetSink());
	}

	[SecuritySafeCritical]
	private Metafile ConvertToEmf(Metafile metafile)
	{
		Metafile result = null;
		if (metafile == null)
			throw new Exception(ResourceStrings.msu(-1997771476));
		MetafileHeader metafileHeader = metafile.GetMetafileHeader();
		if (metafileHeader.IsEmfOrEmfPlus())
		{
			this.currentMetafile = metafile;
			return result;
		}
		// The work is done on a clone, so GetHenhmetafile and the final deletion act on the copy
		// rather than on the argument.
		Metafile source = metafile.Clone() as Metafile;
		SizeF physicalDimension = source.PhysicalDimension;
		IntPtr metafileHandle = source.GetHenhmetafile();
		// The first call, with a null buffer, returns the required size and the second call fills
		// the buffer. A zero from either call skips conversion and returns null.
		int bitsSize = NativeMethods2.GetMetaFileBitsEx(metafileHandle, 0, null);
		if (bitsSize > 0)
		{
			byte[] bits = new byte[bitsSize];
			if (NativeMethods2.GetMetaFileBitsEx(metafileHandle, bitsSize, bits) > 0)
			{
				IntPtr emfHandle = IntPtr.Zero;
				using (Bitmap bitmap = new Bitmap(1, 1))
				{
					float dpiX = bitmap.HorizontalResolution;
					float dpiY = bitmap.VerticalResolution;
					using (Graphics graphics = Graphics.FromImage(bitmap))
					{
						// The extents are the physical dimensions truncated to int, with 8 in the
						// mm field, and the bitmap's DC serves as the reference.
						NativeMetafileInfo metafileInfo = default(NativeMetafileInfo);
						metafileInfo.xExt = (int)physicalDimension.Width;
						metafileInfo.yExt = (int)physicalDimension.Height;
						metafileInfo.mm = 8;
						IntPtr hdc = graphics.GetHdc();
						emfHandle = NativeMethods2.SetWinMetaFileBits(bitsSize, bits, hdc, ref metafileInfo);
						if (emfHandle != IntPtr.Zero)
						{
							// This Metafile deletes emfHandle itself when it is disposed.
							result = new Metafile(emfHandle, true);
							this.ownsMetafile = true;
							// If the resolution differs from the reference bitmap's, the EMF is
							// rebuilt with extents scaled by the ratio. For example, a 96 dpi
							// reference and a 120 dpi result give 0.8, so a width of 1000 becomes
							// an xExt of 800.
							if (result.HorizontalResolution != dpiX || result.VerticalResolution != dpiY)
							{
								float scaleX = dpiX / result.HorizontalResolution;
								float scaleY = dpiY / result.VerticalResolution;
								result.Dispose();
								metafileInfo.xExt = (int)(physicalDimension.Width * scaleX);
								metafileInfo.yExt = (int)(physicalDimension.Height * scaleY);
								metafileInfo.mm = 8;
								emfHandle = NativeMethods2.SetWinMetaFileBits(bitsSize, bits, hdc, ref metafileInfo);
								result = new Metafile(emfHandle, true);
							}
						}
						graphics.ReleaseHdc(hdc);
					}
				}
			}
		}
		NativeMethods2.DeleteEnhMetaFile(metafileHandle);
		source.Dispose();
		return result;
	}

	/// <summary>
	/// Gets the size and then the bytes from GetWinMetaFileBits, using 8 and the bitmap's DC. It
	/// builds a handle from those bytes and copies it to a new temporary file, and a failed handle
	/// or copy is reported through MetafileRenderer.imz(false).
	/// </summary>
	[SecuritySafeCritical]
	private Metafile ConvertToWmf(Metafile metafile)
	{
		if (metafile == null)
			throw new Exception(ResourceStrings.msu(-1997771635));
		Metafile source = metafile.Clone() as Metafile;
		IntPtr metafileHandle = source.GetHenhmetafile();
		Metafile result = null;
		using (Bitmap bitmap = new Bitmap(1, 1))
		{
			using (Graphics graphics = Graphics.FromImage(bitmap))
			{
				IntPtr hdc = graphics.GetHdc();
				uint bitsSize = NativeMethods2.GetWinMetaFileBits(metafileHandle, 0u, null, 8, hdc);
				if (bitsSize > 0u)
				{
					byte[] bits = new byte[(int)bitsSize];
					bitsSize = NativeMethods2.GetWinMetaFileBits(metafileHandle, bitsSize, bits, 8, hdc);
					if (bitsSize > 0u)
					{
						IntPtr wmfHandle = NativeMethods2.SetMetaFileBitsEx(bitsSize, bits);
						if (wmfHandle != IntPtr.Zero)
						{
							string tempFileName = Path.GetTempFileName();
							if (NativeMethods2.CopyMetaFile(wmfHandle, tempFileName) == IntPtr.Zero)
							{
								MetafileRenderer.imz(false);
							}
							NativeMethods2.DeleteEnhMetaFile(wmfHandle);
						}
						else
						{
							MetafileRenderer.imz(false);
						}
					}
				}
				graphics.ReleaseHdc(hdc);
			}
		}
		NativeMethods2.DeleteEnhMetaFile(metafileHandle);
		source.Dispose();
		return result;
	}
}
