/*
 * Contract with open and closed checks and a write taking a security handler and position.
 */
#nullable disable
internal interface IFlagSource
{
  bool IsOpen();

  bool IsClosed();

  void Write2(StandardSecurityHandler handler, long position);
}
