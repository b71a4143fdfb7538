using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using MonitorSUGEF.classes.Models;
using Newtonsoft.Json;

namespace MonitorSUGEF.classes
{
    /// <summary>
    /// The batches, their requests, the batch users and billing are kept by the backend
    /// (EndPointRoot); this class is its client.
    /// </summary>
    public class DataAccess
    {
        private static readonly HttpClient client = new HttpClient();

        public user GetUsuarioProcesoMasivo(string usuario, string password)
        {
            return Send<user>(HttpMethod.Post, "/api/masivo/login", new { Usuario = usuario, Password = password });
        }

        public int ConsultarNombreLote(long customerId, string nombreLote, string correoElectronico)
        {
            return Send<int>(HttpMethod.Get, $"/api/masivo/lotes/nombre?customerId={customerId}&nombre={Uri.EscapeDataString(nombreLote)}&correo={Uri.EscapeDataString(correoElectronico ?? "")}", null);
        }

        public List<LotesModel> GetLotesByUser(long customerId, string usuario, DateTime desde, DateTime hasta)
        {
            return Send<List<LotesModel>>(HttpMethod.Get, $"/api/masivo/lotes?customerId={customerId}&usuario={Uri.EscapeDataString(usuario ?? "")}&desde={desde:yyyy-MM-ddTHH:mm:ss}&hasta={hasta:yyyy-MM-ddTHH:mm:ss}", null);
        }

        public LoteDetail GetLoteDetail(Guid loteId)
        {
            return Send<LoteDetail>(HttpMethod.Get, $"/api/masivo/lotes/{loteId}", null);
        }

        public List<LoteEstado> GetLoteEstados(Guid loteId)
        {
            return Send<List<LoteEstado>>(HttpMethod.Get, $"/api/masivo/lotes/{loteId}/estados", null);
        }

        public Task<BulkCicRequestResultDto> InsertCICRequestsBulkChunkAsync(Guid loteId, BulkCicRequestUploadDto upload, CancellationToken cancellationToken)
        {
            return SendAsync<BulkCicRequestResultDto>(HttpMethod.Post, $"/api/masivo/lotes/{loteId}/chunks", upload, cancellationToken);
        }

        public long GetInternalCustomerId(long customerId)
        {
            return Send<long>(HttpMethod.Get, $"/api/clientes/{customerId}", null);
        }

        public void AddFacturacion(long clienteId, string identification, int identificationType, string requestId, string identificadorUnico, int tipoJobId)
        {
            Send<object>(HttpMethod.Post, "/api/facturacion", new { ClienteId = clienteId, Identification = identification, IdentificationType = identificationType, RequestId = requestId, IdentificadorUnico = identificadorUnico, TipoJobId = tipoJobId });
        }

        /// <summary>The next request waiting for this customer, marked as being processed; null when none waits.</summary>
        public SolicitudPendiente TomarSolicitud(long customerId)
        {
            return Send<SolicitudPendiente>(HttpMethod.Post, $"/api/request/next?customerId={customerId}", null);
        }

        private static T Send<T>(HttpMethod method, string path, object body)
        {
            return SendAsync<T>(method, path, body, CancellationToken.None).GetAwaiter().GetResult();
        }

        internal static async Task<T> SendAsync<T>(HttpMethod method, string path, object body, CancellationToken cancellationToken)
        {
            using (var request = new HttpRequestMessage(method, ConfigurationClient.Instance.EndPointRoot + path))
            {
                if (body != null)
                {
                    request.Content = new StringContent(JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json");
                }

                using (var response = await client.SendAsync(request, cancellationToken).ConfigureAwait(false))
                {
                    string text = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
                    if (!response.IsSuccessStatusCode)
                    {
                        throw new Exception($"{(int)response.StatusCode} {response.ReasonPhrase}: {text}");
                    }

                    return JsonConvert.DeserializeObject<T>(text);
                }
            }
        }
    }
}
