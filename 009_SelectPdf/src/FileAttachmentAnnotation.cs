/*
 * Wraps a file attachment annotation's property dictionary. It lazily builds cached on and off
 * appearance selection sets and reads and writes the icon name entry. It also follows the file
 * specification entry through the writer to get either a display label or the decoded bytes of the
 * embedded file. The icon is always parsed from the dictionary rather than from the cached field,
 * so the dictionary is the single source of truth.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Runtime.CompilerServices;
using Microsoft.Win32;

internal sealed class FileAttachmentAnnotation : Annotation3
{
	internal FileAttachmentAnnotation(PropertyBag3 properties, DocumentWriter2 writer, RectangleF bounds, string fileName) : base(properties, writer)
	{
		// A null file name is rejected before the properties or writer are stored; the bounds and
		// the file name are not kept.
		if (fileName == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75578697));
		}
		this.SetProperties(properties);
		this.writer = writer;
	}

	public SelectionSet OnAppearance()
	{
		// Built on the first call and cached, so every later call returns the same set; the true
		// flag marks this as the on state, while OffAppearance passes false.
		if (this.onAppearance == null)
		{
			this.onAppearance = new SelectionSet(this.GetOwner(), this.GetProperties(), true);
		}
		return this.onAppearance;
	}

	public SelectionSet OffAppearance()
	{
		if (this.offAppearance == null)
		{
			this.offAppearance = new SelectionSet(this.GetOwner(), this.GetProperties(), false);
		}
		return this.offAppearance;
	}

	public TextStyle GetIcon()
	{
		return this.ParseIcon();
	}

	/// <summary>
	/// Writes the enum member's name text under the icon key. GetIcon reads that entry back through
	/// ParseIcon, so the stored name must match one of the names ParseIcon recognises or it reads
	/// back as PushPin.
	/// </summary>
	public void SetIcon(TextStyle value)
	{
		this.icon = value;
		this.GetProperties().SetKeyText(StringResolver.Decode(-75528125), this.icon.ToString());
	}

	public string ReadLabel()
	{
		// The file specification entry is resolved through the writer before its keys are checked.
		PropertyBag3 fileSpec = this.writer.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75576724))) as PropertyBag3;
		string result = StringResolver.Decode(-75665965);
		if (fileSpec == null)
		{
			return result;
		}
		// Three keys are tried in a fixed order and the first one present wins; if none is
		// present, the default string assigned just above is returned.
		if (fileSpec.ContainsKey2(StringResolver.Decode(-75684969)))
		{
			result = (fileSpec.GetValue(StringResolver.Decode(-75684969)) as TextValue).GetText();
		}
		else if (fileSpec.ContainsKey2(StringResolver.Decode(-75576796)))
		{
			result = (fileSpec.GetValue(StringResolver.Decode(-75576796)) as TextValue).GetText();
		}
		else if (fileSpec.ContainsKey2(StringResolver.Decode(-75576959)))
		{
			result = (fileSpec.GetValue(StringResolver.Decode(-75576959)) as TextValue).GetText();
		}
		return result;
	}

	public byte[] ReadImageData()
	{
		byte[] result = null;
		// Returns null when the file specification is missing, has no embedded-file entry, or that
		// entry does not lead to a stream.
		PropertyBag3 fileSpec = this.writer.WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75576724))) as PropertyBag3;
		if (fileSpec != null && fileSpec.ContainsKey2(StringResolver.Decode(-75520332)))
		{
			PropertyBag3 embedded;
			// The embedded-file entry may be stored directly as a dictionary or as a reference
			// that must be resolved first.
			if (fileSpec.GetValue(StringResolver.Decode(-75520332)) is PropertyBag3)
			{
				embedded = fileSpec.GetValue(StringResolver.Decode(-75520332)) as PropertyBag3;
			}
			else
			{
				embedded = (fileSpec.GetValue(StringResolver.Decode(-75520332)) as ValueReference).GetValue() as PropertyBag3;
			}
			if (embedded != null && embedded.ContainsKey2(StringResolver.Decode(-75684969)))
			{
				ValueReference reference = embedded.GetValue(StringResolver.Decode(-75684969)) as ValueReference;
				if (reference != null)
				{
					PdfStream2 stream = reference.GetValue() as PdfStream2;
					if (stream != null)
					{
						// The stream's filter chain is applied first, so the bytes returned are
						// the decoded content rather than the raw stored data.
						stream.ApplyFilterChain();
						result = PdfStream2.ReadAllBytes((Stream)stream.GetStream());
					}
				}
			}
		}
		return result;
	}

	private TextStyle ParseIcon()
	{
		// PushPin is the result when the icon key is absent or its name matches none of the four
		// known names; each of the four maps to Graph, Paperclip, PushPin or Tag.
		TextStyle result = TextStyle.PushPin;
		if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75528125)))
		{
			string a = (this.GetProperties().GetValue(StringResolver.Decode(-75528125)) as PdfName).GetName().ToString();
			if (!(a == StringResolver.Decode(-75578814)))
			{
				if (!(a == StringResolver.Decode(-75578786)))
				{
					if (!(a == StringResolver.Decode(-75578770)))
					{
						if (a == StringResolver.Decode(-75578760))
						{
							result = TextStyle.Tag;
						}
					}
					else
					{
						result = TextStyle.PushPin;
					}
				}
				else
				{
					result = TextStyle.Paperclip;
				}
			}
			else
			{
				result = TextStyle.Graph;
			}
		}
		return result;
	}

	private DocumentWriter2 writer;

	private TextStyle icon;
}
