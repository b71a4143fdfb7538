/*
 * Builds a tree of layout items from XML nodes and gives each item a name that is unique among its
 * siblings. Each child is created by checking, in a fixed order, which child element a node holds;
 * the first match decides the item type. The new item's Parent is set, it loads itself from the
 * node, and then a name is drawn from the parent's UsedNames and recorded back into it. The name
 * is also added to the caller's list and, when the parent is not this item, to the parent's
 * NestedNames. Margin attributes are read into a format or a Margins object, and numeric
 * attributes are written back as text.
 */
using System.Collections.Generic;
using System.Xml;

public abstract partial class ItemNode2 : TextElement3
{
	internal XmlNode Node;
	internal XmlNode SourceNode;
	internal string FullName = string.Empty;
	internal ItemNode2 Parent;
	internal string Description = string.Empty;
	internal bool IsReference;
	internal List<string> NestedNames = new List<string>();
	internal List<string> ChildNames = new List<string>();
	internal List<string> UsedNames = new List<string>();
	internal List<string> Tags = new List<string>();
	internal bool IsImplicit;
	internal List<string> Keys = new List<string>();
	internal ItemCollection8 Values = new ItemCollection8();
	internal FormDataManager Scope;
	internal string UniqueName = string.Empty;
	/// <summary>
	/// Returns c plus a fixed suffix if that string is not in a. Otherwise it tries c plus a
	/// numbered suffix with num counting up from 1 until a free one is found. For example, if the
	/// plain candidate and the num = 1 candidate are both taken, the num = 2 candidate is returned.
	/// It never adds the result to a; callers must add it to UsedNames themselves, or the next call
	/// can hand out the same name again.
	/// </summary>
	internal string MakeUniqueName(List<string> a, string c)
	{
		string text = c + StringResolver.Decode(-75950779);
		if (a.Contains(text))
		{
			int num = 1;
			do
			{
				text = c + StringResolver.Decode(-75684667) + num + StringResolver.Decode(-75684651);
				num++;
			}
			while (a.Contains(text));
		}
		return text;
	}

	/// <summary>
	/// Counts the UsedNames entries whose text before the first '[' equals a. For example, with
	/// entries "x[0]", "x[1]" and "y", CountNamed("x") returns 2. An entry with no '[' is compared
	/// whole.
	/// </summary>
	internal int CountNamed(string a)
	{
		int num = 0;
		char[] separator = new char[1] { '[' };
		foreach (string item in UsedNames)
		{
			if (item.Split(separator)[0] == a)
			{
				num++;
			}
		}
		return num;
	}

	/// <summary>
	/// Takes the item's text from a name attribute on its node. If there is none, it marks the item
	/// implicit and picks one of two default texts based on e. It then derives UniqueName against c
	/// without adding to c, and builds FullName from the parent's FullName when that is non-empty.
	/// Otherwise FullName is just the unique name.
	/// </summary>
	internal void AssignName(ItemNode2 a, List<string> c, bool e)
	{
		if (a.Node.Attributes != null && a.Node.Attributes[StringResolver.Decode(-75667581)] != null)
		{
			a.SetText(a.Node.Attributes[StringResolver.Decode(-75667581)].Value);
		}
		else
		{
			a.IsImplicit = true;
			a.SetText(e ? StringResolver.Decode(-75950833) : StringResolver.Decode(-75950310));
		}
		a.UniqueName = MakeUniqueName(c, a.GetText());
		if (a.Parent != null)
		{
			if (!string.IsNullOrEmpty(a.Parent.FullName))
			{
				a.FullName = a.Parent.FullName + StringResolver.Decode(-75678977) + a.UniqueName;
			}
			else
			{
				a.FullName = a.UniqueName;
			}
		}
		else
		{
			a.FullName = a.UniqueName;
		}
	}

	/// <summary>
	/// The four name checks are separate ifs rather than else-ifs, so every attribute is tested
	/// against all four. If the same margin appears more than once, the last one wins. Attributes
	/// with any other name are ignored.
	/// </summary>
	internal void ReadAttributes(XmlNode a)
	{
		for (int i = 0; i < a.Attributes.Count; i++)
		{
			if (a.Attributes[i].Name == StringResolver.Decode(-75950806))
			{
				GetFormat().SetBottom(anzy(a.Attributes[i].Value));
			}
			if (a.Attributes[i].Name == StringResolver.Decode(-75950792))
			{
				GetFormat().SetTop(anzy(a.Attributes[i].Value));
			}
			if (a.Attributes[i].Name == StringResolver.Decode(-75951413))
			{
				GetFormat().SetLeft(anzy(a.Attributes[i].Value));
			}
			if (a.Attributes[i].Name == StringResolver.Decode(-75951397))
			{
				GetFormat().SetRight(anzy(a.Attributes[i].Value));
			}
		}
	}

