/*
 * Describes one metadata schema node to its base class by returning a fixed definition, node name
 * and node value. It also gives typed access to that node's children, each looked up by an encoded
 * key. A getter returns one of three kinds of child: a container created with the Bag or Seq
 * character set, a list child as an XmlPropertyBag, or a plain child whose inner XML is read or
 * replaced as text. Write lets the base class write first and then puts fixed content into one
 * further plain child.
 */
using System;

internal sealed class DublinCoreSchemaWriter : XmlNodeBase2
{
    public override NodeDefinition GetDefinition()
    {
        return NodeDefinition.XmpDublinCoreSchema;
    }

    protected override string NodeValue()
    {
        return StringResolver.Decode(-75955874);
    }

    protected override string NodeName()
    {
        return StringResolver.Decode(-75929780);
    }

    public XmlValueElement GetBagProperty()
    {
        // The CharacterSet argument chooses the container kind, Bag or Seq, for the child found
        // under this key.
        return GetTypedNode(StringResolver.Decode(-75955855), CharacterSet.Bag);
    }

    public string GetPrimaryText()
    {
        return GetPlainNode(StringResolver.Decode(-75955961)).GetInnerXml();
    }

    public void SetPrimaryText(string value)
    {
        // A null value is rejected before the plain child is fetched, so a failed call leaves the
        // node untouched; the other two setters make the same check.
        if (value == null) throw new Exception(StringResolver.Decode(-75901179));
        GetPlainNode(StringResolver.Decode(-75955961)).SetInnerXml(value);
    }

    public XmlValueElement GetSequenceNode()
    {
        return GetTypedNode(StringResolver.Decode(-75954393), CharacterSet.Seq);
    }

    public XmlValueElement GetSequenceList()
    {
        // Uses a different key from GetSequenceNode but the same Seq set, so the two methods
        // return separate children.
        return GetTypedNode(StringResolver.Decode(-75591657), CharacterSet.Seq);
    }

    public XmlPropertyBag GetCollection()
    {
        return GetListNode(StringResolver.Decode(-75634059));
    }

    public string GetSecondaryText()
    {
        return GetPlainNode(StringResolver.Decode(-75955917)).GetInnerXml();
    }

    public void SetSecondaryText(string value)
    {
        if (value == null) throw new Exception(StringResolver.Decode(-75901179));
        GetPlainNode(StringResolver.Decode(-75955917)).SetInnerXml(value);
    }

    public XmlValueElement GetBagItems()
    {
        return GetTypedNode(StringResolver.Decode(-75940160), CharacterSet.Bag);
    }

    public XmlValueElement GetBagEntries()
    {
        return GetTypedNode(StringResolver.Decode(-75940144), CharacterSet.Bag);
    }

    public XmlPropertyBag GetCollectionItems()
    {
        return GetListNode(StringResolver.Decode(-75940125));
    }

    public string GetTertiaryText()
    {
        return GetPlainNode(StringResolver.Decode(-75731018)).GetInnerXml();
    }

    public void SetTertiaryText(string value)
    {
        if (value == null) throw new Exception(StringResolver.Decode(-75901179));
        GetPlainNode(StringResolver.Decode(-75731018)).SetInnerXml(value);
    }

    public XmlValueElement GetBagFallback()
    {
        return GetTypedNode(StringResolver.Decode(-75591779), CharacterSet.Bag);
    }

    public XmlPropertyBag GetCollectionFallback()
    {
        return GetListNode(StringResolver.Decode(-75592145));
    }

    public XmlValueElement GetBagDefault()
    {
        return GetTypedNode(StringResolver.Decode(-75525295), CharacterSet.Bag);
    }

    protected override void Write()
    {
        base.Write();
        // Runs after base.Write, so on every write this child ends up holding the fixed content.
        GetPlainNode(StringResolver.Decode(-75950637)).SetInnerXml(StringResolver.Decode(-75592928));
    }
}
