/// <summary>
/// Three separate string arrays of names: primary names, aliases and tags.
/// </summary>
internal sealed class NameGroups {
    public string[] PrimaryNames;
    public string[] AliasNames;
    public string[] TagNames;
}
