/*
 * Wraps a document's interactive-form dictionary and the fields beneath it. Create reads that
 * dictionary from the root under aejj, optionally building and attaching a fresh one, and the
 * constructor loads all fields into NamedItems right away. Adding or linking a field resolves a
 * page and may fold a single afol widget kid into the field before registering it there through
 * ElementScope links. Every setter runs through SetAttribute and then Flush, which either flushes
 * the base object or marks the document modified. changeTracker and Enabled drive IsDirty,
 * ClearTracker and the handling of afba.
 */
using System;
using System.Collections.Generic;
/// <summary>
/// Represents the AcroForm element in PDF documents.
/// </summary>
public sealed partial class ElementWrapper2 : NodeBase3<AttributeSet> {
      /// <summary>
      /// Used for page lookup, root access and marking the document modified; Create assigns it
      /// again after construction.
      /// </summary>
      protected internal Context Context;
      /// <summary>
      /// Create fills this from GetParent(), or with a new empty AttributeSet when that returns
      /// null, so any form returned by Create has it set.
      /// </summary>
      private AttributeSet resources;
      /// <summary>
      /// Built in the constructor and replaced in Create. ClearTracker sets it to null, and IsDirty
      /// stays false after that.
      /// </summary>
      private ChangeTracker changeTracker;
      /// <summary>
      /// Only SetEnabled writes this; passing true also removes afba from the dictionary and
      /// flushes.
      /// </summary>
      protected internal bool Enabled = true;
      /// <summary> Contains the form fields (InternalFormField) of the interactive form
      /// <para>The key in the dictionary is the full qualified name of the field (ex: ProductInfo.Price)</para>
      /// </summary>
      protected internal System.Collections.Generic.IDictionary<string, InternalFormField> NamedItems = new InsertionOrderDictionary<string, InternalFormField>();
      private System.Collections.Generic.ICollection<InternalFormField> fieldList = new ItemList2<InternalFormField>();
      /// <summary>
      /// GetItems runs here, so NamedItems is filled (and GetItemsRoot may create an empty aetd
      /// list) before changeTracker is assigned.
      /// </summary>
      private ElementWrapper2(AttributeSet dict, Context context) : base(dict) {
            Context = context;
            GetItems();
            changeTracker = new ChangeTracker(dict);
      }
      private static ILogWriter logger = LogFactory.pee(typeof(ElementWrapper2));
      /// <summary> Returns an AcroForm object from the specified document (if the document contains one). </summary>
      public static ElementWrapper2 Create(Context context, bool create) {
            // If nothing is stored under aejj and create is false, the method returns null. If
            // create is true, a fresh form is attached to the root and the document is marked
            // modified.
            AttributeSet dict = context.hwb().lqq().aagu(AttributeKey.aejj);
            ElementWrapper2 form = null;
            if (dict == null) {
                  if (create) {
                        //No AcroForm in current PDF
                        form = new ElementWrapper2(new NodeList());
                        form.ujl(context);
                        //Set the AcroForm to Root
                        context.hwb().ibb(AttributeKey.aejj, form.lqq());
                        //Set the PDF document as modified
                        context.hwb().ujm();
                  }
            }
            else {
                  form = new ElementWrapper2(dict, context);
            }
            // Both paths share this setup. Here Context and changeTracker are reassigned from
            // context, replacing the tracker the constructor built from the dictionary.
            if (form != null) {
                  form.resources = form.GetParent();
                  if (form.resources == null) {
                        //The AcroForm does not contain a resource dictionary
                        form.resources = new AttributeSet();
                  }
                  form.Context = context;
                  form.changeTracker = new ChangeTracker(context);
            }
            return form;
      }
      public void AddItem(InternalFormField field) {
            // Calls Context.hvp() first when hvq() reports 0, then passes the field to unq with
            // the Section from hvo().
            if (Context.hvq() == 0)
                  Context.hvp();
            Section page = Context.hvo();
            unq(field, page);
      }
      public void LinkItem(InternalFormField field, Section page) {
            // Returns untouched when the kids are null or when wlb() reports other than one;
            // otherwise only the first kid is examined.
            AttributeSet fieldDict = field.lqq();
            NodeList kids = field.xzl();
            if (kids == null || kids.wlb() != 1) {
                  return;
            }
            AttributeSet kid = (AttributeSet)kids.piq(0);
            AttributeKey kidSubtype = kid.aagx(AttributeKey.afkg);
            if (kidSubtype != null) {
                  // A kid whose afkg equals afol is merged into the field when kid.aagt(aeva) is
                  // false. Registration is then non-strict, so no CryptoException4 can come from
                  // RegisterWidget here.
                  if (kidSubtype.Equals(AttributeKey.afol)) {
                        if (!kid.aagt(AttributeKey.aeva)) {
                              MergeWidget(fieldDict, kid);
                        }
                        RegisterWidget(page, fieldDict, false);
                  }
            }
      }
      /// <summary> Returns a dictionary of all the fields in the acroform. This method is NOT threadsafe.</summary>
      public System.Collections.Generic.IDictionary<string, InternalFormField> GetItems() {
            // Loading is lazy and keyed on Count, so a form with no fields repeats LoadItems on
            // every call.
            if (NamedItems.Count == 0) {
                  //Load Forms
                  NamedItems = LoadItems(GetItemsRoot());
            }
            return NamedItems;
      }
      /// <summary> Gets the PDF document in which the acroform is placed. </summary>
      public Context GetContext() {
            return this.Context;
      }
      /// <summary> Sets whether the field values should be regenerated or not. If the value is <b>true</b>
      /// the field values should be regenerated when loaded. </summary>
      public ElementWrapper2 SetFlag(bool value) {
            // WarnIfAtLeast picks the branch. When it returns false, afba is written with value
            // through SetAttribute, which flushes. Otherwise afba is removed and Flush is called
            // directly, and value is ignored.
            if (!ThresholdLogger.WarnIfAtLeast(Context, AttributeNames2.htc, StringTable.qdu(-1703361465))) {
                  //Add dirty flag
                  SetAttribute(AttributeKey.afba, (Value)BooleanValue.pku(value));
            }
            else {
                  //Clear dirty flag
                  lqq().aagr(AttributeKey.afba);
                  Flush();
            }
            return this;
      }
      /// <summary> Checks if a field has the needappearances flag set. If true the field values need to be regenerated.</summary>
      public BooleanValue GetFlag() {
            return lqq().aagz(AttributeKey.afba);
      }
      /// <summary> Sets the flags for the AcroForm.</summary>
      public ElementWrapper2 SetFlags(int flags) {
            return SetAttribute(AttributeKey.afij, (Value)new NumberValue(flags));
      }
      public ElementWrapper2 AddFlags(int flags) {
            // Reads the current afij number (0 when absent), ORs in the new bits and writes back.
            // For example, an existing 2 with flags 4 stores 6.
            int n = ReadFlags();
            n |= flags;
            return SetFlags(n);
      }
      /// <summary> Gets the flag for the AcroForm.</summary>
      public int ReadFlags() {
            NumberValue number = lqq().aagw(AttributeKey.afij);
            if (number != null) {
                  return number.idc();
            }
            return 0;
      }
      /// <summary> Sets the DA (default appearance) for the acro form.</summary>
      public ElementWrapper2 SetChildren(NodeList list) {
            return SetAttribute(AttributeKey.aeoc, (Value)list);
      }
      /// <summary> Gets the DA (default appearance) for the acro form.</summary>
      public NodeList GetChildren() {
            return lqq().aags(AttributeKey.aeoc);
      }
      /// <summary> Sets the DR (default resources) for the acro form.</summary>
      public ElementWrapper2 SetParent(AttributeSet dict) {
            return SetAttribute(AttributeKey.aerh, (Value)dict);
      }
      /// <summary> Gets the DR (default resources) for the acro form. </summary>
      public AttributeSet GetParent() {
            return lqq().aagu(AttributeKey.aerh);
      }
      /// <summary> Sets the Q (default quadding) for the acro form.</summary>
      public ElementWrapper2 SetName(string text) {
            return SetAttribute(AttributeKey.aepl, (Value)new TextValue(text));
      }
      /// <summary> Gets the Q (default quadding) for the acro form. </summary>
      public TextValue GetName() {
            return lqq().aagy(AttributeKey.aepl);
      }
      /// <summary> Sets the SigFlags for the acro form.</summary>
      public ElementWrapper2 SetLevel(int level) {
            return SetAttribute(AttributeKey.affp, (Value)new NumberValue(level));
      }
      public NumberValue GetLevel() {
            return lqq().aagw(AttributeKey.affp);
      }
      /// <summary> Sets the CO (Calculation Order) array for the Name.</summary>
      public ElementWrapper2 SetTarget(AttributeNode node) {
            // SetTarget and SetTargetGroup both write afou, so each replaces whatever the other
            // stored.
            return SetAttribute(AttributeKey.afou, (Value)node);
      }
      /// <summary> Sets the CO (Calculation Order) kid. </summary>
      public ElementWrapper2 SetTargetGroup(NodeList list) {
            return SetAttribute(AttributeKey.afou, (Value)list);
      }
      /// <summary> Gets the CO kid. </summary>
      public Value GetTarget() {
            // Returned as a plain Value because afou may hold either the AttributeNode or the
            // NodeList form.
            return lqq().tja(AttributeKey.afou);
      }
      /// <summary> This property should be used when Acrobat 9 is reader and field values should be regenerated.  
      /// Regenerate field values using NeedAppearances flag does not work and in some cases causes Acrobat 9 to crash.
      /// So NeedAppearances should be false.</summary> 
      public bool GetEnabled() {
            return Enabled;
      }
      public void SetEnabled(bool enabled) {
            // Enabling strips any afba entry and flushes before the field is set; disabling
            // changes only the field.
            if (enabled) {
                  lqq().aagr(AttributeKey.afba);
                  Flush();
            }
            Enabled = enabled;
      }
      /// <summary> Returns the acroform field with the specified fully qualified name. </summary>
      /// <returns> a (new) instance of the field, or null if the specifed field could not be found </returns>
      public InternalFormField FindItem(string name) {
            // The field found by unr is not returned itself. A new InternalFormField is built over
            // lqq().adql().idk(Context), so each call gives the caller a separate wrapper. A name
            // unr does not find gives null.
            InternalFormField field = unr(name);
            if (field != null) {
                  return new InternalFormField((AttributeSet)field.lqq().adql().idk(Context));
            }
            return null;
      }
      /// <summary> Changes the object identified by the specified fully qualified name. </summary>
      /// <param name="field"> the new value for the object </param>
      public void AddNamedItem(string name, InternalFormField field) {
            // Passes name only to unt. The field is then added through AddItem, which ties it to
            // the page from Context.hvo().
            ElementWrapper2 @this = this;
            @this.unt(name);
            AddItem(field);
      }
      protected internal NodeList GetItemsRoot() {
            // A missing aetd list is logged, created empty and stored in the dictionary, so later
            // calls return that same list.
            NodeList list = lqq().aags(AttributeKey.aetd);
            if (list == null) {
                  logger.hgk(StringTable.qdu(-1703359722));
                  list = new NodeList();
                  lqq().aagt(AttributeKey.aetd, (Value)list);
            }
            return list;
      }
      protected internal override bool IsLeaf() {
            return false;
      }
      private System.Collections.Generic.IDictionary<string, InternalFormField> LoadItems(NodeList list) {
            // Hands a fresh insertion-ordered dictionary to unp, which fills it from list.
            return unp(list, new InsertionOrderDictionary<string, InternalFormField>());
      }
      private AttributeSet ProcessKids(NodeList kids, AttributeSet parent, Section page) {
            // A single kid is checked as a possible widget. With several kids, each one's aexv
            // list is walked recursively. Every path returns the parent it was given.
            if (kids.wlb() == 1) {
                  //Looks like a radio button
                  AttributeSet kid = (AttributeSet)kids.piq(0);
                  AttributeKey kidSubtype = kid.aagx(AttributeKey.afkg);
                  if (kidSubtype != null) {
                        if (kidSubtype.Equals(AttributeKey.afol)) {
                              // Registration here is strict, unlike in LinkItem. If kid.aagt(aeva)
                              // is false the kid is merged into parent and parent is registered;
                              // otherwise the kid itself is registered.
                              if (!kid.aagt(AttributeKey.aeva)) {
                                    MergeWidget(parent, kid);
                                    RegisterWidget(page, parent, true);
                                    return parent;
                              }
                              RegisterWidget(page, kid, true);
                              return parent;
                        }
                  }
                  //Check for widgets
                  NodeList widgets = kid.aags(AttributeKey.aexv);
                  if (widgets != null) {
                        ProcessKids(widgets, kid, page);
                  }
            }
            else {
                  for (int i = 0; i < kids.wlb(); i++) {
                        Value item = kids.piq(i);
                        // Each item is cast to AttributeSet without a check, and the result of the
                        // recursive call is discarded.
                        NodeList widgets = ((AttributeSet)item).aags(AttributeKey.aexv);
                        if (widgets != null) {
                              ProcessKids(widgets, (AttributeSet)item, page);
                        }
                  }
            }
            return parent;
      }
      private void MergeWidget(AttributeSet fieldDict, AttributeSet widget) {
            // aexv is removed from the field and afds from the widget before the widget goes to
            // fieldDict.tja, so neither entry is present when tja runs.
            fieldDict.aagr(AttributeKey.aexv);
            widget.aagr(AttributeKey.afds);
            fieldDict.tja(widget);
      }
      /// <summary> Adds the specified field dictionary to the page it belongs to.
      ///           Might throw an exception
      /// </summary>
      /// <param name="dict"> Can be an widget of a field dictionary </param>
      private void RegisterWidget(Section defaultPage, AttributeSet dict, bool strict) {
            // The page comes from the scope's ful() dictionary when there is one, and defaultPage
            // is used otherwise. With strict set, a page dictionary whose adqj() is true throws
            // CryptoException4 before anything is added.
            ElementScope scope = ElementScope.fui(dict);
            AttributeSet pageDict = scope.ful();
            if (pageDict != null) {
                  if (strict && pageDict.adqj()) {
                        throw new CryptoException4(StringTable.qdu(-1703359507));
                  }
                  // The Section is fetched through the context reached by pageDict.adqh().iji(),
                  // not through this form's Context.
                  Section page = pageDict.adqh().iji().hvl(pageDict);
                  //Add to the correct document
                  AddToPage(page, scope);
            }
            else {
                  AddToPage(defaultPage, scope);
            }
      }
      /// <summary> Adds the field to the page if it is not available from the list </summary>
      private void AddToPage(Section page, ElementScope scope) {
            // A scope the page already links is skipped, so registering it twice adds it once.
            if (page.ContainsLink(scope)) {
                  return;
            }
            Annotation2 stream = null;
            // When hwe() is true, wuu is called on the annotation from hwh().aeff() before AddLink
            // and wvc after it, so the two calls bracket the insertion.
            bool indirect = page.GetDocument().hwe();
            if (indirect) {
                  Annotation2 current = page.GetDocument().hwh().aeff();
                  stream = current;
                  stream.wuu(StringTable.qdu(-1703359953));
            }
            page.AddLink(scope);
            if (indirect) {
                  stream.wvc();
            }
      }
      /// <summary>Checks if the PDF is a form.</summary>
      public bool IsDirty() {
            // False once ClearTracker has cleared the tracker; otherwise this is whatever vcr()
            // reports.
            return changeTracker != null && changeTracker.vcr();
      }
      /// <summary> Gets the PDF form.</summary>
      public ChangeTracker GetChangeTracker() {
            return changeTracker;
      }
      /// <summary>
      /// Removes the form from the current PDF. 
      /// </summary>
      public void ClearTracker() {
            if (IsDirty()) {
                  // Removes afou from the root's aejj dictionary, reaching it through Context
                  // rather than lqq(), and does not flush. Nothing happens when IsDirty is false.
                  Context.hwb().lqq().aagu(AttributeKey.aejj).aagr(AttributeKey.afou);
                  changeTracker = null;
            }
      }
      /// <summary> Sets the generic key-value pair in the AcroForm</summary>
      public ElementWrapper2 SetAttribute(AttributeKey key, Value value) {
            // Every typed setter funnels through here, so each change is followed by Flush.
            this.lqq().aagt(key, value);
            Flush();
            return this;
      }
      /// <summary> Releases the fields of the form. </summary>
      public void Close() {
            // Runs ujq(), then ijn() on the dictionary, then yan() on each loaded field, and
            // finally sets NamedItems to null, so the form is not usable afterwards.
            ujq();
            lqq().ijn();
            foreach (InternalFormField field in NamedItems.Values)
                  field.yan();
            NamedItems = null;
      }
      public override NodeBase3<AttributeSet> Flush() {
            // A dictionary whose adqh() is non-null is flushed by the base class; otherwise the
            // document is marked modified through hwb().ujm().
            if (lqq().adqh() != null) {
                  base.Flush();
            }
            else {
                  //Check if the document has been loaded
                  Context.hwb().ujm();
            }
            return this;
      }
      /// <summary> Creates a new dictionary to hold fields. </summary>
      private static AttributeSet CreateFieldsDictionary(NodeList fields) {
            AttributeSet dict = new AttributeSet();
            dict.aagt(AttributeKey.aetd, fields);
            return dict;
      }
      /// <summary> Gets the first page where the annotation appears.</summary>
      /// <returns> the first page where this annotation appears, or null. </returns>
      private Section FindPage(AttributeSet annot) {
            //Check if the field is part of the same page
            AttributeSet pageRef = annot.aagu(AttributeKey.afdd);
            // An afdd entry ends the search at once with the page from Context.hvl.
            if (pageRef != null) {
                  return Context.hvl(pageRef);
            }
            // Pages are scanned from 1 to hvq() inclusive, skipping those whose ujn() is true. The
            // first page already linking the annotation's scope is returned, or null when no page
            // does.
            for (int i = 1; i <= Context.hvq(); i++) {
                  Section page = Context.hvm(i);
                  if (page.ujn()) {
                        continue;
                  }
                  ElementScope scope = ElementScope.fui(annot);
                  if (scope != null && page.ContainsLink(scope)) {
                        return page;
                  }
            }
            return null;
      }
      /// <summary> Enumerates the current field and all of its fields (Kids). </summary>
      private System.Collections.Generic.ICollection<InternalFormField> CollectFields(InternalFormField field) {
            // Builds the list depth-first: the field comes first, then each kid wrapped as a new
            // InternalFormField. A kid that has kids of its own also has CollectFields' result for
            // it passed to abze with result.
            System.Collections.Generic.ICollection<InternalFormField> result = new ItemList2<InternalFormField>();
            result.Add(field);
            NodeList kids = field.xzl();
            if (kids != null) {
                  foreach (Value item in kids) {
                        InternalFormField child = new InternalFormField((AttributeSet)item);
                        result.Add(child);
                        if (child.xzl() != null) {
                              EnumerableExtensions.abze<InternalFormField>(result, (System.Collections.Generic.IEnumerable<InternalFormField>)CollectFields(child));
                        }
                  }
            }
            return result;
      }
}