	/// <summary>
	/// Same margin matching as ReadAttributes, but it writes into c instead of this item's format.
	/// </summary>
	internal void ApplyLayoutAttributes(XmlNode a, Margins c)
	{
		if (a.Attributes.Count > 0)
		{
			for (int i = 0; i < a.Attributes.Count; i++)
			{
				if (a.Attributes[i].Name == StringResolver.Decode(-75950806))
				{
					c.SetBottom(anzy(a.Attributes[i].Value));
				}
				if (a.Attributes[i].Name == StringResolver.Decode(-75950792))
				{
					c.SetTop(anzy(a.Attributes[i].Value));
				}
				if (a.Attributes[i].Name == StringResolver.Decode(-75951413))
				{
					c.SetLeft(anzy(a.Attributes[i].Value));
				}
				if (a.Attributes[i].Name == StringResolver.Decode(-75951397))
				{
					c.SetRight(anzy(a.Attributes[i].Value));
				}
			}
		}
		else
		{
			c.SetLeft(2f);
			c.SetRight(2f);
		}
	}

	/// <summary>
	/// Returns an empty string when the attribute is absent. Otherwise it returns the attribute's
	/// value with every occurrence of two fixed substrings removed.
	/// </summary>
	internal string GetTrimmedValue(XmlNode a)
	{
		string text = string.Empty;
		if (a.Attributes[StringResolver.Decode(-75950707)] != null)
		{
			text = a.Attributes[StringResolver.Decode(-75950707)].Value;
			text = text.Replace(StringResolver.Decode(-75950699), string.Empty);
			text = text.Replace(StringResolver.Decode(-75950659), string.Empty);
		}
		return text;
	}

	/// <summary>
	/// Overwrites the attribute if it exists; otherwise it creates one on the owning document and
	/// appends it. The float is turned into text by string concatenation, so its format follows the
	/// current culture.
	/// </summary>
	internal void SetFloatAttribute(XmlNode a, string c, float e)
	{
		if (a.Attributes[c] != null)
		{
			a.Attributes[c].Value = e + StringResolver.Decode(-75575426);
			return;
		}
		XmlAttribute xmlAttribute = a.OwnerDocument.CreateAttribute(c);
		xmlAttribute.Value = e + StringResolver.Decode(-75575426);
		a.Attributes.Append(xmlAttribute);
	}

