/*
 * Turns one XML page element into page settings, a parsed item tree and a frame, then builds the
 * page container with header and footer templates. LoadSettings must run first. BuildLayout needs
 * document and renderer assigned, and GetContent runs it only on its first call. Render draws the
 * body part of the frame using the header height that BuildLayout recorded. Orientation decides
 * whether width and height are swapped in every size calculation.
 */
using System.Drawing;
using System.Xml;

/// <summary>
/// Holds the page settings and the laid-out content of a report page.
/// </summary>
internal sealed partial class ReportPage
{
    private PdfPage4 currentPage;
    internal PageLayout6 pageSettings = new();
    internal ReportItem pageModel = new();
    internal PdfPage3 pageFrame;
    internal string pageName = string.Empty;
    internal string pageTitle = string.Empty;
    internal PdfDocument2 document;
    internal PageRenderer3 renderer;
    /// <summary>
    /// Set by BuildLayout and read by Render to push the frame up past the header band.
    /// </summary>
    private float headerHeight = 0;
    /// <summary>
    /// True only on the GetContent call that actually built the layout; later calls reset it to
    /// false.
    /// </summary>
    internal bool contentLoaded = false;

    public ReportPage()
    {
    }

    internal PdfPage4 GetContent()
    {
        if (currentPage == null)
        {
            contentLoaded = true;
            BuildLayout();
        }
        else
        {
            contentLoaded = false;
        }
        return currentPage;
    }

    internal SizeF GetPrintableSize()
    {
        // In landscape, width and height trade places. With a 595 by 842 page, left and right
        // margins of 36 and top and bottom margins of 72, portrait gives 523 by 698 and landscape
        // gives 770 by 451.
        if (pageSettings.Layout() == PageOrientation.Landscape)
        {
            SizeF pgSize = pageSettings.Size();
            float width = pgSize.Height - (pageSettings.Settings().Left() + pageSettings.Settings().Right());
            pgSize = pageSettings.Size();
            return new SizeF(width, pgSize.Width - (pageSettings.Settings().Top() + pageSettings.Settings().Bottom()));
        }
        else
        {
            SizeF pgSize = pageSettings.Size();
            float width = pgSize.Width - (pageSettings.Settings().Left() + pageSettings.Settings().Right());
            pgSize = pageSettings.Size();
            return new SizeF(width, pgSize.Height - (pageSettings.Settings().Top() + pageSettings.Settings().Bottom()));
        }
    }

    internal void LoadSettings(XmlNode doc, ReportItem parent)
    {
        float left = 0f, top = 0f, right = 0f, bottom = 0f, pgWidth = 0f, pgHeight = 0f;
        if (doc.Attributes["class"] != null)
        {
            pageName = doc.Attributes["class"].Value;
        }
        if (doc.Attributes["footer_template"] != null)
        {
            pageTitle = doc.Attributes["footer_template"].Value;
        }
        if (doc["Margin"] != null)
        {
            XmlNode node = doc["Margin"];
            if (node.Attributes["left"] != null)
            {
                left = ParseSize(node.Attributes["left"].Value);
            }
            if (node.Attributes["right"] != null)
            {
                right = ParseSize(node.Attributes["right"].Value);
            }
            if (node.Attributes["bottom"] != null)
            {
                bottom = ParseSize(node.Attributes["bottom"].Value);
            }
            if (node.Attributes["top"] != null)
            {
                top = ParseSize(node.Attributes["top"].Value);
            }
        }
        // When PageSize is present, its width and height attributes are read without a presence
        // check, so the element is expected to carry both.
        if (doc["PageSize"] != null)
        {
            pgWidth = ParseSize(doc["PageSize"].Attributes["width"].Value);
            pgHeight = ParseSize(doc["PageSize"].Attributes["height"].Value);
            // The orientation must equal the enum name exactly ("Landscape"), and the comparison
            // is case-sensitive; any other value leaves the current layout in place.
            if (doc["PageSize"].Attributes["orientation"] != null && doc["PageSize"].Attributes["orientation"].Value == PageOrientation.Landscape.ToString())
            {
                pageSettings.Layout(PageOrientation.Landscape);
            }
        }
        // Size and margins are applied only when both dimensions parsed as positive; otherwise
        // pageSettings keeps its earlier values.
        if (pgWidth > 0 && pgHeight > 0)
        {
            pageSettings.Size(new SizeF(pgWidth, pgHeight));
            pageSettings.Settings().Left(left);
            pageSettings.Settings().Top(top);
            pageSettings.Settings().Bottom(bottom);
            pageSettings.Settings().Right(right);
        }
        // The page model takes its text, full name and data document from the parent before its
        // children are parsed, so the children can see them.
        pageModel.Parent = parent;
        pageModel.SetText(parent.GetText());
        pageModel.FullName = parent.FullName;
        pageModel.dataDocument = parent.dataDocument;
        pageModel.Node = doc;
        pageModel.ParseChildren(doc, pageModel, pageModel.ChildItems, pageModel.ChildNames);
        SizeF pageSize = pageSettings.Size();
        // The frame size is made to match the orientation; for example, a landscape page recorded
        // as 595 by 842 gets an 842 by 595 frame.
        if ((pageSettings.Layout() == PageOrientation.Landscape && pageSize.Height > pageSize.Width) ||
            (PageOrientation.Portrait == pageSettings.Layout() && pageSize.Width > pageSize.Height))
        {
            pageSize = new SizeF(pageSize.Height, pageSize.Width);
        }
        pageFrame = new PdfPage3(pageSize);
    }

