/*
 * Groups PathItems with lock and visibility flags and a PointD setting, so the whole group can be
 * copied or transformed together.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Web;

internal sealed class ElementSet2
{
    private List<PathItem> items;

    private bool isLocked;

    private bool isVisible;

    private PointD settings;

    public ElementSet2()
    {
        SetItems(new List<PathItem>());
    }

    public List<PathItem> GetItems()
    {
        return items;
    }

    public void SetItems(List<PathItem> value)
    {
        items = value;
    }

    public bool GetIsLocked()
    {
        return isLocked;
    }

    public void SetIsLocked(bool value)
    {
        isLocked = value;
    }

    public bool GetIsVisible()
    {
        return isVisible;
    }

    public void SetIsVisible(bool value)
    {
        isVisible = value;
    }

    public PointD GetSettings()
    {
        return settings;
    }

    public void SetSettings(PointD value)
    {
        settings = value;
    }

    public ElementSet2 Clone()
    {
        // The copy gets its own new list, filled through PathItem.Clone. The flags and the
        // settings are assigned directly.
        ElementSet2 copy = new ElementSet2();
        copy.SetIsLocked(GetIsLocked());
        copy.SetIsVisible(GetIsVisible());
        copy.SetSettings(GetSettings());
        checked
        {
            foreach (PathItem item in GetItems())
            {
                copy.GetItems().Add(item.Clone());
            }

            return copy;
        }
    }

    internal void ApplyTo(AffineMatrix2 matrix)
    {
        // The settings are transformed, then each item is visited with the same matrix.
        SetSettings(matrix.Transform(GetSettings()));
        checked
        {
            foreach (PathItem item in GetItems())
            {
                item.Visit(matrix);
            }
        }
    }
}
