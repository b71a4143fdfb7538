/*
 * Reads a page-information segment from EntropySource in a fixed order: width, height, x and y
 * resolution from four-short blocks, a flag word, then a two-short striping field. Initialize must
 * run before GetCipher, GetSequence or GetPrimaryHash, which only return what it stored. It ends
 * by allocating the page bitmap and filling it.
 */
using System.Data;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Text;
using System.Web.UI;
using System.Windows.Forms;
#pragma warning disable CS0169
#pragma warning disable CS0067
#pragma warning disable CS0109
#pragma warning disable CS0108
#pragma warning disable CS0114
#pragma warning disable CS0168
#pragma warning disable CS0219
#pragma warning disable CS8065
#pragma warning disable CS9113
#pragma warning disable CS9124
#pragma warning disable CS8618

internal sealed class CipherSession : ArrangementBase
{
    internal CipherSession(DocumentLoader2 a) : base(a)
    {
    }

    internal AttributeFlags GetSequence()
	{
		return pageFlags;
	}

	internal BitImage GetCipher()
	{
		return pageBitmap;
	}

    public override void Initialize()
    {
        short[] array = new short[4];
        EntropySource.ReadShortBlock(array);
        width = allocator.agdd(array);
        short[] array2 = new short[4];
        EntropySource.ReadShortBlock(array2);
        height = allocator.agdd(array2);
        array = new short[4];
        EntropySource.ReadShortBlock(array);
        xResolution = allocator.agdd(array);
        array = new short[4];
        EntropySource.ReadShortBlock(array);
        yResolution = allocator.agdd(array);
        short num = EntropySource.ReadShort();
        pageFlags.SetFlags(num);
        array = new short[2];
        EntropySource.ReadShortBlock(array);
        stripingInfo = allocator.agde(array);
        // The fill value is read from the flags set just above, so it must come after SetFlags.
        int start = pageFlags.GetValue(StringResolver.Decode(-75608941));
        int maxDimension;
        // A height of -1 means unknown, and the low 15 bits of the striping field bound the bitmap
        // height instead, e.g. 0x8040 gives 64.
        if (height == -1)
        {
            maxDimension = (stripingInfo & 0x7FFF);
        }
        else
        {
            maxDimension = height;
        }
        // Each row takes (width+7)/8 bytes. The long arithmetic keeps the product from
        // overflowing, so width 100 and height 50 give 13*50=650.
        if (width < 0 || maxDimension < 0 || ((long)width + 7L) / 8L * maxDimension > int.MaxValue)
        {
            throw new System.IO.InvalidDataException("Page dimensions out of range.");
        }
        pageBitmap = new BitImage(width, maxDimension, Coder, Decoder, Stream2);
        pageBitmap.FillAll(start);
    }

	internal int GetPrimaryHash()
	{
		// Returns the height as read, which may be -1 rather than the bitmap's height.
		return height;
	}

    private int height;
    private int width;
    private int yResolution;
    private int xResolution;
    private ArrayAllocator allocator = new ArrayAllocator();
    private int stripingInfo;
    private BitImage pageBitmap;
    private AttributeFlags pageFlags = new AttributeFlags();
}
