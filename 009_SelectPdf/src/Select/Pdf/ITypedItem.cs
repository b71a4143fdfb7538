/*
 * An ActionReference that also carries a readable, writable ActionTarget item type.
 */
namespace Select.Pdf
{
    internal interface ITypedItem : ActionReference
    {
        ActionTarget GetItemType();
        void SetItemType(ActionTarget value);
    }
}
