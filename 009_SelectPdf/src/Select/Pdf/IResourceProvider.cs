/*
 * Supplies byte arrays of a requested size and looks up named TargetSpec resources.
 */
namespace Select.Pdf
{
    internal interface IResourceProvider
    {
        byte[] GetBytes(int iSize);
        byte[] GetBlock(int iSize);
        TargetSpec GetResource(string strName);
    }
}
