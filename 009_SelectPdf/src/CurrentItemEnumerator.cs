/*
 * Returns the base enumerator's current element as a form field without advancing it.
 */
using System.Collections;

internal sealed class CurrentItemEnumerator : CollectionEnumerator, IFormFieldEnumerator, IEnumerator
{
    public IFormField2 NextItem()
    {
        return (IFormField2)((IEnumerator)this).Current;
    }
}
