/*
 * Holds a screenshots flag, a path string and an optional list of category strings. No constructor
 * sets them, so Path and Categories stay null and the flag stays false until assigned.
 */
using System.Collections.Generic;

#nullable enable

internal sealed class ListingInfo
{
    private bool screenshots;
    private string path;
    private List<string>? categories;
    public bool Screenshots
    {
        get
        {
            return this.screenshots;
        }
        set
        {
            this.screenshots = value;
        }
    }

    public string Path
    {
        get
        {
            return this.path;
        }
        set
        {
            this.path = value;
        }
    }

    public List<string>? Categories
    {
        get
        {
            return this.categories;
        }
        set
        {
            this.categories = value;
        }
    }
}