	/// <summary>
	/// Creates at most one child of c from node a and returns at once if the expected child element
	/// is missing. Branches are tested in order, so a node matching several element names gets the
	/// first type. Field children are added through AddWithKey, and their names go to e, to
	/// NestedNames when c is not this, and to UsedNames. The parameter i is not read.
	/// </summary>
	internal void AddContainerChildren(XmlNode a, ReportItem c, List<string> e, List<string> i, XmlDocument p)
	{
		if (a[StringResolver.Decode(-75950881)] == null)
		{
			return;
		}
		string text;
		string text2;
		string text3;
		string text4;
		string text5;
		string text6;
		string text7;
		if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)] != null || a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)] != null)
		{
			// Parent is assigned before loading, and the name comes from the text the item holds
			// after loading, so it must be read only after LoadFromXml.
			TextField2 drx3 = new TextField2();
			drx3.Parent = c;
			drx3.LoadFromXml(a, p);
			text = MakeUniqueName(c.UsedNames, drx3.GetText());
			c.Children().AddWithKey(drx3, text);
			// Appends the unique name to whatever FullName the load left, joined by the same
			// separator AssignName uses.
			drx3.FullName = drx3.FullName + StringResolver.Decode(-75678977) + text;
			e.Add(text);
			if (c != this)
			{
				c.NestedNames.Add(text);
			}
			// Recording the name here is what makes the next MakeUniqueName call for this parent
			// skip it.
			if (!c.UsedNames.Contains(text))
			{
				c.UsedNames.Add(text);
				return;
			}
		}
		else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)] != null)
		{
			ReportValueCell emr3 = new ReportValueCell();
			emr3.Parent = c;
			emr3.LoadFromXml(a, p);
			text2 = MakeUniqueName(c.UsedNames, emr3.GetText());
			c.Children().AddWithKey(emr3, text2);
			emr3.FullName = emr3.FullName + StringResolver.Decode(-75678977) + text2;
			e.Add(text2);
			if (c != this)
			{
				c.NestedNames.Add(text2);
			}
			if (!c.UsedNames.Contains(text2))
			{
				c.UsedNames.Add(text2);
				return;
			}
		}
		else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)] != null)
		{
			ButtonItem crq3 = new ButtonItem();
			crq3.Parent = c;
			crq3.LoadXml(a, p);
			text3 = MakeUniqueName(c.UsedNames, crq3.GetText());
			c.Children().AddWithKey(crq3, text3);
			crq3.FullName = crq3.FullName + StringResolver.Decode(-75678977) + text3;
			e.Add(text3);
			if (c != this)
			{
				c.NestedNames.Add(text3);
			}
			if (!c.UsedNames.Contains(text3))
			{
				c.UsedNames.Add(text3);
				return;
			}
		}
		else
		{
			if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)] != null)
			{
				// A choice element picks its type by a lower-cased attribute. Three values give
				// ChoiceField2 and one gives ChoiceField3. Any other value creates no child, while
				// a missing attribute defaults to ChoiceField3.
				XmlAttributeCollection attributes = a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)].Attributes;
				if (attributes[StringResolver.Decode(-75592184)] != null)
				{
					string text8 = attributes[StringResolver.Decode(-75592184)].Value.ToLower();
					if (text8 == StringResolver.Decode(-75951460) || text8 == StringResolver.Decode(-75951447) || text8 == StringResolver.Decode(-75951425))
					{
						ChoiceField2 dmy3 = new ChoiceField2();
						dmy3.Parent = c;
						dmy3.LoadXml(a, p);
						text4 = MakeUniqueName(c.UsedNames, dmy3.GetText());
						c.Children().AddWithKey(dmy3, text4);
						dmy3.FullName = dmy3.FullName + StringResolver.Decode(-75678977) + text4;
						e.Add(text4);
						if (c != this)
						{
							c.NestedNames.Add(text4);
						}
						if (!c.UsedNames.Contains(text4))
						{
							c.UsedNames.Add(text4);
						}
					}
					else if (text8 == StringResolver.Decode(-75951539))
					{
						ChoiceField3 dtl3 = new ChoiceField3();
						dtl3.Parent = c;
						dtl3.ReadXml(a, p);
						text5 = MakeUniqueName(c.UsedNames, dtl3.GetText());
						c.Children().AddWithKey(dtl3, text5);
						dtl3.FullName = dtl3.FullName + StringResolver.Decode(-75678977) + text5;
						e.Add(text5);
						if (c != this)
						{
							c.NestedNames.Add(text5);
						}
						if (!c.UsedNames.Contains(text5))
						{
							c.UsedNames.Add(text5);
						}
					}
				}
				else
				{
					ChoiceField3 dtl4 = new ChoiceField3();
					dtl4.Parent = c;
					dtl4.ReadXml(a, p);
					text6 = MakeUniqueName(c.UsedNames, dtl4.GetText());
					c.Children().AddWithKey(dtl4, text6);
					dtl4.FullName = dtl4.FullName + StringResolver.Decode(-75678977) + text6;
					e.Add(text6);
					if (c != this)
					{
						c.NestedNames.Add(text6);
					}
					if (!c.UsedNames.Contains(text6))
					{
						c.UsedNames.Add(text6);
					}
				}
				return;
			}
			if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950594)] != null)
			{
				XmlDateField ero3 = new XmlDateField();
				ero3.Parent = c;
				ero3.LoadFromXml(a, p);
				text7 = MakeUniqueName(c.UsedNames, ero3.GetText());
				c.Children().AddWithKey(ero3, text7);
				ero3.FullName = ero3.FullName + StringResolver.Decode(-75678977) + text7;
				e.Add(text7);
				if (c != this)
				{
					c.NestedNames.Add(text7);
				}
				if (!c.UsedNames.Contains(text7))
				{
					c.UsedNames.Add(text7);
				}
				return;
			}
			// Label and picture children are added through AddSecondaryWithKey. Only UsedNames is
			// updated: FullName, e and NestedNames are left unchanged.
			if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75633190)] != null)
			{
				LabelItem2 xd3 = new LabelItem2();
				xd3.Parent = c;
				xd3.LoadFromXml4(a);
				string value = MakeUniqueName(c.UsedNames, xd3.GetText());
				c.Children().AddSecondaryWithKey(xd3, value);
				if (!c.UsedNames.Contains(value))
				{
					c.UsedNames.Add(value);
					return;
				}
			}
			else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951521)] != null)
			{
				PictureElement cmg3 = new PictureElement();
				cmg3.Parent = c;
				cmg3.LoadFromXml(a, p);
				string value2 = MakeUniqueName(c.UsedNames, cmg3.GetText());
				c.Children().AddSecondaryWithKey(cmg3, value2);
				if (!c.UsedNames.Contains(value2))
				{
					c.UsedNames.Add(value2);
				}
			}
		}
	}

	/// <summary>
	/// Creates at most one secondary child of c. The first two branches test the same child element
	/// as AddContainerChildren, and the last three test a different element. Every branch adds
	/// through AddSecondaryWithKey and records the name only in UsedNames; when nothing matches,
	/// nothing is added.
	/// </summary>
	internal void AddSeparatorOrImageChildren(XmlNode a, ReportItem c, XmlDocument e)
	{
		if (a[StringResolver.Decode(-75950881)] != null && a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)] != null)
		{
			XmlTextCell eqg3 = new XmlTextCell();
			eqg3.Parent = c;
			eqg3.LoadFromXml2(a);
			string text = MakeUniqueName(c.UsedNames, eqg3.GetText());
			c.Children().AddSecondaryWithKey(eqg3, text);
			if (!c.UsedNames.Contains(text))
			{
				c.UsedNames.Add(text);
			}
		}
		else if (a[StringResolver.Decode(-75950881)] != null && a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951521)] != null)
		{
			PictureElement cmg3 = new PictureElement();
			cmg3.Parent = c;
			cmg3.LoadFromXml(a, e);
			string text2 = MakeUniqueName(c.UsedNames, cmg3.GetText());
			c.Children().AddSecondaryWithKey(cmg3, text2);
			if (!c.UsedNames.Contains(text2))
			{
				c.UsedNames.Add(text2);
			}
		}
		else if (a[StringResolver.Decode(-75634055)] != null && a[StringResolver.Decode(-75634055)][StringResolver.Decode(-75731133)] != null)
		{
			XmlLayoutNode fiz3 = new XmlLayoutNode();
			fiz3.Parent = c;
			fiz3.LoadXml(a);
			string text3 = MakeUniqueName(c.UsedNames, fiz3.GetText());
			c.Children().AddSecondaryWithKey(fiz3, text3);
			if (!c.UsedNames.Contains(text3))
			{
				c.UsedNames.Add(text3);
			}
		}
		else if (a[StringResolver.Decode(-75634055)] != null && a[StringResolver.Decode(-75634055)][StringResolver.Decode(-75563581)] != null)
		{
			PageLayout11 fmt3 = new PageLayout11();
			fmt3.Parent = c;
			fmt3.LoadFromXml3(a);
			string text4 = MakeUniqueName(c.UsedNames, fmt3.GetText());
			c.Children().AddSecondaryWithKey(fmt3, text4);
			if (!c.UsedNames.Contains(text4))
			{
				c.UsedNames.Add(text4);
			}
		}
		else if (a[StringResolver.Decode(-75634055)] != null && a[StringResolver.Decode(-75634055)][StringResolver.Decode(-75695674)] != null)
		{
			ShapeElement4 foe3 = new ShapeElement4();
			foe3.Parent = c;
			foe3.atdb(a);
			string text5 = MakeUniqueName(c.UsedNames, foe3.GetText());
			c.Children().AddSecondaryWithKey(foe3, text5);
			if (!c.UsedNames.Contains(text5))
			{
				c.UsedNames.Add(text5);
			}
		}
	}

	/// <summary>
	/// Follows the same field branches as AddContainerChildren but adds the item to c.GetDocument()
	/// and returns the unique name. The result stays empty when no branch matches, including an
	/// unrecognized choice value; there are no label or picture branches here. The parameter i is
	/// not read.
	/// </summary>
	internal string AddChildItem(XmlNode a, TreeNodeWriter c, List<string> e, List<string> i, XmlDocument p)
	{
		string result = string.Empty;
		if (a[StringResolver.Decode(-75950881)] != null)
		{
			if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951384)] != null || a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951365)] != null)
			{
				TextField2 drx3 = new TextField2();
				drx3.Parent = c;
				drx3.LoadFromXml(a, p);
				result = MakeUniqueName(c.UsedNames, drx3.GetText());
				c.GetDocument().AddWithKey(drx3, result);
				drx3.FullName = drx3.FullName + StringResolver.Decode(-75678977) + result;
				e.Add(result);
				if (c != this)
				{
					c.NestedNames.Add(result);
				}
				if (!c.UsedNames.Contains(result))
				{
					c.UsedNames.Add(result);
				}
			}
			else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951474)] != null)
			{
				ReportValueCell emr3 = new ReportValueCell();
				emr3.Parent = c;
				emr3.LoadFromXml(a, p);
				result = MakeUniqueName(c.UsedNames, emr3.GetText());
				c.GetDocument().AddWithKey(emr3, result);
				emr3.FullName = emr3.FullName + StringResolver.Decode(-75678977) + result;
				e.Add(result);
				if (c != this)
				{
					c.NestedNames.Add(result);
				}
				if (!c.UsedNames.Contains(result))
				{
					c.UsedNames.Add(result);
				}
			}
			else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950892)] != null)
			{
				ButtonItem crq3 = new ButtonItem();
				crq3.Parent = c;
				crq3.LoadXml(a, p);
				result = MakeUniqueName(c.UsedNames, crq3.GetText());
				c.GetDocument().AddWithKey(crq3, result);
				crq3.FullName = crq3.FullName + StringResolver.Decode(-75678977) + result;
				e.Add(result);
				if (c != this)
				{
					c.NestedNames.Add(result);
				}
				if (!c.UsedNames.Contains(result))
				{
					c.UsedNames.Add(result);
				}
			}
			else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)] != null)
			{
				XmlAttributeCollection attributes = a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75951061)].Attributes;
				// Same choice rule as in AddContainerChildren: three values give ChoiceField2, one
				// gives ChoiceField3, a missing attribute defaults to ChoiceField3, and any other
				// value leaves result empty.
				if (attributes[StringResolver.Decode(-75592184)] != null)
				{
					string text = attributes[StringResolver.Decode(-75592184)].Value.ToLower();
					if (text == StringResolver.Decode(-75951460) || text == StringResolver.Decode(-75951447) || text == StringResolver.Decode(-75951425))
					{
						ChoiceField2 dmy3 = new ChoiceField2();
						dmy3.Parent = c;
						dmy3.LoadXml(a, p);
						result = MakeUniqueName(c.UsedNames, dmy3.GetText());
						c.GetDocument().AddWithKey(dmy3, result);
						dmy3.FullName = dmy3.FullName + StringResolver.Decode(-75678977) + result;
						e.Add(result);
						if (c != this)
						{
							c.NestedNames.Add(result);
						}
						if (!c.UsedNames.Contains(result))
						{
							c.UsedNames.Add(result);
						}
					}
					else if (text == StringResolver.Decode(-75951539))
					{
						ChoiceField3 dtl3 = new ChoiceField3();
						dtl3.Parent = c;
						dtl3.ReadXml(a, p);
						result = MakeUniqueName(c.UsedNames, dtl3.GetText());
						c.GetDocument().AddWithKey(dtl3, result);
						dtl3.FullName = dtl3.FullName + StringResolver.Decode(-75678977) + result;
						e.Add(result);
						if (c != this)
						{
							c.NestedNames.Add(result);
						}
						if (!c.UsedNames.Contains(result))
						{
							c.UsedNames.Add(result);
						}
					}
				}
				else
				{
					ChoiceField3 dtl4 = new ChoiceField3();
					dtl4.Parent = c;
					dtl4.ReadXml(a, p);
					result = MakeUniqueName(c.UsedNames, dtl4.GetText());
					c.GetDocument().AddWithKey(dtl4, result);
					dtl4.FullName = dtl4.FullName + StringResolver.Decode(-75678977) + result;
					e.Add(result);
					if (c != this)
					{
						c.NestedNames.Add(result);
					}
					if (!c.UsedNames.Contains(result))
					{
						c.UsedNames.Add(result);
					}
				}
			}
			else if (a[StringResolver.Decode(-75950881)][StringResolver.Decode(-75950594)] != null)
			{
				XmlDateField ero3 = new XmlDateField();
				ero3.Parent = c;
				ero3.LoadFromXml(a, p);
				result = MakeUniqueName(c.UsedNames, ero3.GetText());
				c.GetDocument().AddWithKey(ero3, result);
				ero3.FullName = ero3.FullName + StringResolver.Decode(-75678977) + result;
				e.Add(result);
				if (c != this)
				{
					c.NestedNames.Add(result);
				}
				if (!c.UsedNames.Contains(result))
				{
					c.UsedNames.Add(result);
				}
			}
		}
		// Callers can treat an empty result as meaning that no child was created.
		return result;
	}
}
