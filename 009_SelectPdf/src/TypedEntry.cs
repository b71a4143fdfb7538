/*
 * Base for named-object entries that carry a capacity entry and an owner entry. The capacity entry
 * is added at construction from the subclass's GetCapacity. The owner entry is added just before
 * each write. Both are added only if the name is missing, so repeated writes never duplicate them.
 */
using System;
using System.Diagnostics;

internal abstract class TypedEntry : NamedObjectTable
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  private ColorSpaceKind owner;

  protected abstract int GetCapacity();

  /// <summary>
  /// The constructor calls GetCapacity before any subclass constructor body runs, so the override
  /// must not depend on fields those bodies set.
  /// </summary>
  public TypedEntry() => this.AddCapacityEntry();

  public ColorSpaceKind GetOwner() => this.owner;

  public void SetOwner(ColorSpaceKind value)
  {
    if (this.owner == value)
      return;
    this.owner = value;
  }

  public override void WriteTo(CompressingWriter writer)
  {
    if (writer == null)
      throw new Exception(StringResolver.Decode(-75901133));
    // Once the owner entry exists, a later SetOwner call does not change it.
    this.AddOwnerEntry();
    base.WriteTo(writer);
  }

  private void AddCapacityEntry()
  {
    if (this.ContainsName(StringResolver.Decode(-75624947)))
      return;
    FixedValue value = new FixedValue((long) this.GetCapacity());
    this.AddNamedItem(StringResolver.Decode(-75624947), (PdfObject) value);
  }

  protected virtual void AddOwnerEntry()
  {
    if (this.ContainsName(StringResolver.Decode(-75522340)))
      return;
    // The owner is stored as its ToString text.
    ObjectUri uri = new ObjectUri(this.GetOwner().ToString());
    this.AddNamedItem(StringResolver.Decode(-75522340), (PdfObject) uri);
  }
}
