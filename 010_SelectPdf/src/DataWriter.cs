/*
 * Feeds data into a signature verifier and checks it against the signature held by a
 * HandshakeMessage. WriteRecord must come first: on first use it builds the verifier from the
 * message's two components, and each time it starts the verifier with the record's key. The Write
 * methods then hash framed keys, a certificate chain, a name or a pair, followed by the message's
 * own content bytes, and compare the result with the signature from GetSignature. When the message
 * type is 1, every byte passes through line-ending normalization.
 */
using System;
using System.IO;

internal sealed class DataWriter
{
  private readonly HandshakeMessage message;
  private readonly int signatureType;
  private readonly RawTagValue trailer;
  /// <summary>
  /// Created lazily by InitVerifier and reused across records.
  /// </summary>
  private IStringStream verifier;
  /// <summary>
  /// Previous byte seen by normalization, used to fold a CR LF pair into one line end.
  /// </summary>
  private byte lastByte;
  
  internal DataWriter(HandshakeMessage stream, RawTagValue resources)
  {
    if (stream == null)
    {
      throw new ArgumentNullException(StringTable.qdu(-1703194226));
    }
    this.message = stream;
    // Cached once here, because WriteByte and WriteBytesRange test it on every call.
    this.signatureType = this.message.gau();
    this.trailer = resources;
  }
  
  private static HandshakeMessage ToMessage(Payload payload)
  {
    if (!(payload is HandshakeMessage))
    {
      throw new IOException(StringTable.qdu(-1703238249) + ((payload != null) ? payload.ToString() : null));
    }
    return (HandshakeMessage)payload;
  }
  
  private void InitVerifier()
  {
    this.verifier = HashFactory.yvl(KeyMaterialFactory.aaeu(this.message.gax(), this.message.gay()));
  }
  
  public int GetVersion()
  {
    return this.message.gat();
  }
  
  public KeyAlgorithm GetFirstComponent()
  {
    return this.message.gax();
  }
  
  public CipherSuite GetSecondComponent()
  {
    return this.message.gay();
  }
  
  public bool IsValidKind()
  {
    return DataWriter.IsSpecialTag(this.GetFlags());
  }
  
  public void WriteRecord(HandshakeRecord cs)
  {
    // Reset so that a LF opening a new record is not taken as the tail of a CR from an earlier
    // one.
    this.lastByte = 0;
    if (this.verifier == null)
    {
      this.InitVerifier();
    }
    try
    {
      // A failure while starting the verifier is rethrown as a PipelineException with the cause
      // kept.
      this.verifier.Begin(false, cs.zwq());
    }
    catch (CryptoException3 ex)
    {
      throw new PipelineException(StringTable.qdu(-1703237164), ex);
    }
  }
  
  public void WriteByte(byte c)
  {
    if (this.signatureType == 1)
    {
      this.WriteNormalized(c);
      return;
    }
    this.verifier.WriteByte(c);
  }
  
  /// <summary>
  /// CR, LF and CR LF each become exactly one CR LF. For example, a CR LF b LF c CR comes out as a
  /// CR LF b CR LF c CR LF, because the LF right after a CR is dropped.
  /// </summary>
  private void WriteNormalized(byte c)
  {
    if (c == 13)
    {
      this.WriteLineEnd();
    }
    else if (c == 10)
    {
      if (this.lastByte != 13)
      {
        this.WriteLineEnd();
      }
    }
    else
    {
      this.verifier.WriteByte(c);
    }
    this.lastByte = c;
  }
  
  private void WriteLineEnd()
  {
    this.verifier.WriteByte(13);
    this.verifier.WriteByte(10);
  }
  
  public void WriteBytes(byte[] data)
  {
    this.WriteBytesRange(data, 0, data.Length);
  }
  
  public void WriteBytesRange(byte[] data, int off, int len)
  {
    if (this.signatureType == 1)
    {
      int num = off + len;
      // The loop stops on reaching off plus len, so off and len must describe a range inside data.
      for (int i = off; i != num; i++)
      {
        this.WriteNormalized(data[i]);
      }
      return;
    }
    this.verifier.Write(data, off, len);
  }
  
  /// <summary>
  /// Appends the message content to whatever has been hashed since WriteRecord, then verifies.
  /// </summary>
  public bool FinishHash()
  {
    byte[] array = this.GetContent();
    this.verifier.Write(array, 0, array.Length);
    return this.verifier.Verify(this.GetSignature());
  }
  
  /// <summary>
  /// Frames data as one tag byte and a four-byte big-endian length; 300 bytes with tag 209 give
  /// 209, 0, 0, 1, 44.
  /// </summary>
  private void WriteTagged(int tag, byte[] data)
  {
    this.WriteBytes(new byte[]
    {
      (byte)tag,
      (byte)(data.Length >> 24),
      (byte)(data.Length >> 16),
      (byte)(data.Length >> 8),
      (byte)data.Length
    });
    this.WriteBytes(data);
  }
  
  /// <summary>
  /// Frames the encoded record with lead byte 153 and a two-byte big-endian length; 270 bytes give
  /// 153, 1, 14.
  /// </summary>
  private void WriteKey(HandshakeRecord c)
  {
    byte[] array = this.GetEncoded(c);
    this.WriteBytes(new byte[]
    {
      153,
      (byte)(array.Length >> 8),
      (byte)array.Length
    });
    this.WriteBytes(array);
  }
  
