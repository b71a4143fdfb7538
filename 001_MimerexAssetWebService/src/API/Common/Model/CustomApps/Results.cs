namespace Mimerex.API.Common.Model.CustomApps
{
    public class ObjectPropertyModifyResult
    {
    }

    public class ObjectMoveResult
    {
    }
}
