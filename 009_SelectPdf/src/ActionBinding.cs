/*
 * Binds a bss target to an action dictionary that ISource.Provide hands out. The constructor seeds
 * one fixed name entry and registers a changing handler, so the type entry is rewritten from the
 * current target each time the dictionary changes. SetTarget alone doesn't touch the dictionary.
 */
using System;

internal sealed class ActionBinding : ISource
{
    private bss target;
    private readonly PropertyBag3 actionDictionary = new PropertyBag3();

    public ActionBinding()
    {
      this.InitializeActionDictionary();
    }

    public ActionBinding(bss target)
      : this()
    {
      this.target = target;
    }

    public bss GetTarget() => this.target;

    public void SetTarget(bss value) => this.target = value;

    internal PropertyBag3 GetActionDictionary() => this.actionDictionary;

    protected void InitializeActionDictionary()
    {
      this.actionDictionary.AddChangingHandler(new FrameHandler(this.OnChanging));
      this.actionDictionary.SetEntry(StringResolver.Decode(-75527449), (PdfObject2) new PdfName(StringResolver.Decode(-75574598)));
    }

    private void OnChanging(object? sender, ContextEventArgs2? e) => this.UpdateType();

    protected void UpdateType()
    {
      // The target is converted through its Enum value into a name, replacing any earlier type
      // entry.
      this.GetActionDictionary().SetEntry(StringResolver.Decode(-75527467), (PdfObject2) new PdfName((Enum) this.target));
    }

    PdfObject2 ISource.Provide()
    {
      return (PdfObject2) this.actionDictionary;
    }
}
