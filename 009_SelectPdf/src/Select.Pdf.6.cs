/// <summary>
/// Builds and holds the compression state for a document, and supplies a memory reader, an ASCII85
/// decoder and a zlib-style inflate state machine. CompressionBuilder's constructor stores its size
/// and mode flags, then checks the factor and threshold and creates one InflateState2, with
/// default-sized queues, streams and sample buffers, before creating its empty lists and
/// dictionaries. MemoryReader copies blocks out of the BitInput buffer and advances its read
/// position and Remaining count together. Ascii85Codec turns groups of ASCII85 digits into bytes on
/// a stream. InflateState checks the zlib header, the optional dictionary id and the trailer
/// checksum around the Window's block decoding, and can resynchronize after an error.
/// </summary>
internal sealed class CompressionBuilder
{
  /// <summary>
  /// Created once in the constructor; there is no setter, so every caller of GetCompressor shares
  /// this one instance.
  /// </summary>
  private InflateState2 compressor;
  
  private int width;
  
  private int height;
  
  private bool strict;
  
  private bool lenient;
  
  private int depth;
  
  private int marker;
  
  private System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> buckets;
  
  private System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> chains;
  
  private int mode;
  
  private System.Collections.Generic.List<int> codes;
  
  private System.Collections.Generic.List<int> pending;
  
  private System.Collections.Generic.List<int> heads;
  
  private System.Collections.Generic.List<int> tails;
  
  /// <summary>
  /// The constructor doesn't create this dictionary, so GetRanks returns null until SetRanks is
  /// called.
  /// </summary>
  private System.Collections.Generic.SortedDictionary<int, int> ranks;
  
  private bool closed;
  
  private FrameState handler;
  
  private int level;
  
  private System.Collections.Generic.List<int> symbols;
  
  internal CompressionBuilder(float factor, float threshold, int width, int height, bool strict)
  {
    SetWidth(width);
    SetHeight(height);
    SetStrict(strict);
    // Lenient is always the opposite of the constructor's strict argument, but the two setters can
    // later set them apart.
    SetLenient(!GetStrict());
    SetDepth(0);
    // -1 is the starting marker, set before any code runs.
    SetMarker(-1);
    SetHandler((FrameState)null);
    SetClosed(false);
    // Passes 9999 for both memLevel and strategy, so neither zero default in CreateCompressor
    // applies; factor and threshold are checked there and throw if out of range.
    compressor = CreateCompressor(0, 9999, 9999, factor, threshold);
    SetHeads(new System.Collections.Generic.List<int>());
    SetTails(new System.Collections.Generic.List<int>());
    SetCodes(new System.Collections.Generic.List<int>());
    SetPending(new System.Collections.Generic.List<int>());
    SetBuckets(new System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>>());
    SetChains(new System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>>());
    SetSymbols(new System.Collections.Generic.List<int>());
  }
  
  internal InflateState2 GetCompressor()
  {
    return compressor;
  }
  
  internal int GetWidth()
  {
    return width;
  }
  
  internal void SetWidth(int value)
  {
    width = value;
  }
  
  internal int GetHeight()
  {
    return height;
  }
  
  internal void SetHeight(int value)
  {
    height = value;
  }
  
  internal bool GetStrict()
  {
    return strict;
  }
  
  internal void SetStrict(bool value)
  {
    strict = value;
  }
  
  internal bool GetLenient()
  {
    return lenient;
  }
  
  internal void SetLenient(bool value)
  {
    lenient = value;
  }
  
  internal int GetDepth()
  {
    return depth;
  }
  
  internal void SetDepth(int value)
  {
    depth = value;
  }
  
  internal int GetMarker()
  {
    return marker;
  }
  
  internal void SetMarker(int value)
  {
    marker = value;
  }
  
  internal System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> GetBuckets()
  {
    return buckets;
  }
  
  internal void SetBuckets(System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> value)
  {
    buckets = value;
  }
  
  internal System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> GetChains()
  {
    return chains;
  }
  
