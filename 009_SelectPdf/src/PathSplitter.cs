/*
 * Splits a dotted name into its parts in order; after the last part HasMore turns false and
 * NextPart returns null.
 */
using System;

internal sealed class PathSplitter
{
    private string path;
    private int position;


    internal PathSplitter(string path)
    {
        this.path = path;
    }

    internal bool HasMore()
    {
        return position != -1;
    }

    internal string NextPart()
    {
        if (position == -1)
        {
            return null;
        }

        // Adjacent or trailing dots give empty parts; for example, "a..b." yields "a", "", "b" and
        // "".
        int i = path.IndexOf('.', position);

        if (i == -1)
        {
            string last = path.Substring(position);
            position = -1;

            return last;
        }

        string part = path.Substring(position, i - position);
        position = i + 1;

        return part;
    }
}
