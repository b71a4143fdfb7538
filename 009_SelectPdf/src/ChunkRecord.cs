/*
 * A symbol layout record read from a font table. ApplyShape reads a signed 16-bit integer part and
 * an unsigned 16-bit fraction into one fixed-point position, then reads a 16-bit flags word. Width
 * is always 1.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

internal sealed class ChunkRecord : SymbolLayout
{
  private int width = 1;
  private float position;
  private ushort flags;

  public ChunkRecord(OpenTypeFontReader reader)
    : base(reader)
  {
  }

  [SpecialName]
  internal override int Width()
  {
    return this.width;
  }

  public float GetPosition()
  {
    return this.position;
  }

  private void SetPosition(float value)
  {
    position = value;
  }

  public ushort GetFlags()
  {
    return this.flags;
  }

  private void SetFlags(ushort value)
  {
    flags = value;
  }

  public override void ApplyShape(ByteReader3 reader)
  {
    position = reader.ReadInt16();
    // The fraction is added after the integer part, so 1 and 32768 give 1.5, while -1 and 32768
    // give -0.5.
    position = this.GetPosition() + (float) reader.ReadUInt16() / 65536f;
    flags = reader.ReadUInt16();
  }
}
