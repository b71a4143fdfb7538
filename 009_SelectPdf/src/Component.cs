/*
 * Keeps a map from each host's key to the slot bound to it, so values that arrive by name reach
 * the right slot. The Bind helpers create a ValueSlot2, with an optional converter and default,
 * then register it and return it. ApplyValues passes each dictionary entry whose key is registered
 * to that slot's TrySetValue and skips every other key.
 */
using System.Collections.Generic;

internal abstract class Component
{
    public Component()
    {
        this.bindings = new Dictionary<string, Bindable>();
    }

    public void ApplyValues(DynamicDictionary a)
    {
        foreach (KeyValuePair<string, object> keyValuePair in a)
        {
            Bindable binding;
            bool flag2 = !this.bindings.TryGetValue(keyValuePair.Key, out binding);
            if (flag2)
            {
                continue;
            }
            binding.TrySetValue(keyValuePair.Value);
        }
    }

    protected ValueSlot2<T> Bind<T>(Host a)
    {
        ValueSlot2<T> slot = new ValueSlot2<T>(a);
        this.Register(slot);
        return slot;
    }

    protected ValueSlot2<T> BindWithConverter<T>(Host a, ConverterBase c)
    {
        ValueSlot2<T> slot = new ValueSlot2<T>(a, c);
        this.Register(slot);
        return slot;
    }

    protected ValueSlot2<T> BindWithDefault<T>(Host a, T c)
    {
        ValueSlot2<T> slot = new ValueSlot2<T>(a, c);
        this.Register(slot);
        return slot;
    }

    protected ValueSlot2<T> BindWithConverterAndDefault<T>(Host a, ConverterBase c, T e)
    {
        ValueSlot2<T> slot = new ValueSlot2<T>(a, c, e);
        this.Register(slot);
        return slot;
    }

    /// <summary>
    /// A host whose key is null is never registered, and a second slot under the same key replaces
    /// the first.
    /// </summary>
    private void Register(Host a, Bindable c)
    {
        bool flag = a.puu() == null;
        if (!flag)
        {
            this.bindings[a.puu()] = c;
        }
    }

    private void Register(Bindable a)
    {
        this.Register(a.GetHost(), a);
    }

    private readonly Dictionary<string, Bindable> bindings;
}