  internal void SetChains(System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> value)
  {
    chains = value;
  }
  
  internal int GetMode()
  {
    return mode;
  }
  
  internal void SetMode(int value)
  {
    mode = value;
  }
  
  internal System.Collections.Generic.List<int> GetCodes()
  {
    return codes;
  }
  
  internal void SetCodes(System.Collections.Generic.List<int> value)
  {
    codes = value;
  }
  
  internal System.Collections.Generic.List<int> GetPending()
  {
    return pending;
  }
  
  internal void SetPending(System.Collections.Generic.List<int> value)
  {
    pending = value;
  }
  
  internal System.Collections.Generic.List<int> GetHeads()
  {
    return heads;
  }
  
  internal void SetHeads(System.Collections.Generic.List<int> value)
  {
    heads = value;
  }
  
  internal System.Collections.Generic.List<int> GetTails()
  {
    return tails;
  }
  
  internal void SetTails(System.Collections.Generic.List<int> value)
  {
    tails = value;
  }
  
  internal System.Collections.Generic.SortedDictionary<int, int> GetRanks()
  {
    return ranks;
  }
  
  internal void SetRanks(System.Collections.Generic.SortedDictionary<int, int> value)
  {
    ranks = value;
  }
  
  internal bool GetClosed()
  {
    return closed;
  }
  
  internal void SetClosed(bool value)
  {
    closed = value;
  }
  
  internal FrameState GetHandler()
  {
    return handler;
  }
  
  internal void SetHandler(FrameState value)
  {
    handler = value;
  }
  
  internal int GetLevel()
  {
    return level;
  }
  
  internal void SetLevel(int value)
  {
    level = value;
  }
  
  internal System.Collections.Generic.List<int> GetSymbols()
  {
    return symbols;
  }
  
  internal void SetSymbols(System.Collections.Generic.List<int> value)
  {
    symbols = value;
  }
  
  /// <summary>
  /// Same as the six-argument overload with limit 0.
  /// </summary>
  private InflateState2 CreateCompressor(int type, int memLevel, int strategy, float factor, float threshold)
  {
    InflateState2 result = CreateCompressor(type, memLevel, strategy, factor, threshold, 0);
    return result;
  }
  
  private InflateState2 CreateCompressor(int type, int memLevel, int strategy, float factor, float threshold, int limit)
  {
    // Type must be 0, 1 or 2; factor must lie in [0.4, 0.98] and threshold in [0, 1], both
    // inclusive, or a plain Exception is thrown before any state is built.
    if (type != 0 && type != 1 && type != 2)
      throw new System.Exception();
    if (factor < 0.4 || factor > 0.98)
      throw new System.Exception();
    if (threshold < 0d || threshold > 1d)
      throw new System.Exception();
    // Zero means "use the default": types 0 and 1 get 350 and type 2 gets 1000; strategy 0 becomes
    // 120.
    if (memLevel == 0)
      if (type == 0)
        memLevel = 350;
      else if (type == 1)
        memLevel = 350;
      else
        memLevel = 1000;
    if (strategy == 0)
      strategy = 120;
    // CreateInflateState returns null instead of throwing on a bad kind or type; that null becomes
    // a NullReferenceException here.
    InflateState2 state = CreateInflateState(1, type);
    if (state == null)
      throw new System.NullReferenceException(StringResolver.Decode(-75524437));
    state.MemLevel(memLevel);
    state.Strategy(strategy);
    state.Factor(factor);
    state.Threshold(threshold);
    state.Codes(CreateCodeTables(5507, 4));
    state.Limit(limit);
    return state;
  }
  
