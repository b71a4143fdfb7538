/*
 * An ActionReference that also carries a readable, writable string identifier.
 */
namespace Select.Pdf
{
    internal interface IIdentifiedItem : ActionReference
    {
        string GetIdentifier();
        void SetIdentifier(string value);
    }
}
