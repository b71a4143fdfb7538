/// <summary>
/// Holds five text values of a document, each read and written through a pair of same-named
/// methods: the overload without an argument returns the value, and the one taking a string
/// replaces it. Every value starts as an empty string. The setters accept any value, including
/// null, without checking it.
/// </summary>
sealed class DocumentProperties
{
    string title = string.Empty;
    string author = string.Empty;
    string subject = string.Empty;
    string keywords = string.Empty;
    string creator = string.Empty;

    public DocumentProperties()
    {
    }

    public string Title()
    {
        return title;
    }

    public void Title(string value)
    {
        title = value;
    }

    public string Author()
    {
        return author;
    }

    public void Author(string value)
    {
        author = value;
    }

    public string Subject()
    {
        return subject;
    }

    public void Subject(string value)
    {
        subject = value;
    }

    public string Keywords()
    {
        return keywords;
    }

    public void Keywords(string value)
    {
        keywords = value;
    }

    public string Creator()
    {
        return creator;
    }

    public void Creator(string value)
    {
        creator = value;
    }
}
