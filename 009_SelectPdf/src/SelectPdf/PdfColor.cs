/*
 * Describes a color held in one native color value, which can be built from a System.Drawing
 * color, a gray level, RGB bytes or CMYK floats. Every channel property reads or writes that same
 * native value, so the RGB, gray and CMYK properties are all views of one color. Implicit
 * conversions let a System.Drawing.Color be used wherever a PdfColor is expected, and the reverse.
 * Failures in the constructors and conversions are rethrown as PdfDocumentException.
 */
using System;
using System.IO.Compression;
using System.Security.Cryptography;
namespace SelectPdf
{
	public class PdfColor
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal ColorValue NativeColor;

		/// <summary>
		/// One shared instance backs Empty, so its channel setters change that instance for every
		/// caller.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private static PdfColor empty = new PdfColor((System.Drawing.Color)ColorValue.GetEmpty());

		public byte Red
		{
			get
			{
				return NativeColor.GetRedByte();
			}
			set
			{
				NativeColor.SetRedByte(value);
			}
		}

		public byte Blue
		{
			get
			{
				return NativeColor.GetBlueByte();
			}
			set
			{
				NativeColor.SetBlueByte(value);
			}
		}

		public byte Green
		{
			get
			{
				return NativeColor.GetGreenByte();
			}
			set
			{
				NativeColor.SetGreenByte(value);
			}
		}

		public float Gray
		{
			get
			{
				return NativeColor.GetBrightness();
			}
			set
			{
				NativeColor.SetIntensity(value);
			}
		}

		public float Cyan
		{
			get
			{
				return NativeColor.GetCyan();
			}
			set
			{
				NativeColor.SetCyan(value);
			}
		}

		public float Magenta
		{
			get
			{
				return NativeColor.GetMagenta();
			}
			set
			{
				NativeColor.SetMagenta(value);
			}
		}

		public float Yellow
		{
			get
			{
				return NativeColor.GetYellow();
			}
			set
			{
				NativeColor.SetYellow(value);
			}
		}

		/// <summary>
		/// Key is the CMYK black channel, mapped to the native black accessors.
		/// </summary>
		public float Key
		{
			get
			{
				return NativeColor.GetBlack();
			}
			set
			{
				NativeColor.SetBlack(value);
			}
		}

		public static PdfColor Empty
		{
			get
			{
				return empty;
			}
		}

		public PdfColor(System.Drawing.Color color)
		{
			try
			{
				NativeColor = new ColorValue(color);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920228), ex.Message));
			}
		}

		public PdfColor(float gray)
		{
			try
			{
				NativeColor = new ColorValue(gray);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920228), ex.Message));
			}
		}

		public PdfColor(byte red, byte green, byte blue)
		{
			try
			{
				NativeColor = new ColorValue(red, green, blue);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920228), ex.Message));
			}
		}

		public PdfColor(float cyan, float magenta, float yellow, float key)
		{
			try
			{
				NativeColor = new ColorValue(cyan, magenta, yellow, key);
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920228), ex.Message));
			}
		}

		/// <summary>
		/// Lets PdfColor c = System.Drawing.Color.Red; call the Color constructor, which gives a
		/// new PdfColor each time.
		/// </summary>
		public static implicit operator PdfColor(System.Drawing.Color color)
		{
			return new PdfColor(color);
		}

		public static implicit operator System.Drawing.Color(PdfColor color)
		{
			System.Drawing.Color result;
			try
			{
				// A null PdfColor fails on NativeColor here and is rethrown as a
				// PdfDocumentException rather than a NullReferenceException.
				result = (System.Drawing.Color)color.NativeColor;
			}
			catch (Exception ex)
			{
				throw new PdfDocumentException(string.Format(StringResolver.Decode(-75920311), ex.Message));
			}
			return result;
		}
	}
}
