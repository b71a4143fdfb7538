// Stand-in for GemBox.Email: an attachment of a message that MimeKit parsed.
using System.IO;
using MimeKit;

namespace GemBox.Email
{
    public static class ComponentInfo
    {
        public static void SetLicense(string serialKey) => Tools.LicenseKeys["GemBox.Email"] = serialKey;
    }

    public sealed class Attachment
    {
        private readonly MimeEntity entity;

        public Attachment(MimeEntity entity)
        {
            this.entity = entity;
        }

        /// <summary>Writes the decoded content, or the whole message for an attached message.</summary>
        public void Save(string fileName)
        {
            using (var stream = File.Create(fileName))
            {
                if (entity is MessagePart message) message.Message.WriteTo(stream);
                else ((MimePart)entity).Content.DecodeTo(stream);
            }
        }
    }
}