  private CodeTableSet CreateCodeTables(int count, int size)
  {
    // Count must be positive; zero or a negative value throws ArgumentOutOfRangeException.
    if (count <= 0)
      throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75524432));
    CodeTableSet tables = new CodeTableSet(count, size);
    return tables;
  }
  
  private InflateState2 CreateInflateState(int kind, int type)
  {
    // Kind 0 or 1 and type 0, 1 or 2 are accepted; anything else writes a console message and
    // returns null.
    int allowedKind = 1;
    int first = 0;
    int second = 1;
    int third = 2;
    if (kind != 0)
      if (kind != allowedKind)
      {
        System.Console.WriteLine(StringResolver.Decode(-75524519));
        return null;
      } 
    if (type != first && type != second && type != third)
    {
      System.Console.WriteLine(StringResolver.Decode(-75524519));
      return null;
    } 
    // Every capacity passed is 0, so each queue and sample buffer falls back to its default of 20.
    return new InflateState2(kind, type, BitHelpers.CreateState(0), CreateByteQueue(0), BitHelpers.CreateStream(0), BitHelpers.CreateStream(0), BitHelpers.CreateState(0), BitHelpers.CreateState(0), CreateSampleBuffer(0), CreateSampleBuffer(0), BitHelpers.CreateState(0), BitHelpers.CreateState(0), CreateSampleBuffer(0));
  }
  
  private ByteQueue CreateByteQueue(int capacity)
  {
    // A zero or negative capacity becomes 20.
    if (capacity <= 0)
      capacity = 20;
    return new ByteQueue(capacity);
  }
  
  private SampleBuffer CreateSampleBuffer(int capacity)
  {
    if (capacity <= 0)
      capacity = 20;
    SampleBuffer buffer = new SampleBuffer(capacity);
    // Each new sample buffer leaves here with its marker advanced by one from the value the
    // constructor gave it.
    AdvanceMarker(buffer, 1);
    return buffer;
  }
  
  private void AdvanceMarker(SampleBuffer buffer, int amount)
  {
    if (buffer == null)
      throw new System.NullReferenceException(StringResolver.Decode(-75524500));
    int current = buffer.GetMarker();
    buffer.SetMarker(current + amount);
  }
}
/// <summary>
/// Serves reads from an in-memory buffer: BitInput.BufferLength works as the read position and
/// Remaining as the bytes still unread, and every read moves both by the same amount.
/// </summary>
internal sealed class MemoryReader : DecoderBase2
{
  public override bool ReadDirect()
  {
    return true;
  }
  
  [System.Runtime.CompilerServices.SpecialName]
  public override bool ReadChunked()
  {
    return true;
  }
  
  /// <summary>
  /// All three block overloads share ReadBlock; the flags argument is ignored.
  /// </summary>
  public override bool ReadChunked(byte[] buffer, int offset, int count, short flags)
  {
    bool result = ReadBlock(buffer, offset, count, flags);
    return result;
  }
  
  public override bool ReadDirect(byte[] buffer, int offset, int count, short flags)
  {
    bool result = ReadBlock(buffer, offset, count, flags);
    return result;
  }
  
  public override bool ReadBuffered(byte[] buffer, int offset, int count, short flags)
  {
    bool result = ReadBlock(buffer, offset, count, flags);
    return result;
  }
  
  /// <summary>
  /// Skips chunks * ChunkSize bytes without copying them, moving the position forward and Remaining
  /// back by that amount; it always returns true.
  /// </summary>
  public override bool ReadChunked(int chunks)
  {
    PdmDecoder input = BitInput;
    input.BufferLength = input.BufferLength + chunks * BitInput.ChunkSize;
    input = BitInput;
    input.Remaining = input.Remaining - chunks * BitInput.ChunkSize;
    return true;
  }
  
  private bool ReadBlock(byte[] buffer, int offset, int count, short flags)
  {
    // A short read copies nothing and changes no state, so the caller can retry once more data is
    // available.
    if (BitInput.Remaining < count)
      return false;
    // Copies count bytes starting at the current read position, then advances position and
    // Remaining together.
    System.Buffer.BlockCopy(BitInput.Buffer, BitInput.BufferLength, buffer, offset, count);
    PdmDecoder input = BitInput;
    input.BufferLength = input.BufferLength + count;
    input = BitInput;
    input.Remaining = input.Remaining - count;
    return true;
  }
}
/// <summary>
/// Decodes ASCII85 text; the Encode methods and Name return null.
/// </summary>
internal sealed class Ascii85Codec : IBlobStore
{
  private byte[] encodedBlock;
  
