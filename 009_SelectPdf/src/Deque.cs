/*
 * Double-ended store of objects on a linked list; items can be added, peeked at a depth, or
 * removed at either end, and the typed pops convert or cast the removed object.
 */
using System.Collections.Generic;

internal sealed class Deque
{
    private readonly LinkedList<object> items;

    public Deque()
    {
        items = new LinkedList<object>();
    }

    public int Count()
    {
        return items.Count;
    }

    /// <summary>
    /// Depth 0 is the end item itself; Forward starts at the first item and any other direction at
    /// the last. A depth at or past Count walks off the list and throws.
    /// </summary>
    public object Peek(Direction direction, int depth)
    {
        LinkedListNode<object> node;

        if (direction == Direction.Forward)
        {
            LinkedListNode<object> current = items.First;

            for (int i = 0; i < depth; i++)
            {
                current = current.Next;
            }

            return current.Value;
        }
        else
        {
            node = items.Last;

            for (int j = 0; j < depth; j++)
            {
                node = node.Previous;
            }

            return node.Value;
        }
    }

    public void Append(object value)
    {
        items.AddLast(value);
    }

    public void Prepend(object value)
    {
        items.AddFirst(value);
    }

    public object PopLast()
    {
        // An empty deque has no Last node, so this throws instead of returning null.
        object value = items.Last.Value;
        items.RemoveLast();

        return value;
    }

    public T PopLast<T>()
    {
        // Unboxing needs the exact type, so a boxed int popped as double throws
        // InvalidCastException.
        return (T)(object)PopLast();
    }

    public int PopLastInt()
    {
        int value;
        // The conversion's success flag is ignored, so a failed conversion still returns whatever
        // the out value holds.
        ValueConversion.TryGetInt(PopLast(), out value);

        return value;
    }

    public double PopLastDouble()
    {
        double value;
        ValueConversion.TryGetDouble(PopLast(), out value);

        return value;
    }

    public object PopFirst()
    {
        object value = items.First.Value;
        items.RemoveFirst();

        return value;
    }

    public T PopFirst<T>()
    {
        return (T)(object)PopFirst();
    }

    public int PopFirstInt()
    {
        int value;
        ValueConversion.TryGetInt(PopFirst(), out value);

        return value;
    }

    public double PopFirstDouble()
    {
        double value;
        ValueConversion.TryGetDouble(PopFirst(), out value);

        return value;
    }

    public void Clear()
    {
        items.Clear();
    }
}
