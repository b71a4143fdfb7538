/// <summary>
/// Singly linked node holding a string; next stays null until SetNext links another node after it.
/// </summary>
internal sealed class LinkedName
{
    private string text;

    private LinkedName next;

    internal LinkedName(string text)
    {
        this.text = text;
    }

    internal string GetText()
    {
        return text;
    }

    internal LinkedName GetNext()
    {
        return next;
    }

    internal void SetNext(LinkedName other)
    {
        next = other;
    }
}