  private byte[] decodedBlock;
  
  private uint tuple;
  
  private uint[] powers;
  
  [System.Runtime.CompilerServices.SpecialName]
  public Alphabet Open()
  {
    return Alphabet.ASCII85;
  }
  
  /// <summary>
  /// Adds each digit times powers[count] into tuple; once encodedBlock.Length digits are in, it
  /// writes the tuple's bytes and starts a new group. A group left open at the end is padded and
  /// written short.
  /// </summary>
  public void DecodeTo(byte[] data, System.IO.Stream output)
  {
    int count = 0;
    bool isData;
    char ch;
    foreach (byte value in data)
    {
      ch = System.Convert.ToChar(value);
      switch (ch)
      {
        // NUL, backspace, tab, line feed, form feed, carriage return and space are skipped and
        // don't advance the digit count; '~' starts the end-of-data marker and stops decoding.
        case '\0':
        case '\b':
        case '\t':
        case '\n':
        case '\f':
        case '\r':
        case ' ':
          isData = false;
          break;
        case '~':
          goto EndOfData;
        // 'z' stands for four zero bytes and is accepted only between groups; in the middle of a
        // group it throws FontException.
        case 'z':
          if (count != 0)
            throw new FontException(StringResolver.Decode(-75524490));
          decodedBlock[0] = 0;
          decodedBlock[1] = 0;
          decodedBlock[2] = 0;
          decodedBlock[3] = 0;
          output.Write(decodedBlock, 0, decodedBlock.Length);
          isData = false;
          break;
        // Any other byte counts as a digit, valued as its code minus 33.
        default:
          isData = true;
          break;
      }
      if (isData)
      {
        tuple += (ch - 33u) * powers[count];
        count++;
        // A full group clears tuple and count so the next group starts from zero.
        if (count == encodedBlock.Length)
        {
          WriteTuple();
          output.Write(decodedBlock, 0, decodedBlock.Length);
          tuple = 0U;
          count = 0;
        }
      }
    }
    // For a partial group the count is lowered by one, powers at the new count is added as
    // padding, and that many bytes are written. For example, three leftover digits give count 2,
    // add powers[2] and write two bytes.
    EndOfData:
    if (count != 0)
    {
      count--;
      tuple += powers[count];
      WriteTuple(count);
      for (int index = 0; index < count; index++)
        output.WriteByte(decodedBlock[index]);
    }
  }
  
  [System.Runtime.CompilerServices.SpecialName]
  public string Name()
  {
    return null;
  }
  
  public byte[] Encode(byte[] data)
  {
    return null;
  }
  
  public byte[] Encode(string text)
  {
    return null;
  }
  
  public System.IO.Stream Encode(System.IO.Stream input)
  {
    return null;
  }
  
  public byte[] Decode(string text)
  {
    byte[] result;
    // The text goes through UTF-8 and each resulting byte is read as one character, so a non-ASCII
    // character becomes several separate bytes.
    byte[] data = System.Text.Encoding.UTF8.GetBytes(text);
    System.IO.MemoryStream output = new System.IO.MemoryStream();
    DecodeTo(data, output);
    result = new byte[output.Length];
    output.Position = 0L;
    output.Read(result, 0, (int)output.Length);
    return result;
  }
  
  public byte[] Decode(byte[] data)
  {
    System.IO.MemoryStream output = new System.IO.MemoryStream();
    DecodeTo(data, output);
    byte[] result = new byte[output.Length];
    output.Position = 0L;
    output.Read(result, 0, (int)output.Length);
    return result;
  }
  
