/// <summary>
/// Removes the configured prefix from a path that starts with it, using culture-sensitive
/// StartsWith; other paths, and every path when the prefix is null, come back unchanged.
/// </summary>
internal sealed class PrefixTrimmer : IPathTransformer
  {
    private string prefix;

    public PrefixTrimmer(string a) => this.prefix = a;

    public string TransformPath(string a)
    {
      string str = a;
      if (this.prefix != null && a.StartsWith(this.prefix))
        str = a.Remove(0, this.prefix.Length);
      return str;
    }
  }
