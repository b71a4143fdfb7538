/*
 * Keeps CodedValue entries in insertion order in a List and exposes them by index, count and
 * enumeration. Entries can be added whole, built from an object number with or without a
 * StateKind, or added in bulk; nothing is ever removed. ToString joins the entries' text with
 * single spaces.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;

/// <summary>
/// Represents a collection of CodedValue instances.  This class cannot be derived.
/// </summary>
internal sealed class ObjectArray : IEnumerable<CodedValue>
{
    /// <summary>
    /// An ordered list containing all of the CodedValue instances in this collection.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly List<CodedValue> lyw;

    /// <summary>
    /// Constructs a new instance of the collection.
    /// </summary>
    public ObjectArray()
    {
        // The list is readonly and never handed out, so every change goes through the Add methods.
        this.lyw = new List<CodedValue>();
    }

    /// <summary>
    /// Constructs a new instance of the collection with the intial capacity set as specified.
    /// </summary>
    /// <param name="capacity">The initial capacity of this collection.</param>
    public ObjectArray(int capacity)
    {
        this.lyw = new List<CodedValue>(capacity);
    }

    /// <summary>
    /// Gets the CodedValue stored at the specified index.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    [IndexerName("Item")]
    public CodedValue this[int index]
    {
        get
        {
            // Read-only indexer; an index outside 0 to count-1 throws ArgumentOutOfRangeException
            // from the List.
            return this.lyw[index];
        }
    }

    /// <summary>
    /// Gets the number of elements in this collection.
    /// </summary>
    public int GetCount()
    {
        return this.lyw.Count;
    }

    /// <summary>
    /// Adds a CodedValue to this collection.
    /// </summary>
    /// <param name="value">The CodedValue value to add.</param>
    public void Add(CodedValue value)
    {
        this.lyw.Add(value);
    }

    /// <summary>
    /// Adds a CodedValue to this collection.
    /// </summary>
    /// <param name="objectNumber">The object number.</param>
    /// <param name="kind">The kind of the value.</param>
    public void AddEntry(ushort objectNumber, StateKind kind)
    {
        this.lyw.Add(new CodedValue(objectNumber, kind));
    }

    /// <summary>
    /// Adds a CodedValue with the specified object number.
    /// </summary>
    /// <param name="objectNumber">The object number to add.</param>
    public void AddIndex(ushort objectNumber)
    {
        this.lyw.Add(new CodedValue(objectNumber));
    }

    /// <summary>
    /// Adds a CodedValue for each of the specified object numbers.
    /// </summary>
    /// <param name="objectNumbers">The object numbers to add.</param>
    public void AddIndices(IEnumerable<ushort> objectNumbers)
    {
        // Each number becomes its own CodedValue, appended in the enumeration's order; duplicate
        // numbers are kept.
        foreach (ushort objectNumber in objectNumbers)
        {
            this.AddIndex(objectNumber);
        }
    }

    /// <summary>
    /// Adds all CodedValues of the specified collection to this collection.
    /// </summary>
    /// <param name="collection">A collection containing CodedValues to add.</param>
    public void AddRange(IEnumerable<CodedValue> collection)
    {
        // A null collection makes List.AddRange throw ArgumentNullException.
        this.lyw.AddRange(collection);
    }

    /// <summary>
    /// Gets the kind of the CodedValue at the specified index.
    /// </summary>
    /// <param name="index">The index of the CodedValue.</param>
    /// <returns>The kind of the CodedValue at the specified index.</returns>
    public StateKind GetValue(int index)
    {
        // Returns only the kind of the entry, not the entry itself; the indexer gives the entry.
        return this.lyw[index].GetKind();
    }

    /// <summary>
    /// Returns an enumerator that iterates through this collection.
    /// </summary>
    /// <returns></returns>
    public IEnumerator<CodedValue> GetEnumerator()
    {
        // The List's struct enumerator is boxed to the interface, and it throws if the collection
        // changes during enumeration.
        return (IEnumerator<CodedValue>)this.lyw.GetEnumerator();
    }

    /// <summary>
    /// Returns an enumerator that iterates through this collection.
    /// </summary>
    /// <returns></returns>
    IEnumerator IEnumerable.GetEnumerator()
    {
        return (IEnumerator)this.lyw.GetEnumerator();
    }

    /// <summary>
    /// Returns a String that represents the current object.
    /// </summary>
    /// <returns></returns>
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder();

        // The first entry is written without a separator so there is no leading space: entries a,
        // b and c give "a b c", and an empty collection gives an empty string.
        if (this.lyw.Count > 0)
        {
            builder.Append(this.lyw[0]);
        }

        for (int index = 1; index < this.lyw.Count; index++)
        {
            builder.Append(' ');
            builder.Append(this.lyw[index]);
        }

        return builder.ToString();
    }
}