  /// <summary>
  /// Reads input from position 0 whatever its current position, and returns the MemoryStream with
  /// its position at the end of the decoded data, so callers must set Position to 0 before reading
  /// it.
  /// </summary>
  public System.IO.Stream Decode(System.IO.Stream input)
  {
    System.IO.MemoryStream output = new System.IO.MemoryStream();
    byte[] data = new byte[input.Length];
    input.Position = 0L;
    input.Read(data, 0, (int)input.Length);
    DecodeTo(data, output);
    return output;
  }
  
  private void WriteTuple()
  {
    WriteTuple(decodedBlock.Length);
  }
  
  /// <summary>
  /// Writes tuple's top bytes big-endian into decodedBlock. The shift parses as tuple &gt;&gt; (24
  /// - index * 8), so tuple 0x01020304 gives 1, 2, 3, 4.
  /// </summary>
  private void WriteTuple(int count)
  {
    for (int index = 0; index < count; index++)
    {
      decodedBlock[index] = (byte)(tuple >> 24 - index * 8);
    }
  }
}
/// <summary>
/// Checks the zlib wrapper around the Window's block decoder, reading one input byte per step. Each
/// phase saves its progress so a call that runs out of input can resume later.
/// </summary>
internal sealed class InflateState
{
  /// <summary>
  /// The byte pattern Sync searches for: two zero bytes followed by two bytes from
  /// ByteHelpers.PassThroughInt64.
  /// </summary>
  private static readonly byte[] SyncMarker = new byte[]{ 0, 0, (byte)ByteHelpers.PassThroughInt64(255L), (byte)ByteHelpers.PassThroughInt64(255L)};
  
  /// <summary>
  /// 0 and 1 read the two header bytes, 2 to 5 the dictionary id, 6 waits for SetDictionary, 7
  /// decodes blocks, 8 to 11 read the trailer, 12 is done, 13 is an error.
  /// </summary>
  internal int Phase;
  
  internal int Header;
  
  internal long[] Checksums = new long[1];
  
  internal long Accumulator;
  
  /// <summary>
  /// In phase 13 this also holds Sync's count of marker bytes matched so far, which is why Sync
  /// zeroes it when it first enters that phase.
  /// </summary>
  internal int Reason;
  
  internal int NoWrap;
  
  internal int WindowBits;
  
  internal Inflater2 Window;
  
  /// <summary>
  /// Clears the counters and message and restarts at phase 0, or at phase 7 when NoWrap is set
  /// because a raw stream has no header. It acts on stream.State, so that must be this instance.
  /// </summary>
  internal int Reset(DataStream stream)
  {
    if (stream == null || stream.State == null)
      return -2;
    stream.TotalOut = 0L;
    stream.TotalIn = 0L;
    stream.Message = null;
    stream.State.Phase = stream.State.NoWrap != 0 ? 7 : 0;
    stream.State.Window.Reset(stream, null);
    return 0;
  }
  
  internal int End(DataStream stream)
  {
    if (Window != null)
    {
      Window.Finish(stream);
    } 
    Window = null;
    return 0;
  }
  
  /// <summary>
  /// A negative bits value asks for a raw stream with no header or trailer; its size is taken from
  /// the absolute value. Init acts on stream.State as well as this, so stream.State must already
  /// point to this object.
  /// </summary>
  internal int Init(DataStream stream, int bits)
  {
    stream.Message = null;
    Window = null;
    NoWrap = 0;
    if (bits < 0)
    {
      bits = -bits;
      NoWrap = 1;
    } 
    // Window sizes from 2^8 to 2^15 are accepted; anything else ends the state and returns -2.
    if (bits < 8 || bits > 15)
    {
      End(stream);
      return -2;
    } 
    WindowBits = bits;
    // A raw stream gives the window no checksum owner; otherwise this object is passed in, and the
    // buffer is 1 << bits bytes long.
    stream.State.Window = new Inflater2(stream, stream.State.NoWrap != 0 ? null : this, 1 << bits);
    Reset(stream);
    return 0;
  }
  
