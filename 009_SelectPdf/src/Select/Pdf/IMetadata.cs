/*
 * Document metadata: title, comment, keywords, creation time, format, locale, read-only flag and
 * priority. Getters and setters are not always paired: GetOwner returns an IContentSection while
 * SetOwner takes a string, and keywords and locale have only getters.
 */
namespace Select.Pdf
{
    using System;

    internal interface IMetadata
    {
        IContentSection GetOwner();
        string GetTitle();
        void SetOwner(string value);
        PageContent2 GetFormat();
        void SetFormat(PageContent2 value);
        DocumentModel GetLocale();
        string GetComment();
        void SetTitle(string value);
        string GetKeywords();
        void SetComment(string value);
        DateTime GetCreated();
        void SetCreated(DateTime value);
        bool IsReadOnly();
        void SetReadOnly(bool value);
        Overlay2 GetPriority();
        void SetPriority(Overlay2 value);
    }
}
