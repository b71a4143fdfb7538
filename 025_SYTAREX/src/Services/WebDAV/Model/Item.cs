/*
 * Properties describing one WebDAV resource or collection; the size and both dates are nullable so
 * they can be left unset.
 */
using System;

namespace SYTAREX.Services.WebDAV.Model
{
    public class Item
    {
        public long? ContentLength { get; set; }
        public string ContentType { get; set; }
        public DateTime? CreationDate { get; set; }
        public string DisplayName { get; set; }
        public string Etag { get; set; }
        public string Href { get; set; }
        public bool IsCollection { get; set; }
        public bool IsHidden { get; set; }
        public DateTime? LastModified { get; set; }
    }
}
