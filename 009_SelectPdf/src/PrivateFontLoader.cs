/*
 * Loads fonts into a GDI+ PrivateFontCollection and keeps every native resource behind them until
 * Dispose. Files come in through AddFontFile2 or LoadFontFamily, and streams through
 * AddFontFromStream, which also registers the bytes with GdiNative. Each load can grow the lists
 * of unmanaged buffers, GDI memory handles and file paths that Dispose walks. Lookups scan the
 * collection's families for an exact, case-sensitive name. The accessor methods recreate a field
 * when it is null, so a loader used after Dispose starts again with an empty collection.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Text;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;

internal sealed class PrivateFontLoader : IDisposable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private PrivateFontCollection fontCollection;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ArrayList memoryHandles;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ArrayList tempFiles;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ArrayList fontBuffers;

	public PrivateFontLoader()
	{
		this.fontCollection = new PrivateFontCollection();
		this.memoryHandles = new ArrayList();
		this.tempFiles = new ArrayList();
		this.fontBuffers = new ArrayList();
	}

	/// <summary>
	/// Releases resources in order: the families and the collection first, then the unmanaged
	/// buffers given to AddMemoryFont, which must stay valid while the collection uses them. Next
	/// come the GDI memory fonts, then each recorded file, which is removed from GDI and deleted
	/// from disk. Failures on families, handles and files are swallowed so one bad entry does not
	/// stop the rest.
	/// </summary>
	public void Dispose()
	{
		if (this.fontCollection != null)
		{
			try
			{
				if (this.fontCollection.Families != null)
				{
					for (int i = 0; i < this.fontCollection.Families.Length; i++)
					{
						this.fontCollection.Families[i].Dispose();
					}
				}
			}
			catch
			{
			}
			this.fontCollection.Dispose();
			this.fontCollection = null;
		}
		for (int k = 0; k < this.fontBuffers.Count; k++)
		{
			Marshal.FreeCoTaskMem((IntPtr)this.fontBuffers[k]);
		}
		this.fontBuffers.Clear();
		for (int i = 0; i < this.MemoryHandles().Count; i++)
		{
			try
			{
				GdiNative.RemoveFontMemResourceEx((IntPtr)this.MemoryHandles()[i]);
			}
			catch
			{
			}
		}
		for (int j = 0; j < this.TempFiles().Count; j++)
		{
			try
			{
				string text = this.TempFiles()[j].ToString();
				if (File.Exists(text))
				{
					GdiNative.RemoveFontResourceEx(text, 16u, IntPtr.Zero);
					File.Delete(text);
				}
			}
			catch
			{
			}
		}
	}

	public PrivateFontCollection FontCollection()
	{
		if (this.fontCollection == null)
		{
			this.fontCollection = new PrivateFontCollection();
		}
		return this.fontCollection;
	}

	public void FontCollection(PrivateFontCollection value)
	{
		this.fontCollection = value;
	}

	public ArrayList MemoryHandles()
	{
		if (this.memoryHandles == null)
		{
			this.memoryHandles = new ArrayList();
		}
		return this.memoryHandles;
	}

	public ArrayList TempFiles()
	{
		if (this.tempFiles == null)
		{
			this.tempFiles = new ArrayList();
		}
		return this.tempFiles;
	}

	/// <summary>
	/// The path is recorded before loading, so Dispose deletes this file even when AddFontFile
	/// throws; pass only files that may be removed. Errors are logged, not rethrown.
	/// </summary>
	public void AddFontFile2(string fontTTFPah)
	{
		try
		{
			this.TempFiles().Add(fontTTFPah);
			this.FontCollection().AddFontFile(fontTTFPah);
		}
		catch (Exception ex)
		{
			DiagnosticLog.Write(StringResolver.Decode(-75918122) + ex.Message + StringResolver.Decode(-75751888) + ex.StackTrace + StringResolver.Decode(-75918112) + fontTTFPah);
		}
	}

	/// <summary>
	/// The whole stream is read from position 0. The managed array goes to
	/// GdiNative.AddFontMemResourceEx, and an unmanaged copy goes to AddMemoryFont.
	/// </summary>
	[SecuritySafeCritical]
	public void AddFontFromStream(MemoryStream fontTTFStream)
	{
		IntPtr intPtr2 = IntPtr.Zero;
		try
		{
			fontTTFStream.Position = 0L;
			byte[] array = new byte[fontTTFStream.Length];
			fontTTFStream.Read(array, 0, array.Length);
			uint num = 0u;
			IntPtr intPtr = IntPtr.Zero;
			intPtr2 = Marshal.AllocCoTaskMem(array.Length);
			Marshal.Copy(array, 0, intPtr2, array.Length);
			intPtr = GdiNative.AddFontMemResourceEx(array, array.Length, IntPtr.Zero, ref num);
			this.FontCollection().AddMemoryFont(intPtr2, array.Length);
			this.fontBuffers.Add(intPtr2);
			// Once the collection holds the buffer, fontBuffers owns it and the local is zeroed,
			// so the catch frees it only when the failure came earlier.
			intPtr2 = IntPtr.Zero;
			if (intPtr != IntPtr.Zero)
			{
				this.MemoryHandles().Add(intPtr);
			}
		}
		catch (Exception ex)
		{
			if (intPtr2 != IntPtr.Zero)
			{
				Marshal.FreeCoTaskMem(intPtr2);
			}
			DiagnosticLog.Write(StringResolver.Decode(-75918122) + ex.Message + StringResolver.Decode(-75751888) + ex.StackTrace + StringResolver.Decode(-75918093) + fontTTFStream.Length.ToString());
		}
	}

	/// <summary>
	/// Unlike AddFontFile2, this does not record the file, so Dispose leaves it on disk. Returns
	/// null if loading fails or no family has that name.
	/// </summary>
	public FontFamily LoadFontFamily(string familyName, string fileName)
	{
		try
		{
			this.FontCollection().AddFontFile(fileName);
			return this.FindFontFamily(familyName);
		}
		catch
		{
			return null;
		}
	}

	public FontFamily FindFontFamily(string fontFamilyName)
	{
		try
		{
			for (int i = 0; i < this.FontCollection().Families.Length; i++)
			{
				if (this.FontCollection().Families[i].Name == fontFamilyName)
				{
					return this.FontCollection().Families[i];
				}
			}
			return null;
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Keeps scanning past a family with the right name but without the style, and returns the
	/// first family that has both, else null.
	/// </summary>
	public FontFamily FindFontFamilyWithStyle(string fontFamilyName, FontStyle fontStyle)
	{
		try
		{
			for (int i = 0; i < this.FontCollection().Families.Length; i++)
			{
				FontFamily fontFamily = this.FontCollection().Families[i];
				if (fontFamily.Name == fontFamilyName && fontFamily.IsStyleAvailable(fontStyle))
				{
					return fontFamily;
				}
			}
			return null;
		}
		catch
		{
			return null;
		}
	}
}
