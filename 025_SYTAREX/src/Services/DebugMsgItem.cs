/*
 * Data holder pairing a DebugLevel with a parent object and its name.
 */
namespace SYTAREX.Services
{
  public class DebugMsgItem
  {
    public DebugLevel Level { get; set; }
    public object Parent { get; set; }
    public string ParentName { get; set; }
  }
}
