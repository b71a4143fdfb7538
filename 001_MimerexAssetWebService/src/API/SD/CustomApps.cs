using Mimerex.API.Common.Model.CustomApps.Requests;

namespace Mimerex.API.SD
{
    /// <summary>The service desk's hooks for custom applications (see Mimerex.API.AM.CustomApps): none is installed.</summary>
    public static class CustomApps
    {
        public static void OnTicketChanged(OnTicketChangedRequest request) { }
    }
}
