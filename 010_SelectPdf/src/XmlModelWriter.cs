/*
 * Builds an XML document from an item list's node tree, tagged structure elements, range and value
 * item, then saves it to the stream given at construction. WriteDocument creates the root and a
 * section for each part that is present. Tree nodes are written recursively, starting from
 * parentless nodes, and each node's children are found by scanning the whole node list. Structure
 * elements go through tag-specific writers for link actions, destinations, fit modes and colours.
 * All element and attribute names come from the string table. Write may be called more than once,
 * and each call saves a fresh document.
 */
using System;
using System.Collections.Generic;
using System.Xml;

internal sealed class XmlModelWriter
{
	/// <summary>
	/// Target stream, supplied by the caller; only XmlLoader.Save writes to it.
	/// </summary>
	private System.IO.Stream output;

	internal XmlModelWriter(System.IO.Stream stream)
	{
		output = stream;
	}
	private static ILogWriter log = LogFactory.GetLogger(typeof(XmlModelWriter));
	/// <summary>
	/// Entry point; the whole document is built in memory before anything is written.
	/// </summary>
	internal void Write(ItemList model)
	{
		this.WriteDocument(model);
	}

	/// <summary>
	/// Writes one tree node as an element with a name attribute, then either its children
	/// (recursively) or its value. A node with children never gets a value element, even if it has
	/// a value.
	/// </summary>
	internal static void WriteItem(Node node, System.Xml.XmlElement parent, System.Xml.XmlDocument document, System.Collections.Generic.IList<Node> allNodes)
	{
		// Recomputed at every level by a full scan, so writing n nodes costs about n² comparisons.
		System.Collections.Generic.IList<Node> children = GetChildren(node, allNodes);
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703349314));
		element.SetAttribute(StringTable.Get(-1703258557), node.GetName());
		if (!EnumerableExtensions.IsEmpty(children))
		{
			foreach (Node child in children)
			{
				WriteItem(child, element, document, allNodes);
			}
		}
		else if (node.GetValue() != null && !string.IsNullOrEmpty(node.GetValue()))
		{
			System.Xml.XmlElement valueElement = document.CreateElement(StringTable.Get(-1703381027));
			valueElement.InnerText = node.GetValue();
			element.AppendChild(valueElement);
		}
		else
		{
			// Leaf nodes with no value still get an element carrying only the name attribute.
			log.Debug(StringTable.Get(-1703348449));
		}

		// Appended after its subtree is complete, so children appear in list order beneath it.
		parent.AppendChild(element);
	}

	private void WriteDocument(ItemList model)
	{
		System.Xml.XmlDocument document = XmlLoader.CreateDocument();
		System.Xml.XmlElement root = document.CreateElement(StringTable.Get(-1703349163));
		document.AppendChild(root);
		// Each section below is independent; an absent or empty part leaves out its section
		// element entirely.
		if (model.GetTree() != null)
		{
			if (model.GetTree().GetNodes() != null && !EnumerableExtensions.IsEmpty(model.GetTree().GetNodes()))
			{
				System.Xml.XmlElement nodesElement = document.CreateElement(StringTable.Get(-1703349848));
				root.AppendChild(nodesElement);
				System.Collections.Generic.IList<Node> nodes = model.GetTree().GetNodes();
				foreach (Node node in nodes)
				{
					// Only roots start the recursion; non-root nodes are reached through
					// GetChildren, so a node whose parent is missing from the list is never
					// written.
					if (node.GetParent() == null)
					{
						WriteItem(node, nodesElement, document, nodes);
					}
				}
			}
		}

		if (model.GetStructure() != null && model.GetStructure().GetElements() != null && !EnumerableExtensions.IsEmpty(model.GetStructure().GetElements()))
		{
			System.Xml.XmlElement elementsElement = document.CreateElement(StringTable.Get(-1703349943));
			root.AppendChild(elementsElement);
			foreach (Element2 element in model.GetStructure().GetElements())
			{
				WriteItem(element, elementsElement, document);
			}
		}

		if (model.GetRange() != null)
		{
			System.Xml.XmlElement rangeElement = document.CreateElement(StringTable.Get(-1703349829));
			// Range start and end become attributes of the range element, and each one is added
			// only when it is non-null.
			WriteItem(model.GetRange(), rangeElement);
			root.AppendChild(rangeElement);
		}

		if (model.GetValueItem() != null)
		{
			System.Xml.XmlElement valueElement = document.CreateElement(StringTable.Get(-1703349837));
			WriteItem(model.GetValueItem(), valueElement);
			root.AppendChild(valueElement);
		}

		XmlLoader.Save(document, output);
	}

	/// <summary>
	/// A range with both ends null still produces an empty range element.
	/// </summary>
	private static void WriteItem(Range range, System.Xml.XmlElement element)
	{
		if (range.GetStart() != null)
		{
			element.SetAttribute(StringTable.Get(-1703349711), range.GetStart());
		}

		if (range.GetEnd() != null)
		{
			element.SetAttribute(StringTable.Get(-1703349822), range.GetEnd());
		}
	}

	private static void WriteItem(ValueItem item, System.Xml.XmlElement element)
	{
		if (item.GetValue() != null)
		{
			element.SetAttribute(StringTable.Get(-1703349644), item.GetValue());
		}
	}

	/// <summary>
	/// Matches children by parent name, not by reference, so all nodes whose parent has a given
	/// name are treated as children of every node with that name that sits higher in the tree.
	/// </summary>
	private static System.Collections.Generic.IList<Node> GetChildren(Node node, System.Collections.Generic.IList<Node> allNodes)
	{
		Node candidate = null;
		System.Collections.Generic.IList<Node> children = new System.Collections.Generic.List<Node>();
		int depth = GetDepth(node);
		foreach (Node item in allNodes)
		{
			candidate = item;
			if (candidate.GetParent() == null)
			{
				continue;
			}

			// Only deeper nodes qualify, so the node itself, its ancestors and same-named siblings
			// are never its children and the recursion in WriteItem ends.
			if (EnumerableExtensions.AreEqual(candidate.GetParent().GetName(), node.GetName()) && GetDepth(candidate) > depth)
			{
				children.Add(candidate);
			}
		}

		return children;
	}

	private static int GetDepth(Node node)
	{
		int depth = 0;
		for (Node ancestor = node.GetParent(); ancestor != null; ancestor = ancestor.GetParent())
		{
			depth++;
		}

		return depth;
	}

	/// <summary>
	/// Writes one structure element whose XML name is its own tag; elements without a tag are
	/// skipped and leave no trace.
	/// </summary>
	private static void WriteItem(Element2 source, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		if (source.GetTag() == null)
		{
			return;
		}

		System.Xml.XmlElement element = document.CreateElement(source.GetTag());
		foreach (Attribute3 attribute in source.GetAttributes())
		{
			// Attribute names come from the data, so they must be valid XML names or
			// CreateElement/SetAttribute will throw.
			element.SetAttribute(attribute.GetName(), attribute.GetValue());
		}

		if (source.GetChild() != null)
		{
			System.Xml.XmlElement childElement = document.CreateElement(StringTable.Get(-1703350135));
			// The child element receives the child's attributes and is then appended inside this
			// element; only its attributes are written, not its tag or content.
			WriteItem(source.GetChild(), childElement, element);
		}

		if (source.GetContent() != null)
		{
			System.Xml.XmlElement contentElement = document.CreateElement(StringTable.Get(-1703350064));
			// Carriage returns become newlines, so "a\r\nb" is written as "a\n\nb".
			contentElement.InnerText = source.GetContent().ToString().Replace('\r', '\n');
			element.AppendChild(contentElement);
		}

		if (source.GetText() != null)
		{
			System.Xml.XmlElement textElement = document.CreateElement(StringTable.Get(-1703349150));
			textElement.InnerText = source.GetText();
			element.AppendChild(textElement);
		}

		// Link-like tag: an action takes precedence over a destination, and if neither exists a
		// warning is logged and only the style (if any) is added.
		if (EnumerableExtensions.AreEqual(StringTable.Get(-1703348384), source.GetTag()))
		{
			if (source.GetAction() != null)
			{
				WriteItem(source.GetAction(), element, document);
			}
			else if (source.GetDestination() != null)
			{
				System.Xml.XmlElement destinationElement = document.CreateElement(StringTable.Get(-1703349135));
				WriteItem(source.GetDestination(), destinationElement, document);
				element.AppendChild(destinationElement);
			}
			else
			{
				log.Warn(StringTable.Get(-1703349242));
			}

			if (source.GetStyle() != null)
			{
				WriteItem(source.GetStyle(), element, document);
			}
		}

		// For this tag the primary and secondary texts become separate child elements, each one
		// only when non-null.
		if (EnumerableExtensions.AreEqual(StringTable.Get(-1703348304), source.GetTag()))
		{
			string primaryText = source.GetPrimaryText();
			if (primaryText != null)
			{
				System.Xml.XmlElement primaryElement = document.CreateElement(StringTable.Get(-1703347256));
				primaryElement.InnerText = primaryText;
				element.AppendChild(primaryElement);
			}

			string secondaryText = source.GetSecondaryText();
			if (secondaryText != null)
			{
				System.Xml.XmlElement secondaryElement = document.CreateElement(StringTable.Get(-1703347248));
				secondaryElement.InnerText = secondaryText;
				element.AppendChild(secondaryElement);
			}
		}

		// Appended last, so every child added above is already in place.
		parent.AppendChild(element);
	}

	/// <summary>
	/// Each colour component is formatted with GeometryTextCodec; the optional component array goes
	/// into one attribute, and the name becomes the element's text.
	/// </summary>
	private static void WriteItem(Color color, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347227));
		element.SetAttribute(StringTable.Get(-1703347320), GeometryTextCodec.FormatFloat(color.GetRed()));
		element.SetAttribute(StringTable.Get(-1703347300), GeometryTextCodec.FormatFloat(color.GetGreen()));
		element.SetAttribute(StringTable.Get(-1703347296), GeometryTextCodec.FormatFloat(color.GetBlue()));
		if (color.GetComponents() != null)
		{
			element.SetAttribute(StringTable.Get(-1703347268), DataHelper.ArrayToString(color.GetComponents()));
		}

		if (color.GetName() != null)
		{
			element.InnerText = color.GetName();
		}

		parent.AppendChild(element);
	}

	/// <summary>
	/// Zoom destination: settings plus all four margins, written in the order right, top, bottom,
	/// left.
	/// </summary>
	private static void WriteItem(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347390));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		element.SetAttribute(StringTable.Get(-1703347371), GeometryTextCodec.FormatFloat(margins.GetRightMargin()));
		element.SetAttribute(StringTable.Get(-1703347358), GeometryTextCodec.FormatFloat(margins.GetTopMargin()));
		element.SetAttribute(StringTable.Get(-1703347331), GeometryTextCodec.FormatFloat(margins.GetBottomMargin()));
		element.SetAttribute(StringTable.Get(-1703347447), GeometryTextCodec.FormatFloat(margins.GetLeftMargin()));
		parent.AppendChild(element);
	}

	/// <summary>
	/// The fit writers below each emit the settings and only the margins their mode uses: none for
	/// Fit and FitBox, left for the vertical forms, right for the horizontal forms, and all four
	/// for FitRectangle.
	/// </summary>
	private static void WriteFit(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347449));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		parent.AppendChild(element);
	}

	private static void WriteFitBox(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347427));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		parent.AppendChild(element);
	}

	private static void WriteFitVertical(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347414));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		element.SetAttribute(StringTable.Get(-1703347447), GeometryTextCodec.FormatFloat(margins.GetLeftMargin()));
		parent.AppendChild(element);
	}

	private static void WriteFitHorizontal(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347418));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		element.SetAttribute(StringTable.Get(-1703347371), GeometryTextCodec.FormatFloat(margins.GetRightMargin()));
		parent.AppendChild(element);
	}

	private static void WriteFitBoxVertical(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347406));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		element.SetAttribute(StringTable.Get(-1703347447), GeometryTextCodec.FormatFloat(margins.GetLeftMargin()));
		parent.AppendChild(element);
	}

	private static void WriteFitRectangle(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347505));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		element.SetAttribute(StringTable.Get(-1703347371), GeometryTextCodec.FormatFloat(margins.GetRightMargin()));
		element.SetAttribute(StringTable.Get(-1703347358), GeometryTextCodec.FormatFloat(margins.GetTopMargin()));
		element.SetAttribute(StringTable.Get(-1703347331), GeometryTextCodec.FormatFloat(margins.GetBottomMargin()));
		element.SetAttribute(StringTable.Get(-1703347447), GeometryTextCodec.FormatFloat(margins.GetLeftMargin()));
		parent.AppendChild(element);
	}

	private static void WriteFitBoxHorizontal(MarginBuilder margins, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347516));
		element.SetAttribute(StringTable.Get(-1703347368), margins.GetSettings().ToString());
		element.SetAttribute(StringTable.Get(-1703347371), GeometryTextCodec.FormatFloat(margins.GetRightMargin()));
		parent.AppendChild(element);
	}

	/// <summary>
	/// The first non-null form in this chain wins: a named destination, then zoom, then the fit
	/// variants in the order checked. If none is set, an empty destination element is still
	/// appended.
	/// </summary>
	private static void WriteItem(AccessorBlock destination, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347503));
		if (destination.GetName() != null)
		{
			System.Xml.XmlElement nameElement = document.CreateElement(StringTable.Get(-1703347474));
			// Uses the same attribute name as tree nodes' name attribute.
			nameElement.SetAttribute(StringTable.Get(-1703258557), destination.GetName());
			element.AppendChild(nameElement);
		}
		else if (destination.GetZoom() != null)
		{
			WriteItem(destination.GetZoom(), element, document);
		}
		else if (destination.GetFit() != null)
		{
			WriteFit(destination.GetFit(), element, document);
		}
		else if (destination.GetFitBox() != null)
		{
			WriteFitBox(destination.GetFitBox(), element, document);
		}
		else if (destination.GetFitVertical() != null)
		{
			WriteFitVertical(destination.GetFitVertical(), element, document);
		}
		else if (destination.GetFitHorizontal() != null)
		{
			WriteFitHorizontal(destination.GetFitHorizontal(), element, document);
		}
		else if (destination.GetFitBoxVertical() != null)
		{
			WriteFitBoxVertical(destination.GetFitBoxVertical(), element, document);
		}
		else if (destination.GetFitRectangle() != null)
		{
			WriteFitRectangle(destination.GetFitRectangle(), element, document);
		}
		else if (destination.GetFitBoxHorizontal() != null)
		{
			WriteFitBoxHorizontal(destination.GetFitBoxHorizontal(), element, document);
		}

		parent.AppendChild(element);
	}

	/// <summary>
	/// A URI takes precedence over every typed action. Otherwise the action type selects GoTo,
	/// GoToRemote, Named or Launch, and any other type leaves an empty action element.
	/// </summary>
	private static void WriteItem(Annotation action, System.Xml.XmlElement parent, System.Xml.XmlDocument document)
	{
		System.Xml.XmlElement element = document.CreateElement(StringTable.Get(-1703347462));
		if (action.GetUri() != null)
		{
			System.Xml.XmlElement uriElement = document.CreateElement(StringTable.Get(-1703347467));
			uriElement.SetAttribute(StringTable.Get(-1703347581), action.GetUri().GetValue());
			// The map flag picks which of two string-table values is written in the same
			// attribute.
			if (action.IsMap())
			{
				uriElement.SetAttribute(StringTable.Get(-1703347560), StringTable.Get(-1703252548));
			}
			else
			{
				uriElement.SetAttribute(StringTable.Get(-1703347560), StringTable.Get(-1703347564));
			}

			element.AppendChild(uriElement);
		}
		else
		{
			if (AttributeKey.GoTo.Equals(action.GetActionType()))
			{
				System.Xml.XmlElement goToElement = document.CreateElement(StringTable.Get(-1703347552));
				// GoTo writes its destination without a null check; a GoTo action is expected to
				// carry a destination.
				WriteItem(action.GetDestination(), goToElement, document);
				element.AppendChild(goToElement);
			}
			else if (AttributeKey.GoToRemote.Equals(action.GetActionType()))
			{
				System.Xml.XmlElement remoteElement = document.CreateElement(StringTable.Get(-1703347523));
				// A remote destination is preferred over a file name, and with neither the remote
				// element stays empty after a warning.
				if (action.GetDestination() != null)
				{
					WriteItem(action.GetDestination(), remoteElement, document);
				}
				else if (action.GetFileName() != null)
				{
					System.Xml.XmlElement fileElement = document.CreateElement(StringTable.Get(-1703347639));
					fileElement.SetAttribute(StringTable.Get(-1703347642), action.GetFileName());
					remoteElement.AppendChild(fileElement);
				}
				else
				{
					log.Warn(StringTable.Get(-1703347605));
				}

				element.AppendChild(remoteElement);
			}
			else if (AttributeKey.Named.Equals(action.GetActionType()))
			{
				System.Xml.XmlElement namedElement = document.CreateElement(StringTable.Get(-1703347474));
				namedElement.SetAttribute(StringTable.Get(-1703347581), action.GetNamedAction().GetName());
				element.AppendChild(namedElement);
			}
			else if (AttributeKey.Launch.Equals(action.GetActionType()))
			{
				System.Xml.XmlElement launchElement = document.CreateElement(StringTable.Get(-1703347710));
				if (action.GetFileName() != null)
				{
					System.Xml.XmlElement fileElement = document.CreateElement(StringTable.Get(-1703347639));
					fileElement.SetAttribute(StringTable.Get(-1703347642), action.GetFileName());
					launchElement.AppendChild(fileElement);
				}
				else
				{
					log.Warn(StringTable.Get(-1703347683));
				}

				// The new-window attribute is only added when set; its absence means false.
				if (action.IsNewWindow())
				{
					launchElement.SetAttribute(StringTable.Get(-1703347649), StringTable.Get(-1703252548));
				}

				element.AppendChild(launchElement);
			}
		}

		parent.AppendChild(element);
	}

	/// <summary>
	/// Copies the source's attributes onto an element the caller has already created, then appends
	/// it to parent.
	/// </summary>
	private static void WriteItem(Element2 source, System.Xml.XmlElement element, System.Xml.XmlElement parent)
	{
		foreach (Attribute3 attribute in source.GetAttributes())
		{
			element.SetAttribute(attribute.GetName(), attribute.GetValue());
		}

		parent.AppendChild(element);
	}
}
