/*
 * Holds one page view's metadata and ties it to a document through an adapter and a drawing
 * region. The constructors clone the model, create the adapter and add it to the host before
 * asking the canvas for a region, because the region takes the adapter. Format and owner reads go
 * through the region's builder, while the text fields live here.
 */
using System;
using System.Drawing;

internal sealed class PageView : IMetadata
{
private CertificateContext model;
private string ownerName;
private Document2 host;
private EncryptedContainer adapter;
private PdfPage2 page;
private string comment;
private string keywords;
private DateTime created;
private RegionView region;
private bool readOnly;
private Overlay2 priority;

public PageView(Document2 document, DocumentModel documentModel, PdfPage2 targetPage, RectangleF bounds)
{
if (document == null)
{
throw new Exception(StringResolver.Decode(-75901179));
}
if (documentModel == null)
{
throw new Exception(StringResolver.Decode(-75901179));
}
this.host = document;
// Each view keeps its own clone, so later changes to the caller's model do not reach it.
this.model = (documentModel.Clone() as CertificateContext);
this.page = targetPage;
this.adapter = new EncryptedContainer(this.host, this);
this.GetHost().AddObject(this.adapter);
DrawingCanvas canvas = this.host.GetCanvas() as DrawingCanvas;
// The region is placed on targetPage at bounds, and targetPage is not null-checked here.
this.region = canvas.CreateRegion(targetPage, bounds, this.adapter);
}

internal PageView(Document2 document, DocumentModel documentModel, SizeF size)
{
if (document == null)
{
throw new Exception(StringResolver.Decode(-75901179));
}
if (documentModel == null)
{
throw new Exception(StringResolver.Decode(-75901179));
}
this.host = document;
this.model = (documentModel.Clone() as CertificateContext);
this.adapter = new EncryptedContainer(this.host, this);
this.GetHost().AddObject(this.adapter);
DrawingCanvas canvas = this.host.GetCanvas() as DrawingCanvas;
// Only the size is kept: the region starts at the origin, and no page is set, so GetBounds returns
// null until SetBounds or Rebind.
RectangleF bounds = new RectangleF(PointF.Empty, size);
this.region = canvas.CreateRegion(bounds, this.adapter);
}

public IContentSection GetOwner()
{
return this.region.BuildResult();
}

public string GetComment()
{
return this.comment;
}

public void SetCommentText(string a)
{
if (a != this.comment)
{
this.comment = a;
}
}

public string GetKeywords()
{
return this.keywords;
}

public void SetComment(string a)
{
if (a != this.keywords)
{
this.keywords = a;
}
}

public DateTime GetCreated()
{
return this.created;
}

public void SetCreated(DateTime a)
{
if (a != this.created)
{
this.created = a;
}
}

public Document2 GetHost()
{
return this.host;
}

public string GetOwnerName()
{
return this.ownerName;
}

public void SetOwner(string a)
{
if (a != this.ownerName)
{
this.ownerName = a;
}
}

public DocumentModel GetLocale()
{
return this.model;
}

public PageContent2 GetFormat()
{
return this.region.GetBuilder().GetPageContent();
}

public void SetFormat(PageContent2 a)
{
if (this.region.GetBuilder().GetPageContent() != a)
{
this.region.GetBuilder().SetPageContent(a);
}
}

internal PdfPage2 GetBounds()
{
return this.page;
}

internal void SetBounds(PdfPage2 targetPage)
{
// Casting to object compares references, so any overloaded equality operator on PdfPage2 is not
// used.
if ((object)targetPage != (object)this.page)
{
this.page = targetPage;
}
}

internal EncryptedContainer GetAdapter()
{
return this.adapter;
}

public bool IsReadOnly()
{
return this.readOnly;
}

public void SetReadOnly(bool a)
{
this.readOnly = a;
}

public Overlay2 GetPriority()
{
return this.priority;
}

public void SetPriority(Overlay2 a)
{
this.priority = a;
}

public PageView CloneForHost(Document2 document)
{
if (document == null)
{
throw new Exception(StringResolver.Decode(-75901179));
}
// Only the size carries over. A 200x100 region at (50,50) becomes a 200x100 region at (0,0) in the
// new document, with no page.
SizeF size = this.region.GetBuilder().GetRectangle().Size;
PageView copy = new PageView(document, this.GetLocale(), size);
copy.SetOwner(this.ownerName);
copy.SetCommentText(this.comment);
// SetComment writes the keywords field, so this copies keywords. The read-only flag and priority
// are not copied.
copy.SetComment(this.keywords);
copy.SetCreated(this.created);
return copy;
}

internal void Rebind(PdfPage2 targetPage, RectangleF bounds)
{
if (targetPage == null)
{
throw new Exception(StringResolver.Decode(-75901179));
}
// Page, region source and builder page are updated together so all three refer to the same page,
// and the region takes the given bounds on it.
this.page = targetPage;
this.region.SetBounds(bounds);
this.region.AttachSource(targetPage);
this.region.GetBuilder().AttachPage(targetPage);
}
}
