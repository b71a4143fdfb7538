/*
 * Wraps an XML element that holds an RDF container (Bag, Seq or Alt) and counts its rdf:li items.
 * BuildContent appends a container element to the wrapped element when Definition is not None. The
 * select methods find that container again through the definition's namespace manager.
 */
using System;
using System.Xml;

public abstract class ReportElement : XmlElementWrapper2
{
        protected abstract ArrayKind Definition { get; }

        public int CountNodes()
        {
                return CountItems();
        }

        protected XmlElement SelectElement()
        {
                // Searches the wrapped element and all its descendants, so the container may be
                // nested; when none is found, an ArgumentNullException is thrown.
                string arg = "descendant-or-self::rdf:" + GetContainerKind();
                XmlNode xmlNode = GetElement().SelectSingleNode(arg, GetDefinition().GetNamespaceManager());
                if (xmlNode == null)
                {
                        throw new ArgumentNullException("cardinalContainerElement");
                }
                return xmlNode as XmlElement;
        }

        protected override void BuildContent()
        {
                if (Definition != ArrayKind.None)
                {
                        base.BuildContent();
                        string arg = Definition.ToString();
                        // The container name comes from Definition, since the element has no
                        // container markup yet.
                        XmlElement container = GetDefinition().CreateElement("rdf", arg, "http://www.w3.org/1999/02/22-rdf-syntax-ns#");
                        GetElement().AppendChild(container);
                }
        }

        protected XmlNodeList SelectNodes2()
        {
                string xpath = "rdf:li";
                // Matches only rdf:li children directly under the container.
                return SelectElement().SelectNodes(xpath, GetDefinition().GetNamespaceManager());
        }

        private string GetContainerKind()
        {
                string result = ArrayKind.Bag.ToString();
                // Detection is a plain text search of the inner XML; Seq wins over Alt, and Bag is
                // the default when neither appears.
                if (GetElement().InnerXml.Contains("<rdf:Seq"))
                {
                        result = ArrayKind.Seq.ToString();
                }
                else if (GetElement().InnerXml.Contains("<rdf:Alt"))
                {
                        result = ArrayKind.Alt.ToString();
                }
                return result;
        }

        private int CountItems()
        {
                return SelectNodes2().Count;
        }
}
