/*
 * Builds Outcome values for key material and for cipher-processed data. BuildResult packs a key
 * pair's eight numeric components into a TextMetricsSet and pairs it with a fixed identifier node.
 * The character-based builders resolve a transform and a cipher from a TypedValue's identifier,
 * set the transform up, then run it over the value's payload.
 */
using System;

internal sealed class PayloadFactory
{
  internal static Outcome BuildResult(FlaggedKey a)
  {
    // Only DualKeyPair inputs are accepted; anything else throws ArgumentException.
    if (!(a is DualKeyPair pair))
      throw new ArgumentException(StringResolver.Decode(-75933206));
    ValueNode zero = new ValueNode(KeyRegistry.apue, (DerEncodableBase) BinaryChunk.reg);
    TextMetricsSet a1;
    if (pair is CompositeKey)
    {
      CompositeKey key = (CompositeKey) pair;
      a1 = new TextMetricsSet(key.GetFirst(), key.KeyOne(), key.GetSecond(), key.KeyTwo(), key.KeyThree(), key.KeyFour(), key.KeyFive(), key.KeySix());
    }
    else
    {
      // A plain pair supplies only its first and second components, and the other six slots are
      // filled with BigInteger.aqrq.
      a1 = new TextMetricsSet(pair.GetFirst(), BigInteger.aqrq, pair.GetSecond(), BigInteger.aqrq, BigInteger.aqrq, BigInteger.aqrq, BigInteger.aqrq, BigInteger.aqrq);
    }
    return new Outcome(zero, a1.GetMetadata());
  }

  internal static Outcome BuildFromChars(char[] a, TypedValue c)
  {
    char[] a1 = a;
    TypedValue value = c;
    return PayloadFactory.BuildFromCharsFlagged(a1, false, value);
  }

  /// <summary>
  /// The identifier must resolve to a Transform2, otherwise a plain Exception is thrown before any
  /// cipher is created. The cipher built from the characters and flag c is passed to SetFlag before
  /// the payload is processed.
  /// </summary>
  internal static Outcome BuildFromCharsFlagged(char[] a, bool c, TypedValue e)
  {
    ValueNode node = e.Identifier();
    CipherRegistry registry = new CipherRegistry();
    Transform2 transform = registry.ResolveParameter(node) as Transform2;
    if (transform == null)
      throw new Exception(StringResolver.Decode(-75933192));
    ByteSource2 source = registry.CreateCipher(node, a, c);
    transform.SetFlag(false, source);
    return Outcome.htc((object) transform.__nf6d2e743fc917c105eeedfee(e.Payload()));
  }
}