  internal int Decompress(DataStream stream, int flush)
  {
    int value;
    if (stream == null || stream.State == null || stream.NextIn == null)
      return -2;
    // Flush value 4 makes the "no progress" result -5; every other flush value becomes 0.
    flush = flush == 4 ? -5 : 0;
    // Stays -5 until a byte is consumed, so a call that finds no input returns -5.
    int result = -5;
    while (true)
    {
      switch (stream.State.Phase)
      {
        case 0:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          value = stream.NextIn[stream.NextInIndex++];
          stream.State.Header = value;
          // The low four bits of the first header byte must be 8, the deflate method; the high
          // four bits plus 8 must not exceed WindowBits.
          if ((value & 15) != 8)
          {
            stream.State.Phase = 13;
            stream.Message = StringResolver.Decode(-75523829);
            stream.State.Reason = 5;
            break;
          } 
          if ((stream.State.Header >> 4) + 8 > stream.State.WindowBits)
          {
            stream.State.Phase = 13;
            stream.Message = StringResolver.Decode(-75523800);
            stream.State.Reason = 5;
            break;
          } 
          stream.State.Phase = 1;
          break;
        case 1:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          value = stream.NextIn[stream.NextInIndex++] & 255;
          // The two header bytes read as one big-endian number must be a multiple of 31. For
          // example 0x78, 0x9C gives 30876, which is 31 × 996.
          if (((stream.State.Header << 8) + value) % 31 != 0)
          {
            stream.State.Phase = 13;
            stream.Message = StringResolver.Decode(-75523786);
            stream.State.Reason = 5;
            break;
          } 
          // Bit 32 of the second byte says a dictionary id follows; if it is clear, decoding goes
          // straight to blocks.
          if ((value & 32) == 0)
          {
            stream.State.Phase = 7;
            break;
          } 
          stream.State.Phase = 2;
          break;
        case 2:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          // The four id bytes go in most significant first. The shift is done on a long, so a
          // first byte of 128 or more still gives a positive Accumulator.
          stream.State.Accumulator = (stream.NextIn[stream.NextInIndex++] & 255L) << 24 & 4278190080L;
          stream.State.Phase = 3;
          break;
        case 3:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator += (stream.NextIn[stream.NextInIndex++] & 255) << 16 & 16711680L;
          stream.State.Phase = 4;
          break;
        case 4:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator += (stream.NextIn[stream.NextInIndex++] & 255) << 8 & 65280L;
          stream.State.Phase = 5;
          break;
        case 5:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator += stream.NextIn[stream.NextInIndex++] & 255L;
          // The id is exposed through Adler and result 2 is returned; the caller must then call
          // SetDictionary, because calling Decompress again in phase 6 sets the error state.
          stream.Adler = stream.State.Accumulator;
          stream.State.Phase = 6;
          return 2;
        case 6:
          stream.State.Phase = 13;
          stream.Message = StringResolver.Decode(-75523200);
          stream.State.Reason = 0;
          return -2;
        case 7:
          // A -3 from the Window moves to the error phase, and the next loop turn returns -3. A
          // result of 1 means the last block is done.
          result = stream.State.Window.Inflate(stream, result);
          if (result == -3)
          {
            stream.State.Phase = 13;
            stream.State.Reason = 0;
            break;
          } 
          if (result == 0)
            result = flush;
          if (result != 1)
            return result;
          result = flush;
          // Checksums is passed to Window.Reset here; phase 11 compares its first entry with the
          // trailer. A raw stream skips the trailer.
          stream.State.Window.Reset(stream, stream.State.Checksums);
          if (stream.State.NoWrap != 0)
          {
            stream.State.Phase = 12;
            break;
          } 
          stream.State.Phase = 8;
          break;
        case 8:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator = (stream.NextIn[stream.NextInIndex++] & 255) << 24 & -16777216;
          stream.State.Phase = 9;
          break;
        case 9:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator += (stream.NextIn[stream.NextInIndex++] & 255) << 16 & 16711680L;
          stream.State.Phase = 10;
          break;
        case 10:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator += (stream.NextIn[stream.NextInIndex++] & 255) << 8 & 65280L;
          stream.State.Phase = 11;
          break;
        case 11:
          if (stream.AvailIn == 0)
            return result;
          result = flush;
          stream.AvailIn--;
          stream.TotalIn++;
          stream.State.Accumulator += stream.NextIn[stream.NextInIndex++] & 255L;
          // Both sides are cast to int so the sign extension from the first trailer byte can't
          // cause a false mismatch.
          if ((int)stream.State.Checksums[0] == (int)stream.State.Accumulator)
          {
            stream.State.Phase = 12;
            return 1;
          } 
          stream.State.Phase = 13;
          stream.Message = StringResolver.Decode(-75524397);
          stream.State.Reason = 5;
          break;
        case 12:
          return 1;
        case 13:
          return -3;
        default:
          return -2;
      }
    }
  }
  