  /// <summary>
  /// Hashes the key, then every certificate written into one buffer and framed under tag 209, then
  /// the message content; an IOException while writing the certificates becomes a
  /// PipelineException.
  /// </summary>
  public bool WriteSection(CertificateChain chain, HandshakeRecord s)
  {
    this.WriteKey(s);
    try
    {
      MemoryStream memoryStream = new MemoryStream();
      Certificate[] array = chain.adyw();
      for (int i = 0; i < array.Length; i++)
      {
        array[i].zqc(memoryStream);
      }
      this.WriteTagged(209, memoryStream.ToArray());
    }
    catch (IOException ex)
    {
      throw new PipelineException(StringTable.qdu(-1703194213), ex);
    }
    this.WriteBytes(this.message.gaw());
    return this.verifier.Verify(this.GetSignature());
  }
  
  /// <summary>
  /// Follows the same steps as WriteSection, but frames the key's bytes from TextEncoding.rxr under
  /// tag 180.
  /// </summary>
  public bool WriteNamed(string key, HandshakeRecord o)
  {
    this.WriteKey(o);
    this.WriteTagged(180, TextEncoding.rxr(key));
    this.WriteBytes(this.message.gaw());
    return this.verifier.Verify(this.GetSignature());
  }
  
  /// <summary>
  /// Hashes both keys in argument order, so swapping os and o changes the hash.
  /// </summary>
  public bool WritePair(HandshakeRecord os, HandshakeRecord o)
  {
    this.WriteKey(os);
    this.WriteKey(o);
    this.WriteBytes(this.message.gaw());
    return this.verifier.Verify(this.GetSignature());
  }
  
  public bool WriteEntry(HandshakeRecord os)
  {
    // Only flag values 32 and 40 are accepted; any other value throws before anything is hashed.
    if (this.GetFlags() != 32 && this.GetFlags() != 40)
    {
      throw new InvalidOperationException(StringTable.qdu(-1703194177));
    }
    this.WriteKey(os);
    this.WriteBytes(this.message.gaw());
    return this.verifier.Verify(this.GetSignature());
  }
  
  public int GetFlags()
  {
    return this.message.gau();
  }
  
  public long GetInt64()
  {
    return this.message.gav();
  }
  
  public DateTime GetDateTime()
  {
    return this.ReadDateTime();
  }
  
  public DateTime ReadDateTime()
  {
    return RandomSource.nyp(this.message.gbd());
  }
  
  public byte[] GetContent()
  {
    return this.message.gaw();
  }
  
  /// <summary>
  /// True when either attribute array is present; each getter below returns null for an absent
  /// array.
  /// </summary>
  public bool HasAttributes()
  {
    return this.message.gbb() != null || this.message.gbc() != null;
  }
  
  public ExtensionSet GetPrimaryAttributes()
  {
    return this.ToExtensionSet(this.message.gbb());
  }
  
  public ExtensionSet GetSecondaryAttributes()
  {
    return this.ToExtensionSet(this.message.gbc());
  }
  
  private ExtensionSet ToExtensionSet(Packet[] array)
  {
    if (array != null)
    {
      return new ExtensionSet(array);
    }
    return null;
  }
  
  /// <summary>
  /// A single bit string gives its bytes directly. With two or more, only the first two are
  /// DER-encoded as a sequence of Counter values. With no array at all, the message's gba bytes are
  /// used.
  /// </summary>
  public byte[] GetSignature()
  {
    byte[] result;
    BitStringHolder[] array = this.message.gaz();
    if (array != null)
    {
      if (array.Length == 1)
      {
        result = array[0].GetBits().jjq();
      }
      else
      {
        try
        {
          result = new DerSequence(new Asn1Object[]
          {
            new Counter(array[0].GetBits()),
            new Counter(array[1].GetBits())
          }).ouh();
        }
        catch (IOException ex)
        {
          throw new PipelineException(StringTable.qdu(-1703194288), ex);
        }
      }
    }
    else
    {
      result = this.message.gba();
    }
    return result;
  }
  
  public byte[] ToBytes()
  {
    MemoryStream memoryStream = new MemoryStream();
    this.WriteTo(memoryStream);
    return memoryStream.ToArray();
  }
  
  /// <summary>
  /// Writes the message, then the trailer only when one was supplied.
  /// </summary>
  public void WriteTo(Stream escapedBase16Stream)
  {
    ByteWriter2 writer = ByteWriter2.hdv(escapedBase16Stream);
    writer.hdy(this.message);
    if (this.trailer != null)
    {
      writer.hdy(this.trailer);
    }
  }
  
  private byte[] GetEncoded(HandshakeRecord c)
  {
    byte[] result;
    try
    {
      byte[] array = c.zvx.ltp();
      result = array;
    }
    catch (IOException ex)
    {
      throw new PipelineException(StringTable.qdu(-1703194250), ex);
    }
    return result;
  }
  
  /// <summary>
  /// Inclusive range: 16 and 19 pass, while 15 and 20 do not.
  /// </summary>
  public static bool IsSpecialTag(int kind)
  {
    return kind >= 16 && kind <= 19;
  }
}
