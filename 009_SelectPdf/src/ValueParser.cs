/*
 * Reads single values from a string by matching a pattern from a start index and parsing the first
 * capture. Every Read method moves startIndex forward by exactly one, whether or not it finds a
 * match and however long the match is. A failed match gives the type's default: an empty string,
 * false, 0 or PointF.Empty.
 */
using System;
using System.Text.RegularExpressions;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class ValueParser
{
    private char[] _chrOneMark = new char[] { ',' };

    public ValueParser()
    {
    }

    public string ReadToken(string dom, ref int startIndex)
    {
        string result = string.Empty;
        Match matchString = new Regex(StringResolver.Decode(-76000809)).Match(dom, startIndex);
        startIndex = startIndex + 1;

        if (matchString.Success)
        {
            result = matchString.Captures[0].Value;
            return result;
        }
        return result;
    }

    public bool ReadBool(string dom, ref int startIndex)
    {
        bool result = false;
        Match matchString = new Regex(StringResolver.Decode(-75898854)).Match(dom, startIndex);
        startIndex = startIndex + 1;

        if (matchString.Success)
            bool.TryParse(matchString.Captures[0].Value, out result);

        return result;
    }

    public float ReadFloat(string dom, ref int startIndex)
    {
        float result = 0.0f;
        Match matchString = new Regex(StringResolver.Decode(-76000948)).Match(dom, startIndex);
        startIndex = startIndex + 1;

        if (matchString.Success)
        {
            // float.TryParse uses the current culture, so the decimal separator it expects depends
            // on the machine's settings.
            float.TryParse(matchString.Captures[0].Value, out result);
        }
        return result;
    }

    public PointF ReadPoint(string dom, ref int startIndex)
    {
        PointF result = PointF.Empty;
        Match matchPoint = new Regex(StringResolver.Decode(-76001017)).Match(dom, startIndex);
        startIndex = startIndex + 1;
        if (matchPoint.Success)
        {
            // The capture is split on commas and its first two parts go to float.Parse, which
            // throws on bad text, unlike the TryParse readers.
            string[] strPoint = matchPoint.Captures[0].Value.Split(_chrOneMark);
            result = new PointF(float.Parse(strPoint[0]), float.Parse(strPoint[1]));
        }

        return result;
    }

    public Matrix ReadMatrix(string dom, ref int startIndex)
    {
        Regex rMatrix = new Regex(StringResolver.Decode(-76001647));
        string strSource = dom;
        Match matchMatrix = rMatrix.Match(strSource, startIndex);
        startIndex = startIndex + 1;
        // Always returns null after advancing startIndex.
        return null;
    }
}
