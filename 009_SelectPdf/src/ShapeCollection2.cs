/*
 * Collects item boxes and serves all their viewport cells as one flattened array, cached until the
 * next box is added. Adding a box marks it dirty and drops the cache, so the next Flatten call
 * rebuilds the array in box order.
 */
using System;
using System.Collections;

internal sealed class ShapeCollection2
{
    private ViewportCell[] cells;
    private ArrayList boxes = new ArrayList();

    public ShapeCollection2()
    {
    }

    public void Shapes(ItemBox text)
    {
        boxes.Add(text);
        text.SetIsDirty(true);
        cells = null;
    }

    public ItemBox[] Shapes()
    {
        ItemBox[] textEvents = new ItemBox[boxes.Count];
        // A copy is returned, so callers cannot change the stored boxes.
        boxes.CopyTo(textEvents);
        return textEvents;
    }

    public ViewportCell[] Flatten()
    {
        if (cells != null)
        {
            return cells;
        }

        ArrayList list = new ArrayList();

        foreach (ItemBox text in boxes)
        {
            ViewportCell[] txts = text.ToArray();
            for (int j = 0; j < txts.Length; j++)
            {
                ViewportCell letter = txts[j];
                list.Add(letter);
            }
        }

        ViewportCell[] letters = new ViewportCell[list.Count];
        list.CopyTo(letters);
        cells = letters;
        return letters;
    }

    public int Count()
    {
        return boxes.Count;
    }

    public ViewportCell[] Shapes(int digit, double x1, double y1, double x2, double y2)
    {
        ArrayList list = new ArrayList();

        bool flag = false;

        foreach (ViewportCell letter in Flatten())
        {
            if (digit == letter.GetIndex() && letter.Intersects(x1, y1, x2, y2))
            {
                list.Add(letter);
                flag = true;
            }
            else if (flag)
            {
                break;
            }
        }

        ViewportCell[] letters = new ViewportCell[list.Count];
        list.CopyTo(letters);
        return letters;
    }
}
