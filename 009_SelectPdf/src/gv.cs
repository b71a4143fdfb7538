/*
 * Keeps document information entries in a PropertyBag3 and mirrors them into a KeyValueStore and a
 * metadata writer, and builds an outline tree from tagged headings. HeadingNode only holds heading
 * data, and its BuildTree walks a list of such holders, attaching each new outline item under the
 * nearest earlier heading with a smaller level number. DocumentSettings2 reads and writes each
 * entry under a short key and caches the last value read in a field. GetContent creates or reuses
 * the metadata writer and registers it on the document object, and GetMetadata copies the
 * non-standard entries into the store and that writer.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed class HeadingNode
{
private string title = null;
private string id = null;
private RectangleF bounds;
private string tag = null;
private string name = null;
private string label = null;
private int level;
private PointF location;
private DocumentCanvas element;
private float width;
private float height;
/// <summary>
/// Added to each heading's level to pick the target entry; BuildTree reads it from the node it is
/// called on, not from the list entries.
/// </summary>
private int order;
private float indent;

internal string GetTitle()
{
return title;
}

internal void SetTitle(string value)
{
title = value;
}

internal string GetId()
{
return id;
}

internal void SetId(string value)
{
id = value;
}

internal RectangleF GetBounds()
{
return bounds;
}

internal void SetBounds(RectangleF value)
{
bounds = value;
}

internal string GetTag()
{
return tag;
}

internal void SetTag(string value)
{
tag = value;
}

internal string GetName()
{
return name;
}

internal void SetName(string value)
{
name = value;
}

internal string GetLabel()
{
return label;
}

internal void SetLabel(string value)
{
label = value;
}

internal int GetLevel()
{
return level;
}

internal void SetLevel(int value)
{
level = value;
}

internal DocumentCanvas GetElement()
{
return element;
}

internal void SetElement(DocumentCanvas value)
{
element = value;
}

internal PointF GetLocation()
{
return location;
}

internal void SetLocation(PointF value)
{
location = value;
}

internal float GetWidth()
{
return width;
}

internal void SetWidth(float value)
{
width = value;
}

internal float GetHeight()
{
return height;
}

internal void SetHeight(float value)
{
height = value;
}

internal int GetOrder()
{
return order;
}

internal void SetOrder(int value)
{
order = value;
}

/// <summary>
/// Builds outline items in list order, so a heading can only attach to one that comes before it in
/// the list.
/// </summary>
internal void BuildTree(PdfPage4 page, PdfDocument2 document, List <HeadingNode> headings)
{
int index;
HeadingNode heading;
int headingLevel, offset, lastLevel;
// Parallel to headings: nodes[i] holds the item made for headings[i], or null when that heading
// has no tag.
ControlNode[] nodes = new ControlNode[headings.Count];
ControlNode node;
// Starts at 6, so the first tagged heading at levels 1 to 6 becomes a root item; after that, only
// headings at or above the latest root's level become roots.
int topLevel = 6;
lastLevel = 0;

        for (index = 0; index  < headings.Count; index++) 
        {
heading = headings[index];

if (heading.GetTag() != null)
{
// A tag such as "H2" splits on 'H' into "" and "2", giving level 2; a tag without an 'H' makes the
// index 1 lookup throw.
headingLevel = int.Parse(heading.GetTag().Split('H')[1]);

if (headingLevel <= topLevel )
{
node = page.GetRootContent().GetPageLabels().AddItem(heading.GetLabel());

// Target entry index is this heading's level plus this node's order minus one; with level 3 and
// order 1, entry 3 is used.
node.Content(new PdfDestination2((DocumentCanvas)document.GetPdfaContext()[heading.GetLevel() + GetOrder() - 1]));

node.Content().Location(new PointF(heading.GetLocation().X, heading.GetLocation().Y));

// Lowering topLevel to this root's level makes any later deeper heading a child instead of another
// root.
topLevel = headingLevel;
lastLevel = headingLevel;
nodes[index] = node;
}
else
{
offset = 0;
// A deeper heading than the previous one hangs directly under the previous tagged item; untagged
// headings in between are skipped by raising offset.
if (headingLevel > lastLevel)
{
while (headings[index - (offset + 1)].GetTag() == null)
{
offset++;
}
AddChildNode(index, document, nodes, offset, headings);
lastLevel = headingLevel;
}
else
{
// Walks back until an earlier heading has a smaller level number. For H1, H2, H3, H2, the last
// heading stops at offset 3 (the H1), then offset is reduced to 2.
do
{
offset++;

heading = headings[index - offset];

} while (heading.GetTag() == null || int.Parse(heading.GetTag().Split('H')[1]) >= headingLevel);

// AddChildNode subtracts offset + 1, so reducing by one makes the parent exactly the heading the
// walk stopped on.
offset--;

AddChildNode(index, document, nodes, offset, headings);

lastLevel = headingLevel;
}
}
}
}
}


private void AddChildNode(int index, PdfDocument2 document, ControlNode[] nodes, int offset, List <HeadingNode> headings)
{
HeadingNode heading = headings[index];

// The parent item must already be stored in nodes; this holds for every parent the walk can reach,
// because a heading is only reached after its own item was made.
ControlNode node = nodes[index - (offset + 1)].AddItem(heading.GetLabel());
node.Content(new PdfDestination2((DocumentCanvas)document.GetPdfaContext()[heading.GetLevel() + GetOrder() - 1]));

PdfDestination2 destination = node.Content();

destination.Location(new PointF(heading.GetLocation().X, heading.GetLocation().Y));

// Stored so that later, deeper headings can use this item as their parent.
nodes[index] = node;

}
}
/// <summary>
/// Reads and writes document information under short keys and hands the dictionary out through
/// ISource.
/// </summary>
public sealed class DocumentSettings2 : ISource
{
private PdfaMetadataWriter metadataWriter = null;
private AnnotationObject documentObject = null;
private string title;
private string author;
private string subject;
private string keywords;
private string creator;
private string producer;
private DateTime creationDate = DateTime.Now;
private DateTime modifiedDate;
private PropertyBag3 dictionary;
internal bool isEnabled = false;
/// <summary>
/// Scratch buffer for text joined from array entries in GetMetadata; it is a field and is not
/// cleared there.
/// </summary>
private string joinedText = string.Empty;
private string lastText = string.Empty;
private KeyValueStore metadata;
private InvoiceProfile layout;
private ColorProfile view;

internal DocumentSettings2(AnnotationObject documentObject)
{
if (documentObject == null)
{
throw new ArgumentNullException("documentObjectStructure");
}

dictionary = new PropertyBag3();

// The creation date entry is written only when the static conformance is neither Pdf_A1B nor
// Pdf_A1A.
if (PdfDocument2.conformance != PdfConformance.Pdf_A1B )
{
if (PdfDocument2.conformance != PdfConformance.Pdf_A1A)
{
dictionary.SetDate("gct", creationDate);
}
}


this.documentObject = documentObject;
}

/// <summary>
/// Wraps an existing dictionary, so the getters return what it already holds and no date entry is
/// added.
/// </summary>
internal DocumentSettings2(PropertyBag3 dictionary, AnnotationObject documentObject)
{
if (dictionary == null)
{
throw new ArgumentNullException("dictionary");
}

if (documentObject == null)
{
throw new ArgumentNullException("documentObjectStructure");
}

this.dictionary = dictionary;
this.documentObject = documentObject;
}

public DateTime GetCreationDate()
{
// When the entry is missing or is not text, the current time is returned and cached instead.
TextValue text = dictionary.GetValue("gct") as TextValue;

if (text == null)
{
return creationDate = DateTime.Now;
}
else
{
return creationDate = dictionary.ToDateTime(text);
}

}

public void SetCreationDate(DateTime value)
{
// Compares against the cached field, so setting the value last read does not rewrite the entry.
if (creationDate != value)
{
creationDate = value;
dictionary.SetDate("gct", creationDate);
}
}

public DateTime GetModifiedDate()
{
TextValue text = dictionary.GetValue("gex") as TextValue;

if (text == null)
{
return modifiedDate = DateTime.Now;
}
else
{
return modifiedDate = dictionary.ToDateTime(text);
}

}

public void SetModifiedDate(DateTime value)
{
if (modifiedDate != value)
{
modifiedDate = value;
dictionary.SetDate("gex", modifiedDate);
}
}

public string GetAuthor()
{

TextValue text = dictionary.GetValue("gcp") as TextValue;

if (text == null)
{
return author = string.Empty;
}
else
{
return author = text.GetText();
}

}

public void SetAuthor(string value)
{
// Null is ignored and leaves the stored entry unchanged; the same rule applies to the other text
// setters.
if (value != null)
{
author = value;
dictionary.SetText("gcp", author);
}
}

public string GetTitle()
{
TextValue text = dictionary.GetValue("gbo") as TextValue;

if (text == null)
{
return title = string.Empty;
}
else
{
return title = text.GetText();
}

}

public void SetTitle(string value)
{
if (value != null)
{
title = value;
dictionary.SetText("gbo", title);
}

// Also pushes the title into the extension schema, but only when a writer with an extension writer
// already exists; no writer is created here.
if (metadataWriter != null)
{
if (metadataWriter.GetExtensionWriter() != null)
{
metadataWriter.GetExtensionWriter().GetSchema().SetTitle(value);
}
}
}

public string GetSubject()
{
TextValue text = dictionary.GetValue(StringResolver.Decode(-75526513)) as TextValue;

if (text == null)
{
return subject = string.Empty;
}
else
{
return subject = text.GetText();
}

}

public void SetSubject(string value)
{
if (value != null)
{
subject = value;
dictionary.SetText(StringResolver.Decode(-75526513), subject);
}
}

public string GetKeywords()
{
TextValue text = dictionary.GetValue("gca") as TextValue;

if (text == null)
{
return keywords = string.Empty;
}
else
{
return keywords = text.GetText();
}

}

public void SetKeywords(string value)
{
if (value != null)
{
keywords = value;
dictionary.SetText("gca", keywords);
}
// Once the document object carries metadata, GetContent is called so that metadataWriter is set or
// refreshed.
if (documentObject != null)
{
if (documentObject.GetMetadata() != null)
{
metadataWriter = GetContent();
}
}
}

public string GetCreator()
{
TextValue text = dictionary.GetValue("gkg") as TextValue;

if (text == null)
{
return creator = string.Empty;
}
else
{
return creator = text.GetText();
}

}

public void SetCreator(string value)
{
if (value != null)
{
creator = value;
dictionary.SetText("gkg", creator);
}
}

public string GetProducer()
{
TextValue text = dictionary.GetValue("gba") as TextValue;

if (text == null)
{
return producer = string.Empty;
}
else
{
return producer = text.GetText();
}

}

public void SetProducer(string value)
{
if (value != null)
{
producer = value;
dictionary.SetText("gba", producer);
}
}
/// <summary>
/// Chooses the writer in three cases: with no metadata on the object, a new writer is made from the
/// document root or from the appearance owner's root. With unsaved dictionary changes on a clean
/// object, a fresh writer replaces the existing one. Otherwise the object's own writer is reused.
/// Each choice is re-registered under "gmi".
/// </summary>
public PdfaMetadataWriter GetContent()
{
if (metadataWriter == null)
{
if (documentObject.GetMetadata() == null || (dictionary.Dirty() == true && documentObject.Dirty() == false))
{
if (documentObject.GetDocument() != null)
{
metadataWriter = new PdfaMetadataWriter(documentObject.GetDocument().GetRoot());
}
else
{
metadataWriter = new PdfaMetadataWriter(documentObject.GetAppearance().GetOwner().GetRoot());
}

documentObject.SetEntry("gmi", new ValueReference(metadataWriter));
}
else
{

metadataWriter = documentObject.GetMetadata();
documentObject.SetEntry("gmi", new ValueReference(metadataWriter));


}
}
else
{
// With a cached writer, it is rebuilt only when metadata, a document, unsaved dictionary changes
// and a clean object are all present.
if(documentObject.GetMetadata() != null && documentObject.GetDocument() != null && dictionary.Dirty() == true && documentObject.Dirty() == false)
{
metadataWriter = new PdfaMetadataWriter(documentObject.GetDocument().GetRoot());
documentObject.SetEntry("gmi", new ValueReference(metadataWriter));
}
}

// Keeps the store's sink pointed at whichever writer is current.
if (metadata != null)
{
metadata.SetSink(metadataWriter);
}

return metadataWriter;
}



public KeyValueStore GetMetadata()
{


if (metadata == null)
{
metadata = new KeyValueStore();

// The store's log is this dictionary, so its entries are the ones scanned below.
metadata.SetLog(dictionary);

// The recursive calls inside this block return the store created just above, because metadata is
// already set.
if (GetMetadata().GetLog() != null)
{
// Loops over a copy of the entries, since the loop body may write back into the store, the
// dictionary and the writer.
foreach (KeyValuePair<PdfName, PdfObject2> kvp in new Dictionary<PdfName, PdfObject2>(GetMetadata().GetLog().GetEntries()))
{
if (kvp.Key.GetName() != "gbo")
{
if (kvp.Key.GetName() != "gex")
{

if (kvp.Key.GetName() != "gkg")
{
if (kvp.Key.GetName() != "gba")
{
if (kvp.Key.GetName() != "gcp")
{
if (kvp.Key.GetName() != "gct")
{
if (kvp.Key.GetName() != "gca")
{
if (kvp.Key.GetName() != StringResolver.Decode(-75526513))
{
// Only entries outside the standard keys reach the copy step; ApplyMetadata skips the same set.
if (kvp.Key.GetName() != StringResolver.Decode(-75526503))
{
// Array items are prepended, so with joinedText empty, items "a" and "b" give "ba"; empty items
// are skipped.
if (kvp.Value is ValueReference reference == true)
{
var array = reference.GetValue() as ObjectArray2;

int position = 0;

while (position < array.GetCount())
{
TextValue item = array[position] as TextValue;

if (item.GetText() != string.Empty)
{
joinedText = item.GetText() + joinedText;
}
position++;
}

if (joinedText.Equals(string.Empty) == false)
{
lastText = joinedText;
}
}
else if (kvp.Value is TextValue text)
{
lastText = text.GetText();
// Text entries go into the store and, when the writer has a document info writer, into that
// writer, which is flushed once per entry.
GetMetadata()[kvp.Key.GetName()] = lastText;

PdfaMetadataWriter writer = GetContent();
if (writer != null)
{
if (writer.GetDocumentInfoWriter() != null)
{
writer.GetDocumentInfoWriter()[kvp.Key.GetName()] = lastText;
writer.GetDocumentInfoWriter().Flush();
}
}
}
}
}
}
}
}
}
}
}
}
}
}

}

return metadata;
}

public void SetMetadata(KeyValueStore value)
{

metadata = value;
ApplyMetadata(value);

}

/// <summary>
/// Copies the store's non-standard entries into the dictionary, leaving the standard entries set
/// through the accessors untouched.
/// </summary>
private void ApplyMetadata(KeyValueStore value)
{
if(value != null)
{
if (value.GetLog() != null)
{
foreach (KeyValuePair<PdfName, PdfObject2> kvp in value.GetLog().GetEntries())
{
if (kvp.Key.GetName() != "gbo")
{
if (kvp.Key.GetName() != "gex")
{

if (kvp.Key.GetName() != "gkg")
{
if (kvp.Key.GetName() != "gba")
{
if (kvp.Key.GetName() != "gcp")
{
if (kvp.Key.GetName() != "gct")
{
if (kvp.Key.GetName() != "gca")
{
if (kvp.Key.GetName() != StringResolver.Decode(-75526513))
{
if (kvp.Key.GetName() != StringResolver.Decode(-75526503))
{

 dictionary[kvp.Key] = kvp.Value;

}
}
}
}
}
}
}
}
}
}
}
}
}

/// <summary>
/// Writes the value as text into the dictionary, then mirrors it into the metadata store; an
/// existing key is rewritten only when its value differs.
/// </summary>
internal void SetProperty(string key, string val)
{

GetProperties()[key] = new TextValue(val);

dictionary = GetProperties();

if (GetMetadata().ContainsKey4(key))
{
if (GetMetadata()[key] != val)
{
GetMetadata()[key] = val;
}
}
else
{
GetMetadata()[key] = val;
}



}

internal PropertyBag3 GetProperties()
{
return dictionary;
}

internal InvoiceProfile GetLayout()
{
return layout;
}

internal void SetLayout(InvoiceProfile value)
{
layout = value;
}

internal ColorProfile GetView()
{
return view;
}

internal void SetView(ColorProfile value)
{
view = value;
}
/// <summary>
/// Sets fixed identifying entries and stamps the modified date with the current time; an author is
/// filled in only when none is stored.
/// </summary>
internal void InitializeDefaults()
{
GetProperties()["gfp"] = new TextValue("www.select-pdf.com");

GetProperties()[StringResolver.Decode(-75526503)] = new PdfName( "SelectPdf");
GetProperties()["gss"] = new TextValue("HTML To PDF Converter");

SetModifiedDate(DateTime.Now);

if (GetAuthor() == string.Empty)
{
SetAuthor("Use of this product it is only allowed if there are some small changes made to the documents that are converted. To buy a Select.Pdf license please visit http://selectpdf.com.");
}
}

/// <summary>
/// Returns the live dictionary, so later setter calls change what was handed out.
/// </summary>
PdfObject2 ISource.Provide()
{
return this.dictionary;
}
}
/// <summary>
/// Holds style settings for drawn shapes; only a stroke color holder is declared here.
/// </summary>
internal sealed class ShapeStyle : ISource
{
#region Private fields

private ColorValueHolder strokeColorPlaceholder;
#endregion
}
