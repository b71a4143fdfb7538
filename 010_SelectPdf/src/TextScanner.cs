/// <summary>
/// Walks a string with a cursor. Reads past the end return '\0' instead of throwing, and ReadNumber
/// consumes a run of ASCII digits and advances the cursor past them.
/// </summary>
internal sealed class TextScanner
{
    private readonly string text;
    private int position;
    public TextScanner(string text)
    {
        this.text=text;
    }
    public int Length() {
        return text.Length;
    }
    public bool HasMore() {
        return position < text.Length;
    }
    public char CharAt(int index) {
        if(index < text.Length)
        {
            return text[index];
        }
        return '\0';
    }
    public char Current() {
        if(position < text.Length)
        {
            return text[position];
        }
        return '\0';
    }
    public void Advance() {
        position++;
    }
    public int GetPosition() {
        return position;
    }
    /// <summary>
    /// Clamps the value to max; a negative value, reachable only through int overflow on a long
    /// digit run, becomes 0. Example: "123x" with max 100 leaves the cursor on 'x' and returns 100.
    /// With no leading digit, the cursor stays where it was and RecordException is thrown.
    /// </summary>
    public int ReadNumber(string context,int max) {
        int number=0;
        bool found=false;
        char c=CharAt(position);
        while('0' <= c && c <= '9')
        {
            number=number * 10 + (c - '0');
            found=true;
            position++;
            c=CharAt(position);
        }
        if(found)
        {
            if(number > max)
            {
                return max;
            }
            if(number < 0)
            {
                return 0;
            }
            return number;
        }
        throw new RecordException(context,5);
    }
}
