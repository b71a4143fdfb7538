/*
 * Contract for a named byte processor that is initialized, queried, run over buffer pairs and
 * reset.
 */
#nullable disable
internal interface IStreamCodec
{
  string GetName();

  void Initialize(bool enable, ByteSource2 source);

  int GetLength();

  bool IsEnabled();

  int Process(byte[] input, int inputOffset, byte[] output, int outputOffset);

  void Reset();
}