    internal void BuildLayout()
    {
        ShapeContainer page = document.GetResourceRegistry().CreateContainer();
        page.GetBaseFormat().GetMargins().Left(pageSettings.Settings().Left());
        page.GetBaseFormat().GetMargins().Right(pageSettings.Settings().Right());
        // Top and bottom margins are zero because the header and footer templates below fill those
        // bands instead.
        page.GetBaseFormat().GetMargins().Top(0f);
        page.GetBaseFormat().GetMargins().Bottom(0f);
        SizeF size = pageSettings.Size();
        if (pageSettings.Layout() == PageOrientation.Landscape)
        {
            page.GetBaseFormat().SetOrientation(Orientation.Landscape);
            if (size.Height > size.Width)
                page.GetBaseFormat().SetPageSize(new System.Drawing.SizeF(size.Height, size.Width));
            else
                page.GetBaseFormat().SetPageSize(size);
        }
        else
        {
            if (size.Width > size.Height)
                page.GetBaseFormat().SetPageSize(new System.Drawing.SizeF(size.Height, size.Width));
            else
                page.GetBaseFormat().SetPageSize(size);
        }
        // The model is prepared on its own and then against the frame, both before the current
        // page is read from the controller.
        renderer.Prepare(pageModel);
        renderer.Prepare(pageModel, pageFrame);
        currentPage = page.GetController().GetCurrentPage();

        if (pageModel != null)
        {
            // The header band is as wide as the displayed page and as tall as the top margin; the
            // frame is shifted left by the left margin so its content lines up with the page edge.
            System.Drawing.SizeF headerSize = new(currentPage.GetDisplaySize().Width, pageSettings.Settings().Top());
            ControlLayout headerTemplate = new(headerSize);
            headerTemplate.Graphics().DrawFrame(pageFrame, new PointF(-pageSettings.Settings().Left(), 0f));
            page.GetSpacing().SetHeader(headerTemplate);
            headerHeight = headerTemplate.Height();

            ControlLayout footerTemplate = new(pageFrame.GetSize().Width, pageSettings.Settings().Bottom());
            footerTemplate.Graphics().SaveState();
            footerTemplate.Graphics().SetClip(new RectangleF(0, 0, pageFrame.GetWidth(), pageFrame.GetHeight()));
            // Shifting the frame up by the page height minus the bottom margin brings its lowest
            // band into the footer template. Clipping to the frame size, with SaveState and
            // RestoreState around it, keeps the clip from carrying over.
            pageFrame.Draw(footerTemplate.Graphics(), new PointF(-pageSettings.Settings().Left(), -(page.GetBaseFormat().GetPageSize().Height - pageSettings.Settings().Bottom())));
            footerTemplate.Graphics().RestoreState();
            page.GetSpacing().SetFooter(footerTemplate);
        }
    }

    /// <summary>
    /// Requires BuildLayout to have run, since it uses currentPage and headerHeight.
    /// </summary>
    internal void Render(PdfPage4 page)
    {
        page.GetCurrentRecord().SaveState();
        page.GetCurrentRecord().SetClip(new RectangleF(new PointF(0f, 0f), currentPage.GetDisplaySize()));
        // The frame is offset by the header height so the body part lands at the top of the
        // clipped page area.
        page.GetCurrentRecord().DrawFrame(pageFrame, new PointF(-pageSettings.Settings().Left(), -headerHeight));
        page.GetCurrentRecord().RestoreState();
    }
}
