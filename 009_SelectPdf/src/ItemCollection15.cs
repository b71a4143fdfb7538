/*
 * Keeps two parallel lists of form fields: the inherited item list of field objects, and
 * _itemArray, an array of indirect references that ISource.Provide hands out. Index i in one list
 * always matches index i in the other. Adding a field also attaches its widget to its page and
 * registers each kid with the shared structure tree builder, and only then gives the field its
 * sequence number. AttachAndSync clones a field for a target page through CloneNode. CloneNode
 * either relinks the kids to that page's matching annotation entries or, when the importer is
 * copying, copies the kids into the page's annotation array.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// Collection of form fields. Fields are indexed from 0 to Count - 1.
/// </summary>
public class ItemCollection15 : ObjectCollection2, ISource
{
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  private Dictionary<string, int> _nameIndex;
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  internal string Caption = StringResolver.Decode(-75576992);

  /// <summary>
  /// Holds one indirect reference per field, in the same order as GetItems(); every add, insert,
  /// removal and clear updates both lists.
  /// </summary>
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  private ObjectArray2 _itemArray = new ObjectArray2();
  /// <summary>Initialize a new instance of the collection.</summary>
  public ItemCollection15()
  {
  }
  /// <summary>Gets <see cref="PropertyNode"/> with the specified index.</summary>
  [System.Runtime.CompilerServices.IndexerName("Item")]
  [DebuggerBrowsable(DebuggerBrowsableState.Never)]
  public virtual PropertyNode this[int index] { get { return (PropertyNode)GetItems()[index]; } }
  /// <summary>Gets <see cref="PropertyNode"/> with the specified name.</summary>
  public PropertyNode FindByName(string name)
  {
    if (name == null)
    {
      throw new ArgumentNullException(StringResolver.Decode(-75577069));
    }
    if (name == string.Empty)
    {
      throw new ArgumentException(StringResolver.Decode(-75577042));
    }
    // The lookup compares against the stored name prefix, so a field named "box[0]" is found by
    // passing "box".
    int index = IndexOfName(name);
    if (index == -1)
    {
      throw new ArgumentException(StringResolver.Decode(-75577650));
    }
    return this[index];
  }
  /// <summary>
  /// Gets the array that holds references to the fields.
  /// </summary>
  internal ObjectArray2 GetChildren()
  {
    // Returns the live array, not a copy, so any caller that changes it must keep GetItems() in
    // step.
    return _itemArray;
  }
  /// <summary>Appends a field to the end of collection.</summary>
  /// <param name="item">The field to add.</param>
  /// <returns>The collection index at which the field has been added.</returns>
  public int Add3(PropertyNode item)
  {
    if (item == null)
    {
      throw new ArgumentNullException(StringResolver.Decode(-75577643));
    }
    // The returned index comes from AddItem and equals Count - 1 after the add; adding to a
    // three-field collection returns 3.
    return AddItem(item);
  }
  internal void AddNamed(LayoutContainer container, string name)
  {
    // A null container is ignored without an error.
    if (container != null)
    {
      AddNamedEntry(container, name);
    }
  }
  /// <summary>Inserts a field into collection at specified zero-based index.</summary>
  /// <param name="index">The index at which the field is to be inserted.</param>
  /// <param name="item">The field to insert.</param>
  public void InsertAt(int index, PropertyNode item)
  {
    if (item == null)
    {
      throw new ArgumentNullException(StringResolver.Decode(-75577632));
    }
    InsertItem(index, item);
  }
  /// <summary>Determines whether the collection contains the field.</summary>
  /// <param name="item">The field to locate.</param>
  public bool Contains(PropertyNode item)
  {
    return GetItems().Contains((object)item);
  }
  /// <summary>Returns the zero-based index of the first occurrence of a field in the collection.</summary>
  /// <param name="item">The field to locate in collection.</param>
  /// <returns>The zero-based index of the first occurrence of a field in the collection.</returns>
  public int IndexOf2(PropertyNode item)
  {
    if (item == null)
    {
      throw new ArgumentNullException(StringResolver.Decode(-75577601));
    }
    return GetItems().IndexOf((object)item);
  }
  /// <summary>Removes the first occurrence of a field from collection.</summary>
  /// <param name="item">The field to remove.</param>
  public void Remove3(PropertyNode item)
  {
    if (item == null)
    {
      throw new ArgumentNullException(StringResolver.Decode(-75577718));
    }
    RemoveItem(item);
  }
  /// <summary>Removes the field at specified index from collection.</summary>
  /// <param name="index">The zero-based index of the field to remove.</param>
  public void RemoveAt3(int index)
  {
    RemoveItemAt(index);
  }
  /// <summary>Removes all fields from collection.</summary>
  public void Clear3()
  {
    ClearItems2();
  }

  /// <summary>
  /// Adds a clone of the field made for canvas, rather than the field itself, and returns the
  /// clone's index.
  /// </summary>
  internal int AttachAndSync(PropertyNode item, DocumentCanvas canvas)
  {
    PropertyNode node = null;
    // Only DocumentNode2 fields are cloned for the canvas.
    if (item is DocumentNode2)
    {
      node = CloneNode(item as DocumentNode2, canvas);
    }
    int index = AddItem(node);
    // After the add, the clone's read-only flag is set from the source field, so the copy carries
    // the source setting.
    if (item is DocumentNode2 && node.IsReadOnly() != (item as DocumentNode2).IsReadOnly())
    {
      node.SetReadOnly((item as DocumentNode2).IsReadOnly());
    }
    return index;
  }

  protected virtual void AddNamedEntry(LayoutContainer container, string name)
  {
    // Builds a new dictionary whose kids entry is the container's drawOperations children array
    // and whose name entry is the given name, stored behind an indirect reference so that children
    // can point back to it.
    PropertyBag3 entry = new PropertyBag3();
    entry.GetEntries().Add(new PdfName(StringResolver.Decode(-75619268)), (PdfObject2)container.drawOperations.GetChildren());
    entry.GetEntries().Add(new PdfName(StringResolver.Decode(-75685771)), (PdfObject2)new TextValue(name));
    ValueReference reference = new ValueReference((PdfObject2)entry);
    _itemArray.Add((PdfObject2)reference);
    foreach (ValueReference child in container.drawOperations.GetChildren())
    {
      if (child == null)
      {
        continue;
      }
      PropertyBag3 childEntry = child.GetValue() as PropertyBag3;
      // Only children that themselves carry both a kids entry and a name entry get a parent entry
      // pointing at the new dictionary; other children are left unchanged.
      if (childEntry.ContainsKey3(new PdfName(StringResolver.Decode(-75619268))) && childEntry.ContainsKey3(new PdfName(StringResolver.Decode(-75685771))))
      {
        childEntry.GetEntries().Add(new PdfName(StringResolver.Decode(-75609455)), (PdfObject2)reference);
      }
    }
    // The item list receives the children array itself, which keeps one item-list entry per
    // _itemArray entry.
    GetItems().Add((object)container.drawOperations.GetChildren());
    _nameIndex = null;
  }

  /// <summary>Adds a field to the end of collection.</summary>
  /// <param name="item">The field to add.</param>
  protected virtual int AddItem(PropertyNode item)
  {
    // Before it is registered, the widget is put into its page's annotations: PdfPage4 pages use
    // EnsureAnnotations, PageElement pages use their renderer, and pages of other types get
    // nothing.
    if (item is WidgetAnnotation)
    {
      WidgetAnnotation widget = item as WidgetAnnotation;
      if (item.GetPage() is PdfPage4)
      {
        (item.GetPage() as PdfPage4).EnsureAnnotations().Add((ContentElement)widget.Model());
      } else if (item.GetPage() is PageElement)
      {
        (item.GetPage() as PageElement).GetRenderer().Add((ContentElement)widget.Model());
      }
    } else if (item is ElementBinder)
    {
      ElementBinder binder = item as ElementBinder;
      if (item.GetPage() is PdfPage4)
      {
        PdfPage4 page = item.GetPage() as PdfPage4;
        // A binder's widget may already be on the page, so it is added only when absent, which
        // keeps one annotation per widget.
        if (!page.EnsureAnnotations().Contains(binder.GetWidget()))
        {
          page.EnsureAnnotations().Add((ContentElement)binder.GetWidget());
        }
      } else if (item.GetPage() is PageElement)
      {
        PageElement pageElement = item.GetPage() as PageElement;
        if (!pageElement.GetRenderer().Contains(binder.GetWidget()))
        {
          pageElement.GetRenderer().Add((ContentElement)binder.GetWidget());
        }
      }
    }
    // Both lists are appended together, so the field's reference and the field object share the
    // same index.
    _itemArray.Add((PdfObject2)new ValueReference((ISource)item));
    GetItems().Add((object)item);
    // Each kid that resolves through an indirect reference to a dictionary is registered with the
    // shared StructureTreeBuilder. The field's own StyleSettings definition is used when it has
    // one, and a new form-kind StyleSettings otherwise; nothing is registered when the shared
    // cache is null.
    if (item.GetProperties() != null && item.GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
    {
      ObjectArray2 kids = item.GetProperties().GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
      if (kids != null)
      {
        for (int i = 0; i < kids.GetCount(); i++)
        {
          ValueReference kid = kids.GetChildren()[i] as ValueReference;
          if (kid != null)
          {
            PropertyBag3 kidNode = kid.GetValue() as PropertyBag3;
            StructureTreeBuilder builder = AnnotationObject.GetSharedCache();
            if (kidNode != null && builder != null)
            {
              if (item.GetDefinition() != null && item.GetDefinition() is StyleSettings)
              {
                builder.AddChildNode(item.GetDefinition() as StyleSettings, item.GetPage(), kidNode);
              } else
              {
                builder.AddChildNode(new StyleSettings(AnnotationKind.Form), item.GetPage(), kidNode);
              }
            }
          }
        }
      }
    }
    // The sequence number equals the new position; the fifth field added gets 4.
    _nameIndex = null;
    item.SetSequence(GetItems().Count - 1);
    return GetItems().Count - 1;
  }
  /// <summary>Inserts a field into collection at index position.</summary>
  /// <param name="index">The zero-based index at which the field should be inserted.</param>
  /// <param name="item">The field to insert.</param>
  protected virtual void InsertItem(int index, PropertyNode item)
  {
    // Only the two lists change here; the widget is not attached to any page and no sequence
    // number is assigned.
    _itemArray.Insert(index, (PdfObject2)new ValueReference((ISource)item));
    GetItems().Insert(index, (object)item);
    _nameIndex = null;
  }
  /// <summary>Removes a field from collection.</summary>
  /// <param name="item">The field to remove.</param>
  protected virtual void RemoveItem(PropertyNode item)
  {
    // The index is taken before the removal so that the same position can be cut from _itemArray.
    int index = GetItems().IndexOf((object)item);
    _itemArray.RemoveAt(index);
    GetItems().Remove((object)item);
    _nameIndex = null;
  }
  /// <summary>Removes the field at specified index from collection.</summary>
  /// <param name="index">The zero-based index of the field to remove.</param>
  protected virtual void RemoveItemAt(int index)
  {
    _itemArray.RemoveAt(index);
    GetItems().RemoveAt(index);
    _nameIndex = null;
  }
  /// <summary>Removes all fields from collection.</summary>
  protected virtual void ClearItems2()
  {
    _itemArray.Clear();
    GetItems().Clear();
    _nameIndex = null;
  }

  /// <summary>
  /// Removes from the parent's kids array every kid whose page entry is the target reference, and
  /// returns true if any was removed. isEmpty reports whether the kids array is empty afterwards,
  /// which is also true when it was empty to begin with.
  /// </summary>
  internal bool TryRemoveLink(PropertyBag3 parent, ValueReference target, out bool isEmpty)
  {
    bool result = false;
    isEmpty = false;
    if (parent.ContainsKey2(StringResolver.Decode(-75619268)))
    {
      ObjectArray2 kids = parent.GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
      if (kids != null)
      {
        // Walking from the end means that removing index i never shifts the kids still to be
        // visited.
        for (int i = kids.GetCount() - 1; i >= 0; i--)
        {
          ValueReference pageReference = null;
          PropertyBag3 kid = null;
          // Kids may be stored directly or behind an indirect reference; both forms are examined.
          if (kids[i] is ValueReference)
          {
            kid = (kids[i] as ValueReference).GetValue() as PropertyBag3;
          } else
          {
            kid = kids[i] as PropertyBag3;
          }

          if (kid != null && kid.ContainsKey2(StringResolver.Decode(-75685735)))
          {
            pageReference = kid.GetValue(StringResolver.Decode(-75685735)) as ValueReference;
          }

          if (pageReference != null && pageReference == target)
          {
            kids.RemoveAt(i);
            // Each removal marks the array as changed.
            kids.MarkDirty();
            result = true;
          }
        }

        if (kids.GetCount() == 0)
        {
          isEmpty = true;
        }
      }
    }

    return result;
  }

  /// <summary>
  /// Takes one of two routes. When the document's importer is not copying, the clone reuses
  /// annotation dictionaries already on the target page, at the same positions they hold on the
  /// source page. Otherwise new kid dictionaries are copied and appended to the target page's
  /// annotation array.
  /// </summary>
  private PropertyNode CloneNode(DocumentNode2 node, DocumentCanvas canvas)
  {
    if (!(canvas as PdfPage4).GetDocument().GetImporter().IsCopying())
    {
      PropertyBag3 properties = node.GetProperties();
      PropertyBag3 sourcePageNode = node.GetPage().GetDocumentNode();
      PropertyBag3 targetPageNode = canvas.GetDocumentNode();
      node = node.CloneFor(canvas) as DocumentNode2;
      // The kids and both pages' annotation arrays are resolved through the clone's resolver,
      // starting from the source field and page dictionaries captured before cloning.
      ObjectArray2 kids = node.Resolver().WriteObject(properties.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
      ObjectArray2 sourceAnnots = node.Resolver().WriteObject(sourcePageNode.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
      ObjectArray2 targetAnnots = node.Resolver().WriteObject(targetPageNode.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
      if (kids != null)
      {
        // The kids array is copied before relinking, so the source field's array is not rewritten.
        kids = new ObjectArray2(kids);
        node.GetProperties().SetValue(StringResolver.Decode(-75619268), (PdfObject2)kids);
        RelinkKids(kids, sourceAnnots, targetAnnots, (PropertyNode)node);
        // The clone keeps no page entry of its own once its kids are relinked.
        node.GetProperties().Remove(StringResolver.Decode(-75685735));
      } else
      {
        ValueReference reference = new ValueReference((PdfObject2)properties);
        // A field without kids is found by its position in the source page's annotations, and the
        // dictionary at the same position on the target page becomes the clone's properties; index
        // 2 maps to targetAnnots[2]. If it is not found, the clone keeps its cloned properties.
        int index = sourceAnnots.IndexOf((PdfObject2)reference);
        if (index >= 0)
        {
          node.SetProperties(DocumentWriter2.UnwrapIndirect(targetAnnots[index]) as PropertyBag3);
        }
      }
      return node;
    }

    // count records how many annotation entries the target page had before this field, or 0 when a
    // new array is created and stored on the page.
    ObjectArray2 annots = null;
    int count = 0;
    if (canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
    {
      annots = canvas.GetChildList();
      count = annots.GetCount();
    } else
    {
      annots = new ObjectArray2();
      canvas.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), (PdfObject2)annots);
    }
    PropertyNode clone = node.CloneFor(canvas);
    // For text field widgets, the value stored under the Decode(-75685825) key is marked Flagged,
    // whether it is held directly or through an indirect reference.
    if (clone is TextFieldWidget)
    {
      PropertyBag3 fieldProperties = (clone as TextFieldWidget).GetProperties();
      if (fieldProperties.ContainsKey2(StringResolver.Decode(-75685825)))
      {
        if (fieldProperties.GetValue(StringResolver.Decode(-75685825)) is TextValue)
        {
          (fieldProperties.GetValue(StringResolver.Decode(-75685825)) as TextValue).Flagged = true;
        } else if (fieldProperties.GetValue(StringResolver.Decode(-75685825)) is ValueReference)
        {
          ((fieldProperties.GetValue(StringResolver.Decode(-75685825)) as ValueReference).GetValue() as TextValue).Flagged = true;
        }
      }
    }
    // Signature fields never have their kids copied; they take the else branch and are added as
    // one annotation.
    bool isSignature = false;
    if (clone is SignatureFieldValidator)
    {
      isSignature = true;
    }
    ObjectArray2 sourceKids = node.Resolver().WriteObject(node.GetProperties().GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
    if (sourceKids != null && sourceKids.GetCount() > 0 && !isSignature)
    {
      DocumentWriter2 writer = (canvas as PdfPage4).GetDocument().GetImporter().GetWriter();
      if (clone is ListBinding)
      {
        ListBinding list = clone as ListBinding;
        // A list binding's cells are cleared before any kids are copied into it.
        if (list.Cells().GetCount() > 0)
        {
          list.Cells().ClearItems();
        }
      }
      for (int i = 0; i < sourceKids.GetCount(); i++)
      {
        PropertyBag3 kid = DocumentWriter2.UnwrapIndirect(sourceKids[i]) as PropertyBag3;
        // Each kid is copied with its parent and page entries removed first; the copy's parent is
        // then set to the clone, and its page entry is set below.
        PropertyBag3 copySource = new PropertyBag3(kid);
        PdfName parentKey = new PdfName(StringResolver.Decode(-75609455));
        PdfName pageKey = new PdfName(StringResolver.Decode(-75685735));
        copySource.Remove(parentKey);
        copySource.Remove(pageKey);
        PropertyBag3 copy = copySource.CreateCopy(writer) as PropertyBag3;
        copy[parentKey] = (PdfObject2)new ValueReference((ISource)clone);
        DocumentCanvas page = null;
        bool attach = false;
        // A kid with a page entry is copied only if that page maps, through the resolver's object
        // cache, to this very canvas; kids on other pages, or on pages missing from the cache, are
        // skipped.
        if (kid.ContainsKey3(pageKey))
        {
          PropertyBag3 pageNode = DocumentWriter2.UnwrapIndirect(kid[pageKey]) as PropertyBag3;
          if (pageNode == null || !node.Resolver().GetObjectCache().ContainsKey((PdfObject2)pageNode) || node.Resolver().GetObjectCache()[(PdfObject2)pageNode] == null)
          {
            continue;
          }
          page = node.Resolver().GetObjectCache()[(PdfObject2)pageNode] as DocumentCanvas;
          if ((object)page != (object)canvas)
          {
            continue;
          }
          copy[pageKey] = (PdfObject2)new ValueReference((ISource)page);
          attach = true;
        } else
        {
          // A kid without a page entry is assigned to the canvas, and is attached only if the
          // owning field's page lists it among its annotations.
          copy[pageKey] = (PdfObject2)new ValueReference((ISource)canvas);
          page = canvas;
          PropertyBag3 ownerPageNode = node.GetPage().GetDocumentNode();
          if (ownerPageNode != null)
          {
            ObjectArray2 ownerAnnots = node.Resolver().WriteObject(ownerPageNode.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            if (ownerAnnots != null && ownerAnnots.Contains(sourceKids[i]))
            {
              attach = true;
            }
          }
        }
        if (attach)
        {
          // The clone gets an attribute for the copy, and that attribute's cached entry is pointed
          // at the page when one was already set.
          ElementProxy proxy = (clone as DocumentNode2).CreateAttribute(copy);
          if (proxy != null && proxy.ResolveCachedEntry() != null && page != null)
          {
            proxy.SetCachedEntry(page);
          }
          // Entries past count are trimmed before appending, so the copies this method adds sit
          // directly after the page's earlier annotations. With 3 earlier entries and a stray
          // fourth, the fourth is removed, the copy becomes index 3, and count becomes 4.
          annots = canvas.GetChildList();
          if (count < annots.GetCount())
          {
            for (int j = annots.GetCount() - 1; j >= count; j--)
            {
              annots.RemoveAt(j);
            }
          }
          annots.Add((PdfObject2)new ValueReference((PdfObject2)copy));
          count++;
        }
      }
    } else
    {
      annots = canvas.GetChildList();
      if (count < annots.GetCount())
      {
        for (int j = annots.GetCount() - 1; j >= count; j--)
        {
          annots.RemoveAt(j);
        }
      }
      // Fields with no kids, and signature fields, are appended as a single annotation after the
      // same trim.
      annots.Add((PdfObject2)new ValueReference((ISource)clone));
      count++;
    }
    return clone;
  }

  /// <summary>
  /// Replaces each kid reference with the entry at the same position in the target annotation array
  /// and points that entry's parent at owner.
  /// </summary>
  private void RelinkKids(ObjectArray2 kids, ObjectArray2 sourceAnnots, ObjectArray2 targetAnnots, PropertyNode owner)
  {
    if (kids != null)
    {
      DocumentNode2 node = owner as DocumentNode2;
      int count = kids.GetCount();
      for (int i = 0; i < count; i++)
      {
        ValueReference kid = kids[i] as ValueReference;
        if (sourceAnnots == null)
        {
          continue;
        }
        // When the kid is not on the given source page, every page of the resolver's document is
        // searched for a mapped target page whose annotation count matches that of the kid's own
        // page. The arrays found there replace sourceAnnots and targetAnnots for this kid and for
        // later kids.
        int index = sourceAnnots.IndexOf((PdfObject2)kid);
        if (index < 0 && node != null)
        {
          ItemCollection pages = (node.Resolver().GetDocument() as PdfDocument3).GetPages();
          Dictionary<PdfObject2, object> cache = node.Resolver().GetObjectCache();
          for (int j = 0; j < pages.GetRootDepth(); j++)
          {
            DocumentCanvas sourcePage = pages[j];
            DocumentCanvas page = cache.ContainsKey(((ISource)sourcePage).Provide()) ? cache[((ISource)sourcePage).Provide()] as DocumentCanvas : null;
            if (page != null)
            {
              targetAnnots = node.Resolver().WriteObject(page.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
              PropertyBag3 kidNode = DocumentWriter2.UnwrapIndirect(kids[i]) as PropertyBag3;
              if (kidNode != null && kidNode.ContainsKey2(StringResolver.Decode(-75685735)))
              {
                PropertyBag3 pageNode = DocumentWriter2.UnwrapIndirect(kidNode.GetValue(StringResolver.Decode(-75685735))) as PropertyBag3;
                if (pageNode != null)
                {
                  sourceAnnots = node.Resolver().WriteObject(pageNode.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
                  DocumentCanvas kidPage = cache.ContainsKey((PdfObject2)pageNode) ? cache[(PdfObject2)pageNode] as DocumentCanvas : null;
                  if (kidPage != null && (object)kidPage == (object)page && sourceAnnots != null && targetAnnots != null && sourceAnnots.GetCount() == targetAnnots.GetCount())
                  {
                    index = sourceAnnots.IndexOf((PdfObject2)kid);
                    if (index >= 0)
                    {
                      break;
                    }
                  }
                }
              }
            }
          }
        }
        // Kids with no match are left as they are.
        if (index >= 0 && targetAnnots != null)
        {
          PdfObject2 target = targetAnnots[index];
          // Removing and then inserting keeps the replacement at position i.
          kids.RemoveAt(i);
          kids.Insert(i, target);
          PropertyBag3 targetNode = DocumentWriter2.UnwrapIndirect(target) as PropertyBag3;
          if (targetNode != null && targetNode.ContainsKey2(StringResolver.Decode(-75609455)))
          {
            targetNode[StringResolver.Decode(-75609455)] = (PdfObject2)new ValueReference((ISource)owner);
          }
        }
      }
    }
  }

  /// <summary>
  /// Builds the name map from the current items when it is missing, keyed by the part of each name before the
  /// first '[' (so "box[0]" is stored as "box"), with the item's position as the value.
  /// </summary>
  private int IndexOfName(string name)
  {
    int counter = -1;
    if (_nameIndex == null)
    {
      _nameIndex = new Dictionary<string, int>();
      foreach (PropertyNode item in GetItems())
      {
        counter++;
        string[] nameAndIndex = item.GetName().Split(new char[] { '[' });
        if (!_nameIndex.ContainsKey(nameAndIndex[0]))
        {
          _nameIndex.Add(nameAndIndex[0], counter);
        }
      }
    }
    int index = -1;
    if (!_nameIndex.TryGetValue(name, out index))
    {
      index = -1;
    }
    return index;
  }
  /// <summary>
  /// The collection is written out as _itemArray, so writers see the field references rather than
  /// the field objects.
  /// </summary>
  PdfObject2 ISource.Provide() { return _itemArray; }
}
