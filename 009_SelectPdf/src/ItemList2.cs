/*
 * Collects LayoutBox2 items in insertion order in an untyped ArrayList and copies them out as a
 * typed array.
 */
using System.Collections;

#nullable enable
internal sealed class ItemList2
{
  private ArrayList items = new ArrayList();

  public ItemList2()
  {
  }

  public void AddItem(LayoutBox2 item)
  {
    this.items.Add(item);
  }

  public LayoutBox2[] ToArray()
  {
    LayoutBox2[] objArray = new LayoutBox2[this.items.Count];
    this.items.CopyTo(objArray);
    return objArray;
  }
}
