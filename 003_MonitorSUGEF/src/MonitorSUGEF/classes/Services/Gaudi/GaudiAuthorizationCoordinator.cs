using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;

namespace MonitorSUGEF.classes.Services.Gaudi
{
    /// <summary>
    /// GAUDI integrated mode: the FVA codes that the portals show are confirmed by MonitorSUGEF
    /// itself through the GAUDI agent (setting GaudiUrl), instead of being written as code files
    /// for the Firmador BCCR program.
    /// </summary>
    public static class GaudiAuthorizationCoordinator
    {
        public static bool IsIntegratedModeEnabled { get; set; } = bool.Parse(ConfigurationClient.Setting("GaudiIntegrado", "false"));

        /// <summary>Hands the code to the GAUDI agent; true once the agent confirmed the signature request that shows it.</summary>
        public static async Task<bool> PublishAuthorizationCode(string code, string source)
        {
            try
            {
                using (var client = new HttpClient())
                {
                    var content = new FormUrlEncodedContent(new Dictionary<string, string> { { "codigo", code } });
                    var response = await client.PostAsync(ConfigurationClient.Setting("GaudiUrl", ""), content).ConfigureAwait(false);
                    Utils.TraceMonitorInfo($"GAUDI integrado: código {code} ({source}) {(response.IsSuccessStatusCode ? "confirmado" : "rechazado")}.");
                    return response.IsSuccessStatusCode;
                }
            }
            catch (Exception ex)
            {
                Utils.TraceMonitorInfo($"GAUDI integrado: no se pudo publicar el código {code} ({source}): {ex.Message}");
                return false;
            }
        }
    }
}
