/*
 * Holds document properties and display settings, and copies them or given values into unmanaged
 * memory blocks for a native engine. Each Marshal method allocates with AllocHGlobal and returns
 * the pointer, with its byte count through an out parameter. Nothing here frees those blocks, so
 * the caller owns them and must release them. Text can be written as UTF-8 with or without a
 * trailing zero, as one byte per char, or as system ANSI. The text getters turn null into an empty
 * string, while the producer and document id come back exactly as stored.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

#nullable disable
internal sealed class DocumentInfo
{
    private string producer;
    private uint timeout = 180000;
    private string title;
    private string author;
    private byte[] documentId;
    private string subject;
    private string keywords;
    private string creator;
    private int width = 1;
    private int height;
    private int offsetX = 120;
    private int offsetY;
    private bool isVisible;
    private bool isEnabled = true;
    private bool isFocused = true;
    private bool isLocked = true;
    private bool isDirty;
    private bool isHidden;
    private double opacity;
    private double scaleX;
    private double scaleY;
    private double rotation;

    /// <summary>
    /// Stores each argument as given with no checks, so every field initializer above is replaced,
    /// and documentId keeps a reference to the caller's array.
    /// </summary>
    public DocumentInfo(
    #nullable enable
    string title,
      string author,
      string subject,
      string keywords,
      string creator,
      int width,
      int height,
      int offsetX,
      int offsetY,
      bool isVisible,
      bool isEnabled,
      bool isFocused,
      bool isLocked,
      bool isDirty,
      bool isHidden,
      double opacity,
      double scaleX,
      double scaleY,
      double rotation,
      uint timeout,
      string producer,
      byte[] documentId)
    {
      this.title = title;
      this.author = author;
      this.subject = subject;
      this.keywords = keywords;
      this.creator = creator;
      this.width = width;
      this.height = height;
      this.offsetX = offsetX;
      this.offsetY = offsetY;
      this.isVisible = isVisible;
      this.isEnabled = isEnabled;
      this.isFocused = isFocused;
      this.isLocked = isLocked;
      this.isDirty = isDirty;
      this.isHidden = isHidden;
      this.opacity = opacity;
      this.scaleX = scaleX;
      this.scaleY = scaleY;
      this.rotation = rotation;
      this.timeout = timeout;
      this.producer = producer;
      this.documentId = documentId;
    }

    [System.Security.SecuritySafeCritical]
    #nullable disable
    public IntPtr MarshalHeader(int value, out int size)
    {
      fdn structure = new fdn();
      // The size is the marshaled layout size of fdn, which is the byte count the native side
      // sees.
      size = Marshal.SizeOf<fdn>(structure);
      structure.aqix = value;
      IntPtr ptr = Marshal.AllocHGlobal(size);
      // Passing false skips freeing old contents, which is right because the block was just
      // allocated and holds nothing yet.
      Marshal.StructureToPtr<fdn>(structure, ptr, false);
      return ptr;
    }

    [System.Security.SecuritySafeCritical]
    #nullable enable
    public IntPtr MarshalUtf8String(string? text, out int length)
    {
      length = 0;
      string str = text ?? string.Empty;
      string s = str;
      // Length counts encoded bytes, not chars, and no terminator is added: "é" gives 2 bytes, and
      // null gives 0 bytes.
      byte[] bytes = Encoding.UTF8.GetBytes(s);
      length = bytes.Length;
      IntPtr hglobal = Marshal.AllocHGlobal(length);
      Marshal.Copy(bytes, 0, hglobal, length);
      return hglobal;
    }

    [System.Security.SecuritySafeCritical]
    public IntPtr MarshalLatin1String(string? text, out int length)
    {
      length = 0;
      byte[] bytes = this.ToLatin1Bytes(text ?? string.Empty);
      length = bytes.Length;
      IntPtr ptr = Marshal.AllocHGlobal(length);
      Marshal.Copy(bytes, 0, ptr, length);
      return ptr;
    }

    /// <summary>
    /// Keeps only the low 8 bits of each char, so "A" (U+0041) gives 0x41, and U+0141 also gives
    /// 0x41; null yields null.
    /// </summary>
    private byte[] ToLatin1Bytes(string? text)
    {
      if (text == null)
        return (byte[]) null;
      int length = text.Length;
      byte[] bytes = new byte[length];
      for (int index = 0; index < length; ++index)
        bytes[index] = (byte) text[index];
      return bytes;
    }

    [System.Security.SecuritySafeCritical]
    public IntPtr MarshalAnsiString(string? text, out int length)
    {
      length = 0;
      string s = text ?? string.Empty;
      // The reported length is the char count of s, while StringToHGlobalAnsi converts by the
      // system code page and appends its own terminator.
      length = s.Length;
      return Marshal.StringToHGlobalAnsi(s);
    }

    [System.Security.SecuritySafeCritical]
    public IntPtr MarshalNullTerminatedUtf8(string? text, out int length)
    {
      byte[] bytes = Encoding.UTF8.GetBytes(text ?? string.Empty);
      length = bytes.Length;
      // One extra byte holds the zero terminator, which length leaves out: "é" allocates 3 bytes
      // and reports 2.
      IntPtr hglobal = Marshal.AllocHGlobal(bytes.Length + 1);
      Marshal.Copy(bytes, 0, hglobal, bytes.Length);
      Marshal.WriteByte(hglobal, bytes.Length, (byte) 0);
      return hglobal;
    }

    [System.Security.SecuritySafeCritical]
    public IntPtr MarshalByteArray(byte[] data, out int length)
    {
      length = 0;
      // Copies the array byte for byte, so the block and the reported length match data.Length.
      length = data.Length;
      IntPtr ptr = Marshal.AllocHGlobal(length);
      Marshal.Copy(data, 0, ptr, length);
      return ptr;
    }

    [System.Security.SecuritySafeCritical]
    public IntPtr MarshalInfoStructure(out int size)
    {
      size = 0;
      IntPtr hglobal = IntPtr.Zero;
      try
      {
        // Fills the display fields from this instance and sets every remaining bound, edge and
        // flag field to zero or false.
        DisplayState2 structure = new DisplayState2();
        structure.Width = this.width;
        structure.Height = this.height;
        structure.OffsetX = this.offsetX;
        structure.OffsetY = this.offsetY;
        structure.IsVisible = this.isVisible;
        structure.IsEnabled = this.isEnabled;
        structure.IsFocused = this.isFocused;
        structure.IsLocked = this.isLocked;
        structure.IsDirty = this.isDirty;
        structure.IsHidden = this.isHidden;
        structure.Opacity = this.opacity;
        structure.ScaleX = this.scaleX;
        structure.ScaleY = this.scaleY;
        structure.Rotation = this.rotation;
        structure.MinX = 0;
        structure.MinY = 0;
        structure.MaxX = 0;
        structure.MaxY = 0;
        structure.Left = 0.0;
        structure.Top = 0.0;
        structure.Right = 0.0;
        structure.aqua = 0.0;
        structure.aqub = false;
        structure.aquc = false;
        // The size comes from the marshaled layout of DisplayState2 and is reported through size
        // before allocation.
        int length = Marshal.SizeOf<DisplayState2>(structure);
        size = length;
        hglobal = Marshal.AllocHGlobal(size);
        Marshal.StructureToPtr<DisplayState2>(structure, hglobal, false);
      }
      catch
      {
        // Any failure frees the block and returns IntPtr.Zero, so callers must test for zero
        // before using the pointer.
        if (hglobal != IntPtr.Zero)
        {
          Marshal.FreeHGlobal(hglobal);
          hglobal = IntPtr.Zero;
        }
      }
      return hglobal;
    }

    [System.Security.SecuritySafeCritical]
    public static HeaderInfo UnmarshalStructure(IntPtr pointer)
    {
      Marshal.SizeOf(typeof (HeaderInfo));
      // Copies native memory into a new managed HeaderInfo, so the pointer must reference a block
      // laid out as that structure.
      return (HeaderInfo) Marshal.PtrToStructure(pointer, typeof (HeaderInfo));
    }

    public string GetProducer() => this.producer;

    public uint GetTimeout() => this.timeout;

    /// <summary>
    /// Title, author, subject, keywords and creator all map null to an empty string.
    /// </summary>
    public string GetTitle() => this.title != null ? this.title : string.Empty;

    public string GetAuthor() => this.author != null ? this.author : string.Empty;

    public string GetSubject() => this.subject != null ? this.subject : string.Empty;

    public string GetKeywords() => this.keywords != null ? this.keywords : string.Empty;

    public string GetCreator() => this.creator != null ? this.creator : string.Empty;

    public byte[]? GetDocumentId() => this.documentId;
}
