/*
 * Turns a document into an ItemList of structured items, either by walking a live Context or by
 * parsing an XML description of the same shape. ReadLayout turns form-field keys into an outline
 * of nodes and adds the two page-size values and the file path. It then calls ReadPages, which
 * builds one Group of sections from every object on every page. BuildSection picks Write methods
 * by the object's runtime type to attach attributes, text and nested sections. ReadXmlDocument
 * copies the root attributes, then sends each top-level element through ReadElement to readers
 * that build the same item types. Both paths share only the static logger and the StringTable
 * strings.
 */
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

internal sealed class SchemaReader
{
	/// <summary>
	/// One logger shared by every instance; the XML readers use it to report elements or attributes
	/// they skip, and then carry on without throwing.
	/// </summary>
	private static ILogWriter logger = LogFactory.pee(typeof(SchemaReader));
	/// <summary>
	/// Fills the result in a fixed order: outline, page settings, job info (the given file path),
	/// then the Group of page sections. Code that reads the list by position depends on this order.
	/// </summary>
	public ItemList ReadLayout(Context @document, string @filepath)
	{
		IList<string> list;
		ElementWrapper2 keywords;
		ItemList json;
		Section2 outline;
		Range pageSettings;
		ValueItem jobInfo;
		// Form-field keys become outline nodes. When there are no fields, or the wrapper is null,
		// the outline stays empty but is still added, so the item order never changes.
		keywords = ElementWrapper2.Create(@document, false);
		json = new ItemList();
		outline = new Section2();
		if (keywords != null)
		{
			if (keywords.GetItems() != null && !EnumerableExtensions.abzl<KeyValuePair<string, InternalFormField>>(keywords.GetItems()))
			{
				foreach (string str in keywords.GetItems().Keys)
				{
					// Splits each field key on the same separator that ReadOutlineNode later uses
					// to join XML outline names, so both paths build names in the same form.
					Tokenizer tokenizer = new Tokenizer(str, StringTable.qdu(-1703252805));
					list = new List<string>();
					while (tokenizer.acph())
					{
						list.Add(tokenizer.acpi());
					}
					// The last token names the node. For example, a key that splits into A, B, C
					// gives a node named C.
					string name = list[list.Count - 1];
					Node current = new Node(name, keywords.unr(str).xzu(), false);
					// Only keys with two or more tokens get a parent. The parent is a fresh Node
					// carrying just the second-to-last token, B in the example above, not a node
					// already in the outline. A one-token key gets no parent.
					if (list.Count > 1)
					{
						Node parent = new Node();
						parent.ote(list[list.Count - 2]);
						current.ote(parent);
					}
					// Nodes are added in the order the keys come out of the dictionary returned by
					// GetItems.
					outline.fhx(current);
				}
			}
		}
		json.niv(outline);
		// Both page values are turned into hex strings by GeometryTextCodec.ToHexString, so the
		// Range holds text in the same form as the width and height attributes ReadPageSettings
		// reads from XML.
		pageSettings = new Range().abrg(GeometryTextCodec.ToHexString(@document.hvt().lru())).abrh(GeometryTextCodec.ToHexString(@document.hvu().lru()));
		json.niv(pageSettings);
		jobInfo = new ValueItem(@filepath);
		json.niv(jobInfo);
		// Must run last, so that the sections Group ends up as the final item.
		ReadPages(@document, json);
		return json;
	}
	/// <summary>
	/// Root attributes go in first as a single list item, then one item per recognised top-level
	/// element, in document order.
	/// </summary>
	public ItemList ReadXmlDocument(Stream @input_stream)
	{
		ItemList jsonObject = new ItemList();
		// Any parse error from XmlLoader propagates to the caller, and nothing partial is
		// returned.
		XmlElement @root = XmlLoader.jgf(@input_stream).DocumentElement;
		// Every root attribute is copied as a name and value pair, with no filtering, so namespace
		// declarations come through as well.
		IList<Attribute3> list = this.ReadRootAttributes(@root);
		jsonObject.niv(list);
		XmlNodeList @nodeList = @root.ChildNodes;
		this.ReadElements(@nodeList, jsonObject);
		return jsonObject;
	}
	/// <summary>
	/// Adds one ValueItem from the named attribute when it is present. If that attribute is missing
	/// it logs and adds nothing, and if the node has no attribute map at all it adds nothing and
	/// logs nothing.
	/// </summary>
	private void ReadJobInfo(XmlNode @node, ItemList @head)
	{
		if (@node.Attributes != null)
		{
			XmlNode node1 = @node.Attributes.GetNamedItem(StringTable.qdu(-1703349644));
			if (node1 != null)
			{
				head.niv(new ValueItem(node1.Value));
				return;
			}
			logger.hgj(StringTable.qdu(-1703349759));
		}
	}
	/// <summary>
	/// Width and height are each optional. Whichever is present is set, and the Range is added even
	/// when neither is. Only a missing attribute map skips the Range, and that case is logged.
	/// </summary>
	private void ReadPageSettings(XmlNode @node, ItemList @head)
	{
		Range pageSettings = new Range();
		if (@node.Attributes != null)
		{
			XmlNode widthNode = @node.Attributes.GetNamedItem(StringTable.qdu(-1703349711));
			if (widthNode != null)
			{
				pageSettings.abrg(widthNode.Value);
			}
			XmlNode heightNode = @node.Attributes.GetNamedItem(StringTable.qdu(-1703349822));
			if (heightNode != null)
			{
				pageSettings.abrh(heightNode.Value);
			}
			head.niv(pageSettings);
			return;
		}
		logger.hgj(StringTable.qdu(-1703349805));
	}
	/// <summary>
	/// Checks are not chained with else, so the element is tested against all four tag names.
	/// Elements matching none of them are ignored without a log entry.
	/// </summary>
	private void ReadElement(XmlNode @node, ItemList @head)
	{
		if (EnumerableExtensions.abze(StringTable.qdu(-1703349848), @node.Name))
		{
			Section2 outline = new Section2();
			this.ReadOutline(@node, outline);
			@head.niv(outline);
		}
		if (EnumerableExtensions.abze(StringTable.qdu(-1703349829), @node.Name))
		{
			this.ReadJobInfo(@node, @head);
		}
		if (EnumerableExtensions.abze(StringTable.qdu(-1703349837), @node.Name))
		{
			this.ReadPageSettings(@node, @head);
		}
		if (EnumerableExtensions.abze(StringTable.qdu(-1703349943), @node.Name))
		{
			Group json = new Group();
			this.ReadGroup(@node, json);
			@head.niv(json);
		}
	}
	/// <summary>
	/// Only element nodes are passed on, so text, comments and whitespace between top-level
	/// elements are skipped.
	/// </summary>
	private void ReadElements(XmlNodeList @node_list, ItemList @head)
	{
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode item = @node_list.Item(i);
			if (item.NodeType == XmlNodeType.Element)
			{
				this.ReadElement(item, @head);
			}
		}
	}
	/// <summary>
	/// Every name accepted here is also accepted by IsKnownTag, so for group children this list is
	/// what decides whether a child is read.
	/// </summary>
	private static bool IsSectionTag(string @tag_name)
	{
		if (EnumerableExtensions.abze(StringTable.qdu(-1703349948), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349935), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349919), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349903), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703350015), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349998), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349971), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349960), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703350071), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703350053), @tag_name))
		{
			return true;
		}
		return false;
	}
	/// <summary>
	/// A child is read only when it passes both IsKnownTag and IsSectionTag. Known tags that are
	/// not section tags are dropped without logging.
	/// </summary>
	private void ReadGroup(XmlNode @node, Group @contents)
	{
		XmlNodeList @node_list = @node.ChildNodes;
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode tmp_node = @node_list.Item(i);
			if (tmp_node.NodeType == XmlNodeType.Element)
			{
				if (this.IsKnownTag(tmp_node.Name))
				{
					if (IsSectionTag(tmp_node.Name))
					{
						this.ReadSection(tmp_node, @contents);
					}
				}
			}
		}
	}
	/// <summary>
	/// The section takes the XML tag name as its own. All attributes are applied before the
	/// children, and the section is added to the group only inside the attribute-map check.
	/// </summary>
	private void ReadSection(XmlNode @node, Group @contents)
	{
		Element2 section = new Element2();
		section.ona(@node.Name);
		if (@node.Attributes != null)
		{
			XmlNamedNodeMap nd_map = @node.Attributes;
			for (int i = 0; i < nd_map.Count; i++)
			{
				this.ReadAttribute(section, nd_map.Item(i));
			}
			this.ReadSectionChildren(section, @node);
			@contents.grc(section);
		}
	}
	/// <summary>
	/// Four child tags are handled: primary text, secondary text, subsection and raw text. Any
	/// other child element is ignored. The checks are independent ifs, so order among siblings is
	/// kept as the ChildNodes order.
	/// </summary>
	private void ReadSectionChildren(Element2 @section, XmlNode @node)
	{
		XmlNodeList @node_list = @node.ChildNodes;
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode tmp_node = @node_list.Item(i);
			if (tmp_node.NodeType == XmlNodeType.Element)
			{
				if (EnumerableExtensions.abze(StringTable.qdu(-1703350064), tmp_node.Name))
				{
					this.ReadPrimaryText(tmp_node, @section);
				}
				if (EnumerableExtensions.abze(StringTable.qdu(-1703350047), tmp_node.Name))
				{
					this.ReadSecondaryText(tmp_node, @section);
				}
				if (EnumerableExtensions.abze(StringTable.qdu(-1703350135), tmp_node.Name))
				{
					this.ReadSubsection(tmp_node, @section);
				}
				if (EnumerableExtensions.abze(StringTable.qdu(-1703350139), tmp_node.Name))
				{
					this.ReadRawText(tmp_node, @section);
				}
			}
		}
	}
	/// <summary>
	/// Only the subsection's attributes are read. Its child nodes are not visited.
	/// </summary>
	private void ReadSubsection(XmlNode @node, Element2 @section)
	{
		Element2 subsection = new Element2();
		XmlNamedNodeMap nd_map = @node.Attributes;
		for (int j = 0; j < nd_map.Count; j++)
		{
			this.ReadAttribute(subsection, nd_map.Item(j));
		}
		@section.ona(subsection);
	}
	/// <summary>
	/// Each text child becomes a separate TextValue, so text split by a comment yields two values.
	/// </summary>
	private void ReadPrimaryText(XmlNode @node, Element2 @subsection)
	{
		XmlNodeList @node_list = @node.ChildNodes;
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode tmp_node = @node_list.Item(i);
			// Only XmlNodeType.Text counts, so CDATA sections and whitespace nodes inside the
			// element are not read.
			if (tmp_node.NodeType == XmlNodeType.Text)
			{
				@subsection.ona(new TextValue(tmp_node.Value));
			}
		}
	}
	/// <summary>
	/// Same walk as ReadPrimaryText, but each value goes through ong instead of ona.
	/// </summary>
	private void ReadSecondaryText(XmlNode @node, Element2 @subsection)
	{
		XmlNodeList @node_list = @node.ChildNodes;
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode tmp_node = @node_list.Item(i);
			if (tmp_node.NodeType == XmlNodeType.Text)
			{
				@subsection.ong(new TextValue(tmp_node.Value));
			}
		}
	}
	/// <summary>
	/// Raw text is passed on as a plain string through onm, not wrapped in a TextValue.
	/// </summary>
	private void ReadRawText(XmlNode @node, Element2 @subsection)
	{
		XmlNodeList @node_list = @node.ChildNodes;
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode tmp_node = @node_list.Item(i);
			if (tmp_node.NodeType == XmlNodeType.Text)
			{
				@subsection.onm(tmp_node.Value);
			}
		}
	}
	/// <summary>
	/// Sorts one XML attribute into three cases: the integer attribute, a fixed list of string
	/// attributes, or an unknown name that is logged and dropped. A null node is ignored.
	/// </summary>
	private void ReadAttribute(Element2 @section, XmlNode @node)
	{
		if (@node != null)
		{
			string @name = @node.Name;
			// This one attribute is parsed with the invariant culture, so "12" becomes 12 on any
			// machine. Convert.ToInt32 throws FormatException on non-numeric text and
			// OverflowException outside the Int32 range.
			if (@name == StringTable.qdu(-1703349511))
			{
				@section.ona(System.Convert.ToInt32(@node.Value, CultureInfo.InvariantCulture));
				return;
			}
			// Accepted names are kept with their raw string value. Many of these names are the
			// same StringTable keys the Write methods emit when reading a live document.
			if (@name == StringTable.qdu(-1703350122) || @name == StringTable.qdu(-1703258557) || @name == StringTable.qdu(-1703350109) || @name == StringTable.qdu(-1703350088) || @name == StringTable.qdu(-1703350091) || @name == StringTable.qdu(-1703350206) || @name == StringTable.qdu(-1703350178) || @name == StringTable.qdu(-1703350166) || @name == StringTable.qdu(-1703350170) || @name == StringTable.qdu(-1703350265) || @name == StringTable.qdu(-1703350255) || @name == StringTable.qdu(-1703350222) || @name == StringTable.qdu(-1703348286) || @name == StringTable.qdu(-1703348270) || @name == StringTable.qdu(-1703348243) || @name == StringTable.qdu(-1703350158) || @name == StringTable.qdu(-1703350237))
			{
				@section.ona(new Attribute3(@name, @node.Value));
				return;
			}
			logger.hgk(StringTable.qdu(-1703348232));
		}
	}
	/// <summary>
	/// Covers the ten section tags plus further tags that ReadGroup accepts but does not turn into
	/// sections.
	/// </summary>
	private bool IsKnownTag(string @tag_name)
	{
		if (EnumerableExtensions.abze(StringTable.qdu(-1703349948), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349935), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349919), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349903), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703350015), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703350053), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349998), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349971), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348334), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703350071), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703349960), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348306), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348294), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348304), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348415), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348396), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348384), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348355), @tag_name) || EnumerableExtensions.abze(StringTable.qdu(-1703348472), @tag_name))
		{
			return true;
		}
		return false;
	}
	/// <summary>
	/// Only matching entry children start an outline branch. Each one gets a fresh Node with no
	/// parent, which makes it a root.
	/// </summary>
	private void ReadOutline(XmlNode @node, Section2 @outline)
	{
		XmlNodeList @node_list = @node.ChildNodes;
		for (int i = 0; i < @node_list.Count; i++)
		{
			XmlNode tmp_node = @node_list.Item(i);
			if (tmp_node.NodeType == XmlNodeType.Element)
			{
				if (EnumerableExtensions.abze(StringTable.qdu(-1703349314), tmp_node.Name))
				{
					Node parent = new Node();
					this.ReadOutlineEntry(parent, tmp_node, @outline);
				}
			}
		}
	}
	/// <summary>
	/// Handles one child of an outline entry. A title-like child sets text on the parent through
	/// otf, and a nested entry becomes a child Node.
	/// </summary>
	private void ReadOutlineNode(XmlNode @node, Node @parent, Section2 @outline)
	{
		// Uses the first child node's InnerText, which includes the text of all nested
		// descendants. An empty element has no first child and is logged instead.
		if (EnumerableExtensions.abze(StringTable.qdu(-1703381027), @node.Name))
		{
			XmlNode child_node = @node.FirstChild;
			if (child_node != null)
			{
				@parent.otf(child_node.InnerText);
			}
			else
			{
				logger.hgj(StringTable.qdu(-1703348449));
			}
		}
		else if (EnumerableExtensions.abze(StringTable.qdu(-1703349314), @node.Name))
		{
			Node entry = new Node();
			entry.ote(@parent);
			// Builds the child's path-like string from the parent's ote() value, the same
			// separator used in ReadLayout, and the child's first attribute value. For example, a
			// parent value A and a first attribute B give A, separator, B.
			if (@node.Attributes != null && @node.Attributes.Count > 0)
			{
				entry.ote(@parent.ote() + StringTable.qdu(-1703252805) + @node.Attributes.Item(0).Value);
			}
			if (@node.ChildNodes != null)
			{
				this.ReadOutlineEntry(entry, @node, @outline);
			}
		}
	}
	/// <summary>
	/// Within one call, descendants reached through ReadOutlineNode are added to the outline before
	/// this item itself is added at the end.
	/// </summary>
	private void ReadOutlineEntry(Node @outlineItem, XmlNode @node, Section2 @outline)
	{
		// An entry without attributes is logged but still walked and added, with whatever ote()
		// value it already has.
		if (@node.Attributes.Count.Equals(0))
		{
			logger.hgj(StringTable.qdu(-1703348443));
		}
		else if (@outlineItem.ote() == null)
		{
			@outlineItem.ote(@node.Attributes.Item(0).Value);
		}
		XmlNodeList @child_nodes = @node.ChildNodes;
		for (int i = 0; i < @child_nodes.Count; i++)
		{
			XmlNode child_node = @child_nodes.Item(i);
			if (child_node.NodeType == XmlNodeType.Element)
			{
				this.ReadOutlineNode(child_node, @outlineItem, @outline);
			}
		}
		@outline.fhx(@outlineItem);
	}
	/// <summary>
	/// Keeps attribute order and allows any names, unlike ReadAttribute, which filters by name.
	/// </summary>
	private IList<Attribute3> ReadRootAttributes(XmlElement @topNode)
	{
		XmlNamedNodeMap properties = @topNode.Attributes;
		int num = properties.Count;
		IList<Attribute3> list2 = new List<Attribute3>();
		for (int j = 0; j < num; j++)
		{
			XmlNode item = properties.Item(j);
			list2.Add(new Attribute3(item.Name, item.Value));
		}
		return list2;
	}
	/// <summary>
	/// Places one object of the type routed here by ReadPages. With a tin() value, it is grouped
	/// under a keyed section; without one, it gets its own section.
	/// </summary>
	private static void AddCastCall(ElementScope @pdf_object, Group @sections, int @pageIndex)
	{
		// The grouping key comes from the object's tio() chain, not from its own lqq() key.
		if (((CastCall)@pdf_object).tin() != null)
		{
			OrderedEntry key = ((CastCall)@pdf_object).tio().lqq().adqh();
			bool found = false;
			// There is no break, so every section whose onn() equals the key gets the flag and its
			// own new built section, not just the first match.
			foreach (Element2 section in @sections.grc())
			{
				if (key.Equals(section.onn()))
				{
					found = true;
					section.ona(true);
					section.ona(BuildSection(@pdf_object, @pageIndex));
				}
			}
			// With no match, a new keyed section is created holding the page index, the flag and
			// the built section, so later objects with the same key join it.
			if (!found)
			{
				Element2 newSection = new Element2();
				newSection.ona(key);
				newSection.ona(@pageIndex);
				newSection.ona(true);
				newSection.ona(BuildSection(@pdf_object, @pageIndex));
				@sections.grc(newSection);
			}
		}
		else
		{
			@sections.grc(BuildSection(@pdf_object, @pageIndex));
		}
	}
	/// <summary>
	/// Objects whose key matches an existing section go to MergeElement instead of getting a new
	/// section. Every matching section is visited.
	/// </summary>
	private static void AddElement(ElementScope @pdf_object, Group @sections, int @pageIndex)
	{
		bool found = false;
		foreach (Element2 section in @sections.grc())
		{
			if (@pdf_object.lqq().adqh().Equals(section.onn()))
			{
				found = true;
				MergeElement(section, @pdf_object, @pageIndex);
			}
		}
		// Only unmatched objects get a new section from BuildSection.
		if (!found)
		{
			@sections.grc(BuildSection(@pdf_object, @pageIndex));
		}
	}
	/// <summary>
	/// Collects the objects of all pages into one Group and adds it to the head, even when the page
	/// count is zero.
	/// </summary>
	private static void ReadPages(Context @document, ItemList @head)
	{
		Group sections = new Group();
		int pageCount = @document.hvq();
		// Pages are numbered from 1 through pageCount inclusive, and that 1-based number is what
		// every built section records.
		for (int pageIndex = 1; pageIndex <= pageCount; pageIndex++)
		{
			foreach (ElementScope @object in @document.hvm(pageIndex).pqq())
			{
				// The comparison uses reference identity against AttributeKey.afes, so only that
				// exact key instance takes the AddCastCall path.
				if (ReferenceEquals(@object.fuj(), AttributeKey.afes))
				{
					AddCastCall(@object, sections, pageIndex);
				}
				else
				{
					AddElement(@object, sections, pageIndex);
				}
			}
		}
		@head.niv(sections);
	}
	private static void MergeElement(Element2 section, ElementScope pdf_object, int pageIndex)
	{
	}
	/// <summary>
	/// Writes attributes shared by every supported object type: the lower-cased type name, an
	/// optional hex colour, and several name and value pairs. These names are among those
	/// ReadAttribute accepts.
	/// </summary>
	private static void WriteCommonProperties(Element2 @note, ElementScope @pdf_object)
	{
		// ToLowerInvariant gives the same result on every machine culture.
		@note.ona(@pdf_object.fuj().afpk().ToLowerInvariant());
		if (@pdf_object.fux() != null)
		{
			@note.ona(new Attribute3(StringTable.qdu(-1703350206), GeometryTextCodec.FormatHexRgb(@pdf_object.fux().wlf())));
		}
		@note.ona(StringTable.qdu(-1703350122), @pdf_object.fup());
		string fontName = GeometryTextCodec.FormatFlags(@pdf_object);
		if (fontName != null)
		{
			@note.ona(new Attribute3(StringTable.qdu(-1703350178), fontName));
		}
		@note.ona(StringTable.qdu(-1703258557), @pdf_object.fun());
		@note.ona(StringTable.qdu(-1703350109), @pdf_object.fva().wle());
		@note.ona(StringTable.qdu(-1703350166), @pdf_object.fuz());
	}
	/// <summary>
	/// Adds key, label and title under three fixed attribute names. It is called only for objects
	/// that are also ElementBuilder.
	/// </summary>
	private static void WriteElementProperties(Element2 @page_head, ElementBuilder @page)
	{
		@page_head.ona(StringTable.qdu(-1703350158), @page.GetKey());
		@page_head.ona(StringTable.qdu(-1703350265), @page.GetLabel());
		@page_head.ona(StringTable.qdu(-1703350255), @page.GetTitle());
	}
	/// <summary>
	/// Stores a number and two text values under three fixed names. Callers always pass the same
	/// three AttributeSet entries.
	/// </summary>
	private static void WriteTextPosition(Element2 @appearance, NumberValue @haschar, TextValue @words, TextValue @actualtext)
	{
		@appearance.ona(StringTable.qdu(-1703348518), @haschar);
		@appearance.ona(StringTable.qdu(-1703348522), @words);
		@appearance.ona(StringTable.qdu(-1703348511), @actualtext);
	}
	/// <summary>
	/// Adds a matrix-formatted attribute, optional fuk() content and, when there is a container
	/// node, a nested section built recursively for the same page.
	/// </summary>
	private static void WriteGradient(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		GradientPaint2 first = (GradientPaint2)@pdf_object;
		@content.ona(new Attribute3(StringTable.qdu(-1703348270), GeometryTextCodec.FormatMatrix8(first.GetValue2().wlf())));
		if (first.fuk() != null)
		{
			@content.ona(first.fuk());
		}
		if (first.GetContainerNode() != null)
		{
			@content.ona(BuildSection(first.GetContainerNode(), @pageIndex));
		}
	}
	/// <summary>
	/// Adds three name and value pairs, then the link and kind attributes together, only when
	/// GetKind() is non-null.
	/// </summary>
	private static void WriteNodeAttribute(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		NodeAttribute images = (NodeAttribute)@pdf_object;
		@content.ona(StringTable.qdu(-1703350088), images.GetCategory());
		@content.ona(StringTable.qdu(-1703350170), images.GetLabel3());
		@content.ona(StringTable.qdu(-1703350237), images.GetHint());
		// The condition tests GetKind(), but the first attribute reads GetLink(), so that
		// attribute also depends on GetLink() being present.
		if (images.GetKind() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703350222), images.GetLink().fun().lru()));
			@content.ona(new Attribute3(StringTable.qdu(-1703348286), images.GetKind().afpk()));
		}
		if (images.fuk() != null)
		{
			@content.ona(images.fuk());
		}
		if (images.GetContainerNode() != null)
		{
			@content.ona(BuildSection(images.GetContainerNode(), @pageIndex));
		}
	}
	/// <summary>
	/// Text-position values, an optional text value, an optional hex colour and an optional joined
	/// quad are added. Then fuk() and any nested container section follow.
	/// </summary>
	private static void WriteTypedItem(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		TypedItem text_object = (TypedItem)@pdf_object;
		AttributeSet textPosition = text_object.jqw();
		if (textPosition != null)
		{
			WriteTextPosition(@content, textPosition.aagw(AttributeKey.afod), textPosition.aagy(AttributeKey.aepn), textPosition.aagy(AttributeKey.afka));
		}
		if (text_object.jqy() != null)
		{
			@content.ona(StringTable.qdu(-1703348511), text_object.jqy().aagy(AttributeKey.afka));
		}
		if (text_object.jqz() != null && text_object.jqz().seh() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348483), GeometryTextCodec.FormatHexRgb(text_object.jqz().seh())));
		}
		if (text_object.jqx() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348243), GeometryTextCodec.JoinQuad(text_object.jqx().wlf())));
		}
		// Unlike in WriteGradient, fuk() is added here without a null check.
		@content.ona(@pdf_object.fuk());
		if (text_object.GetContainerNode() != null)
		{
			@content.ona(BuildSection(text_object.GetContainerNode(), @pageIndex));
		}
	}
	/// <summary>
	/// Follows the same steps as WriteTypedItem, reading the equivalent values from ValueBuilder2's
	/// accessors.
	/// </summary>
	private static void WriteValueBuilder2(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		ValueBuilder2 text_object = (ValueBuilder2)@pdf_object;
		AttributeSet textPosition = text_object.GetNameNode();
		if (textPosition != null)
		{
			WriteTextPosition(@content, textPosition.aagw(AttributeKey.afod), textPosition.aagy(AttributeKey.aepn), textPosition.aagy(AttributeKey.afka));
		}
		if (text_object.GetTypeNode() != null)
		{
			@content.ona(StringTable.qdu(-1703348511), text_object.GetTypeNode().aagy(AttributeKey.afka));
		}
		if (text_object.GetSchema() != null && text_object.GetSchema().seh() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348483), GeometryTextCodec.FormatHexRgb(text_object.GetSchema().seh())));
		}
		if (text_object.GetValueList() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348243), GeometryTextCodec.JoinQuad(text_object.GetValueList().wlf())));
		}
		@content.ona(@pdf_object.fuk());
		if (text_object.GetContainerNode() != null)
		{
			@content.ona(BuildSection(text_object.GetContainerNode(), @pageIndex));
		}
	}
	/// <summary>
	/// Adds the label, optional content and nested section, then at most one secondary text from
	/// fus().
	/// </summary>
	private static void WriteNamedAttribute(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		NamedAttribute line = (NamedAttribute)@pdf_object;
		@content.ona(StringTable.qdu(-1703350088), line.GetLabel2());
		if (line.fuk() != null)
		{
			@content.ona(line.fuk());
		}
		if (line.GetContainerNode() != null)
		{
			@content.ona(BuildSection(line.GetContainerNode(), @pageIndex));
		}
		if (line.fus() != null)
		{
			// The three keys are checked in a fixed order and the first one present on the object
			// wins. Its value is read from fus(), not from the object.
			if (@pdf_object.fuj(AttributeKey.afat) != null)
			{
				@content.ong(line.fus().tja(AttributeKey.afat).ToString());
			}
			else if (@pdf_object.fuj(AttributeKey.afft) != null)
			{
				@content.ong(line.fus().tja(AttributeKey.afft).ToString());
			}
			else if (@pdf_object.fuj(AttributeKey.aepk) != null)
			{
				@content.ong(line.fus().tja(AttributeKey.aepk).ToString());
			}
		}
	}
	/// <summary>
	/// Records text position, the integer value as text, an optional state, content, and the
	/// secondary and primary values through onj and onk.
	/// </summary>
	private static void WriteValueBuilder(ElementScope @pdf_object, Element2 @content)
	{
		ValueBuilder annotation = (ValueBuilder)@pdf_object;
		AttributeSet textPosition = annotation.GetHandle();
		if (textPosition != null)
		{
			WriteTextPosition(@content, textPosition.aagw(AttributeKey.afod), textPosition.aagy(AttributeKey.aepn), textPosition.aagy(AttributeKey.afka));
		}
		// GetIntValue() is always written, with no null check, and stored as its ToString() text.
		@content.ona(new Attribute3(StringTable.qdu(-1703348608), annotation.GetIntValue().ToString()));
		if (annotation.GetState() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348588), annotation.GetState().afpk()));
		}
		if (annotation.fuk() != null)
		{
			@content.ona(annotation.fuk());
		}
		if (annotation.GetSecondary() != null)
		{
			@content.onj(annotation.GetSecondary().lru());
		}
		if (annotation.GetPrimary() != null)
		{
			@content.onk(annotation.GetPrimary().lru());
		}
	}
	/// <summary>
	/// Writes the geometry and style attributes of a shape. Position pairs, scale entries and
	/// colour are optional, while width, opacity, visibility, state, height and kind are always
	/// written.
	/// </summary>
	private static void WriteSceneNode(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		SceneNode drawShape = (SceneNode)@pdf_object;
		NodeList colorToFill = drawShape.GetPosition();
		if (colorToFill != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348569), GeometryTextCodec.FormatLeadingPair(colorToFill.wlf())));
			@content.ona(new Attribute3(StringTable.qdu(-1703348557), GeometryTextCodec.FormatTrailingPair(colorToFill.wlf())));
		}
		if (drawShape.GetScale() != null)
		{
			// Each scale entry is written as its string form minus the first character; a
			// five-character string keeps its last four. Either entry may be missing on its own.
			if (drawShape.GetScale().piq(0) != null)
			{
				@content.ona(new Attribute3(StringTable.qdu(-1703348663), drawShape.GetScale().piq(0).ToString().Substring(1)));
			}
			if (drawShape.GetScale().piq(1) != null)
			{
				@content.ona(new Attribute3(StringTable.qdu(-1703348666), drawShape.GetScale().piq(1).ToString().Substring(1)));
			}
		}
		if (drawShape.GetColor() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348483), GeometryTextCodec.FormatHexColor(drawShape.GetColor())));
		}
		@content.ona(StringTable.qdu(-1703348653), drawShape.GetWidth());
		@content.ona(StringTable.qdu(-1703348634), drawShape.GetOpacity());
		@content.ona(StringTable.qdu(-1703348725), drawShape.IsVisible());
		@content.ona(StringTable.qdu(-1703348588), drawShape.GetState());
		@content.ona(StringTable.qdu(-1703348731), drawShape.GetHeight());
		@content.ona(StringTable.qdu(-1703348695), drawShape.GetKind2());
		// When there is no origin, both origin attributes still appear, set to the same
		// StringTable default text, so readers always find both keys.
		if (drawShape.GetOrigin() != null)
		{
			@content.ona(StringTable.qdu(-1703348675), drawShape.GetOrigin().piq(0));
			@content.ona(StringTable.qdu(-1703348794), drawShape.GetOrigin().piq(1));
		}
		else
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348675), StringTable.qdu(-1703250206)));
			@content.ona(new Attribute3(StringTable.qdu(-1703348794), StringTable.qdu(-1703250206)));
		}
		AttributeSet textPosition = drawShape.GetRotation();
		if (textPosition != null)
		{
			WriteTextPosition(@content, textPosition.aagw(AttributeKey.afod), textPosition.aagy(AttributeKey.aepn), textPosition.aagy(AttributeKey.afka));
		}
		@content.ona(@pdf_object.fuk());
		if (drawShape.GetContainerNode() != null)
		{
			@content.ona(BuildSection(drawShape.GetContainerNode(), @pageIndex));
		}
	}
	/// <summary>
	/// Adds optional content, an Annotation built from the attribute set, a margin block from the
	/// root node and a Color from fuw().
	/// </summary>
	private static void WriteExpression(ElementScope @pdf_object, Element2 @content)
	{
		ExpressionBuilder2 dependentContent = (ExpressionBuilder2)@pdf_object;
		if (dependentContent.fuk() != null)
		{
			@content.ona(dependentContent.fuk());
		}
		AttributeSet structInfo = dependentContent.GetAttribute();
		if (dependentContent.GetAttribute() != null)
		{
			AttributeKey type = structInfo.aagx(AttributeKey.afhr);
			Annotation imageLocation = new Annotation(type);
			if (AttributeKey.afnb.Equals(type))
			{
				imageLocation.kiy(structInfo.aagy(AttributeKey.afnb));
				if (structInfo.tja(AttributeKey.aexk) != null)
				{
					imageLocation.kiy(structInfo.aahd(AttributeKey.aexk).Value);
				}
			}
			@content.ona(imageLocation);
		}
		// The cast means GetRootNode() must return a NodeList or null; any other type throws
		// InvalidCastException.
		NodeList startTag = (NodeList)dependentContent.GetRootNode();
		if (startTag != null)
		{
			WriteAccessorBlock(startTag, @content);
		}
		NodeList end_tag = dependentContent.fuw();
		if (end_tag != null)
		{
			// Only the first three entries of fuw() are read, each converted with ida().
			Color end_tag_info = new Color(end_tag.wlf(0).ida(), end_tag.wlf(1).ida(), end_tag.wlf(2).ida());
			@content.ona(end_tag_info);
		}
	}
	/// <summary>
	/// Entry 1 of the list picks the kind, entry 0 seeds the MarginBuilder, and entries from 2 on
	/// fill the margins that kind uses. For aetu, for example, entries 2 to 5 become right, top,
	/// bottom and left.
	/// </summary>
	private static void WriteAccessorBlock(NodeList @start_tag, Element2 @content)
	{
		AccessorBlock startTaginfo = new AccessorBlock();
		AttributeKey element_name = @start_tag.wlg(1);
		if (AttributeKey.afpb.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			// For afpb, entries 2, 3 and 4 become right margin, left margin and padding, in that
			// order.
			startTag.SetRightMargin(@start_tag.wlf(2).ida()).SetLeftMargin(@start_tag.wlf(3).ida()).SetPadding(@start_tag.wlf(4).ida());
			startTaginfo.zgh(startTag);
		}
		else if (AttributeKey.aetp.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTaginfo.zgi(startTag);
		}
		else if (AttributeKey.aetq.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTaginfo.zgm(startTag);
		}
		else if (AttributeKey.aetu.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTag.SetRightMargin(@start_tag.wlf(2).ida());
			startTag.SetTopMargin(@start_tag.wlf(3).ida());
			startTag.SetBottomMargin(@start_tag.wlf(4).ida());
			startTag.SetLeftMargin(@start_tag.wlf(5).ida());
			startTaginfo.zgl(startTag);
		}
		else if (AttributeKey.aett.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTag.SetLeftMargin(@start_tag.wlf(2).ida());
			startTaginfo.zgj(startTag);
		}
		else if (AttributeKey.aetr.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTag.SetLeftMargin(@start_tag.wlf(2).ida());
			startTaginfo.zgn(startTag);
		}
		else if (AttributeKey.aets.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTag.SetRightMargin(@start_tag.wlf(2).ida());
			startTaginfo.zgo(startTag);
		}
		else if (AttributeKey.aetv.Equals(element_name))
		{
			MarginBuilder startTag = new MarginBuilder(@start_tag.piq(0));
			startTag.SetRightMargin(@start_tag.wlf(2).ida());
			startTaginfo.zgk(startTag);
		}
		// The block is always added, so an unrecognised kind still contributes an empty
		// AccessorBlock.
		@content.ona(startTaginfo);
	}
	/// <summary>
	/// Writes text position, optional text, colour, state and scale entries the same way
	/// WriteSceneNode does, then the joined operands and content.
	/// </summary>
	private static void WriteTensorNode(ElementScope @pdf_object, Element2 @content, int @pageIndex)
	{
		TensorNode rubber_stamp = (TensorNode)@pdf_object;
		AttributeSet textPosition = rubber_stamp.GetSecondScalar();
		if (textPosition != null)
		{
			WriteTextPosition(@content, textPosition.aagw(AttributeKey.afod), textPosition.aagy(AttributeKey.aepn), textPosition.aagy(AttributeKey.afka));
		}
		if (rubber_stamp.GetThirdScalar() != null)
		{
			@content.ona(StringTable.qdu(-1703348511), rubber_stamp.GetThirdScalar().aagy(AttributeKey.afka));
		}
		if (rubber_stamp.GetDimensions() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348483), GeometryTextCodec.FormatHexColor(rubber_stamp.GetDimensions())));
		}
		if (rubber_stamp.GetState() != null)
		{
			@content.ona(new Attribute3(StringTable.qdu(-1703348588), rubber_stamp.GetState().afpk()));
		}
		if (rubber_stamp.GetSecondOperand() != null)
		{
			if (rubber_stamp.GetSecondOperand().piq(0) != null)
			{
				@content.ona(new Attribute3(StringTable.qdu(-1703348663), rubber_stamp.GetSecondOperand().piq(0).ToString().Substring(1)));
			}
			if (rubber_stamp.GetSecondOperand().piq(1) != null)
			{
				@content.ona(new Attribute3(StringTable.qdu(-1703348666), rubber_stamp.GetSecondOperand().piq(1).ToString().Substring(1)));
			}
		}
		// GetFirstOperand() is read without a null check, unlike the other values here.
		@content.onm(GeometryTextCodec.JoinValues(rubber_stamp.GetFirstOperand().wlf()));
		@content.ona(@pdf_object.fuk());
		if (rubber_stamp.GetContainerNode() != null)
		{
			@content.ona(BuildSection(rubber_stamp.GetContainerNode(), @pageIndex));
		}
	}
	/// <summary>
	/// Every section starts with the object's key and page index. Then each matching type writer
	/// runs; these are separate ifs, so an object of several types gets several writers.
	/// </summary>
	private static Element2 BuildSection(ElementScope @pdf_object, int @pageIndex)
	{
		Element2 curr_section = new Element2();
		curr_section.ona(@pdf_object.lqq().adqh());
		curr_section.ona(pageIndex);
		// Writers that recurse on GetContainerNode() call back into this method, so nested objects
		// become nested sections with the same page index.
		if (@pdf_object is GradientPaint2)
		{
			WriteGradient(@pdf_object, curr_section, pageIndex);
		}
		if (@pdf_object is NodeAttribute)
		{
			WriteNodeAttribute(@pdf_object, curr_section, pageIndex);
		}
		// A CastCall replaces the section outright, so anything written earlier, including the key
		// set at the top, is dropped. Later writers and the common properties then go onto the new
		// section.
		if (@pdf_object is CastCall)
		{
			curr_section = BuildCastCallSection((CastCall)@pdf_object, pageIndex);
		}
		if (@pdf_object is TypedItem)
		{
			WriteTypedItem(@pdf_object, curr_section, pageIndex);
		}
		if (@pdf_object is ValueBuilder2)
		{
			WriteValueBuilder2(@pdf_object, curr_section, pageIndex);
		}
		if (@pdf_object is NamedAttribute)
		{
			WriteNamedAttribute(@pdf_object, curr_section, pageIndex);
		}
		if (@pdf_object is ValueBuilder)
		{
			WriteValueBuilder(@pdf_object, curr_section);
		}
		if (@pdf_object is SceneNode)
		{
			WriteSceneNode(@pdf_object, curr_section, pageIndex);
		}
		if (@pdf_object is TensorNode)
		{
			WriteTensorNode(@pdf_object, curr_section, pageIndex);
		}
		if (@pdf_object is ExpressionBuilder2)
		{
			WriteExpression(@pdf_object, curr_section);
		}
		// IsSupportedElement lists exactly the types handled above, so only those get the common
		// properties. Any other object keeps just its key and page.
		if (IsSupportedElement(@pdf_object))
		{
			WriteCommonProperties(curr_section, @pdf_object);
			if (@pdf_object is ElementBuilder)
			{
				WriteElementProperties(curr_section, (ElementBuilder)@pdf_object);
			}
		}
		return curr_section;
	}
	/// <summary>
	/// Builds a section in a set order: page index, the same tag string that ReadSectionChildren
	/// matches for subsections, the key, then one named attribute.
	/// </summary>
	private static Element2 BuildCastCallSection(CastCall @pdf_object, int @pageIndex)
	{
		Element2 curr_section = new Element2();
		curr_section.ona(@pageIndex);
		// This StringTable id is the subsection tag used by the XML reader, so a built CastCall
		// section carries the same tag name as a read subsection.
		curr_section.ona(StringTable.qdu(-1703350135));
		curr_section.ona(@pdf_object.lqq().adqh());
		curr_section.ona(StringTable.qdu(-1703350091), @pdf_object.tip());
		return curr_section;
	}
	/// <summary>
	/// Must stay in step with the type checks in BuildSection. A type added there but not here
	/// would get no common properties.
	/// </summary>
	private static bool IsSupportedElement(ElementScope @pdf_object)
	{
		if (@pdf_object is GradientPaint2 || @pdf_object is NodeAttribute || @pdf_object is TypedItem || @pdf_object is ValueBuilder2 || @pdf_object is NamedAttribute || @pdf_object is ValueBuilder || @pdf_object is SceneNode || @pdf_object is TensorNode || @pdf_object is ExpressionBuilder2 || @pdf_object is CastCall)
		{
			return true;
		}
		return false;
	}
}
