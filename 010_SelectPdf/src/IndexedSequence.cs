/// <summary>
/// Abstract indexed access; Lookup simply forwards to the subclass-supplied GetItem.
/// </summary>
internal abstract class IndexedSequence : IPageIndex {
      public abstract FieldElement2 GetItem(int index);
      public virtual FieldElement2 Lookup(int index) {
            return GetItem(index);
      }
      public abstract int Length();
}
