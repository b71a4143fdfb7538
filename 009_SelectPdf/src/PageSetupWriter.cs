/*
 * Holds one page's index and layout, writes that page's setup as a Page XML element, and computes
 * the area left inside the margins. The four values acfc, acfe, acfd and acff are subtracted in
 * pairs, acfc with acfe from the width and acfd with acff from the height. WritePageXml sets
 * IsWritten only after the Page element is closed.
 */
using System;



using System.Drawing;



public sealed class PageSetupWriter
{
    internal int PageIndex;

    internal bool IsWritten = false;

    internal bool IsPrinted = false;

    internal PageLayout6 PageSetup = new PageLayout6();

    public PageSetupWriter()
    {
    }

    internal void WritePageXml(XmlDocumentWriter a)
    {
        a.CurrentWriter().WriteStartElement("Page");
        a.CurrentWriter().WriteAttributeString("ObjectNumber", "" + PageIndex);
        a.CurrentWriter().WriteStartElement("Dimensions");
        a.CurrentWriter().WriteAttributeString("MediaBoxLLx", "" + PageSetup.Settings().acfc() + "");
        a.CurrentWriter().WriteAttributeString("MediaBoxLLy", "" + PageSetup.Settings().acfd() + "");
        SizeF b = PageSetup.Size();
        // Example: a 612 by 792 size with acfc and acfe of 36 and acfd and acff of 18 gives an
        // inner size of 540 by 756.
        SizeF c = new SizeF(b.Width - (PageSetup.Settings().acfc() + PageSetup.Settings().acfe()), b.Height - (PageSetup.Settings().acfd() + PageSetup.Settings().acff()));
        // For any orientation other than portrait the page width and height trade places before the
        // margins are taken off, so the example above writes MediaBoxURx 720 and MediaBoxURy 576.
        if (PageSetup.Layout() == PageOrientation.Portrait)
        {
            a.CurrentWriter().WriteAttributeString("MediaBoxURx", "" + c.Width + "");
            a.CurrentWriter().WriteAttributeString("MediaBoxURy", "" + c.Height + "");
        }
        else
        {
            a.CurrentWriter().WriteAttributeString("MediaBoxURx", "" + (b.Height - (PageSetup.Settings().acfc() + PageSetup.Settings().acfe())) + "");
            a.CurrentWriter().WriteAttributeString("MediaBoxURy", "" + (b.Width - (PageSetup.Settings().acfd() + PageSetup.Settings().acff())) + "");
        }

        a.CurrentWriter().WriteEndElement();

        a.CurrentWriter().WriteStartElement("Size");
        a.CurrentWriter().WriteAttributeString("PageWidth", "" + PageSetup.Size().Width + "");
        a.CurrentWriter().WriteAttributeString("PageHeight", "" + PageSetup.Size().Height + "");
        // Portrait is treated as the default, so the orientation attribute is written only for
        // other layouts, in lower case.
        if (PageSetup.Layout() != PageOrientation.Portrait)
        {
            a.CurrentWriter().WriteAttributeString("PageOrientation", "" + PageSetup.Layout().ToString().ToLower());
        }
        a.CurrentWriter().WriteEndElement();

        a.CurrentWriter().WriteEndElement();

        IsWritten = true;

    }

    public SizeF GetPrintableSize()
    {
        // In landscape the page height is reduced by the acfc and acfe pair and the width by the
        // acfd and acff pair; 612 by 792 with the example values gives 720 by 576.
        if (PageSetup.Layout() == PageOrientation.Landscape)
        {
            SizeF a = PageSetup.Size();
            float e = a.Height - (PageSetup.Settings().acfc() + PageSetup.Settings().acfe());
            return new SizeF(e, a.Width - (PageSetup.Settings().acfd() + PageSetup.Settings().acff()));
        }
        else
        {
            SizeF b = PageSetup.Size();
            float c = b.Width - (PageSetup.Settings().acfc() + PageSetup.Settings().acfe());
            b = PageSetup.Size();
            return new SizeF(c, b.Height - (PageSetup.Settings().acfd() + PageSetup.Settings().acff()));
        }
    }
}
