using Mimerex.API.Common.Model.CustomApps;
using Mimerex.API.Common.Model.CustomApps.Requests;
using Mimerex.API.Context;
using Mimerex.Global;

namespace Mimerex.API.AM
{
    /// <summary>
    /// The hooks by which custom applications (a customer's own extensions) take part in the
    /// console's changes of assets. An interface is activated by the tProperty setting
    /// CustomApps.&lt;name&gt;.Activated. No custom application is installed, so no hook stops or
    /// changes anything.
    /// </summary>
    public static class CustomApps
    {
        public static bool IsInterfaceActivated(IsInterfaceActivatedRequest request) =>
            ProvidedConnection.Use((conn, tr) => Db.GetBoolPropertyValue($"CustomApps.{request.Name}.Activated", conn, tr)) ?? false;

        public static ObjectPropertyModifyResult OnObjectPropertyModifying(OnObjectPropertyModifyingRequest request) => new ObjectPropertyModifyResult();

        public static void OnObjectPropertyModified(OnObjectPropertyModifiedRequest request) { }

        public static ObjectMoveResult OnObjectMoving(OnObjectMovingRequest request) => new ObjectMoveResult();

        public static void OnObjectMoved(OnObjectMovedRequest request) { }
    }
}
