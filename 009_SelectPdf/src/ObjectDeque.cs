/*
 * Keeps a double-ended list of untyped values in a linked list. Callers push at either end, peek
 * by distance from an end, and pop either with an unchecked cast or through Conversions.TryConvert
 * to int or double. Every removal reads the end node before unlinking it, so no peek or pop member
 * works on an empty list.
 */
using System.Collections.Generic;

internal sealed class ObjectDeque
{
    private readonly System.Collections.Generic.LinkedList<object> items = new System.Collections.Generic.LinkedList<object>();

    public int GetCount()
    {
        return items.Count;
    }

    /// <summary>
    /// Offset 0 returns the end item itself, and offset 2 at ListEnd.Last walks back two nodes to
    /// the third-from-last item; a negative offset skips the loop, and an offset at or past the
    /// count reaches a null node and throws.
    /// </summary>
    public object PeekAt(ListEnd end, int offset)
    {
        if (end == ListEnd.First)
        {
            LinkedListNode<object> node = items.First;
            for (int i = 0; i < offset; i++)
            {
                node = node.Next;
            }
            return node.Value;
        }
        else
        {
            LinkedListNode<object> node = items.Last;
            for (int i = 0; i < offset; i++)
            {
                node = node.Previous;
            }
            return node.Value;
        }
    }

    public void AddLast(object item)
    {
        items.AddLast(item);
    }

    public void AddFirst(object item)
    {
        items.AddFirst(item);
    }

    public object RemoveLast()
    {
        object value = items.Last.Value;
        items.RemoveLast();
        return value;
    }

    public T PopLast<T>()
    {
        return (T)RemoveLast();
    }

    public int PopLastInt()
    {
        // The result of TryConvert is ignored, so whatever it writes to value is returned even
        // when conversion fails.
        Conversions.TryConvert(RemoveLast(), out int value);
        return value;
    }

    public double PopLastDouble()
    {
        Conversions.TryConvert(RemoveLast(), out double value);
        return value;
    }

    public object RemoveFirst()
    {
        object value = items.First.Value;
        items.RemoveFirst();
        return value;
    }

    public T PopFirst<T>()
    {
        return (T)RemoveFirst();
    }

    public int PopFirstInt()
    {
        Conversions.TryConvert(RemoveFirst(), out int value);
        return value;
    }

    public double PopFirstDouble()
    {
        Conversions.TryConvert(RemoveFirst(), out double value);
        return value;
    }

    public void Clear()
    {
        items.Clear();
    }
}
