/*
 * Base for wrappers around an XML node. The wrapper holds the node, a namespace, a name and a
 * prefix, and builds its element on demand. Subclasses supply CreateElement and BuildContent.
 * ApplyChanges builds content only when writing is not skipped and CreateElement returns null.
 */
using System;
using System.Xml;

public abstract class XmlNodeAdapter
{
  private XmlNode node;
  private string namespaceUri;
  private string name;
  private string prefix;

  protected abstract void BuildContent();

  protected abstract XmlElement CreateElement();

  protected internal XmlNodeAdapter(XmlNode node, string namespaceUri, string name, string prefix)
  {
    if (node == null)
      throw new ArgumentNullException(StringResolver.Decode(-75940826));
    if (name == null)
      throw new ArgumentNullException(StringResolver.Decode(-75940803));
    // An invalid XML name is encoded rather than rejected. For example, "my name" becomes
    // "my_x0020_name".
    if (!XmlReader.IsName(name))
      name = XmlConvert.EncodeName(name);
    this.node = node;
    this.namespaceUri = namespaceUri;
    this.name = name;
    this.prefix = prefix;
  }

  /// <summary>
  /// Nothing is cached: each call to GetElement or HasElement calls CreateElement again.
  /// </summary>
  public XmlElement GetElement() => this.CreateElement();

  protected internal bool HasElement() => this.ExistsInDocument();

  protected internal XmlNode GetNode() => this.node;

  protected internal string GetNamespace() => this.namespaceUri;

  protected internal string GetName() => this.name;

  protected internal string GetPrefix() => this.prefix;

  protected bool ShouldSkipWrite() => this.IsSkipped();

  protected virtual void ApplyChanges()
  {
    if (!this.ShouldSkipWrite() && !this.HasElement())
      this.BuildContent();
  }

  protected virtual bool ExistsInDocument() => this.CreateElement() != null;

  protected virtual bool IsSkipped() => false;

  internal void SetNode(XmlNode value)
  {
    // The node can be replaced but never set to null. The namespace and prefix are not checked and
    // may be null.
    if (value == null)
      throw new ArgumentNullException(StringResolver.Decode(-75940408));
    this.node = value;
  }
}
