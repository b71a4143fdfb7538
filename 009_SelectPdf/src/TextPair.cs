/*
 * Keeps two strings and mirrors each in a TextValue inside an ObjectArray2, which ISource.Provide
 * returns. The setters reject null, skip unchanged values, and otherwise update both the field and
 * the matching TextValue.
 */
using System;

internal sealed class TextPair : ISource
{
    private int secondIndex;

    /// <summary>
    /// With secondIndex 0 and firstIndex 1, the second text sits at slot 0 and the first text at
    /// slot 1.
    /// </summary>
    private int firstIndex = 1;

    private string first = string.Empty;

    private string second = string.Empty;

    private ObjectArray2 values = new ObjectArray2();

    public TextPair()
    {
        // Field initializers have already run, so both TextValues start as empty strings.
        Initialize(first, second);
    }

    public TextPair(string firstText, string secondText)
    {
        Initialize(firstText, secondText);
    }

    public string GetFirst()
    {
        return first;
    }

    public void SetFirst(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("urlText");
        }
        if (first != value)
        {
            first = value;
            ((TextValue)values[firstIndex]).ackz(first);
        }
    }

    public string GetSecond()
    {
        return second;
    }

    public void SetSecond(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException("urlAddress");
        }
        if (second != value)
        {
            second = value;
            ((TextValue)values[secondIndex]).ackz(second);
        }
    }

    private void Initialize(string firstText, string secondText)
    {
        // Adds the lower-indexed text first, so each TextValue lands at the slot its index field
        // names, which the setters rely on.
        if (secondIndex < firstIndex)
        {
            values.Add(new TextValue(secondText));
            values.Add(new TextValue(firstText));
        }
        else
        {
            values.Add(new TextValue(firstText));
            values.Add(new TextValue(secondText));
        }
        first = firstText;
        second = secondText;
    }

    PdfObject2 ISource.Provide()
    {
        return values;
    }
}
