/*
 * Holds four integer counts behind plain get and set methods, and a Changed event that
 * RaiseChanged invokes with this object as the sender. Setting a count does not raise the event,
 * so callers must call RaiseChanged themselves. Adding and removing handlers is done without
 * locks.
 */
using System;

internal sealed class ChangeNotifier2
{
  private int firstCount;
  private int secondCount;
  private int thirdCount;
  private int fourthCount;
  private EventHandler changed;

  // Events
  public void AddChangedHandler(EventHandler value)
  {
    // Combines into a snapshot and swaps the result in only if the field still holds that
    // snapshot. If another thread changed it in between, the loop retries with the newer list.
    EventHandler current = changed;
    EventHandler handler;
    do
    {
      handler = current;
      EventHandler combined = (EventHandler) Delegate.Combine(handler, value);
      current = System.Threading.Interlocked.CompareExchange(ref changed, combined, handler);
    }
    while (current != handler);
  }

  public void RemoveChangedHandler(EventHandler value)
  {
    EventHandler current = changed;
    EventHandler handler;
    do
    {
      handler = current;
      EventHandler removed = (EventHandler) Delegate.Remove(handler, value);
      current = System.Threading.Interlocked.CompareExchange(ref changed, removed, handler);
    }
    while (current != handler);
  }
  public int GetFirstCount() => firstCount;
  public void SetFirstCount(int value) => firstCount = value;
  public int GetSecondCount() => secondCount;
  public void SetSecondCount(int value) => secondCount = value;
  public int GetThirdCount() => thirdCount;
  public void SetThirdCount(int value) => thirdCount = value;
  public int GetFourthCount() => fourthCount;
  public void SetFourthCount(int value) => fourthCount = value;

  // Methods
  public void RaiseChanged()
  {
    if (changed != null)
    {
      changed((object) this, new EventArgs());
    }
  }
}
