/// <summary>
/// Finds or creates the element that a bracketed path names under an XML tree, appending any
/// missing elements and marking each new one with a fixed attribute. EnsurePath walks the path one
/// segment at a time and then records the result in the collections the constructor sets up:
/// pathsByKey through gke, nodesByKey and orderedKeys. IsGroupNode reads the same marker attribute
/// back.
/// </summary>
internal sealed class XmlPathWriter : XmlPathBase
{
    public XmlPathWriter(System.Xml.Linq.XNode root)
    {
        this.orderedKeys = new System.Collections.Generic.List<string>();
        this.nodesByKey = new System.Collections.Generic.Dictionary<string, System.Xml.Linq.XNode>();
        this.pathStack = new System.Collections.Generic.Stack<string>();
        this.depth = 0;
        this.pathsByKey = new System.Collections.Generic.Dictionary<string, CachedValue>();
        zad(root);
    }
    public System.Xml.Linq.XNode EnsurePath(System.Xml.Linq.XNode parent, string pageNode)
    {
        System.Collections.Generic.Stack<string> pag = XmlPathBase.gkj(pageNode);
        System.Xml.Linq.XNode curNode;
        curNode = null;
        // The walk starts at the first child element of parent, not at parent itself, and skips
        // any text or other non-element nodes before that child.
        parent = ((System.Xml.Linq.XElement)parent).FirstNode;
        while (parent != null && !(parent is System.Xml.Linq.XElement))
        {
            parent = parent.NextNode;
        }
        for (int i = 0; i < pag.Count; i++)
        {
            // ElementAt enumerates the Stack in pop order, so the segment on top is handled first.
            string page = System.Linq.Enumerable.ElementAt(pag, i);
            int pageNumber;
            pageNumber = page.LastIndexOf('[');
            string key = EnumerableExtensions.abze(page, 0, pageNumber);
            // Each segment reads as key[index]. The text before the last '[' is the key, and the
            // text after it, without the final character, is the zero-based index. A non-numeric
            // index makes Convert.ToInt32 throw.
            pageNumber = System.Convert.ToInt32(EnumerableExtensions.abze(page, pageNumber + 1, page.Length - 1));
            int num = -1;
            curNode = ((System.Xml.Linq.XElement)parent).FirstNode;
            while (curNode != null)
            {
                if (curNode is System.Xml.Linq.XElement && XmlPathBase.gke(((System.Xml.Linq.XElement)curNode).Name.LocalName).Equals(key))
                {
                    num++;
                    if (num == pageNumber)
                    {
                        break;
                    }
                }
                curNode = curNode.NextNode;
            }
            // Siblings are appended until the index exists. For a[2] with one matching child, num
            // is 0 after the scan, so two new a elements are added and the last one becomes
            // curNode.
            while (num < pageNumber)
            {
                curNode = new System.Xml.Linq.XElement(key);
                ((System.Xml.Linq.XElement)parent).Add(curNode);
                ((System.Xml.Linq.XElement)curNode).SetAttributeValue(System.Xml.Linq.XNamespace.Get(StringTable.qdu(-1703359447)) + StringTable.qdu(-1703349285), StringTable.qdu(-1703349445));
                num++;
            }
            parent = curNode;
        }
        XmlPathBase.gke(pathsByKey, pag, pageNode);
        // A repeated path overwrites its nodesByKey entry but is appended to orderedKeys again.
        nodesByKey[pageNode] = curNode;
        orderedKeys.Add(pageNode);
        return curNode;
    }
    private static bool IsGroupNode(System.Xml.Linq.XNode node)
    {
        System.Xml.Linq.XAttribute attr = ((System.Xml.Linq.XElement)node).Attribute(System.Xml.Linq.XNamespace.Get(StringTable.qdu(-1703359447)) + StringTable.qdu(-1703349285));
        if (attr != null)
        {
            string value = attr.Value;
            // This is the value EnsurePath writes on the elements it creates, so they always count
            // as group nodes. The other recognized value forces false, and any other value falls
            // through to the child-element test.
            if (StringTable.qdu(-1703349445).Equals(value))
            {
                return true;
            }
            if (StringTable.qdu(-1703349557).Equals(value))
            {
                return false;
            }
        }
        if (System.Linq.Enumerable.Any(((System.Xml.Linq.XElement)node).Nodes()))
        {
            for (System.Xml.Linq.XNode item = ((System.Xml.Linq.XElement)node).FirstNode; item != null; item = item.NextNode)
            {
                if (item is System.Xml.Linq.XElement)
                {
                    return true;
                }
            }
        }
        return false;
    }
}
