internal sealed partial class HuffmanBlockDecoder: DecoderBase
{
  /// <summary>
  /// Bit reader state kept between blocks. TryDecode loads it into locals and writes it back only
  /// after a whole block decodes.
  /// </summary>
  private BitStream bitStream;
  /// <summary>
  /// Blocks left before the next restart marker is due; counts down from Context.RestartInterval.
  /// </summary>
  private int restartsLeft;
  /// <summary>
  /// Last DC value per component, which is the predictor that each new DC difference is added to.
  /// </summary>
  private HuffmanBlockDecoder.History history = new HuffmanBlockDecoder.History();
  /// <summary>
  /// Tables by table index, four of each, shared by every component that names that index.
  /// </summary>
  private HuffmanCode[] dcTables = new HuffmanCode[4];
  private HuffmanCode[] acTables = new HuffmanCode[4];
  /// <summary>
  /// Per-scan tables and flags, indexed by position within the scan rather than by component.
  /// </summary>
  private HuffmanCode[] componentDcTables = new HuffmanCode[10];
  private HuffmanCode[] componentAcTables = new HuffmanCode[10];
  private bool[] decodeDc = new bool[10];
  private bool[] decodeAc = new bool[10];

  // Constructor
  public HuffmanBlockDecoder(DecoderContext context)
  {
    Context = context;
    for (int i = 0; i < 4; ++i)
    {
      dcTables[i] = acTables[i] = (HuffmanCode) null;
    }
  }

  // Methods
  public override void Reset()
  {
    // Builds the DC and AC tables each component refers to through Channels() and Bias(), and
    // zeroes that component's DC predictor.
    for (int component = 0; component < Context.ComponentCount; ++component)
    {
      CodecSettings settings = Context.GetComponents()[Context.ComponentIndices[component]];
      int dcIndex = settings.Channels();
      int acIndex = settings.Bias();
      this.BuildHuffmanTable(true, dcIndex, ref dcTables[dcIndex]);
      this.BuildHuffmanTable(false, acIndex, ref acTables[acIndex]);
      history.Predictors[component] = 0;
    }
    for (int i = 0; i < Context.ScanComponentCount; ++i)
    {
      int component = Context.ScanComponentIndices[i];
      CodecSettings settings = Context.GetComponents()[Context.ComponentIndices[component]];
      componentDcTables[i] = dcTables[settings.Channels()];
      componentAcTables[i] = acTables[settings.Bias()];
      // Components that are not Enabled still have their codes read in TryDecode, but nothing is
      // stored for them. decodeAc also stays false when CoefficientCount is 1.
      if (settings.Enabled)
      {
        decodeDc[i] = true;
        decodeAc[i] = settings.CoefficientCount > 1;
      }
      else
        decodeDc[i] = decodeAc[i] = false;
    }
    // Empties the bit buffer and rearms the restart countdown.
    bitStream.BitCount = 0;
    bitStream.BitBuffer = 0;
    Flushed = false;
    restartsLeft = Context.RestartInterval;
  }

  public override bool TryDecode(ShortTable[] blocks)
  {
    // With restarts in use, the block after every RestartInterval blocks needs a restart marker
    // first; if the marker cannot be read, the block fails.
    if (Context.RestartInterval != 0 && restartsLeft == 0 && !this.HandleRestart())
      return false;
    if (!Flushed)
    {
      int value;
      int bitBuffer;
      int bitCount;
      BitPosition position = default(BitPosition);
      this.LoadCoderState(bitStream, out bitBuffer, out bitCount, ref position);
      // Decodes into a copy of the predictors and into local bit state. A failure part way through
      // returns false with history and bitStream unchanged, so the same block can be decoded again
      // from the same place.
      HuffmanBlockDecoder.History predictions = new HuffmanBlockDecoder.History();
      predictions.CopyFrom(this.history);
      for (int i = 0; i < Context.ScanComponentCount; ++i)
      {
        if (!DecoderBase.DecodeSymbol(out value, ref position, componentDcTables[i], ref bitBuffer, ref bitCount))
          return false;
        // The DC symbol is a bit count: that many extra bits are read and passed, together with
        // the count, to AdjustDistance. A count of 0 means a zero difference.
        if (value != 0)
        {
          if (!DecoderBase.TryRenormalize(ref position, value, ref bitBuffer, ref bitCount))
            return false;
          value = DecoderBase.AdjustDistance(DecoderBase.ReadBits(value, bitBuffer, ref bitCount), value);
        }
        if (decodeDc[i])
        {
          int component = Context.ScanComponentIndices[i];
          // The difference is added to this component's previous DC value, and the sum becomes
          // both the new predictor and coefficient 0.
          value += predictions.Predictors[component];
          predictions.Predictors[component] = value;
          blocks[i][0] = (short) value;
        }
        if (decodeAc[i])
        {
          for (int k = 1; k < 64; ++k)
          {
            if (!DecoderBase.DecodeSymbol(out value, ref position, componentAcTables[i], ref bitBuffer, ref bitCount))
              return false;
            // The high nibble is the run of zero coefficients to skip and the low nibble is the
            // bit count of the next nonzero one. ZigZag maps position k to its place in the block.
            int run = value >> 4;
            value &= 15;
            if (value != 0)
            {
              k += run;
              if (!DecoderBase.TryRenormalize(ref position, value, ref bitBuffer, ref bitCount))
                return false;
              run = DecoderBase.ReadBits(value, bitBuffer, ref bitCount);
              value = DecoderBase.AdjustDistance(run, value);
              blocks[i][BitMath.ZigZag[k]] = (short) value;
            }
            else
            {
              // Size 0 with run 15 skips 16 zero positions (15 here plus the loop step); any other
              // size-0 symbol ends the block.
              if (run != 15)
                break;
              k += 15;
            }
          }
        }
        else
        {
          // AC coefficients that are not kept are still parsed and their bits consumed, so the
          // next component starts at the right bit.
          for (int k = 1; k < 64; ++k)
          {
            if (!DecoderBase.DecodeSymbol(out value, ref position, componentAcTables[i], ref bitBuffer, ref bitCount))
              return false;
            int run = value >> 4;
            value &= 15;
            if (value != 0)
            {
              k += run;
              if (!DecoderBase.TryRenormalize(ref position, value, ref bitBuffer, ref bitCount))
                return false;
              DecoderBase.ConsumeBits(value, ref bitCount);
            }
            else
            {
              if (run != 15)
                break;
              k += 15;
            }
          }
        }
      }
      DecoderBase.StoreCoderState(ref bitStream, bitBuffer, bitCount);
      this.history.CopyFrom(predictions);
    }
    // Counts the block toward the restart interval even when Flushed skipped decoding it.
    --restartsLeft;
    return true;
  }

  private bool HandleRestart()
  {
    // Passes the number of whole bytes still held in the bit buffer to Reader.Skip, then empties
    // the buffer before reading the marker.
    Context.Reader.Skip(bitStream.BitCount / 8);
    bitStream.BitCount = 0;
    if (!Context.Reader.ReadRestartMarker())
      return false;
    // After a restart, every DC prediction starts again from 0.
    for (int i = 0; i < Context.ComponentCount; ++i)
      history.Predictors[i] = 0;
    restartsLeft = Context.RestartInterval;
    if (Context.MarkerState == 0)
      Flushed = false;
    return true;
  }

  // Nested Types
  private sealed partial class History
  {
    public int[] Predictors = new int[4];

    public History()
    {
    }
  }
}
