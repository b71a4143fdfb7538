/// <summary>
/// Holds a glyph's id, code point, characters, score and drawing offsets. A code point above -1
/// fills the characters with its UTF-16 form, two chars beyond U+FFFF, and an invalid code point
/// throws from ConvertFromUtf32. The copy constructor shares the source's char array and starts the
/// offsets at 0 and isMarked at false; the offset form then sets the offsets.
/// </summary>
internal class Glyph
{
    private int id;
    private int codePoint;
    private char[] chars;
    private float score;
    internal int offsetX;
    internal int offsetY;
    internal bool isMarked;

    internal Glyph(int codePoint, int id, float score)
    {
        this.codePoint = codePoint;
        this.id = id;
        this.score = score;

        if (codePoint > -1)
        {
            SetChars(char.ConvertFromUtf32(codePoint).ToCharArray());
        }
    }

    internal Glyph(Glyph source, int dx, int dy) : this(source)
    {
        offsetX = dx;
        offsetY = dy;
    }

    internal Glyph(Glyph source)
    {
        id = source.GetId();
        chars = source.GetChars();
        codePoint = source.GetCodePoint();
        score = source.GetScore();
    }

    internal int GetId()
    {
        return id;
    }

    internal void SetId(int value)
    {
        id = value;
    }

    internal int GetCodePoint()
    {
        return codePoint;
    }

    internal void SetCodePoint(int value)
    {
        codePoint = value;
    }

    internal char[] GetChars()
    {
        return chars;
    }

    internal void SetChars(char[] value)
    {
        chars = value;
    }

    internal float GetScore()
    {
        return score;
    }

    internal void SetScore(float value)
    {
        score = value;
    }
}
