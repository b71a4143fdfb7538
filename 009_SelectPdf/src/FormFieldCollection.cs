/*
 * Keeps a typed collection of form fields in step with the form data it wraps. The constructor
 * walks the form's pending property bags and turns each one into a field object through
 * CreateField. ResolveFieldType reads a type name and a flags integer to pick the field class.
 * AddItem, InsertItem and the removal overrides also update the form's stored field array and the
 * pendingNames list, which IsNameUnused and the name-changed handler check to keep names unique.
 * Name lookups use name and label lists that are built on first use, and the two signature methods
 * gather results from every validated signature field.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;

public sealed class FormFieldCollection : ItemCollection15
{
	public FormFieldCollection()
	{
	}
	/// <summary>
	/// Builds one field per pending object in the form; a null from CreateField is skipped, so the
	/// item count can be lower than the pending count.
	/// </summary>
	public FormFieldCollection(FormDataManager formData)
	{
		if (formData == null)
		{
			throw new ArgumentException(StringResolver.Decode(-75633986));
		}
		acroForm = formData;
		// The pending count is read once, before the loop starts.
		int index = 0, count = acroForm.GetPendingObjects().Count;
		while (index < count)
		{
			PropertyNode field = CreateField(index); if (field != null) AddItem(field);
			index++;
		}
	}
	/// <summary>
	/// Indexes the item list directly; an item that is not a PropertyNode comes back as null
	/// instead of throwing.
	/// </summary>
	public override PropertyNode this[int index]
	{
		get
		{
			int count = GetItems().Count;
			if (index < 0 || index >= count)
			{
				throw new IndexOutOfRangeException(StringResolver.Decode(-75564224));
			}
			return GetItems()[index] as PropertyNode;
		}
	}
	/// <summary>
	/// Resolves the name through IndexOfName, which tries full names, then names cut at the first
	/// '[', then labels; an unknown name throws instead of returning null.
	/// </summary>
	public PropertyNode GetFieldByName(string name)
	{
		if (name == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570675));
		}

		if (name == string.Empty)
		{
			throw new ArgumentException(StringResolver.Decode(-75577042));
		}

		int index = IndexOfName(name);
		if (index == -1)
		{
			throw new ArgumentException(StringResolver.Decode(-75577650));
		}

		return this[index];
	}
	public FormDataManager GetAcroForm()
	{
		return acroForm;
	}

	public void SetAcroForm(FormDataManager formData)
	{
		acroForm = formData;
	}
	/// <summary>
	/// Visits every signature field and asks each validated one for a result. Returns true only
	/// when at least one result was produced and every result reports Secure. Example: one secure
	/// and one insecure result give false with a list of two; no results give false and a null
	/// list.
	/// </summary>
	public bool TryGetSignatures(out List<SecureConnectionOptions> results)
	{
		SignatureFieldValidator validator = null;
		bool allSecure = true;
		results = new List<SecureConnectionOptions>();
		for (int index = 0; index < GetCount(); index++)
		{
			// Fields that are not signature fields are skipped.
			SignatureFieldValidator candidate = this[index] as SignatureFieldValidator;
			if (candidate != null)
				validator = candidate;
			else
				continue;
			if (validator.IsValidated())
			{
				SecureConnectionOptions result = validator.Validate();
				if (result != null)
				{
					results.Add(result);
					// Once allSecure is false it stays false, and short-circuiting means Secure is
					// not called again after the first insecure result.
					allSecure = allSecure && result.Secure();
				}
			}
		}
		// With nothing validated, the method reports failure and returns null instead of an empty
		// list.
		if (results.Count == 0)
		{
			results = null;
			allSecure = false;
		}
		return allSecure;
	}
	/// <summary>
	/// Uses the same loop as TryGetSignatures, but checks each validated signature field against
	/// the given certificates; the rules for the return value and the null list are the same.
	/// </summary>
	public bool TrySignWithCertificates(X509Certificate2Collection certificates, out List<SecureConnectionOptions> results)
	{
		SignatureFieldValidator validator = null;
		bool allSecure = true;
		results = new List<SecureConnectionOptions>();
		for (int index = 0; index < GetCount(); index++)
		{
			SignatureFieldValidator candidate = this[index] as SignatureFieldValidator;
			if (candidate != null)
				validator = candidate;
			else
				continue;
			if (validator.IsValidated())
			{
				SecureConnectionOptions result = validator.VerifyCertificates((X509CertificateCollection)certificates);
				if (result != null)
				{
					results.Add(result);
					allSecure = allSecure && result.Secure();
				}
			}
		}
		if (results.Count == 0)
		{
			results = null;
			allSecure = false;
		}
		return allSecure;
	}
	/// <summary>
	/// Builds the field for the pending object at index. The type-name attribute selects the class
	/// through ResolveFieldType, and a missing type name leaves FieldType.Null, which becomes a
	/// plain PdfAnnotation.
	/// </summary>
	private PropertyNode CreateField(int index)
	{
		PropertyNode field;
		PropertyBag3 properties = acroForm.GetPendingObjects()[index];
		DocumentWriter2 writer = acroForm.GetDocument();
		field = null;
		// A value that is not a PdfName is treated as absent, so the type stays Null.
		PdfName typeName = DocumentNode2.FindAttributeOrFallback(properties, writer, StringResolver.Decode(-75618882), true) as PdfName;
		FieldType fieldType = FieldType.Null;
		if (typeName != null)
		{
			fieldType = ResolveFieldType(typeName, properties, writer);
		}
		switch (fieldType)
		{
			case FieldType.PushButton:
				field = CreatePushButton(properties, writer);
				break;
			case FieldType.CheckBox:
				field = CreateCheckBox(properties, writer);
				break;
			case FieldType.RadioButton:
				field = CreateRadioButton(properties, writer);
				break;
			case FieldType.TextField:
				field = CreateTextField(properties, writer);
				break;
			case FieldType.ComboBox:
				field = CreateComboBox(properties, writer);
				break;
			case FieldType.ListBox:
				field = CreateListBox(properties, writer);
				break;
			case FieldType.SignatureField:
				field = CreateSignatureField(properties, writer);
				break;
			case FieldType.Null:
				field = new PdfAnnotation(properties, writer);
				field.SetBinding((ScriptSession)GetAcroForm());
				break;
		}
		// Only DocumentNode2 fields get the name-changed handler, so their renames are checked
		// against pendingNames by EnsureNameUnused.
		DocumentNode2 node = field as DocumentNode2;
		if (node != null)
		{
			node.SetBinding((ScriptSession)GetAcroForm());
			node.AddNameChangedHandler(new DocumentNode2.NameChangedHandler(EnsureNameUnused));
		}
		return field;
	}
	/// <summary>
	/// Same as the index overload, but takes the property bag directly; RefreshFieldsFrom uses it
	/// for bags from entriesByKey.
	/// </summary>
	private PropertyNode CreateField(PropertyBag3 properties)
	{
		PropertyNode field;
		DocumentWriter2 writer = acroForm.GetDocument();
		field = null;
		PdfName typeName = DocumentNode2.FindAttributeOrFallback(properties, writer, StringResolver.Decode(-75618882), true) as PdfName;
		FieldType fieldType = FieldType.Null;
		if (typeName != null)
		{
			fieldType = ResolveFieldType(typeName, properties, writer);
		}
		switch (fieldType)
		{
			case FieldType.PushButton:
				field = CreatePushButton(properties, writer);
				break;
			case FieldType.CheckBox:
				field = CreateCheckBox(properties, writer);
				break;
			case FieldType.RadioButton:
				field = CreateRadioButton(properties, writer);
				break;
			case FieldType.TextField:
				field = CreateTextField(properties, writer);
				break;
			case FieldType.ComboBox:
				field = CreateComboBox(properties, writer);
				break;
			case FieldType.ListBox:
				field = CreateListBox(properties, writer);
				break;
			case FieldType.SignatureField:
				field = CreateSignatureField(properties, writer);
				break;
			case FieldType.Null:
				field = new PdfAnnotation(properties, writer);
				field.SetBinding((ScriptSession)GetAcroForm());
				break;
		}
		DocumentNode2 node = field as DocumentNode2;
		if (node != null)
		{
			node.SetBinding((ScriptSession)GetAcroForm());
			node.AddNameChangedHandler(new DocumentNode2.NameChangedHandler(EnsureNameUnused));
		}
		return field;
	}
	/// <summary>
	/// Each Create helper below constructs one field class from the bag and binds it to the form,
	/// cast to ScriptSession, before returning it.
	/// </summary>
	private PropertyNode CreateSignatureField(PropertyBag3 properties, DocumentWriter2 writer)
	{
		SignatureFieldValidator field = new SignatureFieldValidator(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	private PropertyNode CreateListBox(PropertyBag3 properties, DocumentWriter2 writer)
	{
		ContainerItem field = new ContainerItem(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	private PropertyNode CreateComboBox(PropertyBag3 properties, DocumentWriter2 writer)
	{
		ContainerElement field = new ContainerElement(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	private PropertyNode CreateTextField(PropertyBag3 properties, DocumentWriter2 writer)
	{
		TextFieldWidget field = new TextFieldWidget(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	private PropertyNode CreateRadioButton(PropertyBag3 properties, DocumentWriter2 writer)
	{
		ChoiceField field = new ChoiceField(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	/// <summary>
	/// First appends fields for pending objects from startIndex onward, then merges entriesByKey.
	/// For a key with several bags, it builds every bag's field, copies each later choice field's
	/// options into the first one, and adds the last field built. For a key with one bag, it
	/// appends the bag to the pending list and builds the field from there.
	/// </summary>
	internal void RefreshFieldsFrom(int startIndex)
	{
		// The pending count is read again on every pass.
		for (int index = startIndex; index < acroForm.GetPendingObjects().Count; index++)
		{
			PropertyNode field = CreateField(index);
			if (field != null)
				AddItem(field);
		}
		if (acroForm.entriesByKey != null)
		{
			foreach (KeyValuePair<string, List<PropertyBag3>> entry in acroForm.entriesByKey)
			{
				if (entry.Value.Count > 1)
				{
					PropertyNode field = CreateField(entry.Value[0]);
					// firstChoice is null when the first bag does not give a ChoiceField, and then
					// the later options are not copied anywhere.
					ChoiceField firstChoice = field as ChoiceField;
					for (int i = 1; i < entry.Value.Count; i++)
					{
						field = CreateField(entry.Value[i]);
						if (field != null)
						{
							ChoiceField choice = field as ChoiceField;
							if (choice != null)
								for (int optionIndex = 0; optionIndex < choice.GetOptions().GetCount(); optionIndex++)
									if (firstChoice != null)
										firstChoice.GetOptions().aqle(choice.GetOptions()[optionIndex]);
						}
					}
					// The bag of the last field built for this key is added to the pending list,
					// so later index-based calls can see it.
					acroForm.GetPendingObjects().Add(field.GetProperties());
					if (field != null)
						AddItem(field);
				}
				else
				{
					// Appending the bag first lets CreateField read it back at index Count - 1.
					acroForm.GetPendingObjects().Add(entry.Value[0]);
					PropertyNode added = CreateField(acroForm.GetPendingObjects().Count - 1);
					if (added != null)
						AddItem(added);
				}
			}
		}
	}
	private PropertyNode CreateCheckBox(PropertyBag3 properties, DocumentWriter2 writer)
	{
		ListBinding field = new ListBinding(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	private PropertyNode CreatePushButton(PropertyBag3 properties, DocumentWriter2 writer)
	{
		GroupElement field = new GroupElement(properties, writer);
		field.SetBinding((ScriptSession)GetAcroForm());
		return field;
	}
	/// <summary>
	/// Picks the concrete type from the type name, compared after ToLower, and a flags integer that
	/// defaults to 0 when absent. Example: for the button name, flags 65536 (bit 16) give
	/// PushButton even when bit 15 (32768) is also set, because the push test runs first; flags 0
	/// give CheckBox. For the choice name, bit 17 (131072) selects ComboBox, otherwise ListBox. Any
	/// other name stays Null.
	/// </summary>
	internal FieldType ResolveFieldType(PdfName typeName, PropertyBag3 properties, DocumentWriter2 writer)
	{
		FieldType fieldType = FieldType.Null;
		string name = typeName.GetName();
		NumericValue flagsValue = DocumentNode2.FindAttributeOrFallback(properties, writer, StringResolver.Decode(-75576905), true) as NumericValue;
		int flags = 0;
		if (flagsValue != null)
			flags = flagsValue.IntValue();
		string lowerName = name.ToLower();
		if (lowerName == StringResolver.Decode(-75570664))
		{
			if ((flags & 1 << 16) != 0)
				fieldType = FieldType.PushButton;
			else if ((flags & 1 << 15) != 0)
				fieldType = FieldType.RadioButton;
			else
				fieldType = FieldType.CheckBox;
		}
		else if (lowerName == StringResolver.Decode(-75570666))
		{
			fieldType = FieldType.TextField;
		}
		else if (lowerName == StringResolver.Decode(-75570641))
		{
			if ((flags & 1 << 17) != 0)
				fieldType = FieldType.ComboBox;
			else
				fieldType = FieldType.ListBox;
		}
		else if (lowerName == StringResolver.Decode(-75570652))
		{
			fieldType = FieldType.SignatureField;
		}
		return fieldType;
	}
	/// <summary>
	/// Adds a field and records it in the form's top-level field array. An unreferenced field with
	/// an unused name and no parent entry goes straight into the array; while the form is running,
	/// a clashing top-level name is made unique first. Fields with a parent entry are kept only in
	/// this collection. A clashing container field is merged into the existing field of the same
	/// name instead of becoming a new item.
	/// </summary>
	protected override int AddItem(PropertyNode field)
	{
		if (field == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75570638));
		}
		field.SetBinding((ScriptSession)acroForm);

		ObjectArray2 fieldArray = null;
		bool hasParent = false;
		// An existing array entry is reused so that the new reference is appended to it; otherwise
		// a fresh array is started and written back below.
		if (acroForm.GetProperties().ContainsKey2(StringResolver.Decode(-75577849)))
		{
			ObjectArray2 existing = acroForm.GetDocument().WriteObject(acroForm.GetProperties().GetValue(StringResolver.Decode(-75577849))) as ObjectArray2;
			if (existing != null)
				fieldArray = existing;
		}
		else
		{
			fieldArray = new ObjectArray2();
		}

		// A parent entry marks the field as a kid of another field, which keeps it out of the
		// top-level array.
		if (field.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75609455))))
		{
			hasParent = true;
		}

		ValueReference reference = new ValueReference((ISource)field);
		// A field whose reference is already in the array skips this block and is only recorded in
		// pendingNames and the items.
		if (!fieldArray.Contains((PdfObject2)reference))
		{
			if (IsNameUnused(field.GetName()) && !hasParent)
			{
				fieldArray.Add((PdfObject2)new ValueReference((ISource)field));
				acroForm.GetProperties().SetEntry(StringResolver.Decode(-75577849), (PdfObject2)fieldArray);
			}
			else if (acroForm.GetIsRunning() && !hasParent)
			{
				// MakeUniqueName only compares against current item names.
				string uniqueName = MakeUniqueName(field.GetName());
				field.SetName(uniqueName);
				fieldArray.Add((PdfObject2)new ValueReference((ISource)field));
				acroForm.GetProperties().SetEntry(StringResolver.Decode(-75577849), (PdfObject2)fieldArray);
			}
			else
			{
				// A kid field with an unused name, or any kid while the form is running, is kept
				// only in this collection.
				if (IsNameUnused(field.GetName()) & hasParent || acroForm.GetIsRunning() & hasParent)
				{
					pendingNames.Add(field.GetName());
					return base.AddItem(field);
				}

				if (GetCount() > 0)
				{
					IEnumerator enumerator = this.GetEnumerator();
					while (enumerator.MoveNext())
					{
						PropertyNode current = (PropertyNode) enumerator.Current;
						// Only a container field whose name matches an existing container or text
						// field is merged; if no item matches, the loop ends and the field is
						// added normally below.
						if ((current.GetName() == field.GetName()) && field is IFieldContainer)
						{
							if (current is IFieldContainer || current is TextFieldWidget)
							{
								// Text-field target: the parent entry is removed from the new
								// field's slw() bag, mzt is called with current, and the new
								// field's kid references are appended to current's kids array.
								if (current is TextFieldWidget)
								{
									ObjectArray2 currentKids = current.GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75619268))] as ObjectArray2;
									PropertyBag3 parentProperties = (field as IFieldContainer).slw().rqw();
									if (parentProperties != null)
									{
										parentProperties.Remove(StringResolver.Decode(-75609455));
									}
									(field as IFieldContainer).slw().mzt(current);
									ObjectArray2 fieldKids = (field.GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75619268))]) as ObjectArray2;
									if (fieldKids != null)
									{
										foreach (ValueReference kid in fieldKids.GetChildren())
										{
											if (kid != null && currentKids != null)
											{
												currentKids.Add((PdfObject2)kid);
											}
										}
									}
								}
								else
								{
									// Container target: after the same parent removal and mzt
									// call, a reference to the new field's slw() object is
									// appended to current's slc, which is then stored under the
									// kids key.
									PropertyBag3 parentProperties = (field as IFieldContainer).slw().rqw();
									if (parentProperties != null)
									{
										parentProperties.Remove(StringResolver.Decode(-75609455));
									}
									(field as IFieldContainer).slw().mzt(current);
									(current as IFieldContainer).slc.Add((PdfObject2)new ValueReference((ISource)(field as IFieldContainer).slw()));
									current.GetProperties().SetEntry(StringResolver.Decode(-75619268), (PdfObject2)(current as IFieldContainer).slc);
								}
								// The merged field is not added as an item, so the returned index
								// belongs to the last existing item, not to the new field.
								return GetCount() - 1;
							}
						}
					}
				}
				else
				{
					// When the collection is empty, the field is added without recording its name
					// in pendingNames.
					return base.AddItem(field);
				}
			}
		}
		pendingNames.Add(field.GetName());
		return base.AddItem(field);
	}

	/// <summary>
	/// Inserts at index, where index equal to Count appends. Only fields that are not DocumentNode2
	/// change the form's array. When the form is locked, the new field replaces the existing field
	/// at index inside that field's parent kids array; otherwise its reference is inserted into the
	/// top-level array. The array is written back in both cases.
	/// </summary>
	protected override void InsertItem(int index, PropertyNode field)
	{
		if (index < 0 || index > GetItems().Count)
		{
			throw new IndexOutOfRangeException();
		}

		if (field == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570231));
		}

		field.SetBinding((ScriptSession)acroForm);
		ValueReference reference = new ValueReference((ISource)field);
		if (!(field is DocumentNode2))
		{
			ObjectArray2 fieldArray = null;
			if (acroForm.GetProperties().ContainsKey2(StringResolver.Decode(-75577849)))
			{
				fieldArray = acroForm.GetDocument().WriteObject(acroForm.GetProperties().GetValue(StringResolver.Decode(-75577849))) as ObjectArray2;
			}
			else
			{
				fieldArray = new ObjectArray2();
			}

			if (acroForm.IsLocked())
			{
				if (acroForm.GetFields().GetItems()[index] is PropertyNode)
				{
					PropertyNode existing = acroForm.GetFields().GetItems()[index] as PropertyNode;
					ValueReference existingReference = new ValueReference((ISource)existing);
					if (existing.GetProperties().GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75609455))))
					{
						ObjectArray2 kids = ((((existing.GetProperties().GetValue(StringResolver.Decode(-75609455)) as ValueReference).GetValue() as PropertyBag3).GetEntries())[new PdfName(StringResolver.Decode(-75619268))]) as ObjectArray2;
						for (int kidIndex = 0; kidIndex < kids.GetCount(); kidIndex++)
						{
							// Each matching kid slot is replaced in place, so the order of the
							// kids is kept.
							if ((kids[kidIndex] as ValueReference).Equals(existingReference))
							{
								kids.RemoveAt(kidIndex);
								kids.Insert(kidIndex, (PdfObject2)reference);
							}
						}
					}
				}
			}
			else
			{
				fieldArray.Insert(index, (PdfObject2)new ValueReference((ISource)field));
			}

			acroForm.GetProperties().SetEntry(StringResolver.Decode(-75577849), (PdfObject2)fieldArray);
		}

		base.InsertItem(index, field);
	}

	/// <summary>
	/// Detaches the field through AttachField and drops its name from all three name lists so the
	/// name can be used again. The null-conditional calls cover lists that IndexOfName has not
	/// built yet.
	/// </summary>
	protected override void RemoveItem(PropertyNode field)
	{
		if (field == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570236));
		}

		acroForm.AttachField(field);
		fieldNames?.Remove(field.GetName());
		pendingNames?.Remove(field.GetName());
		baseFieldNames?.Remove(field.GetName());
		base.RemoveItem(field);
	}

	/// <summary>
	/// Name cleanup and detaching run for every field item before it is removed from the base
	/// list.
	/// </summary>
	protected override void RemoveItemAt(int index)
	{
		if (index < 0 || index >= GetItems().Count)
		{
			throw new IndexOutOfRangeException();
		}

		PropertyNode item = GetItems()[index] as PropertyNode;
		PropertyNode field;
		if (item != null)
		{
			field = item;
			acroForm.AttachField(field);
			fieldNames?.Remove(field.GetName());
			pendingNames?.Remove(field.GetName());
			baseFieldNames?.Remove(field.GetName());
		}
		base.RemoveItemAt(index);
	}

	/// <summary>
	/// Walks the children from the end so that RemoveItemAt does not shift indexes still to be
	/// visited. A child whose parent-like entry equals the given reference is removed. For other
	/// children, TryRemoveLink decides whether the item is removed or reloaded through OnLoaded.
	/// </summary>
	internal void RemoveReferences(ValueReference reference)
	{
		for (int index = GetChildren().GetCount() - 1; index >= 0; index--)
		{
			PropertyBag3 properties = ((GetChildren()[index] as ValueReference).GetValue()) as PropertyBag3;
			if (properties == null)
			{
				continue;
			}
			if (properties.ContainsKey2(StringResolver.Decode(-75685735)))
			{
				ValueReference parent = properties.GetValue(StringResolver.Decode(-75685735)) as ValueReference;
				if (parent != null && parent == reference)
				{
					RemoveItemAt(index);
				}
			}
			else
			{
				bool removed;
				// The item at the same index must be a DocumentNode2 for either action to run.
				if (properties.ContainsKey2(StringResolver.Decode(-75619268)) && TryRemoveLink(properties, reference, out removed) && GetItems()[index] is DocumentNode2)
				{
					if (removed)
					{
						RemoveItemAt(index);
					}
					else
					{
						(GetItems()[index] as DocumentNode2).OnLoaded();
					}
				}
			}
		}
	}

	/// <summary>
	/// Detaches every DocumentNode2 item, then empties pendingNames and the form's pending objects
	/// before the base class clears the items.
	/// </summary>
	protected override void ClearItems2()
	{
		for (int index = 0, count = GetItems().Count; index < count; index++)
		{
			DocumentNode2 node = GetItems()[index] as DocumentNode2;
			if (node != null)
			{
				acroForm.AttachField((PropertyNode)node);
			}
		}

		pendingNames.Clear();
		acroForm.GetPendingObjects().Clear();
		base.ClearItems2();
	}

	/// <summary>
	/// A name counts as taken only if it is in pendingNames, not merely if a current item uses it.
	/// </summary>
	internal bool IsNameUnused(string name)
	{
		return !pendingNames.Contains(name);
	}

	/// <summary>
	/// Appends 0, 1, 2 and so on to the name until no current item has it. Example: with items A
	/// and A0, it tries A, then A0, and returns A1.
	/// </summary>
	internal string MakeUniqueName(string name)
	{
		List<string> existingNames = new List<string>();
		foreach (PropertyNode field in GetItems())
		{
			existingNames.Add(field.GetName());
		}

		string candidate = name;
		int suffix = 0;
		while (existingNames.IndexOf(candidate) != -1)
		{
			candidate = name + suffix.ToString();
			suffix++;
		}

		return candidate;
	}
	/// <summary>
	/// Adds the bag both as an item and as a reference in the children array; no field object is
	/// built and no name is recorded.
	/// </summary>
	internal void AppendField(PropertyBag3 field)
	{
		if (field == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75570221));
		}
		GetItems().Add((object)field);
		GetChildren().Add((PdfObject2)new ValueReference((PdfObject2)field));
	}
	/// <summary>
	/// Registered as the name-changed handler in CreateField; throwing here rejects a rename to a
	/// name already in pendingNames.
	/// </summary>
	private void EnsureNameUnused(string name)
	{
		if (!IsNameUnused(name))
		{
			throw new ArgumentException(StringResolver.Decode(-75570194));
		}

	}
	/// <summary>
	/// Rebuilds the name caches on every lookup. Lookup order is exact name,
	/// name cut at the first '[', exact label, then label cut at '['. Example: an item named a[0]
	/// is found by either a or a[0]. The first match wins.
	/// </summary>
	private int IndexOfName(string name)
	{
		int index = -1;
		fieldNames = null;
		labels = null;
		if (fieldNames == null)
		{
			fieldNames = new List<string>();
			baseFieldNames = new List<string>();
			foreach (object item in GetItems())
			{
				PropertyNode field = item as PropertyNode;
				if (field != null && field.GetName() != null)
				{
					fieldNames.Add(field.GetName());
					// Split('[')[0] keeps the text before the first '['; a name without '[' is
					// kept whole.
					baseFieldNames.Add(field.GetName().Split('[')[0]);
				}
				else
				{
					fieldNames.Add(null);
					baseFieldNames.Add(null);
				}
			}
		}

		if (fieldNames.Contains(name))
		{
			index = fieldNames.IndexOf(name);
		}
		else if (baseFieldNames.Contains(name))
		{
			index = baseFieldNames.IndexOf(name);
		}

		if (index < 0)
		{
			if (labels == null)
			{
				labels = new List<string>();
				baseLabels = new List<string>();
				foreach (object item in GetItems())
				{
					DocumentNode2 node = item as DocumentNode2;
					if (node != null)
					{
						labels.Add(node.Label());
						baseLabels.Add(node.Label().Split('[')[0]);
					}
					else
					{
						labels.Add(null);
						baseLabels.Add(null);
					}
				}
			}

			if (labels.Contains(name))
			{
				index = labels.IndexOf(name);
			}
			else if (baseLabels.Contains(name))
			{
				index = baseLabels.IndexOf(name);
			}
		}

		return index;
	}

	/// <summary>
	/// Returns true with the item at the found index; widget is null when that item is not a
	/// DocumentNode2.
	/// </summary>
	public bool TryGetWidget(string name, out DocumentNode2 widget)
	{
		widget = null;
		int index = IndexOfName(name);
		if (index > -1)
		{
			widget = GetItems()[index] as DocumentNode2;
			return true;
		}

		return false;
	}
	public bool TryGetFieldValue(string name, out string value)
	{
		// The value stays empty when the name is not found.
		value = string.Empty;
		int index = IndexOfName(name);
		if (index > -1)
		{
			TextFieldWidget textField = GetItems()[index] as TextFieldWidget;
			if (textField != null)
			{
				value = textField.Text();
				return true;
			}
		}

		return false;
	}
	private FormDataManager acroForm;
	/// <summary>
	/// Rebuilt by IndexOfName on every lookup; removals also delete entries.
	/// </summary>
	private List<string> fieldNames;
	private List<string> baseFieldNames;
	/// <summary>
	/// Label caches rebuilt by IndexOfName on every lookup.
	/// </summary>
	private List<string> labels;
	private List<string> baseLabels;
	/// <summary>
	/// Names that IsNameUnused treats as taken; AddItem fills the list and ClearItems2 empties it.
	/// </summary>
	internal List<string> pendingNames = new List<string>();
}
