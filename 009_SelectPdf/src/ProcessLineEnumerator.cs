/*
 * Gives the base enumerator's untyped Current as an ObjectUri. CurrentLine casts it, so an element
 * of any other type throws InvalidCastException.
 */
using System.Collections.Generic;

/// <summary>
/// Enumerator over <see cref="ObjectUri"/> elements.
/// </summary>

internal sealed class ProcessLineEnumerator : CollectionEnumerator {

    /// <summary>
    /// Gets the current element in the collection.
    /// </summary>
    /// <returns>The current element in the collection.</returns>
    public ObjectUri CurrentLine() {
        return (ObjectUri)((System.Collections.IEnumerator)this).Current;
    }

}
