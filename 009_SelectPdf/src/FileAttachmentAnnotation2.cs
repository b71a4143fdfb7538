/*
 * Page annotation of the file-attachment type that carries one attachment and an icon choice. The
 * attachment is wrapped and stored when the annotation is built, and the icon entry is refreshed
 * each time the annotation is written.
 */
using System;
using System.Diagnostics;
using System.Drawing;

internal sealed class FileAttachmentAnnotation2 : OwnerBoundControl, IAttachmentAnnotation, IHasKind
{
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private AttachmentIcon icon;

        public AttachmentIcon Icon
        {
                get
                {
                        return icon;
                }
                set
                {
                        if (icon != value)
                        {
                                icon = value;
                        }
                }
        }

        public FileAttachmentAnnotation2(RectangleF bbox, PdfPage2 page, ContentEntry attachment)
                : base(page, bbox)
        {
                // A null attachment throws here, so every instance carries an attachment.
                SetAttachment(attachment);
        }

        public override AnnotationType Style => AnnotationType.FileAttachment;

        public override void WriteTo(CompressingWriter writer)
        {
                if (writer == null)
                {
                        throw new Exception("");
                }
                // The icon entry is written just before the base output, so the latest Icon value
                // is the one written.
                SetIconEntry();
                base.WriteTo(writer);
        }

        private void SetAttachment(ContentEntry attachment)
        {
                if (attachment == null)
                {
                        throw new Exception("");
                }
                WrappedSource source = new WrappedSource(attachment);
                SetNamed("", source);
        }

        private void SetIconEntry()
        {
                // The icon's enum name, converted by EnumToName, is stored under the Name key.
                ObjectUri name = new ObjectUri(DrawingHelpers.EnumToName(Icon));
                SetNamed("Name", name);
        }
}