  /// <summary>
  /// Allowed only in phase 6. The dictionary's checksum, started at 1, must equal the id stored in
  /// Adler, or -3 is returned.
  /// </summary>
  internal int SetDictionary(DataStream stream, byte[] dictionary, int length)
  {
    int index = 0;
    int size = length;
    if (stream == null || stream.State == null || stream.State.Phase != 6)
      return -2;
    if (stream.Checksum.Compute(1L, dictionary, 0, length) != stream.Adler)
      return -3;
    stream.Adler = stream.Checksum.Compute(0L, null, 0, 0);
    // Only the last 2^bits - 1 bytes are kept. For example, with 15 bits and a 40000-byte
    // dictionary, size is 32767 and index is 7233.
    if (size >= 1 << stream.State.WindowBits)
    {
      size = (1 << stream.State.WindowBits) - 1;
      index = length - size;
    } 
    stream.State.Window.SetInput(dictionary, index, size);
    stream.State.Phase = 7;
    return 0;
  }
  
  /// <summary>
  /// Scans the input for SyncMarker and consumes every byte it looks at, whether or not a match is
  /// found; the match count stays in Reason, so a later call continues the match.
  /// </summary>
  internal int Sync(DataStream stream)
  {
    if (stream == null || stream.State == null)
      return -2;
    if (stream.State.Phase != 13)
    {
      stream.State.Phase = 13;
      stream.State.Reason = 0;
    } 
    int available = stream.AvailIn;
    if (available == 0)
      return -5;
    int index = stream.NextInIndex;
    int matched = stream.State.Reason;
    while (available != 0)
    {
      if (matched >= 4)
        break; 
      if (stream.NextIn[index] == SyncMarker[matched])
      {
        matched++;
      }
      else if (stream.NextIn[index] != 0)
      {
        matched = 0;
      }
      else
      {
        // A zero byte that doesn't match moves the count to 4 - matched: a break at 2 stays at 2
        // and a break at 3 falls back to 1.
        matched = 4 - matched;
      } 
      index++;
      available--;
    } 
    // TotalIn grows by the number of bytes scanned, including bytes of a match that didn't finish.
    stream.TotalIn += (long)index - (long)stream.NextInIndex;
    stream.NextInIndex = index;
    stream.AvailIn = available;
    stream.State.Reason = matched;
    if (matched != 4)
      return -3; 
    // Reset clears the totals and Phase, so the totals are saved and written back, and decoding
    // resumes at phase 7, past the header.
    long totalIn = stream.TotalIn;
    long totalOut = stream.TotalOut;
    Reset(stream);
    stream.TotalIn = totalIn;
    stream.TotalOut = totalOut;
    stream.State.Phase = 7;
    return 0;
  }
  
  /// <summary>
  /// Returns -2 when no Window exists; otherwise it returns the Window's IsStoredBlock result
  /// unchanged.
  /// </summary>
  internal int FlushWindow(DataStream stream)
  {
    if (stream == null || stream.State == null || stream.State.Window == null)
      return -2;
    return stream.State.Window.IsStoredBlock();
  }
}
